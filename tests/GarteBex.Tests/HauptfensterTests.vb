Public Class HauptfensterTests

    ' G11: the update timer's Tick runs the update check; an answer stops the polling.
    <Fact>
    Public Sub UpdateTimer_FragtNachDemUpdateUndHoertBeiAntwortAuf()
        Using dialoge As New Dialoge()
            Dim hf = OffenesHauptfenster()
            Dim timer = Feld(Of Timer)(hf, "timer_update")
            Assert.False(timer.Enabled)
            ' As Load starts it when no answer came, only sooner.
            timer.Interval = 50
            timer.Start()
            Assert.True(Dialoge.Warten(Function() Not timer.Enabled, 20))
            Schliessen(hf)
        End Using
    End Sub

    ' G10: the background check compares the server's stand with the cache's latest change.
    <Fact>
    Public Sub CacheCheck_MeldetNeuerenServerstandUndNachDemSyncKeinen()
        Using dialoge As New Dialoge()
            If Directory.Exists(Ordner(Zweitschluessel)) Then Directory.Delete(Ordner(Zweitschluessel), True)
            Dim hf As New Form_Hauptfenster(Zweitschluessel)
            hf.database.setActualKey(Zweitschluessel)
            hf.Api = New API("https://license-server.example", Zweitschluessel, hf.database)
            Dim tick = Sub() GetType(Form_Hauptfenster).GetMethod("Timer_cacheupdate_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                                 .Invoke(hf, {hf, EventArgs.Empty})

            tick()
            Assert.True(Dialoge.Warten(Function() Not hf.BackgroundWorker_cacheupdate.IsBusy AndAlso Feld(Of Boolean)(hf, "updatevorhanden")))
            tick()
            Assert.Equal(Color.LightSalmon, hf.PictureBox_Aktuallisieren.BackColor)

            Abwarten(hf.database.datenupdate(Nothing, Nothing))
            tick()
            Assert.True(Dialoge.Warten(Function() Not hf.BackgroundWorker_cacheupdate.IsBusy AndAlso Not Feld(Of Boolean)(hf, "updatevorhanden")))
            tick()
            Assert.NotEqual(Color.LightSalmon, hf.PictureBox_Aktuallisieren.BackColor)
            ' The last tick started the check again. Left running past the close below, it would
            ' reopen the cache file while the next test deletes the key's folder.
            Assert.True(Dialoge.Warten(Function() Not hf.BackgroundWorker_cacheupdate.IsBusy))
            hf.database.CloseConnection()
            hf.Dispose()
        End Using
    End Sub

    ' G15: closing the main window closes the licence form too; Application.Exit's own FormClosing
    ' does not exit again (under Mono that overflowed the stack).
    <Fact>
    Public Sub Schliessen_BeendetHauptfensterUndLizenzformular()
        Using dialoge As New Dialoge()
            Dim hf = OffenesHauptfenster()
            hf.Close()
            Assert.True(Dialoge.Warten(Function() hf.IsDisposed AndAlso hf.FL.IsDisposed))
            hf.database.CloseConnection()
        End Using
    End Sub

    ' G14: the Impressum and help pictures open their pages, under Mono through the desktop's opener.
    <Fact>
    Public Sub Bilder_OeffnenIhreSeitenMitDemOeffnerDesDesktops()
        Dim ordner = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Dim protokoll = Path.Combine(ordner, "adressen.txt")
        File.WriteAllText(Path.Combine(ordner, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & protokoll & """" & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & Path.Combine(ordner, "xdg-open")).WaitForExit()
        Dim pfad = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", ordner & ":" & pfad)
        Using dialoge As New Dialoge()
            Dim hf = OffenesHauptfenster()
            Dim adressen = Function() If(File.Exists(protokoll), File.ReadAllLines(protokoll), {})
            Klicken(hf.PictureBox_Impressum)
            Assert.True(Dialoge.Warten(Function() adressen().Length = 1))
            Klicken(hf.PictureBox_Hilfe)
            Assert.True(Dialoge.Warten(Function() adressen().Length = 2))
            Assert.Equal({"https://www.dravivex.example/impressum", "https://app.dravivex.example/software/documents/"}, adressen())
            Schliessen(hf)
        End Using
        Environment.SetEnvironmentVariable("PATH", pfad)
    End Sub
End Class
