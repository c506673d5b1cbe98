Imports System.IO
Imports System.Data.SQLite
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Net
Imports IxmeTo

Partial Public Class Class_sqli

#Region "Wrapper Classes"

    ''' <summary>
    ''' Wrapper class für IDatabaseApi, der den Zugriff über ein Objekt ermöglicht
    ''' </summary>
    Partial Public Class DatabaseApiWrapper

        ''' <summary>
        ''' Gibt die Version der API zurück
        ''' </summary>
        ''' <returns>Versionsstring</returns>
        Public Function GetVersion() As String
            Try
                If originalApi IsNot Nothing Then
                    ' originalApi is typed Object, so this call is late-bound and resolved at
                    ' runtime. A missing member or a failing call falls into the Catch and returns
                    ' the same version as when no API is set.
                    Return CStr(originalApi.GetVersion())
                Else
                    Return "6.0" ' Fallback
                End If
            Catch ex As Exception
                Return "6.0" ' Fallback bei Fehler
            End Try
        End Function

        ''' <summary>
        ''' Prüft, ob die API im Admin-Modus läuft
        ''' </summary>
        ''' <returns>True, wenn Admin-Modus aktiv</returns>
        Public Function GetAdmin() As Boolean
            Try
                If originalApi IsNot Nothing Then
                    ' Any null API, missing member or conversion failure yields False, so admin
                    ' mode is reported only when the API explicitly answers true.
                    Return CBool(originalApi.GetAdmin())
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Prüft, ob die Datenbank-API erreichbar ist
        ''' </summary>
        ''' <returns>True, wenn die API-URL erreichbar ist, sonst False</returns>
        Private Function CheckApiReachability() As Boolean
            Try
                Dim request As HttpWebRequest = DirectCast(WebRequest.Create("https://service.example/api.php?api=ping"), HttpWebRequest)
                request.Method = "GET"
                request.Timeout = 2000 ' 2 Sekunden Timeout
                request.UserAgent = "DatabaseApiWrapper Check"

                Using response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
                    ' Only status 200 counts as reachable. Other success codes return False, and
                    ' error statuses throw inside GetResponse, which also ends in False.
                    Return response.StatusCode = HttpStatusCode.OK
                End Using
            Catch
                ' Bei Fehlern oder Timeout ist die API nicht erreichbar
                Return False
            End Try
        End Function

    End Class


#End Region


    Public Async Function datenupdate(sender As Object, e As EventArgs) As Task
        ' The key is read before the dialog exists, so a failure here leaves no dialog open.
        Dim Schlüssel As String = GetSchlüssel()
        Dim progress As New Form_bittewarten()
        progress.SetMax(4) ' DatabaseApiWrapper, Initialisierung, Synchronisation
        progress.SetAktuell(1, "Datenbank initialisieren...")
        progress.Show()
        Try
            ' Aktualisieren der Status-Anzeige
            progress.SetAktuell(3, "DatabaseApiWrapper initialisieren...")
            Application.DoEvents()

            progress.SetAktuell(4, "Synchronisation starten...")
            Application.DoEvents() ' Kurz UI aktualisieren

            ' Unsere Initialisierungslogik
            Dim databaseManager As Class_database_sync = New Class_database_sync(Schlüssel, Me)

            ' Langwierige Synchronisation in einem separaten Thread ausführen
            Await Task.Run(Function() databaseManager.SynchronizeDatabase())
            progress.Ende()

        Catch ex As Exception
            ' Exceptions from SynchronizeDatabase resurface at the Await and land here. {0} is a
            ' line break and {1} the exception message.
            MsgBox(String.Format(LanguageManager.Instance.GetText("Class_sqli.Message.DatabaseInitError", "Fehler bei der Datenbankinitialisierung:{0}{1}"), vbCrLf, ex.Message), MsgBoxStyle.Critical, LanguageManager.Instance.GetText("Common.Error", "Fehler"))
        End Try
        progress.Ende()
        progress.Ende_tick(sender, e)

    End Function


End Class
