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
