''' <summary>
''' Exercises Class_sqli's local SQLite cache directly, with no server involved. Each test builds
''' its own cache through NeuerCache or SynchronisierterCache, writes rows through the insert and
''' update methods, reads them back through the getters or raw SQL, and closes the connection at its
''' end. The first two tests start from an empty cache under their own label. The notice test needs
''' the synchronized cache inside a Dialoge scope, and it empties hinweis_ok before it checks that
''' confirming the current notice for a key is repeatable.
''' </summary>
Public Class CacheTests

    ''' <summary>
    ''' Rows(0) throws when the query finds nothing, so each use also asserts that the row exists.
    ''' </summary>
    Private Shared Function Zeile(db As Class_sqli, sql As String) As DataRow
        Return db.ExecuteQuery(sql).Rows(0)
    End Function

    ' Z1: the insert and update statements of every table write their row and its stamp.
    <Fact>
    Public Sub InsertUndUpdate_SchreibenIhreZeilen()
        Dim db = NeuerCache("Z1")
        ' One fixed stamp is passed to every write, so the last-change check at the end can
        ' compare all tables with the same text.
        Dim stand As New Date(2026, 3, 4, 5, 6, 7)
        Dim changelog = db.InsertChangelog(1, "{}")
        Assert.True(db.UpdateChangelog(changelog, 2, "{""a"":1}", stand))
        Assert.Equal("{""a"":1}", Zeile(db, "SELECT * FROM changelog")("json"))

        Dim hinweis = db.InsertHinweis(New Date(2020, 1, 1), "de", "gb")
        Assert.True(db.UpdateHinweis(hinweis, New Date(2021, 1, 1), "de2", "gb2", stand))
        Dim ok = db.InsertHinweisOk(hinweis, 7, Nothing, stand)
        Assert.True(db.UpdateHinweisOk(ok, hinweis, 8, Nothing, stand))
        ' A value of 8 shows that the update replaced the 7 written by the insert instead of
        ' adding a row.
        Assert.Equal(8L, Zeile(db, "SELECT * FROM hinweis_ok")("license_id"))

        Dim icon = db.InsertIcon("a.png", "png", 3, Nothing, stand)
        Assert.Equal("a.png", db.GetIcon(icon)("dateiname"))
        Dim kunde = db.InsertKunde("Kunde", "K-1", stand)
        db.InsertLicens(CInt(kunde), "123", "false", "false", "Werk", "w@x.example", Nothing, stand)
        Assert.Equal("Kunde", db.GetKundenByLicense("123").Rows(0)("name"))

        Dim auswahl = db.InsertSelect(1, 2, 255, 1, 2, 3, 0, 255, 4, 5, 6, "s", stand)
        Assert.True(db.UpdateSelect(auswahl, 1, 2, 255, 1, 2, 3, 0, 255, 7, 8, 9, "t", stand))
        Dim inhalt = db.InsertSelectsContent(auswahl, "a", stand)
        Assert.True(db.UpdateSelectsContent(inhalt, auswahl, "b", stand))
        Assert.Equal("b", db.GetSelectsInhalt(auswahl).Rows(0)("name"))

        Dim text = db.InsertText("x", Nothing, "ebene_name", "de", 5, stand)
        Assert.True(db.UpdateText(text, "y", Nothing, "ebene_name", "de", 5, stand))
        Assert.Equal("y", db.GetTexte("de", 5, "ebene_name").Rows(0)("inhalt"))
        ' Each listed table was written with the stamp, so its latest change must begin with the
        ' stamp in the form yyyy-MM-dd HH:mm:ss.
        For Each tabelle In {"changelog", "hinweis", "hinweis_ok", "selects", "selects_content", "text"}
            Assert.StartsWith("2026-03-04 05:06:07", db.GetLastChangeForTable(tabelle))
        Next
        db.CloseConnection()
    End Sub

    ' Z1: the central texts of a level, and the table read whole or by id.
    <Fact>
    Public Sub Zentraltexte_EinerEbene()
        Dim db = NeuerCache("Z1Z")
        Dim de = db.InsertZentraltext("de", "Achtung", Nothing)
        Dim gb = db.InsertZentraltext("gb", "Caution", Nothing)
        ' This third text is linked to no level, so it counts among the 3 rows of GetZentraltexte
        ' but not in level 4's result.
        db.InsertZentraltext("de", "woanders", Nothing)
        db.InsertZuordnungZentraltext(de, 4)
        db.InsertZuordnungZentraltext(gb, 4)
        Dim ebene4 = db.GetZentraltexteByEbene(4).Rows.Cast(Of DataRow)().Select(Function(r) r("inhalt").ToString())
        ' The names are sorted first, so the assertion does not depend on the order in which the
        ' query returns its rows.
        Assert.Equal({"Achtung", "Caution"}, ebene4.OrderBy(Function(x) x))
        ' A level with no linked texts gives Nothing, not an empty table.
        Assert.Null(db.GetZentraltexteByEbene(5))
        Assert.Equal(3, db.GetZentraltexte().Rows.Count)
        Assert.Equal("Caution", db.GetZentraltext(gb).Rows(0)("inhalt"))
        db.CloseConnection()
    End Sub

    ' Z2: the current notice counts as confirmed for a key once it is confirmed.
    <Fact>
    Public Sub Hinweis_WirdFuerDieLizenzBestaetigt()
        Using dialoge As New Dialoge()
            Dim db = SynchronisierterCache()
            ' Emptying hinweis_ok makes the current notice unconfirmed, whatever the synchronized
            ' data held.
            db.ExecuteNonQuery("DELETE FROM hinweis_ok")
            Assert.Equal(1L, db.GetCurrentActiveHinweis().Rows(0)("hinweis_id"))
            Assert.False(db.IsCurrentHinweisConfirmedForLicense(Schluessel))
            Assert.True(db.ConfirmCurrentHinweisForLicense(Schluessel))
            Assert.True(db.IsCurrentHinweisConfirmedForLicense(Schluessel))
            ' A second confirmation still returns True, but the row count below shows that it adds
            ' no second row.
            Assert.True(db.ConfirmCurrentHinweisForLicense(Schluessel))
            Assert.Equal(1, db.ExecuteQuery("SELECT * FROM hinweis_ok").Rows.Count)
            ' The key "000" gets False, so the result depends on the key given and not only on the
            ' current notice.
            Assert.False(db.ConfirmCurrentHinweisForLicense("000"))
            db.CloseConnection()
        End Using
    End Sub
End Class
