Imports System.Data.SQLite
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json
Imports System.Linq

''' <summary>
''' Copies table rows from a web API into the local database held by Class_sqli. SynchronizeDatabase
''' chooses a full or an incremental run. Each table is counted first and then fetched page by page.
''' Each page is stored either through a batch insert or row by row. Any table that fails sets a
''' shared flag, and the flag turns the run's result into False.
''' </summary>
Public Class Class_database_sync

    ''' <summary>
    ''' Sent as the key query parameter in every request URL. It also names the per-key status
    ''' folder and is handed to Class_sync_deletions.
    ''' </summary>
    Private apiKey As String
    Private database As Class_sqli
    ''' <summary>
    ''' Every request URL is this base plus query parameters, so all endpoints share one host and
    ''' script.
    ''' </summary>
    Private baseUrl As String = "https://server.example/api.php"
    ''' <summary>
    ''' The existence of this file alone decides between a full and an incremental sync. Its content
    ''' is never read back.
    ''' </summary>
    Private syncStatusFile As String
    ''' <summary>
    ''' Sent as the limit parameter and also used as the step for position. For example, 45000 rows
    ''' are fetched at positions 0, 20000 and 40000, and the last step counts 5000.
    ''' </summary>
    Private Const BATCH_SIZE As Integer = 20000

    ''' <summary>
    ''' totalRecords, processedRecords and currentTable are overwritten for each table, so they
    ''' describe only the table currently being synced.
    ''' </summary>
    Private totalRecords As Integer = 0
    Private processedRecords As Integer = 0
    Private currentTable As String = ""
    ' Set when a table could not be synced in full; the sync then does not report success.
    Private tabelleFehlgeschlagen As Boolean = False

    ''' <summary>
    ''' Rejects a blank key before any field is set. db is stored without a check.
    ''' </summary>
    Public Sub New(key As String, db As Class_sqli)

        ' Stelle sicher, dass der key-Parameter nicht leer oder NULL ist
        If String.IsNullOrWhiteSpace(key) Then
            Throw New ArgumentException("Der Schlüssel (key) darf nicht leer oder NULL sein.", "key")
        End If

        apiKey = key
        database = db

        ' The status folder lies under My Documents with one subfolder per key, so each key keeps
        ' its own first-sync marker. The constructor does not create the folder.
        Dim dravivexDir As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Dravivex", key)
        syncStatusFile = Path.Combine(dravivexDir, "erstsync.ok")

    End Sub

    ' ===== ALLGEMEINE SYNCHRONISIERUNG =====
    Public Function SynchronizeDatabase() As Boolean
        ' Any exception that escapes either path becomes False, and no detail is passed on to the
        ' caller.
        Try
            ' A missing marker means no full sync has yet finished for this key, so everything is
            ' pulled again.
            If Not File.Exists(syncStatusFile) Then
                Return PerformFullSync()
            Else
                Return PerformIncrementalSync()
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    ' ===== VOLLSYNCHRONISATION (beim Start) =====
    Private Function PerformFullSync() As Boolean
        Try

            ' Returns Nothing when the HTTP request fails, and the full sync then ends with False
            ' before any table is touched.
            Dim changesResponse As String = GetLastChangesFromServer()
            If changesResponse Is Nothing Then Return False

            ' An unreadable answer gives an empty map. In that case no table is synced and the
            ' marker below is still written.
            Dim serverChanges As Dictionary(Of String, String) = ParseLastChanges(changesResponse)

            For Each kvp In serverChanges
                ' Tables whose server max_lastchange is empty are skipped entirely.
                If Not String.IsNullOrEmpty(kvp.Value) Then
                    ' No lastChange is passed, so the count and data requests carry no where
                    ' filter and the whole table is fetched.
                    SynchronizeTable(kvp.Key, True)
                End If
            Next

            ' A table left incomplete leaves the first sync undone, so the next one is full again.
            If tabelleFehlgeschlagen Then Return False
            ' Written only when every table succeeded. WriteAllText throws if the status folder
            ' does not exist, and the catch then returns False.
            File.WriteAllText(syncStatusFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))



            Return True

        Catch ex As Exception

            Return False
        End Try
    End Function

    ' ===== INKREMENTELLE SYNCHRONISATION =====
    Private Function PerformIncrementalSync() As Boolean
        ' Deletions run before the changed rows are pulled. Their errors are swallowed, so a
        ' failed deletion pass never blocks the normal sync.
        Try
            ' Zuerst Löschungen verarbeiten
            If Not String.IsNullOrWhiteSpace(apiKey) Then
                Try
                    Dim deletionSyncr As New Class_sync_deletions(apiKey, database)
                    deletionSyncr.ProcessDeletions()
                Catch ex As Exception
                End Try
            End If

            ' Weiter mit der normalen Synchronisation
            Dim changesResponse As String = GetLastChangesFromServer()
            ' Without a last-change map there is nothing to compare against, so the run reports
            ' failure.
            If changesResponse Is Nothing Then Return False

            Dim serverChanges As Dictionary(Of String, String) = ParseLastChanges(changesResponse)
            ' These tables are re-pulled in full on every incremental run, whatever their
            ' timestamps say.
            Dim criticalTables As String() = {"licens", "kunde", "berechtigung", "berechtigung_kunden"}

            For Each kvp In serverChanges
                If Not String.IsNullOrEmpty(kvp.Value) Then
                    ' Table names from the server are lower-cased before the lookup, so a
                    ' mixed-case key still matches the list.
                    If criticalTables.Contains(kvp.Key.ToLower()) Then
                        SynchronizeTable(kvp.Key, True)
                    Else
                        ' The local timestamp is compared with the server's max_lastchange for the
                        ' same table.
                        Dim localLastChange As String = database.GetLastChangeForTable(kvp.Key)
                        ' This is a string comparison. It orders correctly only when both values
                        ' use the same fixed-width layout. An empty local value always triggers a
                        ' pull.
                        If String.IsNullOrEmpty(localLastChange) OrElse String.Compare(kvp.Value, localLastChange) > 0 Then
                            ' Passing the local value restricts the count and the data to rows
                            ' whose lastchange column is greater than it.
                            SynchronizeTable(kvp.Key, False, localLastChange)
                        End If
                    End If
                End If
            Next

            ' The result also reflects any table that failed earlier on this same instance,
            ' because the flag is shared.
            Return Not tabelleFehlgeschlagen

        Catch ex As Exception

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows a wait form, switches big tables to batch mode, counts the matching rows and then
    ''' pulls them page by page. A count failure, a missing page or a rejected batch sets the
    ''' failure flag instead of propagating.
    ''' </summary>
    Private Sub SynchronizeTable(tableName As String, isFullSync As Boolean, Optional lastChange As String = "")
        Dim form_warten As New Form_bittewarten
        ' 3 is only a provisional maximum. It is replaced by the real row count once that count is
        ' known.
        form_warten.SetMax(3)
        form_warten.SetAktuell(1, "Syncronisiere: " & tableName.ToUpper)
        form_warten.Show()
        form_warten.TopMost = True

        Try

            currentTable = tableName

            ' Spezialbehandlung für große Tabellen: Batch-Modus der Datenbank aktivieren
            If {"text", "zuordnung_ebene_ebene", "zuordnung_datei_ebene", "zuordnung_selects_ebene", "berechtigung_kunden"}.Contains(tableName.ToLower()) Then
                ' Batch mode is enabled for five table names. The same list in Finally disables it
                ' again, so the two lists must stay identical.
                database.EnableBatchMode()
            End If
            ' Lets the wait form paint before the blocking HTTP calls start.
            Application.DoEvents()

            ' Throws when the server gives no answer. The catch then marks the table as failed
            ' rather than treating it as empty.
            totalRecords = GetTableCount(tableName, lastChange)

            processedRecords = 0
            ' Math.Max keeps the maximum at least 1 for an empty table. With 0 rows the loop below
            ' never runs.
            form_warten.SetMax(Math.Max(totalRecords, 1))

            Dim position As Integer = 0

            While position < totalRecords
                ' Only the final page can be smaller than BATCH_SIZE. For example, with 25000 rows
                ' the second step is 5000.
                Dim currentBatchSize As Integer = Math.Min(BATCH_SIZE, totalRecords - position)

                ' position is sent as the server-side offset, and the same filter is sent as in
                ' the count, so the pages line up with totalRecords.
                Dim jsonData As String = GetTableData(tableName, position, lastChange)

                If jsonData IsNot Nothing Then
                    ProcessTableData(tableName, jsonData, form_warten)
                Else
                    ' A missing page aborts the table, so a partial table is reported as a failure
                    ' and not as a success.
                    Throw New WebException("Keine Daten für " & tableName)
                End If

                position += currentBatchSize
                processedRecords = position


                ' Progress is set to the absolute position, which overrides any per-row increments
                ' made inside ProcessTableData.
                form_warten.SetAktuell(position, "Syncronisiere: " & tableName.ToUpper)

            End While

            ' Ende is reached only when every page was stored. Ende_jetzt below runs on both the
            ' success path and the failure path.
            form_warten.Ende()

        Catch ex As Exception
            ' Nothing in this class sets the flag back to False, so later sync calls on the same
            ' instance also return False.
            tabelleFehlgeschlagen = True
        Finally
            ' Runs even when a page or the count throws, so batch mode never stays switched on
            ' after an error.
            If {"text", "zuordnung_ebene_ebene", "zuordnung_datei_ebene", "zuordnung_selects_ebene", "berechtigung_kunden"}.Contains(tableName.ToLower()) Then
                database.DisableBatchMode()
            End If

        End Try
        form_warten.Ende_jetzt()
    End Sub

    ''' <summary>
    ''' Asks the server for count_total, filtered by lastChange when one is given. For table kunde
    ''' the filter becomes WHERE lastchange_kunde &gt; '&lt;escaped value&gt;'. The caller relies on
    ''' this method throwing rather than returning 0 on failure.
    ''' </summary>
    Private Function GetTableCount(tableName As String, Optional lastChange As String = "") As Integer
        Try
            Dim countUrl As String = $"{baseUrl}?key={apiKey}&api=databasesync&tabelle={tableName}&count=true"

            If Not String.IsNullOrEmpty(lastChange) Then
                ' Only the timestamp is URL-escaped. The table name and the surrounding text are
                ' inserted as they stand.
                countUrl &= $"&where=WHERE lastchange_{tableName} > '{System.Uri.EscapeDataString(lastChange)}'"
            End If

            Dim response As String = MakeHttpRequest(countUrl)
            If response IsNot Nothing Then
                Dim apiResponse As ApiResponse = JsonConvert.DeserializeObject(Of ApiResponse)(response)
                Return apiResponse.count_total
            End If
            ' No answer is no count, not an empty table.
            Throw New WebException("Keine Anzahl für " & tableName)
        Catch ex As Exception
            ' Rethrown unchanged so that SynchronizeTable can mark the table as failed.
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Returns the raw JSON for one page, or Nothing on any failure. It uses the same filter as
    ''' GetTableCount so that positions refer to the same row set.
    ''' </summary>
    Private Function GetTableData(tableName As String, position As Integer, Optional lastChange As String = "") As String
        Try

            Dim dataUrl As String = $"{baseUrl}?key={apiKey}&api=databasesync&tabelle={tableName}&position={position}&limit={BATCH_SIZE}"

            If Not String.IsNullOrEmpty(lastChange) Then
                dataUrl &= $"&where=WHERE lastchange_{tableName} > '{System.Uri.EscapeDataString(lastChange)}'"
            End If

            Return MakeHttpRequest(dataUrl)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns the lastchanges object of the answer into a map from table name to max_lastchange
    ''' string.
    ''' </summary>
    Private Function ParseLastChanges(response As String) As Dictionary(Of String, String)
        Try

            Dim result As New Dictionary(Of String, String)

            Dim apiResponse As ApiResponse = JsonConvert.DeserializeObject(Of ApiResponse)(response)

            ' An answer without lastchanges yields an empty map, so the caller syncs no table.
            If apiResponse.lastchanges IsNot Nothing Then
                For Each kvp As KeyValuePair(Of String, LastChangeInfo) In apiResponse.lastchanges
                    ' A null entry or a repeated key throws here, and the whole map is then
                    ' discarded by the catch.
                    result.Add(kvp.Key, kvp.Value.max_lastchange)

                Next
            End If

            Return result
        Catch ex As Exception
            ' Any failure gives an empty map, never a partial one.
            Return New Dictionary(Of String, String)
        End Try
    End Function

    ''' <summary>
    ''' Variant without a filter and without batch mode. All errors are swallowed here and the
    ''' failure flag is never set, so a broken table goes unnoticed by the callers' results.
    ''' </summary>
    Private Sub SynchronizeTable(tableName As String)
        Try

            currentTable = tableName

            Dim formwarten As New Form_bittewarten
            formwarten.SetMax(3)
            formwarten.SetAktuell(1, "Syncronisiere: " & tableName.ToUpper)
            formwarten.Show()
            Application.DoEvents()

            ' Calls the overload that returns 0 on failure, so an unreachable server simply skips
            ' the loop.
            totalRecords = GetTableCount(tableName)

            processedRecords = 0

            ' Unlike the other variant, this maximum can be 0 for an empty table.
            formwarten.SetMax(totalRecords)

            Dim position As Integer = 0

            While position < totalRecords

                Dim currentBatchSize As Integer = Math.Min(BATCH_SIZE, totalRecords - position)

                Dim jsonData As String = GetTableData(tableName, position)

                ' A missing page is skipped, but position still advances past it.
                If jsonData IsNot Nothing Then
                    ProcessTableData(tableName, jsonData, formwarten)
                End If

                position += currentBatchSize
                processedRecords = position

                formwarten.SetAktuell(position, "Syncronisiere: " & tableName.ToUpper)

            End While

            ' Calls the form's timer handler directly, passing Nothing for both sender and event
            ' arguments.
            formwarten.Ende_tick(Nothing, Nothing)

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Returns 0 when the request fails or throws, so a failed count cannot be told apart from an
    ''' empty table.
    ''' </summary>
    Private Function GetTableCount(tableName As String) As Integer
        Try

            Dim countUrl As String = $"{baseUrl}?key={apiKey}&api=databasesync&tabelle={tableName}&count=true"
            Dim response As String = MakeHttpRequest(countUrl)




            If response IsNot Nothing Then
                Dim apiResponse As ApiResponse = JsonConvert.DeserializeObject(Of ApiResponse)(response)
                Return apiResponse.count_total
            End If
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Same page request as the filtered variant, without a where clause. Failures return Nothing.
    ''' </summary>
    Private Function GetTableData(tableName As String, position As Integer) As String
        Try

            Dim dataUrl As String = $"{baseUrl}?key={apiKey}&api=databasesync&tabelle={tableName}&position={position}&limit={BATCH_SIZE}"

            Return MakeHttpRequest(dataUrl)
        Catch ex As Exception

            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Deserializes a page into ApiResponse and looks up the property named tabelle_ plus the
    ''' lower-cased table name; for example, Kunde maps to tabelle_kunde. Without such a property,
    ''' or when its value is null, the page stores nothing and raises no error.
    ''' </summary>
    Private Sub ProcessTableData(tableName As String, jsonData As String, warten As Form_bittewarten)
        Try

            Dim response As ApiResponse = JsonConvert.DeserializeObject(Of ApiResponse)(jsonData)

            Dim tabelleProperty As System.Reflection.PropertyInfo = response.GetType().GetProperty("tabelle_" & tableName.ToLower())
            If tabelleProperty IsNot Nothing Then
                Dim tabelleValue As Object = tabelleProperty.GetValue(response)
                If tabelleValue IsNot Nothing AndAlso TypeOf tabelleValue Is System.Collections.IEnumerable Then
                    ' Hole die Daten als generische Liste
                    Dim dataList As New List(Of Object)
                    ' The rows are copied into a List(Of Object) because the batch insert methods
                    ' take a list.
                    For Each dataObj As Object In CType(tabelleValue, System.Collections.IEnumerable)
                        dataList.Add(dataObj)
                    Next

                    ' Tabellenspezifische Behandlung
                    Select Case tableName.ToLower()
                        Case "text"
                            ' Text-Tabelle als Batch einfügen
                            If dataList.Count > 0 Then
                                ' A batch insert that reports False throws. The rethrow below
                                ' carries the exception up to SynchronizeTable, which flags the
                                ' table as failed.
                                If Not database.InsertTextBatch(dataList) Then Throw New DataException("Seite nicht gespeichert: " & tableName)
                            End If

                        Case "ebene"
                            ' Ebene-Tabelle als Batch einfügen
                            If dataList.Count > 0 Then
                                If Not database.InsertEbeneBatch(dataList) Then Throw New DataException("Seite nicht gespeichert: " & tableName)
                            End If

                        Case "selects"
                            ' Selects-Tabelle als Batch einfügen
                            If dataList.Count > 0 Then
                                If Not database.InsertSelectsBatch(dataList) Then Throw New DataException("Seite nicht gespeichert: " & tableName)
                            End If

                        Case "zuordnung_ebene_ebene"
                            ' Zuordnung_ebene_ebene-Tabelle als Batch einfügen
                            If dataList.Count > 0 Then
                                If Not database.InsertZuordnungEbeneEbeneBatch(dataList) Then Throw New DataException("Seite nicht gespeichert: " & tableName)
                            End If

                        Case "zuordnung_datei_ebene"
                            ' Zuordnung_datei_ebene-Tabelle als Batch einfügen
                            If dataList.Count > 0 Then
                                If Not database.InsertZuordnungDateiEbeneBatch(dataList) Then Throw New DataException("Seite nicht gespeichert: " & tableName)
                            End If

                        Case "zuordnung_selects_ebene"
                            ' Zuordnung_selects_ebene-Tabelle als Batch einfügen
                            If dataList.Count > 0 Then
                                If Not database.InsertZuordnungSelectsEbeneBatch(dataList) Then Throw New DataException("Seite nicht gespeichert: " & tableName)
                            End If
                        Case "berechtigung_kunden"
                            ' Berechtigung_kunden-Tabelle als Batch einfügen
                            If dataList.Count > 0 Then
                                If Not database.InsertBerechtigungKundenBatch(dataList) Then Throw New DataException("Seite nicht gespeichert: " & tableName)
                            End If

                        ' Tables without a batch method are stored row by row. Errors in a single
                        ' row are swallowed inside ProcessSingleRecord, so one bad row never fails
                        ' the page.
                        Case Else
                            ' Standard-Verarbeitung für andere Tabellen
                            For Each dataObj As Object In dataList
                                ProcessSingleRecord(tableName, dataObj)
                                ' Advances the wait form once per stored row. The batch cases
                                ' advance it only through the absolute update after each page.
                                warten.SetAktuellIncrement()
                            Next
                    End Select
                End If
            End If

        Catch ex As Exception
            ' A page that could not be read or stored fails its table.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Routes one row to its table's insert helper by lower-cased name. Unknown names fall through
    ''' without any effect. From ProcessTableData, only names without a batch case arrive here.
    ''' </summary>
    Private Sub ProcessSingleRecord(tableName As String, record As Object)
        Try
            Select Case tableName.ToLower()
                Case "berechtigung"
                    ProcessBerechtigungRecord(record)

                Case "berechtigung_kunden"
                    ProcessBerechtigungKundenRecord(record)

                Case "changelog"
                    ProcessChangelogRecord(record)

                Case "datei"
                    ProcessDateiRecord(record)

                Case "ebene"
                    ProcessEbeneRecord(record)

                Case "hinweis"
                    ProcessHinweisRecord(record)

                Case "hinweis_ok"
                    ProcessHinweisOkRecord(record)

                Case "icon"
                    ProcessIconRecord(record)

                Case "kunde"
                    ProcessKundeRecord(record)

                Case "licens"
                    ProcessLicensRecord(record)

                Case "selects"
                    ProcessSelectsRecord(record)

                Case "selects_content"
                    ProcessSelectsContentRecord(record)

                Case "text"
                    ProcessTextRecord(record)

                Case "zentraltext"
                    ProcessZentraltextRecord(record)

                Case "zuordnung_datei_ebene"
                    ProcessZuordnungDateiEbeneRecord(record)

                Case "zuordnung_datei_selects_content"
                    ProcessZuordnungDateiSelectsContentRecord(record)

                Case "zuordnung_ebene_ebene"
                    ProcessZuordnungEbeneEbeneRecord(record)

                Case "zuordnung_selects_ebene"
                    ProcessZuordnungSelectsEbeneRecord(record)

                Case "zuordnung_zentraltext"
                    ProcessZuordnungZentraltextRecord(record)


            End Select
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Performs a GET request and returns the whole body as a string. Any failure returns Nothing,
    ''' including a timeout or an error status, which HttpWebRequest raises as a WebException.
    ''' </summary>
    Private Function MakeHttpRequest(url As String) As String
        Try
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
            request.Method = "GET"
            request.UserAgent = "GarteBex Database Sync"
            ' The timeout is in milliseconds: 300000 ms is five minutes per request, which covers
            ' a full 20000-row page.
            request.Timeout = 300000

            Using response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
                Using reader As New StreamReader(response.GetResponseStream())
                    Return reader.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ' ProcessBerechtigungRecord
    Private Sub ProcessBerechtigungRecord(record As Object)
        Try
            ' Row fields are read by late binding. A missing field or a failed CInt or CStr
            ' throws, and the row is then skipped silently.
            database.InsertBerechtigungWithId(
                CInt(record.berechtigung_id),
                CInt(record.ebene_id),
                CStr(record.BerechtigungErforderlich),
                CStr(record.BerechtigungTechnikerErforderlich)
            )
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ProcessBerechtigungKundenRecord(record As Object)
        Try
            ' The stored timestamp is the local current time, not a value taken from the row.
            database.InsertBerechtigungKunden(
            CLng(record.berechtigung_id),
            CLng(record.kunde_id),
            Now   ' ← Zeit auf jetzige Zeit setzen
        )
        Catch ex As Exception
        End Try
    End Sub

    ' ProcessChangelogRecord
    Private Sub ProcessChangelogRecord(record As Object)
        Try
            database.InsertChangelogWithId(
                CInt(record.changelog_id),
                CInt(record.licens_id),
                CStr(record.json)
            )
        Catch ex As Exception

        End Try
    End Sub

    ' ProcessDateiRecord
    Private Sub ProcessDateiRecord(record As Object)
        Try
            database.InsertDateiWithId(
                CInt(record.datei_id),
                CStr(record.dateiname),
                CStr(record.dateiart),
                CInt(record.size),
                CStr(record.format),
                CStr(record.zeichnungsnummer)
                )
        Catch ex As Exception

        End Try
    End Sub

    ' ProcessEbeneRecord
    Private Sub ProcessEbeneRecord(record As Object)
        Try
            database.InsertEbeneWithId(
                CInt(record.ebene_id),
                CStr(record.internebezeichnung),
                CInt(record.icon_id),
                CInt(record.x),
                CInt(record.y),
                CInt(record.alpha),
                CInt(record.r),
                CInt(record.g),
                CInt(record.b)
            )
        Catch ex As Exception

        End Try
    End Sub

    ' ProcessHinweisRecord
    Private Sub ProcessHinweisRecord(record As Object)
        Try
            database.InsertHinweisWithId(
                CInt(record.hinweis_id),
                If(record.gueltig_ab IsNot Nothing, DateTime.Parse(CStr(record.gueltig_ab)), DateTime.MinValue),
                CStr(record.text_de),
                CStr(record.text_gb)
            )
        Catch ex As Exception

        End Try
    End Sub

    ' ProcessHinweisOkRecord
    Private Sub ProcessHinweisOkRecord(record As Object)
        Try
            ' As with the other date fields, a null datetime is stored as DateTime.MinValue rather
            ' than being left empty.
            database.InsertHinweisOkWithId(
                CInt(record.hinweis_ok_id),
                CInt(record.hinweis_id),
                CInt(record.license_id),
                If(record.datetime IsNot Nothing, DateTime.Parse(CStr(record.datetime)), DateTime.MinValue)
            )
        Catch ex As Exception

        End Try
    End Sub

    ' ProcessIconRecord
    Private Sub ProcessIconRecord(record As Object)
        Try
            ' A null dateivorhanden is stored as DateTime.MinValue.
            database.InsertIconWithId(
                CInt(record.icon_id),
                CStr(record.dateiname),
                CStr(record.dateiart),
                CInt(record.size),
                If(record.dateivorhanden IsNot Nothing, DateTime.Parse(CStr(record.dateivorhanden)), DateTime.MinValue)
            )
        Catch ex As Exception

        End Try
    End Sub

    ' ProcessKundeRecord
    Private Sub ProcessKundeRecord(record As Object)
        Try
            database.InsertKundeWithId(
                CInt(record.kunde_id),
                CStr(record.name),
                CStr(record.kundennummer)
            )
        Catch ex As Exception

        End Try
    End Sub

    ' ProcessLicensRecord
    Private Sub ProcessLicensRecord(record As Object)
        Try
            ' Any failed conversion, including an unparsable date_lastseen, drops the whole
            ' license row.
            database.InsertLicensWithId(
                CInt(record.licens_id),
                CInt(record.kunde_id),
                CStr(record.serialnumber),
                CStr(record.admin),
                CStr(record.techniker),
                CStr(record.ausgabename),
                CStr(record.email),
                If(record.date_lastseen IsNot Nothing, DateTime.Parse(CStr(record.date_lastseen)), DateTime.MinValue)
            )
        Catch ex As Exception

        End Try
    End Sub

    ' ProcessSelectsRecord
    Private Sub ProcessSelectsRecord(record As Object)
        Try
            ' The thirteen values are passed in the positional order that InsertSelectWithId
            ' expects, so reordering them changes which column receives which value.
            database.InsertSelectWithId(
                CInt(record.selects_id),
                CInt(record.x),
                CInt(record.y),
                CInt(record.alpha),
                CInt(record.r),
                CInt(record.g),
                CInt(record.b),
                CInt(record.icon_id),
                CInt(record.ebene_alpha),
                CInt(record.ebene_r),
                CInt(record.ebene_g),
                CInt(record.ebene_b),
                CStr(record.internebezeichnung)
            )
        Catch ex As Exception

        End Try
    End Sub

    ' ProcessSelectsContentRecord
    Private Sub ProcessSelectsContentRecord(record As Object)
        Try
            database.InsertSelectsContentWithId(
            CInt(record.selects_content_id),
            CInt(record.selects_id),
            CStr(record.name)
        )
        Catch ex As Exception
        End Try
    End Sub

    ' ProcessTextRecord
    Private Sub ProcessTextRecord(record As Object)
        Try
            ' ref_id is converted to Integer? so that a null reference can be stored instead of
            ' failing the row.
            database.InsertTextWithId(
            CInt(record.text_id),
            CStr(record.inhalt),
            CStr(record.format),
            CStr(record.art),
            CStr(record.sprache),
            CType(record.ref_id, Integer?)
        )
        Catch ex As Exception
        End Try
    End Sub


    ' ProcessZentraltextRecord
    Private Sub ProcessZentraltextRecord(record As Object)
        Try
            database.InsertZentraltextWithId(
            CInt(record.zentraltext_id),
            CStr(record.sprache),
            CStr(record.inhalt),
            CStr(record.format)
        )
        Catch ex As Exception
        End Try
    End Sub

    ' ProcessZuordnungDateiEbeneRecord
    Private Sub ProcessZuordnungDateiEbeneRecord(record As Object)
        Try
            ' The assignment tables convert their ids with CLng, while the entity inserts above
            ' use CInt.
            database.InsertZuordnungDateiEbene(
            CLng(record.datei_id),
            CLng(record.ebene_id)
        )
        Catch ex As Exception
        End Try
    End Sub

    ' ProcessZuordnungDateiSelectsContentRecord
    Private Sub ProcessZuordnungDateiSelectsContentRecord(record As Object)
        Try
            database.InsertZuordnungDateiSelectsContent(
            CLng(record.selects_content_id),
            CLng(record.datei_id)
        )
        Catch ex As Exception
        End Try
    End Sub

    ' ProcessZuordnungEbeneEbeneRecord
    Private Sub ProcessZuordnungEbeneEbeneRecord(record As Object)
        Try
            database.InsertZuordnungEbeneEbene(
                CLng(record.ebene_id),
                CLng(record.ref_ebene_id)
            )
        Catch ex As Exception
        End Try
    End Sub

    ' ProcessZuordnungSelectsEbeneRecord
    Private Sub ProcessZuordnungSelectsEbeneRecord(record As Object)
        Try
            database.InsertZuordnungSelectsEbene(
            CLng(record.selects_id),
            CLng(record.ref_ebene_id)
        )
        Catch ex As Exception
        End Try
    End Sub

    ' ProcessZuordnungZentraltextRecord
    Private Sub ProcessZuordnungZentraltextRecord(record As Object)
        Try
            database.InsertZuordnungZentraltext(
            CLng(record.zentraltext_id),
            CLng(record.ebene_id)
        )
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Fetches the latest change value of each table. It returns Nothing on failure, and both sync
    ''' paths stop with False when that happens.
    ''' </summary>
    Private Function GetLastChangesFromServer() As String
        Try

            Dim lastchangesUrl As String = $"{baseUrl}?key={apiKey}&api=databaselastchanges"

            Return MakeHttpRequest(lastchangesUrl)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Pulls the four critical tables in full without checking timestamps and without touching the
    ''' status marker. The result also counts failures from earlier calls on the same instance.
    ''' </summary>
    Public Function ForceCriticalTablesSync() As Boolean
        Try

            Dim criticalTables As String() = {"licens", "kunde", "berechtigung", "berechtigung_kunden"}

            For Each tableName In criticalTables
                SynchronizeTable(tableName, True)
            Next

            Return Not tabelleFehlgeschlagen
        Catch ex As Exception

            Return False
        End Try
    End Function
End Class
