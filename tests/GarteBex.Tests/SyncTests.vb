Public Class SyncTests

    ' G3: first a full sync, then an incremental one that brings changes and deletions.
    <Fact>
    Public Sub Sync_Voll_DannAenderungenUndLoeschungen()
        Using dialoge As New Dialoge()
            Dim db = SynchronisierterCache()
            Assert.True(File.Exists(Path.Combine(Ordner(Schluessel), "erstsync.ok")))
            Assert.Equal(3, db.GetEbenen().Rows.Count)
            Assert.Equal(4, db.GetDokumente().Rows.Count)
            Assert.Equal("Anlage", db.GetTexte("de", 1, "ebene_name").Rows(0)("inhalt"))

            Threading.Thread.Sleep(1100)
            Dim antwort = AufDemServer(db, "INSERT INTO text (text_id, inhalt, art, sprache, ref_id) VALUES (100, 'Neu', 'ebene_name', 'de', 99)",
                                       "INSERT INTO zuordnung_ebene_ebene (ebene_id, ref_ebene_id) VALUES (99, 2)")
            Assert.True(antwort.sqlreturn.All(Function(r) r.sqlresult))
            Assert.Equal("Neu", db.GetTexte("de", 99, "ebene_name").Rows(0)("inhalt"))
            Assert.Equal(1, db.GetEbeneRefsReverse(2).Rows.Count)

            Threading.Thread.Sleep(1100)
            AufDemServer(db, "DELETE FROM text WHERE text_id = 100", "DELETE FROM zuordnung_ebene_ebene WHERE ebene_id = 99")
            Assert.Null(db.GetTexte("de", 99, "ebene_name"))
            Assert.Null(db.GetEbeneRefsReverse(2))
            Assert.True(File.Exists(Path.Combine(Ordner(Schluessel), "last_deletion_id.txt")))
            db.CloseConnection()
        End Using
    End Sub

    ' G3 when a part fails: nothing counts as done that was not.
    <Fact>
    Public Sub Sync_Fehler_LassenNichtsAlsErledigtGelten()
        Using dialoge As New Dialoge()
            Dim db = NeuerCache()
            Dim erstsync = Path.Combine(Ordner(Schluessel), "erstsync.ok")
            ' A page of a table that cannot be read (a size that is no number) leaves the first
            ' sync undone and reported, while the other tables arrive; without that row it completes.
            AufDemServer(db, "INSERT INTO datei (datei_id, dateiname, dateiart, size) VALUES (99, 'neu.pdf', 'pdf', 'unbekannt')")
            Assert.False(File.Exists(erstsync))
            Assert.Equal(3, db.GetEbenen().Rows.Count)
            Assert.False(New Class_database_sync(Schluessel, db).SynchronizeDatabase())
            AufDemServer(db, "DELETE FROM datei WHERE datei_id = 99")
            Assert.True(File.Exists(erstsync))

            ' A deletion the cache cannot apply (its key is no number) keeps the stored id below
            ' it, so it is fetched again.
            Dim letzte = Path.Combine(Ordner(Schluessel), "last_deletion_id.txt")
            Dim falsch = CLng(AufDemServer(db, "INSERT INTO sync_deletions (table_name, pk_column, pk_value, deleted_at, deleted_by) " &
                                               "VALUES ('text', 'text_id', '{""text_id"": 1}', datetime('now'), 'test')").sqlreturn(0).insert_id)
            Assert.True(If(File.Exists(letzte), CLng(File.ReadAllText(letzte)), 0L) < falsch)
            AufDemServer(db, "DELETE FROM sync_deletions WHERE id = " & falsch)
            db.CloseConnection()
        End Using
    End Sub

    ' Z9: the licence tables alone.
    <Fact>
    Public Sub ForceCriticalTablesSync_HoltNurDieLizenztabellen()
        Using dialoge As New Dialoge()
            Dim db = NeuerCache()
            Assert.True(New Class_database_sync(Schluessel, db).ForceCriticalTablesSync())
            Assert.Equal("Muster GmbH", db.GetKundenByLicense(Schluessel).Rows(0)("name"))
            Assert.Equal(1, db.GetBerechtigungenKunden(1).Rows.Count)
            Assert.Null(db.GetEbenen())
            db.CloseConnection()
        End Using
    End Sub
End Class
