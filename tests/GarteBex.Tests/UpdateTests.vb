''' <summary>
''' Exercises Update against the server through a cache from NeuerCache, with each test inside a
''' Dialoge scope. One test sends every kind of upload, reads the version and cache time, and runs
''' direct SQL. It then copies the server's posted table into the cache's text table, so the stored
''' JSON can be compared with local serializations. The other test builds its cache with "999" and
''' expects a refused upload to return False with exactly one dialog closed. Both close the cache
''' connection at the end.
''' </summary>
Public Class UpdateTests

    ' Z3: every admin upload reaches the server and is confirmed.
    <Fact>
    Public Sub Update_SendetAllesUndLiestVersionUndStand()
        Using dialoge As New Dialoge()
            Dim db = NeuerCache()
            Dim update As New Update(db)
            Dim kunden = New Dictionary(Of Long, Strukturen.Daten_Kunden) From {{1, New Strukturen.Daten_Kunden With {.kunde_id = 1, .name = "A+B & C=D 100%"}}}
            Dim dokumente = New Dictionary(Of Long, Strukturen.Daten_dokumente) From {{1, New Strukturen.Daten_dokumente With {.id = 1, .dateiname = "a&b+c.pdf"}}}
            Dim hinweis = New Strukturen.Daten_licens_hinweis With {.text_de = "neu & besser"}
            Assert.True(update.SendButtons(New Dictionary(Of Long, Strukturen.Daten_eintraege) From {{1, New Strukturen.Daten_eintraege With {.id = 1}}}))
            Assert.True(update.SendZentraltexte(New Dictionary(Of Long, Strukturen.Daten_zentraltexte)))
            Assert.True(update.SendDokumente(dokumente))
            Assert.True(update.SendKunden(kunden))
            Assert.True(update.SendHinweis(2))
            Assert.True(update.SendNewHinweis(hinweis))
            Assert.True(update.RegenerateCacheAll(True))
            Assert.Equal("254", update.GetVersion())
            Assert.True(update.GetCacheTime() > New Date(2020, 1, 1))

            ' Two statements go in one request and each gets its own sqlreturn entry in order, so
            ' the failing query on fehlt reports False without spoiling the result of the first.
            Dim antwort = Abwarten(update.SendSQLdirect(New Update.sqldirect With {.sql = New List(Of String) From {"SELECT 1", "SELECT * FROM fehlt"}}))
            Assert.True(antwort.sqlreturn(0).sqlresult)
            Assert.False(antwort.sqlreturn(1).sqlresult)
            ' SendSQLdirect syncs the cache afterwards.
            Assert.NotNull(db.GetEbenen())

            ' Every upload arrived whole ("&", "+", "=" and "%" included, the statement's "+" too):
            ' what the server kept comes back through the cache.
            Threading.Thread.Sleep(1100)
            ' Each posted row is copied into text with text_id 1000 plus its rowid, language de
            ' and ref_id 97, so GetTexte("de", 97, api) can pick the rows out per api and the
            ' DELETE below can remove them by that same ref_id.
            Assert.True(AufDemServer(db, "INSERT INTO text (text_id, inhalt, art, sprache, ref_id) SELECT 1000 + rowid, json, api, 'de', 97 FROM posted").sqlreturn(0).sqlresult)
            Dim erhalten = Function(api As String) db.GetTexte("de", 97, api).Rows.Cast(Of DataRow)().Select(Function(r) r("inhalt").ToString())
            Assert.Contains(Newtonsoft.Json.JsonConvert.SerializeObject(kunden), erhalten("storekunden"))
            Assert.Contains(Newtonsoft.Json.JsonConvert.SerializeObject(dokumente), erhalten("storedokumente"))
            Assert.Contains(Newtonsoft.Json.JsonConvert.SerializeObject(hinweis), erhalten("storenewhinweis"))
            AufDemServer(db, "DELETE FROM text WHERE ref_id = 97")
            db.CloseConnection()
        End Using
    End Sub

    <Fact>
    Public Sub Update_UnbekannterSchluessel_MeldetDenFehlerDesServers()
        Using dialoge As New Dialoge()
            Dim db = NeuerCache("999")
            Assert.False(New Update(db).SendButtons(New Dictionary(Of Long, Strukturen.Daten_eintraege)))
            ' The refused key must surface as exactly one entry in Geschlossen, not none and not
            ' one per step.
            Assert.Single(dialoge.Geschlossen)
            db.CloseConnection()
        End Using
    End Sub
End Class
