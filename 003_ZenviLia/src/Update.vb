''' <summary>
''' Sends local records and commands to an HTTP API and reads back short JSON replies. Every method
''' follows the same path: serialize the payload with Newtonsoft.Json if there is one, build a
''' form-urlencoded POST whose query names the API action and the app version and whose body starts
''' with the key from the database object, read the whole reply as text, and decide success by
''' whether a marker word occurs in it. Failures surface as MsgBox dialogs or, when an exception
''' occurs, silently as False or Nothing. The database field, set once in the constructor, is the
''' only shared state; it supplies the key and, after a direct SQL call, refreshes local data.
''' </summary>
Public Class Update

    ''' <summary>
    ''' Supplies the key for every request and the data refresh after SendSQLdirect; it stays
    ''' Nothing when the constructor gets Nothing.
    ''' </summary>
    Friend database As Class_sqli

    Public Sub New(_database As Class_sqli)
        ' With no database, every method fails at GetSchlüssel inside its Try and returns False or
        ' Nothing before any body is sent.
        If _database IsNot Nothing Then
            database = _database
        End If
    End Sub

    Public Function SendButtons(Buttons As Dictionary(Of Long, Strukturen.Daten_eintraege)) As Boolean
        ' The dictionary keys become JSON property names, so the payload is one object keyed by
        ' the Long IDs.
        Dim json As String = Newtonsoft.Json.JsonConvert.SerializeObject(Buttons)

        ' Literal plus signs are pre-escaped before the full URL encoding: "a+b" becomes "a%2bb",
        ' then "a%252bb" on the wire, which ordinary form decoding turns back into "a%2bb"; the
        ' query flag urlencode=true goes along with this double encoding.
        json = json.Replace("+", "%2b")

        json = Web.HttpUtility.UrlEncode(json)
        Try
            ' The query names the API action and the app version from the resources, and the body
            ' carries the data.
            Dim req As Net.HttpWebRequest = Net.WebRequest.Create("https://appserver.example/api.php?api=storebuttons&urlencode=true&version=" + My.Resources.version.ToString)
            req.Method = "POST"
            req.Host = "appserver.example"
            ' The key goes into both the user agent header and the form body.
            req.UserAgent = "GarteBex " + database.GetSchlüssel()
            req.ContentType = "application/x-www-form-urlencoded"

            ' json is already encoded here and is appended as is.
            Dim daten As String = "key=" + database.GetSchlüssel() + "&json=" + json
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(daten)

            ' ContentLength counts UTF-8 bytes, not characters, and must be set before
            ' GetRequestStream; an "ü" is one character but two bytes.
            req.ContentLength = bytes.Length
            Dim stream As System.IO.Stream = req.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            ' GetResponse throws WebException for error status codes, so such replies end in the
            ' Catch and never reach the error dialog below.
            Dim res As Net.HttpWebResponse = req.GetResponse()
            stream = res.GetResponseStream()
            ' The reply is decoded with StreamReader's default UTF-8 handling and read as one
            ' string.
            Dim reader As New System.IO.StreamReader(stream)

            Dim resultjson As String = reader.ReadToEnd()
            reader.Close()
            stream.Close()
            res.Close()

            ' Success is a plain substring test on the raw reply, not a parse, so any text
            ' containing "zeitpunkt" counts.
            If resultjson.Contains("zeitpunkt") Then
                Return True
            Else
                ' A reply that is not JSON, or that has no errors list, throws here or in the loop
                ' and ends as False without a dialog.
                Dim fehler As errormessagefromserver = Newtonsoft.Json.JsonConvert.DeserializeObject(Of errormessagefromserver)(resultjson)
                For Each fe As String In fehler.errors
                    ' Shows one modal box per server message, and each box blocks until it is
                    ' dismissed.
                    MsgBox(fe)
                Next
                Return False
            End If

        Catch ex As Exception
            ' Exceptions are swallowed, so network, encoding and parsing failures look the same to
            ' the caller.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same request and reply handling as SendButtons, for the storezentraltexte action, including
    ''' the plus pre-escaping and the urlencode flag.
    ''' </summary>
    Public Function SendZentraltexte(Zentraltexte As Dictionary(Of Long, Strukturen.Daten_zentraltexte)) As Boolean
        Dim json As String = Newtonsoft.Json.JsonConvert.SerializeObject(Zentraltexte)

        json = json.Replace("+", "%2b")

        json = Web.HttpUtility.UrlEncode(json)
        Try
            Dim req As Net.HttpWebRequest = Net.WebRequest.Create("https://appserver.example/api.php?api=storezentraltexte&urlencode=true&version=" + My.Resources.version.ToString)
            req.Method = "POST"
            req.Host = "appserver.example"
            req.UserAgent = "GarteBex " + database.GetSchlüssel()
            req.ContentType = "application/x-www-form-urlencoded"

            Dim daten As String = "key=" + database.GetSchlüssel() + "&json=" + json
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(daten)

            req.ContentLength = bytes.Length
            Dim stream As System.IO.Stream = req.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            Dim res As Net.HttpWebResponse = req.GetResponse()
            stream = res.GetResponseStream()
            Dim reader As New System.IO.StreamReader(stream)

            Dim resultjson As String = reader.ReadToEnd()
            reader.Close()
            stream.Close()
            res.Close()

            If resultjson.Contains("zeitpunkt") Then
                Return True
            Else
                Dim fehler As errormessagefromserver = Newtonsoft.Json.JsonConvert.DeserializeObject(Of errormessagefromserver)(resultjson)
                For Each fe As String In fehler.errors
                    MsgBox(fe)
                Next
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Follows the SendButtons pattern but encodes the JSON only once, without the plus
    ''' pre-escaping or the urlencode flag.
    ''' </summary>
    Public Function SendDokumente(Dokumente As Dictionary(Of Long, Strukturen.Daten_dokumente)) As Boolean
        Dim json As String = Newtonsoft.Json.JsonConvert.SerializeObject(Dokumente)

        Try
            Dim req As Net.HttpWebRequest = Net.WebRequest.Create("https://appserver.example/api.php?api=storedokumente&version=" + My.Resources.version.ToString)
            req.Method = "POST"
            req.Host = "appserver.example"
            req.UserAgent = "GarteBex " + database.GetSchlüssel()
            req.ContentType = "application/x-www-form-urlencoded"

            ' UrlEncode writes spaces as "+" and a literal plus as "%2b", and form decoding
            ' reverses both.
            Dim daten As String = "key=" + database.GetSchlüssel() + "&json=" + Web.HttpUtility.UrlEncode(json)
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(daten)

            req.ContentLength = bytes.Length
            Dim stream As System.IO.Stream = req.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            Dim res As Net.HttpWebResponse = req.GetResponse()
            stream = res.GetResponseStream()
            Dim reader As New System.IO.StreamReader(stream)

            Dim resultjson As String = reader.ReadToEnd()
            reader.Close()
            stream.Close()
            res.Close()

            If resultjson.Contains("zeitpunkt") Then
                Return True
            Else
                Dim fehler As errormessagefromserver = Newtonsoft.Json.JsonConvert.DeserializeObject(Of errormessagefromserver)(resultjson)
                For Each fe As String In fehler.errors
                    MsgBox(fe)
                Next
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the same single encoding as SendDokumente, for the storekunden action.
    ''' </summary>
    Public Function SendKunden(Kunden As Dictionary(Of Long, Strukturen.Daten_Kunden)) As Boolean
        Dim json As String = Newtonsoft.Json.JsonConvert.SerializeObject(Kunden)

        Try
            Dim req As Net.HttpWebRequest = Net.WebRequest.Create("https://appserver.example/api.php?api=storekunden&version=" + My.Resources.version.ToString)
            req.Method = "POST"
            req.Host = "appserver.example"
            req.UserAgent = "GarteBex " + database.GetSchlüssel()
            req.ContentType = "application/x-www-form-urlencoded"

            Dim daten As String = "key=" + database.GetSchlüssel() + "&json=" + Web.HttpUtility.UrlEncode(json)
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(daten)

            req.ContentLength = bytes.Length
            Dim stream As System.IO.Stream = req.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            Dim res As Net.HttpWebResponse = req.GetResponse()
            stream = res.GetResponseStream()
            Dim reader As New System.IO.StreamReader(stream)

            Dim resultjson As String = reader.ReadToEnd()
            reader.Close()
            stream.Close()
            res.Close()

            If resultjson.Contains("zeitpunkt") Then
                Return True
            Else
                Dim fehler As errormessagefromserver = Newtonsoft.Json.JsonConvert.DeserializeObject(Of errormessagefromserver)(resultjson)
                For Each fe As String In fehler.errors
                    MsgBox(fe)
                Next
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends only an ID, with no JSON, and on failure shows a localized message with German
    ''' fallback text instead of server errors.
    ''' </summary>
    Public Function SendHinweis(hinweisid As Long) As Boolean
        Try
            Dim req As Net.HttpWebRequest = Net.WebRequest.Create("https://appserver.example/api.php?api=storehinweis&version=" + My.Resources.version.ToString)
            req.Method = "POST"
            req.Host = "appserver.example"
            req.UserAgent = "GarteBex " + database.GetSchlüssel()
            req.ContentType = "application/x-www-form-urlencoded"

            ' The & operator turns the Long into decimal text, so 42 gives "hinweis_id=42".
            Dim daten As String = "key=" + database.GetSchlüssel() + "&hinweis_id=" & hinweisid
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(daten)

            req.ContentLength = bytes.Length
            Dim stream As System.IO.Stream = req.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            Dim res As Net.HttpWebResponse = req.GetResponse()
            stream = res.GetResponseStream()
            Dim reader As New System.IO.StreamReader(stream)

            Dim resultjson As String = reader.ReadToEnd()
            reader.Close()
            stream.Close()
            res.Close()

            If resultjson.Contains("zeitpunkt") Then
                Return True
            Else
                ' Unlike the dictionary senders, this does not parse the server body, so any reply
                ' without the marker gets the same fixed message.
                MsgBox(IxmeTo.LanguageManager.Instance.GetText("Class_API_update.Message.SaveError", "Problem beim speichern auf den Server!"))
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function RegenerateCacheAll(all As Boolean) As Boolean
        ' Lower-case literals are sent because Boolean.ToString would give "True" or "False".
        Dim allcache As String = "false"
        If all Then
            allcache = "true"
        End If

        Try
            ' Uses the same request pattern, with only the key and the cacheall flag in the body.
            Dim req As Net.HttpWebRequest = Net.WebRequest.Create("https://appserver.example/api.php?api=generatecache&version=" + My.Resources.version.ToString)
            req.Method = "POST"
            req.Host = "appserver.example"
            req.UserAgent = "GarteBex " + database.GetSchlüssel()
            req.ContentType = "application/x-www-form-urlencoded"

            Dim daten As String = "key=" + database.GetSchlüssel() + "&cacheall=" + allcache
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(daten)

            req.ContentLength = bytes.Length
            Dim stream As System.IO.Stream = req.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            Dim res As Net.HttpWebResponse = req.GetResponse()
            stream = res.GetResponseStream()
            Dim reader As New System.IO.StreamReader(stream)

            Dim resultjson As String = reader.ReadToEnd()
            reader.Close()
            stream.Close()
            res.Close()

            If resultjson.Contains("zeitpunkt") Then
                Return True
            Else
                MsgBox(IxmeTo.LanguageManager.Instance.GetText("Class_API_update.Message.CacheError", "Problem beim Regenerieren des Cache auf den Server!"))
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Posts one notice object as singly encoded JSON, and on failure shows the same localized save
    ''' message as SendHinweis.
    ''' </summary>
    Public Function SendNewHinweis(hinweis As Strukturen.Daten_licens_hinweis) As Boolean
        Dim json As String = Newtonsoft.Json.JsonConvert.SerializeObject(hinweis)

        Try
            Dim req As Net.HttpWebRequest = Net.WebRequest.Create("https://appserver.example/api.php?api=storenewhinweis&version=" + My.Resources.version.ToString)
            req.Method = "POST"
            req.Host = "appserver.example"
            req.UserAgent = "GarteBex " + database.GetSchlüssel()
            req.ContentType = "application/x-www-form-urlencoded"

            Dim daten As String = "key=" + database.GetSchlüssel() + "&json=" + Web.HttpUtility.UrlEncode(json)
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(daten)

            req.ContentLength = bytes.Length
            Dim stream As System.IO.Stream = req.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            Dim res As Net.HttpWebResponse = req.GetResponse()
            stream = res.GetResponseStream()
            Dim reader As New System.IO.StreamReader(stream)

            Dim resultjson As String = reader.ReadToEnd()
            reader.Close()
            stream.Close()
            res.Close()

            If resultjson.Contains("zeitpunkt") Then
                Return True
            Else
                MsgBox(IxmeTo.LanguageManager.Instance.GetText("Class_API_update.Message.SaveError", "Problem beim speichern auf den Server!"))
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends only the key and returns the version field of the reply, or Nothing when the reply
    ''' lacks "version" or anything throws.
    ''' </summary>
    Public Function GetVersion() As String
        Try
            ' This is also a POST, though the body carries nothing beyond the key.
            Dim req As Net.HttpWebRequest = Net.WebRequest.Create("https://appserver.example/api.php?api=getversion&version=" + My.Resources.version.ToString)
            req.Method = "POST"
            req.Host = "appserver.example"
            req.UserAgent = "GarteBex " + database.GetSchlüssel()
            req.ContentType = "application/x-www-form-urlencoded"

            Dim daten As String = "key=" + database.GetSchlüssel()
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(daten)

            req.ContentLength = bytes.Length
            Dim stream As System.IO.Stream = req.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            Dim res As Net.HttpWebResponse = req.GetResponse()
            stream = res.GetResponseStream()
            Dim reader As New System.IO.StreamReader(stream)

            Dim resultjson As String = reader.ReadToEnd()
            reader.Close()
            stream.Close()
            res.Close()

            If resultjson.Contains("version") Then
                ' The substring test only selects this branch; a body that mentions "version" but
                ' is not valid JSON still throws and ends as Nothing.
                Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of Strukturen.Daten)(resultjson).version
            Else
                ' The text shown is the localized save message that the store methods also use.
                MsgBox(IxmeTo.LanguageManager.Instance.GetText("Class_API_update.Message.SaveError", "Problem beim speichern auf den Server!"))
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetCacheTime() As Date
        Try
            ' Calls the stand action and reads the stand field of a Strukturen.Standabfrage reply.
            Dim req As Net.HttpWebRequest = Net.WebRequest.Create("https://appserver.example/api.php?api=stand&version=" + My.Resources.version.ToString)
            req.Method = "POST"
            req.Host = "appserver.example"
            req.UserAgent = "GarteBex " + database.GetSchlüssel()
            req.ContentType = "application/x-www-form-urlencoded"

            Dim daten As String = "key=" + database.GetSchlüssel()
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(daten)

            req.ContentLength = bytes.Length
            Dim stream As System.IO.Stream = req.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            Dim res As Net.HttpWebResponse = req.GetResponse()
            stream = res.GetResponseStream()
            Dim reader As New System.IO.StreamReader(stream)

            Dim resultjson As String = reader.ReadToEnd()
            reader.Close()
            stream.Close()
            res.Close()

            If resultjson.Contains("stand") Then
                Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of Strukturen.Standabfrage)(resultjson).stand
            Else
                MsgBox(IxmeTo.LanguageManager.Instance.GetText("Class_API_update.Message.SaveError", "Problem beim speichern auf den Server!"))
                ' Nothing in a Date function yields the default Date value (Date.MinValue), so
                ' callers get that value, not a null, on both failure paths.
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Though marked Async, it runs the web request synchronously on the caller's thread; only the
    ''' data refresh after a success is awaited.
    ''' </summary>
    Public Async Function SendSQLdirect(sql As sqldirect) As Task(Of sqldirectresponse)
        ' Serializes to an object with one sql array of statement strings.
        Dim json As String = Newtonsoft.Json.JsonConvert.SerializeObject(sql)

        Try
            Dim req As Net.HttpWebRequest = Net.WebRequest.Create("https://appserver.example/api.php?api=storedirect&version=" + My.Resources.version.ToString)
            req.Method = "POST"
            req.Host = "appserver.example"
            req.UserAgent = "GarteBex " + database.GetSchlüssel()
            req.ContentType = "application/x-www-form-urlencoded"

            Dim daten As String = "key=" + database.GetSchlüssel() + "&json=" + Web.HttpUtility.UrlEncode(json)
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(daten)

            req.ContentLength = bytes.Length
            Dim stream As System.IO.Stream = req.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()

            Dim res As Net.HttpWebResponse = req.GetResponse()
            stream = res.GetResponseStream()
            Dim reader As New System.IO.StreamReader(stream)

            Dim resultjson As String = reader.ReadToEnd()
            reader.Close()
            stream.Close()
            res.Close()

            If resultjson.Contains("zeitpunkt") Then
                ' The reply is parsed only after the substring test, and its error list and
                ' per-statement results are passed to the caller unchecked.
                Dim direkt As sqldirectresponse = Newtonsoft.Json.JsonConvert.DeserializeObject(Of sqldirectresponse)(resultjson)

                ' Local data is refreshed before the reply is returned; if the refresh throws, the
                ' method returns Nothing even though the server already answered with success.
                Await database.datenupdate(Nothing, Nothing)

                Return direkt
            Else
                ' Placeholders {0} and {1} put a line break and then the raw server reply after
                ' the localized text.
                MsgBox(String.Format(IxmeTo.LanguageManager.Instance.GetText("Class_API_update.Message.SaveErrorDetail", "Problem beim speichern auf den Server!{0}{1}"), vbNewLine, resultjson))
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deserialization target for the direct-SQL reply; Newtonsoft matches the other field names to
    ''' JSON keys by name, ignoring case.
    ''' </summary>
    Public Structure sqldirectresponse
        Dim zeitpunkt As Date
        <Newtonsoft.Json.JsonProperty("error")>
        Dim fehler As List(Of String)
        Dim sqlreturn As List(Of sqldirectresponse_sql)
    End Structure

    ''' <summary>
    ''' Element type of sqlreturn, with each field filled from the JSON key of the same name.
    ''' </summary>
    Public Structure sqldirectresponse_sql
        Dim insert_id As String
        Dim fehler As String
        Dim affected_rows As Integer
        Dim sqlresult As Boolean
    End Structure


    ''' <summary>
    ''' Payload for SendSQLdirect, in which the statements travel in order as a JSON array.
    ''' </summary>
    Public Structure sqldirect
        Dim sql As List(Of String)
    End Structure

    ''' <summary>
    ''' Error reply read by the four dictionary senders; only errors is used, and a missing list
    ''' makes their loops throw.
    ''' </summary>
    Public Structure errormessagefromserver
        Dim licens As Strukturen.Daten_licens_direct
        Dim errors As List(Of String)
        Dim verarbeitungszeit_direkt As String
    End Structure

End Class
