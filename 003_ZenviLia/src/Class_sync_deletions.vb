Imports System.IO
Imports System.Net
Imports Newtonsoft.Json

''' <summary>
''' Removes locally the rows the server reports as deleted. Progress is kept as the highest
''' processed server id in a text file under MyDocuments\Dravivex\&lt;key&gt;, one file per API key.
''' </summary>
Public Class Class_sync_deletions
    Private apiKey As String
    Private database As Class_sqli
    Private baseUrl As String = "https://sync-api.example/api.php"
    Private lastProcessedIdFile As String

    ''' <summary>
    ''' Both arguments are checked here, so later methods can assume apiKey and database are set. A
    ''' blank key throws ArgumentNullException even when it is not Nothing.
    ''' </summary>
    Public Sub New(key As String, db As Class_sqli)
        ' KRITISCHE PRÜFUNG: Parameter dürfen nicht Nothing oder leer sein!
        If String.IsNullOrWhiteSpace(key) Then
            Throw New ArgumentNullException("key", "FEHLER: Kein API-Key übergeben! Sync_deletions kann nicht initialisiert werden.")
        End If

        If db Is Nothing Then
            Throw New ArgumentNullException("db", "FEHLER: Keine Datenbank übergeben! Sync_deletions kann nicht initialisiert werden.")
        End If

        apiKey = key
        database = db

        ' Verzeichnis für Tracking-Datei erstellen
        Try
            Dim kundendaten_ordner As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Dravivex")
            ' The API key is a folder name, so each key has its own tracking file. A new key
            ' starts from id 0.
            Dim specificPath As String = Path.Combine(kundendaten_ordner, key)

            ' Ordner erstellen falls er nicht existiert
            If Not Directory.Exists(specificPath) Then
                Directory.CreateDirectory(specificPath)
            End If

            ' Pfad zur Tracking-Datei speichern
            lastProcessedIdFile = Path.Combine(specificPath, "last_deletion_id.txt")

        Catch ex As Exception
            ' Directory errors are rethrown with the original exception as the inner exception, so
            ' construction fails instead of leaving lastProcessedIdFile unset.
            Throw New Exception($"FEHLER beim Erstellen des Sync-Verzeichnisses: {ex.Message}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Verarbeitet alle Löschungen vom Server
    ''' Gibt True zurück wenn erfolgreich, False bei Fehler
    ''' </summary>
    Public Function ProcessDeletions() As Boolean
        ' Declared outside the Try so the Finally block can close the window on every exit path.
        Dim form_bittewarten As Form_bittewarten = Nothing

        Try
            ' Schritt 1: Letzte verarbeitete ID aus Datei laden
            Dim lastProcessedId As Long = GetLastProcessedId()

            ' Schritt 2: Löschungen vom Server abrufen
            Dim deletions As List(Of SyncDeletion) = GetDeletionsFromServer(lastProcessedId)

            ' GetDeletionsFromServer returns an empty list on network errors, empty responses and
            ' malformed JSON. All of these end here with True, and the stored id stays as it was.
            If deletions Is Nothing OrElse deletions.Count = 0 Then
                System.Diagnostics.Debug.WriteLine("Keine neuen Löschungen gefunden")
                Return True ' Keine Löschungen = erfolgreich beendet
            End If

            ' Schritt 3: Statusbalken anzeigen (wenn mehr als 5 Einträge)
            Dim showProgress As Boolean = deletions.Count > 5

            ' The window appears only for more than 5 entries, so 6 entries show it and 5 do not.
            ' The work runs on the calling thread, and DoEvents lets the window repaint between
            ' steps.
            If showProgress Then
                form_bittewarten = New Form_bittewarten()
                form_bittewarten.SetMax(deletions.Count)
                form_bittewarten.SetAktuell(0, "Verarbeite Löschungen...")
                form_bittewarten.Show()
                form_bittewarten.TopMost = True
                Application.DoEvents()
            End If

            ' Schritt 4: Löschungen gruppieren nach Tabelle
            Dim deletionsByTable = deletions.GroupBy(Function(d) d.table_name.ToLower()).ToDictionary(Function(g) g.Key, Function(g) g.ToList())

            ' Table names were lowercased when grouping; a null table_name throws there, and the
            ' method returns False without saving.
            Dim processed As Integer = 0
            Dim tablesProcessed As Integer = 0
            Dim tabelleFehlgeschlagen As Boolean = False

            ' Schritt 5: Für jede Tabelle alle Löschungen in einer Queue abarbeiten
            For Each kvp In deletionsByTable
                Dim tableName = kvp.Key
                Dim tableDeletions = kvp.Value
                tablesProcessed += 1

                ' Statusbalken aktualisieren (per Tabelle)
                If showProgress AndAlso form_bittewarten IsNot Nothing Then
                    ' processed counts the rows each batch function reported, not the server
                    ' entries. The bar can therefore lag behind the entry count, and it is only
                    ' set to the full count before saving.
                    form_bittewarten.SetAktuell(processed, $"Lösche {tableDeletions.Count} Einträge aus {tableName}...")
                    Application.DoEvents()
                End If

                ' A failure in one table is logged and the loop continues with the next table. The
                ' batch functions log their own errors and throw them on, so a failed table keeps
                ' the highest id from being saved below.
                Try
                    Dim deleted As Integer = ProcessTableDeletions(tableName, tableDeletions)
                    processed += deleted

                Catch ex As Exception
                    System.Diagnostics.Debug.WriteLine($"Fehler beim Verarbeiten von {tableName}: {ex.Message}")
                    tabelleFehlgeschlagen = True
                End Try
            Next

            ' Schritt 6: Neue letzte ID speichern
            Dim maxId As Long = deletions.Max(Function(d) d.id)
            ' The stored id only moves forward, and only when no table failed; otherwise the same
            ' entries are fetched again next time. It is the largest id among all fetched entries,
            ' no matter how many rows each table reported or whether its table is handled at all,
            ' so those entries are not requested again. For example, stored 120 and fetched ids
            ' 121..140 write 140.
            If maxId > lastProcessedId AndAlso Not tabelleFehlgeschlagen Then
                If showProgress AndAlso form_bittewarten IsNot Nothing Then
                    form_bittewarten.SetAktuell(deletions.Count, "Speichere Fortschritt...")
                    Application.DoEvents()
                End If

                ' SaveLastProcessedId ignores write errors. If the save fails, the same entries
                ' are fetched again on the next run.
                SaveLastProcessedId(maxId)
            End If

            Return True

        Catch ex As Exception
            ' Any escaping exception ends here. If it happens before the save, the stored id is
            ' unchanged and the same entries are fetched again next time.
            Return False
        Finally
            ' Statusbalken immer schließen
            If form_bittewarten IsNot Nothing Then
                ' Runs on every exit, including the early Return True, which happens before any
                ' window exists.
                form_bittewarten.Ende_jetzt()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Verarbeitet alle Löschungen einer Tabelle in einem Durchlauf mit optimierter Batch-Löschung
    ''' </summary>
    Private Function ProcessTableDeletions(tableName As String, deletions As List(Of SyncDeletion)) As Integer
        ' tableName arrives lowercased from the grouping, so these labels must stay lowercase.
        ' Unknown tables return 0 without an error, but their entries still count toward the saved
        ' maximum id.
        Select Case tableName
            Case "berechtigung"
                Return DeleteBerechtigungBatch(deletions)
            Case "berechtigung_kunden"
                Return DeleteBerechtigungKundenBatch(deletions)
            Case "changelog"
                Return DeleteChangelogBatch(deletions)
            Case "datei"
                Return DeleteDateiBatch(deletions)
            Case "ebene"
                Return DeleteEbeneBatch(deletions)
            Case "hinweis"
                Return DeleteHinweisBatch(deletions)
            Case "hinweis_ok"
                Return DeleteHinweisOkBatch(deletions)
            Case "icon"
                Return DeleteIconBatch(deletions)
            Case "kunde"
                Return DeleteKundeBatch(deletions)
            Case "licens"
                Return DeleteLicensBatch(deletions)
            Case "selects"
                Return DeleteSelectsBatch(deletions)
            Case "selects_content"
                Return DeleteSelectsContentBatch(deletions)
            Case "text"
                Return DeleteTextBatch(deletions)
            Case "zentraltext"
                Return DeleteZentraltextBatch(deletions)
            Case "zuordnung_datei_ebene"
                Return DeleteZuordnungDateiEbeneBatch(deletions)
            Case "zuordnung_datei_selects_content"
                Return DeleteZuordnungDateiSelectsContentBatch(deletions)
            Case "zuordnung_ebene_ebene"
                Return DeleteZuordnungEbeneEbeneBatch(deletions)
            Case "zuordnung_selects_ebene"
                Return DeleteZuordnungSelectsEbeneBatch(deletions)
            Case "zuordnung_zentraltext"
                Return DeleteZuordnungZentraltextBatch(deletions)
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Löscht alle Berechtigungen in einem Batch
    ''' </summary>
    Private Function DeleteBerechtigungBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            ' Single-column key: each pk_value is converted to Long before joining. For example,
            ' ids 3, 7, 9 give "IN (3,7,9)". One value that cannot be converted fails the whole
            ' table, whose error is logged and thrown on. The other single-key batch functions
            ' follow the same pattern.
            Dim ids = deletions.Select(Function(d) Convert.ToInt64(d.pk_value)).ToList()
            Dim sql As String = $"DELETE FROM berechtigung WHERE berechtigung_id IN ({String.Join(",", ids)})"

            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Berechtigungen: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Changelog-Einträge in einem Batch
    ''' </summary>
    Private Function DeleteChangelogBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim ids = deletions.Select(Function(d) Convert.ToInt64(d.pk_value)).ToList()
            Dim sql As String = $"DELETE FROM changelog WHERE changelog_id IN ({String.Join(",", ids)})"

            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Changelog: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Dateien in einem Batch
    ''' </summary>
    Private Function DeleteDateiBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim ids = deletions.Select(Function(d) Convert.ToInt64(d.pk_value)).ToList()
            Dim sql As String = $"DELETE FROM datei WHERE datei_id IN ({String.Join(",", ids)})"

            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Dateien: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Ebenen in einem Batch
    ''' </summary>
    Private Function DeleteEbeneBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim ids = deletions.Select(Function(d) Convert.ToInt64(d.pk_value)).ToList()
            Dim sql As String = $"DELETE FROM ebene WHERE ebene_id IN ({String.Join(",", ids)})"

            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Ebenen: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Hinweise in einem Batch
    ''' </summary>
    Private Function DeleteHinweisBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim ids = deletions.Select(Function(d) Convert.ToInt64(d.pk_value)).ToList()
            Dim sql As String = $"DELETE FROM hinweis WHERE hinweis_id IN ({String.Join(",", ids)})"

            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Hinweisen: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Hinweis-OK in einem Batch
    ''' </summary>
    Private Function DeleteHinweisOkBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim ids = deletions.Select(Function(d) Convert.ToInt64(d.pk_value)).ToList()
            Dim sql As String = $"DELETE FROM hinweis_ok WHERE hinweis_ok_id IN ({String.Join(",", ids)})"

            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Hinweis-OK: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Icons in einem Batch
    ''' </summary>
    Private Function DeleteIconBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim ids = deletions.Select(Function(d) Convert.ToInt64(d.pk_value)).ToList()
            Dim sql As String = $"DELETE FROM icon WHERE icon_id IN ({String.Join(",", ids)})"

            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Icons: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Kunden in einem Batch
    ''' </summary>
    Private Function DeleteKundeBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim ids = deletions.Select(Function(d) Convert.ToInt64(d.pk_value)).ToList()
            Dim sql As String = $"DELETE FROM kunde WHERE kunde_id IN ({String.Join(",", ids)})"

            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Kunden: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Lizenzen in einem Batch
    ''' </summary>
    Private Function DeleteLicensBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim ids = deletions.Select(Function(d) Convert.ToInt64(d.pk_value)).ToList()
            Dim sql As String = $"DELETE FROM licens WHERE licens_id IN ({String.Join(",", ids)})"

            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Lizenzen: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Selects in einem Batch
    ''' </summary>
    Private Function DeleteSelectsBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim ids = deletions.Select(Function(d) Convert.ToInt64(d.pk_value)).ToList()
            Dim sql As String = $"DELETE FROM selects WHERE selects_id IN ({String.Join(",", ids)})"

            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Selects: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Selects-Content in einem Batch
    ''' </summary>
    Private Function DeleteSelectsContentBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim ids = deletions.Select(Function(d) Convert.ToInt64(d.pk_value)).ToList()
            Dim sql As String = $"DELETE FROM selects_content WHERE selects_content_id IN ({String.Join(",", ids)})"

            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Selects-Content: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Texte in einem Batch
    ''' </summary>
    Private Function DeleteTextBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim ids = deletions.Select(Function(d) Convert.ToInt64(d.pk_value)).ToList()
            Dim sql As String = $"DELETE FROM text WHERE text_id IN ({String.Join(",", ids)})"

            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Texten: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Berechtigung-Kunden in einem Batch
    ''' </summary>
    Private Function DeleteBerechtigungKundenBatch(deletions As List(Of SyncDeletion)) As Integer
        ' Composite key: pk_value is a JSON object holding both columns. For example,
        ' {"berechtigung_id":4,"kunde_id":12} becomes "(berechtigung_id = 4 AND kunde_id = 12)".
        ' All pairs are joined with OR into one statement. A missing key or a non-numeric value
        ' throws, and the whole table fails.
        Try
            Dim conditions As New List(Of String)

            For Each d In deletions
                Dim pkData = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(d.pk_value.ToString())
                Dim berechtigung_id = Convert.ToInt64(pkData("berechtigung_id"))
                Dim kunde_id = Convert.ToInt64(pkData("kunde_id"))
                conditions.Add($"(berechtigung_id = {berechtigung_id} AND kunde_id = {kunde_id})")
            Next

            Dim sql As String = $"DELETE FROM berechtigung_kunden WHERE {String.Join(" OR ", conditions)}"
            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Berechtigung-Kunden: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Zentraltexte in einem Batch
    ''' </summary>
    Private Function DeleteZentraltextBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim conditions As New List(Of String)

            For Each d In deletions
                Dim pkData = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(d.pk_value.ToString())
                Dim zentraltext_id = Convert.ToInt64(pkData("zentraltext_id"))
                ' sprache is the only text key column, so single quotes are doubled to keep it a
                ' valid SQL string literal. For example, d'x becomes 'd''x'.
                Dim sprache = pkData("sprache").ToString().Replace("'", "''")
                conditions.Add($"(zentraltext_id = {zentraltext_id} AND sprache = '{sprache}')")
            Next

            Dim sql As String = $"DELETE FROM zentraltext WHERE {String.Join(" OR ", conditions)}"
            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Zentraltexten: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Zuordnung-Datei-Ebene in einem Batch
    ''' </summary>
    Private Function DeleteZuordnungDateiEbeneBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim conditions As New List(Of String)

            For Each d In deletions
                Dim pkData = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(d.pk_value.ToString())
                Dim datei_id = Convert.ToInt64(pkData("datei_id"))
                Dim ebene_id = Convert.ToInt64(pkData("ebene_id"))
                conditions.Add($"(datei_id = {datei_id} AND ebene_id = {ebene_id})")
            Next

            Dim sql As String = $"DELETE FROM zuordnung_datei_ebene WHERE {String.Join(" OR ", conditions)}"
            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Zuordnung-Datei-Ebene: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Zuordnung-Datei-Selects-Content in einem Batch
    ''' </summary>
    Private Function DeleteZuordnungDateiSelectsContentBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim conditions As New List(Of String)

            For Each d In deletions
                Dim pkData = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(d.pk_value.ToString())
                Dim selects_content_id = Convert.ToInt64(pkData("selects_content_id"))
                Dim datei_id = Convert.ToInt64(pkData("datei_id"))
                conditions.Add($"(selects_content_id = {selects_content_id} AND datei_id = {datei_id})")
            Next

            Dim sql As String = $"DELETE FROM zuordnung_datei_selects_content WHERE {String.Join(" OR ", conditions)}"
            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Zuordnung-Datei-Selects-Content: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Zuordnung-Ebene-Ebene in einem Batch
    ''' </summary>
    Private Function DeleteZuordnungEbeneEbeneBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim conditions As New List(Of String)

            For Each d In deletions
                Dim pkData = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(d.pk_value.ToString())
                Dim ebene_id = Convert.ToInt64(pkData("ebene_id"))
                Dim ref_ebene_id = Convert.ToInt64(pkData("ref_ebene_id"))
                conditions.Add($"(ebene_id = {ebene_id} AND ref_ebene_id = {ref_ebene_id})")
            Next

            Dim sql As String = $"DELETE FROM zuordnung_ebene_ebene WHERE {String.Join(" OR ", conditions)}"
            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Zuordnung-Ebene-Ebene: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Zuordnung-Selects-Ebene in einem Batch
    ''' </summary>
    Private Function DeleteZuordnungSelectsEbeneBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim conditions As New List(Of String)

            For Each d In deletions
                Dim pkData = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(d.pk_value.ToString())
                Dim selects_id = Convert.ToInt64(pkData("selects_id"))
                Dim ref_ebene_id = Convert.ToInt64(pkData("ref_ebene_id"))
                conditions.Add($"(selects_id = {selects_id} AND ref_ebene_id = {ref_ebene_id})")
            Next

            Dim sql As String = $"DELETE FROM zuordnung_selects_ebene WHERE {String.Join(" OR ", conditions)}"
            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Zuordnung-Selects-Ebene: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle Zuordnung-Zentraltext in einem Batch
    ''' </summary>
    Private Function DeleteZuordnungZentraltextBatch(deletions As List(Of SyncDeletion)) As Integer
        Try
            Dim conditions As New List(Of String)

            For Each d In deletions
                Dim pkData = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(d.pk_value.ToString())
                Dim zentraltext_id = Convert.ToInt64(pkData("zentraltext_id"))
                Dim ebene_id = Convert.ToInt64(pkData("ebene_id"))
                conditions.Add($"(zentraltext_id = {zentraltext_id} AND ebene_id = {ebene_id})")
            Next

            Dim sql As String = $"DELETE FROM zuordnung_zentraltext WHERE {String.Join(" OR ", conditions)}"
            Return database.ExecuteNonQuery(sql, Nothing)

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"Fehler beim Batch-Löschen von Zuordnung-Zentraltext: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Ruft Löschungen vom Server ab (mit After-ID Support)
    ''' </summary>
    Private Function GetDeletionsFromServer(afterId As Long) As List(Of SyncDeletion)
        Try
            ' after_id carries the stored id, which is 0 when no tracking file exists yet.
            Dim url As String = $"{baseUrl}?key={apiKey}&api=syncdeletions&after_id={afterId}"
            Dim response As String = MakeHttpRequest(url)

            ' MakeHttpRequest returns Nothing on any failure, so a request error looks like an
            ' empty result.
            If String.IsNullOrEmpty(response) Then
                Return New List(Of SyncDeletion)
            End If

            ' Direkte JSON-Deserialisierung
            Dim apiResponse = JsonConvert.DeserializeObject(Of SyncDeletionsApiResponse)(response)

            ' Two response shapes are accepted. tabelle_sync_deletions wins, and deletions is used
            ' only when the first is missing or empty.
            If apiResponse IsNot Nothing Then
                If apiResponse.tabelle_sync_deletions IsNot Nothing AndAlso apiResponse.tabelle_sync_deletions.Count > 0 Then
                    Return apiResponse.tabelle_sync_deletions
                End If

                If apiResponse.deletions IsNot Nothing AndAlso apiResponse.deletions.Count > 0 Then
                    Return apiResponse.deletions
                End If
            End If

            Return New List(Of SyncDeletion)

        Catch ex As Exception
            Return New List(Of SyncDeletion)
        End Try
    End Function

    ''' <summary>
    ''' Liest die letzte verarbeitete ID aus der Datei
    ''' </summary>
    Private Function GetLastProcessedId() As Long
        ' A missing, unreadable or non-numeric file gives 0, so the next fetch starts with
        ' after_id=0.
        Try
            If File.Exists(lastProcessedIdFile) Then
                Dim idText As String = File.ReadAllText(lastProcessedIdFile).Trim()
                Dim id As Long
                If Long.TryParse(idText, id) Then
                    Return id
                End If
            End If
            Return 0
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Speichert die letzte verarbeitete ID in die Datei
    ''' </summary>
    Private Sub SaveLastProcessedId(id As Long)
        Try
            ' The file is overwritten with only the number, which is the format GetLastProcessedId
            ' trims and parses.
            File.WriteAllText(lastProcessedIdFile, id.ToString())
        Catch
            ' Ignoriere Fehler beim Speichern
        End Try
    End Sub

    ''' <summary>
    ''' Macht einen HTTP-Request und gibt die Antwort zurück
    ''' </summary>
    Private Function MakeHttpRequest(url As String) As String
        Try
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
            request.Method = "GET"
            request.UserAgent = "GarteBex Sync Deletions"
            ' Timeout is in milliseconds: 30000 is 30 seconds. On timeout the Catch returns
            ' Nothing.
            request.Timeout = 30000

            Using response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
                Using reader As New StreamReader(response.GetResponseStream())
                    Return reader.ReadToEnd()
                End Using
            End Using
        Catch
            Return Nothing
        End Try
    End Function
End Class
