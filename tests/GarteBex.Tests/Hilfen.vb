''' <summary>
''' A fresh cache where the program keeps it, for the licence key that the server stand-in's
''' seed knows, and waiting for the program's tasks while window messages run.
''' </summary>
Friend Module Hilfen
    Public Const Schluessel As String = "4711001"

    Function Ordner(key As String) As String
        Return Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Dravivex", key)
    End Function

    Function NeuerCache(Optional key As String = Schluessel) As Class_sqli
        If Directory.Exists(Ordner(key)) Then Directory.Delete(Ordner(key), True)
        Directory.CreateDirectory(Ordner(key))
        Dim db As New Class_sqli(Path.Combine(Ordner(key), $"dravivex_cache_{key}.db"))
        db.setActualKey(key)
        Return db
    End Function

    ''' <summary>A fresh cache after the program's own first sync.</summary>
    Function SynchronisierterCache(Optional key As String = Schluessel) As Class_sqli
        Dim db = NeuerCache(key)
        Abwarten(db.datenupdate(Nothing, Nothing))
        Return db
    End Function

    Sub Abwarten(aufgabe As Task)
        Assert.True(Dialoge.Warten(Function() aufgabe.IsCompleted, 120))
        aufgabe.GetAwaiter().GetResult()
    End Sub

    Function Abwarten(Of T)(aufgabe As Task(Of T)) As T
        Abwarten(CType(aufgabe, Task))
        Return aufgabe.Result
    End Function

    ''' <summary>Runs SQL on the server stand-in through the program's own SendSQLdirect.</summary>
    Function AufDemServer(db As Class_sqli, ParamArray sql As String()) As Update.sqldirectresponse
        Dim api As New API("", db.GetSchlüssel(), db)
        Return Abwarten(api.update.SendSQLdirect(New Update.sqldirect With {.sql = sql.ToList()}))
    End Function
End Module

''' <summary>
''' The main window as the licence form opens it (Weiter), loaded and synced, by default for the
''' second key of the seed, whose notice is confirmed on the server first so that Load does not
''' stop at it.
''' </summary>
Friend Module Fenster
    Public Const Zweitschluessel As String = "4711002"

    Function OffenesHauptfenster(Optional key As String = Zweitschluessel, Optional bestaetigen As Boolean = True) As Form_Hauptfenster
        If Directory.Exists(Ordner(key)) Then Directory.Delete(Ordner(key), True)
        If bestaetigen Then
            Dim ablage As New Class_sqli(Path.GetTempFileName())
            ablage.setActualKey(key)
            Assert.True(New Update(ablage).SendHinweis(1))
            ablage.CloseConnection()
        End If

        Dim hf = Weiter(key).Hauptfenster
        Assert.True(Dialoge.Warten(Function() hf.Timer_cacheupdate.Enabled, 120))
        hf.Timer_cacheupdate.Stop()
        Return hf
    End Function

    ''' <summary>The licence form with the key chosen, after its Weiter has run.</summary>
    Function Weiter(key As String) As Form_lizenzpruefung
        Dim fl As New Form_lizenzpruefung()
        fl.ListBox_Lizenzen.Items.Add(key)
        fl.ListBox_Lizenzen.SelectedIndex = 0
        GetType(Form_lizenzpruefung).GetMethod("Weiter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(fl, Nothing)
        Return fl
    End Function

    Sub Schliessen(hf As Form_Hauptfenster)
        hf.database.CloseConnection()
        hf.FL.Dispose()
        hf.Dispose()
    End Sub

    ''' <summary>Raises a control's Click as a mouse click on it would.</summary>
    Sub Klicken(control As Control)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    ''' <summary>A private field; a WithEvents one lies behind its name with a leading _.</summary>
    Function Feld(Of T)(ziel As Object, name As String) As T
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Return CType(If(ziel.GetType().GetField(name, flags), ziel.GetType().GetField("_" & name, flags)).GetValue(ziel), T)
    End Function

    Function Steuerelemente(Of T As Control)(panel As Control) As List(Of T)
        Return panel.Controls.OfType(Of T)().ToList()
    End Function
End Module
