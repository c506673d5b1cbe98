''' <summary>
''' Checks the licence start: without a dongle the check throws a type named ErrorNostick with a
''' fixed message, the licence form's Weiter opens the main window on a cache file in the key's own
''' folder, and a blank key is refused by the main window's constructor.
''' </summary>
Public Class LizenzTests

    ' G1: without a dongle the licence check refuses to start.
    <Fact>
    Public Sub Wibu_OhneStick_WirftErrorNostick()
        Using dialoge As New Dialoge()
            Dim ex = Assert.ThrowsAny(Of Exception)(Function() New Wibu())
            Assert.Equal("ErrorNostick", ex.GetType().Name)
            Assert.Equal("No Licensestick found.", ex.Message)
        End Using
    End Sub

    ' G2: continuing with a chosen key opens the main window on its own cache file.
    <Fact>
    Public Sub Weiter_OeffnetHauptfensterMitEigenemCache()
        ' A random suffix gives a key that has no cache folder yet, so the file checked below
        ' exists only because Weiter created it.
        Dim key = "G2" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using dialoge As New Dialoge()
            Dim fl = Weiter(key)

            Dim hf = fl.Hauptfenster
            Assert.NotNull(hf)
            Assert.True(Dialoge.Warten(Function() hf.Timer_cacheupdate.Enabled))
            Dim datei = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Dravivex", key, $"dravivex_cache_{key}.db")
            Assert.True(File.Exists(datei))
            Assert.Equal(key, hf.Api.GetSchlüssel())
            Assert.Same(fl, hf.FL)
            Dim tabellen = hf.database.GetTableSizes().Rows.Cast(Of DataRow)().Select(Function(r) r("table_name").ToString()).ToList()
            Assert.Contains("ebene", tabellen)
            Assert.Contains("licens", tabellen)
            ' The timer is stopped and the connection closed before disposing, so no later check
            ' reopens the cache.
            hf.Timer_cacheupdate.Stop()
            hf.database.CloseConnection()
            hf.Dispose()
            fl.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub Hauptfenster_LeererSchluessel_WirdAbgelehnt()
        Assert.Throws(Of ArgumentException)(Function() New Form_Hauptfenster(" "))
    End Sub
End Class
