Public Class ApiTests

    Private Shared Function Handbuch() As Strukturen.Daten_dokumente
        Return New Strukturen.Daten_dokumente With {.id = 1, .dateiname = "handbuch.pdf", .dateiart = "pdf"}
    End Function

    Private Shared Function Text(stream As Stream) As String
        Return New StreamReader(stream).ReadToEnd()
    End Function

    ' G7, download: fetched once, kept encrypted under the key, then read from the cache.
    <Fact>
    Public Sub GetDokument_LaedtVerschluesseltInDenCacheUndLiestIhnDort()
        Using dialoge As New Dialoge()
            Dim db = NeuerCache()
            Dim api As New API("", Schluessel, db)
            Assert.StartsWith("%PDF", Text(api.GetDokument(Handbuch())))
            Dim datei = Path.Combine(Ordner(Schluessel), "dokument_1_handbuch.pdf")
            Assert.DoesNotContain("PDF", File.ReadAllText(datei))

            ' A name the server does not have: only the cache can answer.
            File.Copy(datei, Path.Combine(Ordner(Schluessel), "dokument_1_nur_im_cache.pdf"))
            Dim ausCache = Handbuch()
            ausCache.dateiname = "nur_im_cache.pdf"
            Assert.StartsWith("%PDF", Text(api.GetDokument(ausCache)))

            ' Neither in the cache nor on the server: no document.
            ausCache.dateiname = "fehlt.pdf"
            Assert.Null(api.GetDokument(ausCache))
            db.CloseConnection()
        End Using
    End Sub

    ' Z4: translation, multipart upload, icons and the counter.
    <Fact>
    Public Sub Api_UebersetztLaedtHochHoltIconsUndZaehlt()
        Using dialoge As New Dialoge()
            Dim db = SynchronisierterCache()
            Dim api As New API("", Schluessel, db)
            Assert.Equal("Hallo Welt", api.GetTranslate("EN", "Hallo Welt").translations(0).text)

            Dim upload = Path.Combine(Ordner(Schluessel), "upload.txt")
            File.WriteAllText(upload, "Inhalt")
            Dim felder As New Specialized.NameValueCollection From {{"key", Schluessel}}
            Assert.Contains("zeitpunkt", api.HttpUploadFile("https://appserver.example/api.php?api=storedokumente", upload, "datei", "text/plain", felder))

            Assert.NotNull(api.getIconById(1))
            Assert.True(File.Exists(Path.Combine(Ordner(Schluessel), "icon_1_pumpe.png")))
            Assert.Null(api.getIconById(42))
            Assert.Equal(10000001, api.GetNewcount())
            Assert.Equal(10000002, api.GetNewcount())
            db.CloseConnection()
        End Using
    End Sub

    ''' <summary>What a caller hands DatabaseApiWrapper as its API.</summary>
    Public Class EntfernteApi
        Public Function GetEbene(id As Long) As Object
            Return "entfernt " & id
        End Function
        Public Function GetVersion() As String
            Return "7.1"
        End Function
    End Class

    ' Z5: the local cache first, the API when the cache has nothing and the API is reachable.
    <Fact>
    Public Sub DatabaseApiWrapper_ErstLokalDannApi()
        Using dialoge As New Dialoge()
            Dim db = SynchronisierterCache()
            Dim wrapper As New Class_sqli.DatabaseApiWrapper(db, New EntfernteApi(), Schluessel)
            Assert.False(wrapper.IsOffline)
            Assert.Equal("Online API", wrapper.DataSource)
            Assert.Equal(1L, CLng(wrapper.GetEbene(1).ebene.id))
            Assert.Equal("entfernt 42", wrapper.GetEbene(42))
            ' Levels that are each other's parents: level 3 has its own and level 1's documents.
            db.ExecuteNonQuery("UPDATE zuordnung_ebene_ebene SET ref_ebene_id = 3 WHERE ebene_id = 1")
            Assert.Equal(2, wrapper.GetEbene(3).dokumente.Count)
            Assert.Null(wrapper.GetDokumentdetailsById(42))
            Assert.Equal("7.1", wrapper.GetVersion())
            Assert.False(wrapper.GetAdmin())
            db.CloseConnection()
        End Using
    End Sub
End Class

Public Class CacheSchluesselTests

    ' G13: a cached file that does not decrypt with the key is cleared and fetched again.
    <Fact>
    Public Sub FremdVerschluesselteDatei_WirdGeloeschtUndNeuGeladen()
        Using dialoge As New Dialoge(DialogResult.Yes)
            Dim db = NeuerCache()
            Dim datei = Path.Combine(Ordner(Schluessel), "dokument_1_handbuch.pdf")
            Dim alt = Path.Combine(Ordner(Schluessel), "icon_7_alt.png")
            File.WriteAllText(datei, New Crypt("anderer Schluessel").Verschlüsseln(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("%PDF alt"))))
            File.WriteAllText(alt, "alt")
            Dim api As New API("", Schluessel, db)
            Dim dokument = api.GetDokument(New Strukturen.Daten_dokumente With {.id = 1, .dateiname = "handbuch.pdf"})
            Assert.Single(dialoge.Geschlossen)
            Assert.Equal(852, dokument.Length)
            Assert.False(File.Exists(alt))
            Assert.StartsWith("JVBERi0", New Crypt(Schluessel).Entschlüsseln(File.ReadAllText(datei)))
            db.CloseConnection()
        End Using
    End Sub
End Class
