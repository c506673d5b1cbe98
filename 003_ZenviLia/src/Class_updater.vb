Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports System.Security.Cryptography

Imports IxmeTo

''' <summary>
''' Asks once whether to install a given version; on yes, it reuses or downloads a setup executable
''' under My Documents\Dravivex and starts it with silent-install arguments.
''' </summary>
Public Class Class_updater
    ''' <summary>
    ''' Only ever set to True here, so each instance shows the prompt at most once.
    ''' </summary>
    Private UpdateInProgress As Boolean = False
    Public Sub StartUpdate(Version As String, ApiAdmin As Boolean)
        If UpdateInProgress = True Then Return
        UpdateInProgress = True
        ' The version fills {0} of the localized text; GetUpdate's result is discarded.
        If MsgBox(String.Format(LanguageManager.Instance.GetText("Class_updater.Message.UpdateAvailable", "Update available {0}, install now?"), Version), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            GetUpdate(Version, ApiAdmin)
        End If
    End Sub
    ''' <summary>
    ''' Returns True when the cached file was started or the download ran without an exception (a
    ''' non-OK status writes and starts nothing), and False on any exception.
    ''' </summary>
    Private Function GetUpdate(version As String, ApiAdmin As Boolean) As Boolean
        Try
            ' The cache name appends the Boolean's text, e.g. version "12" with ApiAdmin True
            ' gives "12True.exe".
            If Not My.Computer.FileSystem.FileExists(My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Dravivex\" + version + ApiAdmin.ToString + ".exe") Then
                Try

                    Dim posturl As String
                    Dim debugadd As String = ""
                    If ApiAdmin Then debugadd = "-Admin"
                    ' The version appears both as a path segment and inside the file name, with
                    ' "-Admin" inserted before "-setup.exe" for admin builds.
                    posturl = "https://dravivex.example/software/jenkins/" & version & "/archive/DravivexEasyVersion6-6." & version & debugadd & "-setup.exe"

                    Dim request As HttpWebRequest = WebRequest.Create(posturl)
                    request.Method = "POST"
                    request.Host = "dravivex.example"
                    request.UserAgent = "GarteBex"
                    request.ContentType = "application/x-www-form-urlencoded"

                    'create data to post
                    Dim postData As String = ""
                    ' The body is empty, so ContentLength is 0, but a request stream is still
                    ' opened and closed before reading the response.
                    Dim bytes As Byte() = Encoding.UTF8.GetBytes(postData)
                    request.ContentLength = bytes.Length
                    Dim postStream As IO.Stream
                    postStream = request.GetRequestStream()
                    postStream.Write(bytes, 0, bytes.Length)
                    postStream.Close()

                    'response from the api servie provider
                    Dim response As HttpWebResponse = request.GetResponse()

                    ' The whole installer is buffered in memory before anything is written to
                    ' disk.
                    Dim ms As MemoryStream = New MemoryStream()
                    response.GetResponseStream().CopyTo(ms)

                    postStream.Close()
                    ' The status is read before Close, which disposes the response.
                    Dim status As HttpStatusCode = response.StatusCode
                    response.Close()

                    If status = HttpStatusCode.OK Then
                        Dim responseBytes() As Byte = ms.ToArray()
                        ' With append False, any existing file of that name is overwritten before
                        ' it is started.
                        My.Computer.FileSystem.WriteAllBytes(My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Dravivex\" + version + ApiAdmin.ToString + ".exe", responseBytes, False)
                        Process.Start(My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Dravivex\" + version + ApiAdmin.ToString + ".exe", "/CLOSEAPPLICATIONS /SILENT")
                    End If
                Catch ex As Exception
                    ' A failed download or write is no update.
                    Return False
                End Try
            Else
                ' An existing file is started directly, without checking whether it matches the
                ' server's copy.
                Process.Start(My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Dravivex\" + version + ApiAdmin.ToString + ".exe", "/CLOSEAPPLICATIONS /SILENT")
            End If

            Return True
        Catch ex As Exception
            ' This outer handler covers FileExists and the Process.Start on the cached-file path.
            Return False
        End Try

    End Function
End Class
