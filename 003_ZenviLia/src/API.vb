' Wraps a remote service and the local cache built on it. Icons and documents are requested by
' POST with the key and file name, then stored encrypted under My Documents in one subfolder per
' key, so later calls read and decrypt the local copy instead. On decryption failure the user may
' clear that key's folder, and the method calls itself again to download afresh. The class also
' handles translation requests, multipart file uploads, a running counter and an update check that
' compares the server version with the resource version. Most network and file errors are
' swallowed and turned into Nothing or an empty result.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Web
Imports IxmeTo
Imports Newtonsoft.Json

Public Class API
    Friend Url As String
    ''' <summary>
    ''' Starts with an empty key and is replaced in the constructor; every cache write and read in
    ''' GetIcon and GetDokument goes through this instance.
    ''' </summary>
    Friend Crypt As New Crypt("")
    ''' <summary>
    ''' Serves both as the key POST field and as the cache subfolder name, so a different key looks
    ''' in a different folder.
    ''' </summary>
    Friend Schlüssel As String
    Private ApiAdmin As Boolean
    ''' <summary>
    ''' GetNewcount increments before returning, so its first value is 10000001.
    ''' </summary>
    Private newcount As Integer = 10000000
    Friend updater As New Class_updater
    ''' <summary>
    ''' Set once programmupdate starts the updater and never reset here, so one instance starts at
    ''' most one update.
    ''' </summary>
    Friend updatesperre As Boolean = False
    Public iconspeicher As New List(Of PictureBox) ' symbol
    Friend hddaten_ebenenrefs As New Dictionary(Of Long, List(Of Long)) ' (dokument, ebenen)
    Private database As Class_sqli
    Public update As Update
    Private kopiercount As Integer = 0
    Private kopierwarten As New Form_bittewarten
    ''' <summary>
    ''' update is created only when a database is passed; programmupdate and getIconById both depend
    ''' on what is set here.
    ''' </summary>
    Sub New(ByVal _url As String, ByVal _Schlüssel As String, ByVal _database As Class_sqli)
        Url = _url
        Crypt = New Crypt(_Schlüssel)
        Schlüssel = _Schlüssel
        database = _database
        If Not _database Is Nothing Then
            update = New Update(_database)
        End If

    End Sub
    Public Function GetSchlüssel() As String
        Return Schlüssel
    End Function
    Public Sub SetAdmin()
        ApiAdmin = True
    End Sub
    Public Function GetAdmin() As Boolean
        Return ApiAdmin
    End Function
    ''' <summary>
    ''' Returns Nothing when the database has no row for the id; otherwise it copies four columns
    ''' into the struct and reuses GetIcon's cache and download path.
    ''' </summary>
    Public Function getIconById(ByVal icon_id As Long) As Image
        Dim icon As DataRow = database.GetIcon(icon_id)
        Dim daten_icon As New Strukturen.Daten_icon
        If IsNothing(icon) Then Return Nothing

        daten_icon.dateiart = icon("dateiart")
        daten_icon.dateiname = icon("dateiname")
        daten_icon.id = icon("icon_id")
        daten_icon.size = icon("size")
        Return GetIcon(daten_icon)
    End Function
    ''' <summary>
    ''' Cache path is the key folder plus "icon_&lt;id&gt;_&lt;dateiname&gt;", so id 7 with "a.png"
    ''' gives icon_7_a.png. Any exception in the outer Try yields Nothing instead of an error.
    ''' </summary>
    Public Function GetIcon(ByVal datei As Strukturen.Daten_icon) As Image
        Dim ergebnis_data As String = ""
        Dim textConverted As Byte()
        Try
            If My.Computer.FileSystem.FileExists(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex\" & GetSchlüssel() &
                                                 "\icon_" & datei.id & "_" & datei.dateiname) = False Then
                Try
                    Dim httpWebRequest As Net.HttpWebRequest = Net.WebRequest.Create("https://service.example/download.php")
                    httpWebRequest.Method = "POST"
                    httpWebRequest.Host = "service.example"
                    httpWebRequest.UserAgent = "GarteBex"
                    httpWebRequest.ContentType = "application/x-www-form-urlencoded"
                    ' Only the key and file name are sent; the id affects just the local cache
                    ' file name.
                    Dim postData As String = "key=" & Schlüssel &
                    "&art=icon" &
                    "&dateiname=" & HttpUtility.UrlEncode(datei.dateiname)

                    Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(postData)
                    httpWebRequest.ContentLength = data.Length
                    Dim requestStream As IO.Stream = httpWebRequest.GetRequestStream()
                    requestStream.Write(data, 0, data.Length)
                    requestStream.Close()

                    Dim getResponse As Net.HttpWebResponse = httpWebRequest.GetResponse()
                    Dim newStream As New IO.MemoryStream()

                    ' The whole body is buffered in memory before the status is checked, so
                    ' nothing is cached from a non-OK reply.
                    getResponse.GetResponseStream.CopyTo(newStream)
                    requestStream.Close()

                    ' The status is read before Close, which disposes the response.
                    Dim status As Net.HttpStatusCode = getResponse.StatusCode
                    getResponse.Close()
                    If status = Net.HttpStatusCode.OK Then
                        ' Bytes become Base64 because the encryption works on strings. The same
                        ' Base64 string is decoded below, so the first call returns the image
                        ' without reading the file back.
                        ergebnis_data = Convert.ToBase64String(newStream.ToArray)
                        Dim textVerschlüsselt As String = Crypt.Verschlüsseln(ergebnis_data)
                        ' The parent folder is created first, then the per-key subfolder inside
                        ' it.
                        If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex") = False Then
                            My.Computer.FileSystem.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex")
                        End If
                        If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex\" & GetSchlüssel) = False Then
                            My.Computer.FileSystem.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex\" & GetSchlüssel)
                        End If
                        ' Append is False, so an existing file of the same name is overwritten.
                        My.Computer.FileSystem.WriteAllText(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex\" & GetSchlüssel() & "\icon_" & datei.id & "_" & datei.dateiname, textVerschlüsselt, False)
                    End If
                Catch ex As Exception
                End Try
            Else
                Dim textInDatei As String = My.Computer.FileSystem.ReadAllText(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex\" & GetSchlüssel() &
                                                 "\icon_" & datei.id & "_" & datei.dateiname)
                Try
                    ' Reverses the Base64-then-encrypt step from the download branch and yields
                    ' the Base64 text again.
                    ergebnis_data = Crypt.Entschlüsseln(textInDatei)
                Catch ex As CryptographicException
                    If MsgBox(LanguageManager.Instance.GetText("Class_API.Message.DecryptionError",
                                            "The data could not be decrypted with the LicenseKey. Should we remove the old LicenseKey and try the new one?"), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        ' Deletes every file in this key's folder, documents included, since both
                        ' prefixes share it. The recursive call then misses the cache and
                        ' downloads again, so the recursion goes only one level deep.
                        Dim filelist As String() = System.IO.Directory.GetFiles(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex\" & GetSchlüssel)
                        For Each dateipfad As String In filelist
                            File.Delete(dateipfad)
                        Next
                        Return GetIcon(datei)
                    End If
                End Try

            End If
            ' The MemoryStream is left open because Image.FromStream needs its stream for the
            ' image's lifetime.
            textConverted = System.Convert.FromBase64String(ergebnis_data)
            Return Image.FromStream(New IO.MemoryStream(textConverted))
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Starts from a new Translate and replaces it only with a parsed reply. Exceptions are
    ''' swallowed, so callers get the default object on any failure.
    ''' </summary>
    Public Function GetTranslate(ByVal lng As String, ByVal text As String) As Strukturen.Translate
        GetTranslate = New Strukturen.Translate
        Try
            Dim httpWebRequest As Net.HttpWebRequest = Net.WebRequest.Create("https://service.example/api.php?api=translate")
            httpWebRequest.Method = "POST"
            httpWebRequest.Host = "service.example"
            httpWebRequest.UserAgent = "GarteBex"
            httpWebRequest.ContentType = "application/x-www-form-urlencoded"
            httpWebRequest.Timeout = 600000    ' 600 Sekunden
            ' text is URL-encoded but lng is inserted as given, so lng must contain no reserved
            ' characters.
            Dim postData As String = "key=" & Schlüssel &
                    "&lng=" & lng &
                    "&text=" & HttpUtility.UrlEncode(text)

            Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(postData)
            httpWebRequest.ContentLength = data.Length
            Dim requestStream As IO.Stream = httpWebRequest.GetRequestStream()
            requestStream.Write(data, 0, data.Length)
            requestStream.Close()

            Dim response As Net.HttpWebResponse = httpWebRequest.GetResponse()

            Dim responseStream = response.GetResponseStream
            Dim reader As New StreamReader(responseStream)
            Dim ergebnis As String = reader.ReadToEnd
            reader.Close()
            responseStream.Close()
            response.Close()
            ' A reply containing "responstime" is treated as JSON; any other text is shown to the
            ' user as it stands.
            If ergebnis.Contains("responstime") Then
                GetTranslate = JsonConvert.DeserializeObject(Of Strukturen.Translate)(ergebnis)
            Else
                MsgBox(ergebnis)
            End If
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Same cache scheme as GetIcon with the prefix "dokument_", but it returns the raw bytes as a
    ''' stream that the caller must dispose.
    ''' </summary>
    Public Function GetDokument(ByVal datei As Strukturen.Daten_dokumente) As IO.Stream
        Dim ergebnis_data As String = ""
        Dim textConverted As Byte()
        Try
            If My.Computer.FileSystem.FileExists(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex\" & GetSchlüssel() &
                                                 "\dokument_" & datei.id & "_" & datei.dateiname) = False Then
                Try
                    Dim httpWebRequest As Net.HttpWebRequest = Net.WebRequest.Create("https://service.example/download.php")
                    httpWebRequest.Method = "POST"
                    httpWebRequest.Host = "service.example"
                    httpWebRequest.UserAgent = "GarteBex"
                    httpWebRequest.ContentType = "application/x-www-form-urlencoded"
                    Dim postData As String = "key=" & Schlüssel &
                    "&art=dokument" &
                    "&dateiname=" & HttpUtility.UrlEncode(datei.dateiname)

                    Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(postData)
                    httpWebRequest.ContentLength = data.Length
                    Dim requestStream As IO.Stream = httpWebRequest.GetRequestStream()
                    requestStream.Write(data, 0, data.Length)
                    requestStream.Close()

                    Dim getResponse As Net.HttpWebResponse = httpWebRequest.GetResponse()
                    Dim newStream As New IO.MemoryStream()

                    getResponse.GetResponseStream.CopyTo(newStream)
                    requestStream.Close()

                    ' The status is read before Close, which disposes the response.
                    Dim status As Net.HttpStatusCode = getResponse.StatusCode
                    getResponse.Close()
                    If status = Net.HttpStatusCode.OK Then
                        ergebnis_data = Convert.ToBase64String(newStream.ToArray)
                        Dim textVerschlüsselt As String = Crypt.Verschlüsseln(ergebnis_data)
                        If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex") = False Then
                            My.Computer.FileSystem.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex")
                        End If
                        If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex\" & GetSchlüssel) = False Then
                            My.Computer.FileSystem.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex\" & GetSchlüssel)
                        End If
                        ' Written under the document prefix, so an icon and a document with the
                        ' same id and name never collide.
                        My.Computer.FileSystem.WriteAllText(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex\" & GetSchlüssel() & "\dokument_" & datei.id & "_" & datei.dateiname, textVerschlüsselt, False)

                    End If
                Catch ex As Exception
                    ' A failed download gives Nothing, as promised above, not an empty stream.
                    Return Nothing
                End Try
            Else
                Dim textInDatei As String = My.Computer.FileSystem.ReadAllText(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex\" & GetSchlüssel() &
                                                 "\dokument_" & datei.id & "_" & datei.dateiname)
                Try
                    ergebnis_data = Crypt.Entschlüsseln(textInDatei)
                Catch ex As CryptographicException
                    ' Answering No falls through to the Return Nothing below. Yes clears the
                    ' folder and retries once, like GetIcon.
                    If MsgBox(LanguageManager.Instance.GetText("Class_API.Message.DecryptionError",
                                            "The data could not be decrypted with the LicenseKey. Should we remove the old LicenseKey and try the new one?"), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        Dim filelist As String() = System.IO.Directory.GetFiles(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Dravivex\" & GetSchlüssel)
                        For Each dateipfad As String In filelist
                            File.Delete(dateipfad)
                        Next
                        Return GetDokument(datei)
                    End If
                    ' Kept, but unreadable with this key: no document.
                    Return Nothing
                End Try

            End If
            textConverted = System.Convert.FromBase64String(ergebnis_data)
            ' A MemoryStream built over an array starts at position 0, so callers can read it
            ' right away.
            Return New IO.MemoryStream(textConverted)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds a multipart/form-data body by hand: one part per entry in otherParameters, then the
    ''' file part, then the closing boundary. Errors while writing the body, such as a missing file,
    ''' propagate, because only the response read is inside the Try.
    ''' </summary>
    Public Function HttpUploadFile(ByVal uri As String, ByVal filePath As String, ByVal fileParameterName As String,
                               ByVal contentType As String,
                               ByVal otherParameters As System.Collections.Specialized.NameValueCollection)

        Dim result As String = ""

        ' The hex tick count makes the boundary differ per call, e.g. dashes followed by a value
        ' like "8d9c3a1b2e4f5a6".
        Dim _boundary As String = "---------------------------" + DateTime.Now.Ticks.ToString("x")


        Dim _customNewLine As String = Environment.NewLine

        ' The leading newline ends each previous part's content before the next boundary line.
        ' Before the first part it only adds a preamble line.
        Dim _boundaryBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(_customNewLine + "--" + _boundary + _customNewLine)

        Dim _request As Net.HttpWebRequest = DirectCast(Net.WebRequest.Create(uri), Net.HttpWebRequest)

        _request.UserAgent = "GarteBex"
        _request.ContentType = "multipart/form-data; boundary=" + _boundary
        _request.Method = "POST"
        _request.KeepAlive = True
        _request.Credentials = System.Net.CredentialCache.DefaultCredentials


        Dim _response As System.Net.WebResponse

        Using _requestStream As System.IO.Stream = _request.GetRequestStream()

            Dim _formDataTemplate As String = "Content-Disposition: form-data; name=""{0}""{1}{1}{2}"

            ' otherParameters must not be Nothing, because its keys are enumerated
            ' unconditionally.
            For Each key As String In otherParameters.Keys

                _requestStream.Write(_boundaryBytes, 0, _boundaryBytes.Length)
                ' Values are inserted raw, with no escaping, between the header and the next
                ' boundary.
                Dim _formItem As String = String.Format(_formDataTemplate, key, _customNewLine, otherParameters(key))
                Dim _formItemBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(_formItem)
                _requestStream.Write(_formItemBytes, 0, _formItemBytes.Length)

            Next key


            _requestStream.Write(_boundaryBytes, 0, _boundaryBytes.Length)

            Dim _headerTemplate As String = "Content-Disposition: form-data; name=""{0}""; filename=""{1}""{2}Content-Type: {3}{2}{2}"

            ' filePath is sent as the filename exactly as given, full path included.
            Dim _header As String = String.Format(_headerTemplate, fileParameterName, filePath, _customNewLine, contentType)
            Dim _headerBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(_header)
            _requestStream.Write(_headerBytes, 0, _headerBytes.Length)

            Using _fileStream As New System.IO.FileStream(filePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                ' A VB array declared with upper bound 4096 holds 4097 bytes; only _bytesRead
                ' bytes of each chunk are written.
                Dim _buffer As Byte() = New Byte(4096) {}
                Dim _bytesRead As Integer = _fileStream.Read(_buffer, 0, _buffer.Length)

                While _bytesRead > 0
                    _requestStream.Write(_buffer, 0, _bytesRead)
                    _bytesRead = _fileStream.Read(_buffer, 0, _buffer.Length)
                End While
            End Using

            ' The final delimiter ends with "--", which tells the server no parts follow.
            Dim _trailer As Byte() = System.Text.Encoding.ASCII.GetBytes(_customNewLine + "--" + _boundary + "--" + _customNewLine)
            _requestStream.Write(_trailer, 0, _trailer.Length)

        End Using

        Try
            ' Reading the response sends the finished request; a success body becomes the result.
            _response = _request.GetResponse()
            Using _responseStream As System.IO.Stream = _response.GetResponseStream()
                Using _responseReader As New System.IO.StreamReader(_responseStream)
                    result = _responseReader.ReadToEnd()
                End Using
            End Using

        Catch _exception As System.Net.WebException
            ' For HTTP error statuses the server's error body is returned as the result. Without a
            ' response, for example on a connection failure, result keeps its initial value.
            _response = _exception.Response

            If _response IsNot Nothing Then

                Using _responseStream As New System.IO.StreamReader(_response.GetResponseStream())
                    result = _responseStream.ReadToEnd()
                End Using

                _response.Close()

            End If
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Each call returns a value one higher than the last: 10000001, then 10000002, and so on.
    ''' </summary>
    Public Function GetNewcount()
        newcount += 1
        Return newcount
    End Function
    ''' <summary>
    ''' Needs update, so the instance must have been built with a database. Non-numeric version
    ''' strings throw from Convert.ToInt32. The server version is returned whether or not an update
    ''' starts.
    ''' </summary>
    Public Function programmupdate() As String
        Dim result As String = update.GetVersion()
        If Not IsNothing(result) Then
            Dim programmversion As Integer = Convert.ToInt32(GetVersion())
            Dim serverversion As Integer = Convert.ToInt32(result)
            ' A local version of 0 or below skips updating. For example, local 41 and server 42
            ' start the updater with "42" and the admin flag.
            If programmversion > 0 Then
                If programmversion < serverversion Then
                    If updatesperre = False Then
                        updatesperre = True
                        updater.StartUpdate(result, ApiAdmin)
                    End If
                End If
            End If
        End If
        Return result
    End Function
    Public Function GetVersion() As String
        ' The local version comes from an embedded resource and must parse as an integer for
        ' programmupdate.
        Return My.Resources.version.ToString
    End Function

End Class
