' Builds a WinForms TreeView of Ebenen records from the database and keeps track of which Ebenen
' the user has marked. On the first build, InitializeCache bulk-reads all Ebenen, the parent/child
' links and their name/text1/text2 texts into two dictionaries: one maps an id to a reduced entry,
' the other maps a parent id to its ordered child entries. GetEbenenbaum adds a root node with id
' 0, fills two levels from those dictionaries and attaches the handlers. Deeper levels are filled
' on demand when a node whose only child is the "placeholder" node is selected or expanded.
' Double-clicking toggles the node's id in refids and raises refAdded/refRemoved and Tree_chanded.
' Changes in the database are only seen after ResetCache.
Imports System.Data.SQLite
Imports Newtonsoft.Json

Public Class Tree
#Region "Variablen"
    ''' <summary>
    ''' Read from in full once by InitializeCache. After that it is only queried by the single-entry
    ''' fallback and by GetUnterebene.
    ''' </summary>
    Public Property database As Class_sqli
    ''' <summary>
    ''' Ids of marked Ebenen. When GetEbenenbaum receives a list, this field holds that same list
    ''' instance, so the double-click toggles change the caller's list directly.
    ''' </summary>
    Friend refids As New List(Of Long)
    ''' <summary>
    ''' Set by BeforeCollapse and cleared by AfterCollapse or AfterExpand. While it is True,
    ''' Click_tree leaves marks and events untouched.
    ''' </summary>
    Friend colspassperre As Boolean = False

    ' Caches für Performance
    Private ebenenCache As Dictionary(Of Long, Strukturen.Daten_eintraege)
    ''' <summary>
    ''' Maps a parent ebene id to its children in ascending ebene_id order. A parent whose linked
    ''' children are all missing from ebenenCache still gets an entry, holding an empty list.
    ''' </summary>
    Private buttonCache As Dictionary(Of Long, List(Of Strukturen.Daten_eintraege))
    ''' <summary>
    ''' Becomes True only when the whole build succeeds. If an exception occurs, the next call
    ''' rebuilds. Keyed assignment overwrites partial entries, so a retry adds no duplicates.
    ''' </summary>
    Private isInitialized As Boolean = False
#End Region
#Region "Event"
    ''' <summary>
    ''' Raised once after each double-click that added or removed a mark. It passes the mouse event
    ''' args.
    ''' </summary>
    Public Event Tree_chanded(sender As Object, e As EventArgs)
    ''' <summary>
    ''' Carries the id parsed from the node Name that was just added to refids.
    ''' </summary>
    Public Event refAdded(ref_id As Long)
    Public Event refRemoved(ref_id As Long)

#End Region
#Region "Methoden"
    ''' <summary>
    ''' Only stores the database and creates empty caches. The database is first read when
    ''' GetEbenenbaum runs.
    ''' </summary>
    Public Sub New(_database As Class_sqli)
        database = _database
        ' Caches initialisieren
        ebenenCache = New Dictionary(Of Long, Strukturen.Daten_eintraege)()
        buttonCache = New Dictionary(Of Long, List(Of Strukturen.Daten_eintraege))()
    End Sub

    ' Cache-Initialisierung mit minimalen Daten
    Private Sub InitializeCache(Optional warten As Form_bittewarten = Nothing)
        ' After one successful build, later calls return at once, even if they pass a different
        ' wait form.
        If Not isInitialized Then
            Try
                Dim startzeit = DateTime.Now

                ' ZWEISTUFIGER CACHE-AUFBAU: Erst alle Ebenen, dann Hierarchie

                ' 1. Alle Ebenen laden
                If warten IsNot Nothing Then
                    warten.SetAktuell("Lade alle Ebenen aus der Datenbank...")
                    ' Lets the wait form repaint during this synchronous load on the UI thread.
                    ' Other pending UI messages are processed here as well.
                    Application.DoEvents()
                End If

                ' CreateMinimalEbene reads the columns ebene_id, icon_id, internebezeichnung,
                ' alpha, r, g and b from these rows.
                Dim alleEbenen = database.GetAllEbenen()

                ' 2. Gesamte Hierarchie laden
                If warten IsNot Nothing Then
                    warten.SetAktuell("Lade Ebenen-Hierarchie...")
                    Application.DoEvents()
                End If

                ' Sorting by ref_ebene_id is required. The batching loop below assumes all
                ' children of one parent are contiguous; a parent that reappeared later would have
                ' its earlier list overwritten.
                Dim hierarchieQuery = "SELECT ebene_id, ref_ebene_id FROM zuordnung_ebene_ebene ORDER BY ref_ebene_id, ebene_id"
                Dim hierarchieTable = database.ExecuteQuery(hierarchieQuery, Nothing)

                ' 3. Alle Texte laden
                If warten IsNot Nothing Then
                    warten.SetAktuell("Lade Texte für Ebenen...")
                    Application.DoEvents()
                End If

                ' Only the three text kinds the tree shows are loaded. Order does not matter for
                ' correctness because the rows are stored in a keyed dictionary.
                Dim alleTexte = database.ExecuteQuery("SELECT ref_id, art, sprache, inhalt, format FROM text WHERE art IN ('ebene_name', 'ebene_text1', 'ebene_text2') ORDER BY ref_id, art, sprache", Nothing)

                ' The progress maximum is the sum of all row counts. Hierarchy rows skipped for -1
                ' ids are never counted, so the bar only reaches the maximum through the final
                ' SetAktuell.
                Dim gesamtOperationen = alleEbenen.Rows.Count + hierarchieTable.Rows.Count + alleTexte.Rows.Count
                If warten IsNot Nothing Then
                    warten.SetMax(gesamtOperationen)
                    warten.SetAktuell(0, "Organisiere Texte...")
                    Application.DoEvents()
                End If

                ' Texte organisieren für schnellen Zugriff
                Dim texteDict As New Dictionary(Of String, DataRow)
                Dim bearbeitet As Integer = 0

                ' Texte nach REF_ID und ART gruppieren
                For Each row As DataRow In alleTexte.Rows
                    ' The key has the form refid_art_sprache, for example "42_ebene_name_de", and
                    ' must match the key built in GetTextFromDict. If two rows share a key, the
                    ' later one wins.
                    Dim key = row("ref_id").ToString() & "_" & row("art").ToString() & "_" & row("sprache").ToString()
                    texteDict(key) = row
                    bearbeitet += 1

                    ' Progress is reported only every 1000 rows, to keep DoEvents overhead small.
                    If warten IsNot Nothing AndAlso bearbeitet Mod 1000 = 0 Then
                        warten.SetAktuell(bearbeitet, $"Organisiere Texte... ({bearbeitet}/{alleTexte.Rows.Count.ToString()})")
                        Application.DoEvents()
                    End If
                Next

                ' 4. Ebenen-Cache erstellen
                If warten IsNot Nothing Then
                    warten.SetAktuell(bearbeitet, "Erstelle Ebenen-Cache...")
                    Application.DoEvents()
                End If

                For Each ebeneRow As DataRow In alleEbenen.Rows
                    ' If an ebene_id appears twice, the later row replaces the earlier entry.
                    Dim ebeneId As Long = Convert.ToInt64(ebeneRow("ebene_id"))
                    Dim ebene = CreateMinimalEbene(ebeneRow, texteDict)
                    ebenenCache(ebeneId) = ebene

                    bearbeitet += 1
                    If warten IsNot Nothing AndAlso bearbeitet Mod 5000 = 0 Then
                        warten.SetAktuell(bearbeitet, $"Verarbeite Ebenen... ({ebenenCache.Count.ToString}/{alleEbenen.Rows.Count.ToString()})")
                        Application.DoEvents()
                    End If
                Next

                ' 5. Hierarchie-Cache erstellen (buttonCache)
                If warten IsNot Nothing Then
                    warten.SetAktuell(bearbeitet, "Erstelle Hierarchie-Cache...")
                    Application.DoEvents()
                End If

                ' Long.MinValue is the sentinel for "no batch started yet". It is assumed never to
                ' occur as a real ref_ebene_id.
                Dim aktuelleBatch As Long = Long.MinValue
                Dim currentButtonList As List(Of Strukturen.Daten_eintraege) = Nothing
                Dim hierarchieVerknuepfungen As Integer = 0

                For Each row As DataRow In hierarchieTable.Rows
                    Dim refEbeneId As Long = Convert.ToInt64(row("ref_ebene_id"))
                    Dim childEbeneId As Long = Convert.ToInt64(row("ebene_id"))

                    ' Links with -1 on either side are ignored completely. They do not start a
                    ' batch and are not counted for progress.
                    If refEbeneId <> -1 AndAlso childEbeneId <> -1 Then
                        ' Neue Batch beginnen wenn sich ref_ebene_id ändert
                        If refEbeneId <> aktuelleBatch Then
                            ' Vorherige Batch speichern
                            If aktuelleBatch <> Long.MinValue AndAlso currentButtonList IsNot Nothing Then
                                ' Example: the rows (ref 0, child 5), (0, 7), (5, 9) store [5, 7]
                                ' under 0 when ref switches to 5. The list [9] is only stored by
                                ' the flush after the loop.
                                buttonCache(aktuelleBatch) = currentButtonList
                                hierarchieVerknuepfungen += 1
                            End If

                            ' Neue Batch initialisieren
                            aktuelleBatch = refEbeneId
                            currentButtonList = New List(Of Strukturen.Daten_eintraege)()
                        End If

                        ' Kind-Ebene zur aktuellen Liste hinzufügen
                        If ebenenCache.ContainsKey(childEbeneId) Then
                            ' A child id with no ebene row is dropped, but its parent's batch
                            ' still exists.
                            currentButtonList.Add(ebenenCache(childEbeneId))
                        End If

                        bearbeitet += 1
                        If warten IsNot Nothing AndAlso bearbeitet Mod 10000 = 0 Then
                            warten.SetAktuell(bearbeitet, $"Verknüpfe Hierarchie... ({hierarchieVerknuepfungen.ToString()} Ebenen verknüpft)")
                            Application.DoEvents()
                        End If
                    End If
                Next

                ' Letzte Batch speichern
                If aktuelleBatch <> Long.MinValue AndAlso currentButtonList IsNot Nothing Then
                    ' Without this flush, the highest ref_ebene_id in the sorted result would
                    ' never receive its children.
                    buttonCache(aktuelleBatch) = currentButtonList
                    hierarchieVerknuepfungen += 1
                End If

                ' Reached only when no exception occurred above.
                isInitialized = True

                Dim erstellungszeit = (DateTime.Now - startzeit).TotalMilliseconds
                If warten IsNot Nothing Then
                    warten.SetAktuell(gesamtOperationen, $"Cache erstellt! ({erstellungszeit.ToString("F0")}ms, {ebenenCache.Count.ToString()} Ebenen, {buttonCache.Count.ToString()} Hierarchien)")
                    Application.DoEvents()
                End If

            Catch ex As Exception
                ' Bei Debugging: Fehler anzeigen
                If Debugger.IsAttached Then
                    ' Outside the debugger, errors are swallowed here. The tree is then built from
                    ' whatever the caches hold so far.
                    MsgBox("Fehler beim Cache-Aufbau:" & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace, vbCritical, "Tree.InitializeCache")
                End If
            End Try
        End If
    End Sub

    ' Performance-optimierte Erstellung einer minimalen Ebene - nur für Tree-Anzeige benötigte Daten
    Private Function CreateMinimalEbene(ebeneRow As DataRow, texteDict As Dictionary(Of String, DataRow)) As Strukturen.Daten_eintraege
        Dim ebene As New Strukturen.Daten_eintraege

        ' Basis-Daten aus ebene-Tabelle
        Dim ebeneId As Long = Convert.ToInt64(ebeneRow("ebene_id"))
        ' Only the id, German/GB name, icon, internal label, colour and the two text formats are
        ' filled. Other fields keep their defaults.
        ebene.id = ebeneId

        ' Name-Texte aus dict holen
        Dim nameText_de = GetTextFromDict(texteDict, ebeneId, "ebene_name", "de")
        ' Only the "de" and "gb" languages are read. Texts in any other language stored in
        ' texteDict are ignored.
        Dim nameText_gb = GetTextFromDict(texteDict, ebeneId, "ebene_name", "gb")

        ' Text1-Texte aus dict holen
        Dim text1_de = GetTextFromDict(texteDict, ebeneId, "ebene_text1", "de")
        Dim text1_gb = GetTextFromDict(texteDict, ebeneId, "ebene_text1", "gb")

        ' Text2-Texte aus dict holen
        Dim text2_de = GetTextFromDict(texteDict, ebeneId, "ebene_text2", "de")
        Dim text2_gb = GetTextFromDict(texteDict, ebeneId, "ebene_text2", "gb")

        ' Objektstruktur zusammenbauen - nur die für Tree benötigten Daten
        ebene.name = New Strukturen.Daten_text With {.lng_de = nameText_de.Item1, .lng_gb = nameText_gb.Item1}
        ' Null, "NULL", blank or unparseable values fall back to icon 0 and to 255 for alpha and
        ' each colour channel.
        ebene.format.icon = SafeToInt32(ebeneRow("icon_id"), 0)
        ebene.format.internebezeichnung = SafeToString(ebeneRow("internebezeichnung"), "")
        ebene.format.alpha = SafeToInt16(ebeneRow("alpha"), 255)
        ebene.format.r = SafeToInt16(ebeneRow("r"), 255)
        ebene.format.g = SafeToInt16(ebeneRow("g"), 255)
        ebene.format.b = SafeToInt16(ebeneRow("b"), 255)
        ' The layout of text1/text2 comes only from the German row's format JSON. The GB row
        ' contributes only its text.
        ebene.format.text1 = CreateTextFormat(text1_de, text1_gb)
        ebene.format.text2 = CreateTextFormat(text2_de, text2_gb)

        Return ebene
    End Function

    ' Hilfsfunktion: Text aus Dictionary abrufen
    Private Function GetTextFromDict(texteDict As Dictionary(Of String, DataRow), refId As Long, art As String, sprache As String) As (String, String)
        ' Must produce the same key as the texteDict fill in InitializeCache, otherwise every
        ' lookup misses.
        Dim key = refId.ToString() & "_" & art & "_" & sprache
        If texteDict.ContainsKey(key) Then
            Dim row = texteDict(key)
            ' SafeToString turns a stored "NULL" or "null" into an empty string. A JSON literal
            ' null therefore never reaches the deserializer.
            Dim inhalt = SafeToString(row("inhalt"), "")
            Dim formatJson = SafeToString(row("format"), "")
            Return (inhalt, formatJson)
        End If
        ' A missing row gives ("", ""), which CreateTextFormat treats as plain text with the
        ' default format.
        Return ("", "")
    End Function

    ' Hilfsfunktion: TextFormat aus JSON und Text erstellen
    Private Function CreateTextFormat(textDE As (String, String), textGB As (String, String)) As Strukturen.Daten_textformat
        ' This default instance is kept when the JSON is empty or cannot be parsed.
        Dim textFormat As New Strukturen.Daten_textformat

        ' TextFormat aus JSON deserialisieren wenn vorhanden
        If Not String.IsNullOrEmpty(textDE.Item2) Then
            Try
                ' Parse errors are silently ignored. Only the text is then set, on the default
                ' format.
                textFormat = JsonConvert.DeserializeObject(Of Strukturen.Daten_textformat)(textDE.Item2)
            Catch
                ' Bei Fehler Standard-Format verwenden
            End Try
        End If

        ' Text setzen
        textFormat.text = New Strukturen.Daten_text With {.lng_de = textDE.Item1, .lng_gb = textGB.Item1}

        Return textFormat
    End Function

    ''' <summary>
    ''' Appends a root node to the given TreeView, fills it from the cache with a wait form shown,
    ''' and returns the same TreeView instance.
    ''' </summary>
    Public Function GetEbenenbaum(tree As TreeView, Optional ref As List(Of Long) = Nothing) As TreeView
        ' Fortschrittsanzeige mit mehr Details
        Dim warten As New Form_bittewarten()
        warten.SetMax(100)
        warten.SetAktuell(1, "Starte Ebenenbaum-Erstellung...")
        warten.Show()
        Application.DoEvents()

        Try
            ' Without a list, marks start empty. Otherwise the caller's list is used, shared
            ' rather than copied.
            If ref Is Nothing Then
                refids = New List(Of Long)
            Else
                refids = ref
            End If

            ' Cache initialisieren mit Fortschrittsanzeige
            warten.SetAktuell(5, "Initialisiere Cache...")
            Application.DoEvents()
            InitializeCache(warten)

            ' Hauptebene (ebene_id = 0) erstellen - mit Cache
            warten.SetAktuell(90, "Erstelle Hauptebene...")
            Application.DoEvents()
            ' Every real node's Name holds its numeric ebene id. The handlers parse it with
            ' Convert.ToInt64, so only the placeholder may carry a non-numeric Name.
            Dim Mainnode As New TreeNode("Hauptebene") With {.Name = "0"}
            ' The root shows LightBlue if 0 is among the passed ids.
            SetNodeColor(Mainnode, 0)
            tree.Nodes.Add(Mainnode)

            ' Kind-Ebenen direkt aus Cache laden (aber nur 2 Ebenen tief beim Start)
            warten.SetAktuell(92, "Lade erste Unterebenen...")
            Application.DoEvents()
            ' With maxDepth 2, the root's children (depth 1) and grandchildren (depth 2) are
            ' created. Grandchildren that have children of their own get a placeholder instead.
            LoadChildNodes(Mainnode, 0, 2) ' Nur 2 Ebenen tief laden

            ' EventHandler ohne Handles definieren
            warten.SetAktuell(95, "Setze Event-Handler...")
            Application.DoEvents()
            ' Double-click toggles marks. Selecting a node loads its placeholder children and
            ' expands it.
            AddHandler tree.NodeMouseDoubleClick, AddressOf Click_tree
            AddHandler tree.AfterSelect, AddressOf Loadsubtree_tree
            ' Collapse and expand set and clear colspassperre around the tree's own
            ' expand/collapse handling.
            AddHandler tree.BeforeCollapse, AddressOf Colapse_start_tree
            AddHandler tree.AfterCollapse, AddressOf Colapse_end_tree
            AddHandler tree.BeforeExpand, AddressOf Expand_tree_before
            AddHandler tree.AfterExpand, AddressOf Colapse_end_tree

            ' With this setting, the selection highlight does not show while the tree lacks focus,
            ' so it does not compete with the mark colours.
            tree.HideSelection = True
            warten.SetAktuell(100, "Ebenenbaum erfolgreich erstellt!")
            Application.DoEvents()

            ' Kurz warten damit die Nachricht sichtbar ist
            Threading.Thread.Sleep(500)

        Finally
            ' The wait form is closed even if building the tree throws.
            warten.Ende_jetzt()
        End Try

        Return tree
    End Function

    ' Ebene aus Cache oder Datenbank laden
    Private Function GetEbeneFromCache(ebeneId As Long) As Strukturen.Daten_eintraege
        ' An entry loaded through the fallback is returned but not added to the cache.
        If ebenenCache.ContainsKey(ebeneId) Then
            Return ebenenCache(ebeneId)
        Else
            ' Fallback: Aus Datenbank laden
            Return database.getEinzelebene_mini(ebeneId)
        End If
    End Function

    ' Button-Ebenen aus Cache laden
    Private Function GetButtonsFromCache(ebeneId As Long) As List(Of Strukturen.Daten_eintraege)
        ' The cached list is returned itself, not a copy, so changing it would change the cache.
        ' For an unknown parent, a new empty list is returned on each call.
        If buttonCache.ContainsKey(ebeneId) Then
            Return buttonCache(ebeneId)
        Else
            ' Fallback: Leere Liste zurückgeben
            Return New List(Of Strukturen.Daten_eintraege)()
        End If
    End Function

    ' Kind-Knoten rekursiv laden (direkt aus Cache)
    Private Sub LoadChildNodes(parentNode As TreeNode, currentDepth As Integer, maxDepth As Integer)
        ' At the depth limit, no child nodes are created. Only a placeholder marks that children
        ' exist.
        If currentDepth >= maxDepth Then
            ' Maximale Tiefe erreicht - Knoten mit Platzhalter markieren falls Kinder vorhanden
            Dim parentEbeneId As Long = Convert.ToInt64(parentNode.Name)
            If GetButtonsFromCache(parentEbeneId).Count > 0 Then
                ' The Name "placeholder" is what Loadsubtree_tree and Expand_tree_before check
                ' for; the node text is for display only.
                parentNode.Nodes.Add(New TreeNode("...wird geladen...") With {.Name = "placeholder"})
            End If
            Return
        End If

        Dim ebeneId As Long = Convert.ToInt64(parentNode.Name)
        Dim buttons = GetButtonsFromCache(ebeneId)

        ' Each child recurses with depth + 1, so creation stops at the same distance below the
        ' starting node on every branch.
        For Each Ebene In buttons
            ' Text für Ebene bauen
            Dim Ebene_text As String = BuildEbeneText(Ebene)

            ' Neuen Node erstellen
            Dim newNode As New TreeNode(Ebene_text) With {.Name = Ebene.id.ToString}
            SetNodeColor(newNode, Ebene.id)
            parentNode.Nodes.Add(newNode)

            ' Rekursiv weitere Ebenen laden
            LoadChildNodes(newNode, currentDepth + 1, maxDepth)
        Next
    End Sub

    ' Safe Conversion-Funktionen
    Private Shared Function SafeToInt32(value As Object, defaultValue As Integer) As Integer
        ' Alle expliziten DBNull/Strings abfangen OHNE ToString
        If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue
        ' Nur wenn wirklich nötig ToString aufrufen
        Dim strValue As String = value.ToString().Trim()
        ' Blank or "NULL" values give the default. For example, " 12 " gives 12 and "abc" gives
        ' the default.
        If String.IsNullOrEmpty(strValue) OrElse strValue.Equals("NULL", StringComparison.OrdinalIgnoreCase) Then Return defaultValue
        Dim result As Integer
        Return If(Integer.TryParse(strValue, result), result, defaultValue)
    End Function

    Private Shared Function SafeToInt16(value As Object, defaultValue As Short) As Short
        ' Alle expliziten DBNull/Strings abfangen OHNE ToString
        If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue
        ' Nur wenn wirklich nötig ToString aufrufen
        Dim strValue As String = value.ToString().Trim()
        If String.IsNullOrEmpty(strValue) OrElse strValue.Equals("NULL", StringComparison.OrdinalIgnoreCase) Then Return defaultValue
        Dim result As Short
        ' A value outside the Short range, such as "70000", fails TryParse and yields the default.
        Return If(Short.TryParse(strValue, result), result, defaultValue)
    End Function

    Private Shared Function SafeToString(value As Object, defaultValue As String) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue
        Dim strValue As String = value.ToString()
        ' Unlike the numeric helpers, this does not trim. Only the exact word NULL in any case is
        ' replaced.
        Return If(strValue.Equals("NULL", StringComparison.OrdinalIgnoreCase), defaultValue, strValue)
    End Function

    ' Hilfsfunktion für Text-Validierung
    Private Shared Function IsValidText(value As String) As Boolean
        ' Treats "NULL" in any case the same as empty, matching the conversion helpers.
        Return Not String.IsNullOrEmpty(value) AndAlso Not value.Equals("NULL", StringComparison.OrdinalIgnoreCase)
    End Function

    ' Text für Ebene bauen
    Private Function BuildEbeneText(ebene As Strukturen.Daten_eintraege) As String
        ' The parts are id, text1, text2, then name. Example: id 42, text1 "A", empty text2 and
        ' name "Haus" give "42 | A | Haus".
        Dim ebene_text As String = ebene.id.ToString
        If IsValidText(ebene.format.text1.text.lng_de) Then
            ebene_text = ebene_text & " | " & ebene.format.text1.text.lng_de
        End If
        If IsValidText(ebene.format.text2.text.lng_de) Then
            ebene_text = ebene_text & " | " & ebene.format.text2.text.lng_de
        End If
        If IsValidText(ebene.name.lng_de) Then
            ebene_text = ebene_text & " | " & ebene.name.lng_de
        End If
        Return ebene_text
    End Function

    ' Node-Farbe setzen basierend auf Auswahl
    Private Sub SetNodeColor(node As TreeNode, ebeneId As Long)
        ' Transparent means "not marked" to Click_tree. Marks from the passed list show LightBlue,
        ' double-click marks show LightGreen, and both count as marked.
        node.BackColor = Color.Transparent
        If refids.Contains(ebeneId) Then
            node.BackColor = Color.LightBlue
        End If
    End Sub

    ' Alte Methode - wird nicht mehr verwendet, aber für Kompatibilität beibehalten
    Private Function GetUnterebene(buttons As List(Of Strukturen.Daten_eintraege), list As List(Of TreeNode)) As List(Of TreeNode)
        ' Unlike the cache-based loaders, this queries the database once per child to decide
        ' whether it needs a placeholder.
        For Each Ebene_intern As Strukturen.Daten_eintraege In buttons
            Dim Ebene_text As String = BuildEbeneText(Ebene_intern)
            Dim newnode As New TreeNode(Ebene_text) With {.Name = Ebene_intern.id.ToString}
            SetNodeColor(newnode, Ebene_intern.id)
            list.Add(newnode)
            Dim knotenbuttons As List(Of Strukturen.Daten_eintraege) = database.GetEbeneButtons_mini(Ebene_intern.id)
            If knotenbuttons.Count > 0 Then
                newnode.Nodes.Add(New TreeNode("...wird geladen...") With {.Name = "placeholder"})
            End If
        Next
        Return list
    End Function

    ' Cache-Reset (z.B. nach Änderungen in der Datenbank)
    Public Sub ResetCache()
        ' Nodes already in a TreeView keep their content. The next GetEbenenbaum call reloads
        ' everything from the database.
        ebenenCache.Clear()
        buttonCache.Clear()
        isInitialized = False
    End Sub

    ' Cache-Statistiken für Debugging (optional)
    Public Function GetCacheStats() As String
        Return $"Ebenen im Cache: {ebenenCache.Count.ToString()}, Button-Zuordnungen: {buttonCache.Count.ToString()}, Initialisiert: {isInitialized.ToString}"
    End Function

    ''' <summary>
    ''' Toggles the mark of the double-clicked node based only on its background colour, and keeps
    ''' refids and the colour in step.
    ''' </summary>
    Private Sub Click_tree(sender As TreeView, e As TreeNodeMouseClickEventArgs)
        'Event ebben ob ref hinzugfügt oder entfernt
        Dim event_ja As Boolean = False
        If colspassperre = False Then
            ' BeginUpdate/EndUpdate group the colour and selection changes into one repaint.
            sender.BeginUpdate()
            'Wenn geklickter Node das Event auslöste
            If e.Node.BackColor = Color.Transparent Then
                ' Hintergrundfarbe des doppelt geklickten Knotens ändern
                e.Node.BackColor = Color.LightGreen
                refids.Add(Convert.ToInt64(e.Node.Name))
                RaiseEvent refAdded(Convert.ToInt64(e.Node.Name))
                event_ja = True

            Else
                e.Node.BackColor = Color.Transparent
                ' The id is removed from refids once; the colour is reset just before, so the node
                ' reads as unmarked.
                refids.Remove(Convert.ToInt64(e.Node.Name))
                RaiseEvent refRemoved(Convert.ToInt64(e.Node.Name))
                event_ja = True
            End If
            sender.HideSelection = True
            ' Clearing the selection lets a later click on the same node select it again and rerun
            ' the AfterSelect loader.
            sender.SelectedNode = Nothing
            sender.EndUpdate()
        End If
        ' Nothing is raised when the toggle was skipped during a collapse.
        If event_ja Then RaiseEvent Tree_chanded(Me, e)
    End Sub

    ' Verwendet Cache statt Datenbankabfrage
    Private Sub Loadsubtree_tree(sender As TreeView, e As EventArgs)
        ' Replaces a lone placeholder with the cached children. Each child that has children of
        ' its own gets a placeholder in turn, so loading stays one level at a time.
        If Not IsNothing(sender.SelectedNode) Then
            ' Prüfen ob placeholder Knoten vorhanden ist
            If sender.SelectedNode.Nodes.Count = 1 AndAlso sender.SelectedNode.Nodes(0).Name = "placeholder" Then
                ' Platzhalter-Knoten entfernen
                sender.SelectedNode.Nodes.Clear()

                ' Aus Cache laden statt Datenbankabfrage
                Dim parentEbeneId As Long = Convert.ToInt64(sender.SelectedNode.Name)
                Dim buttons = GetButtonsFromCache(parentEbeneId)

                For Each Ebene_intern As Strukturen.Daten_eintraege In buttons
                    ' Text für Ebene bauen
                    Dim Ebene_text As String = BuildEbeneText(Ebene_intern)

                    ' Neuen Node erstellen und Farbe setzen
                    Dim newnode As New TreeNode(Ebene_text) With {.Name = Ebene_intern.id.ToString}
                    SetNodeColor(newnode, Ebene_intern.id)
                    sender.SelectedNode.Nodes.Add(newnode)

                    ' Prüfen ob diese Ebene Kinder hat (für Platzhalter)
                    Dim kinderButtons = GetButtonsFromCache(Ebene_intern.id)
                    If kinderButtons.Count > 0 Then
                        newnode.Nodes.Add(New TreeNode("...wird geladen...") With {.Name = "placeholder"})
                    End If
                Next
            End If
            ' The placeholder is already gone at this point, so the BeforeExpand handler finds
            ' nothing left to load for this node.
            sender.SelectedNode.Expand()
            sender.SelectedNode = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Does the same one-level loading as Loadsubtree_tree for expansions that happen without a
    ''' selection, such as the plus sign or the keyboard.
    ''' </summary>
    Private Sub Expand_tree_before(sender As Object, e As System.Windows.Forms.TreeViewCancelEventArgs)
        ' PRÜFEN: Ist es ein Platzhalter?
        If e.Node IsNot Nothing AndAlso e.Node.Nodes.Count = 1 AndAlso e.Node.Nodes(0).Name = "placeholder" Then
            ' Platzhalter entfernen
            e.Node.Nodes.Clear()

            ' Aus Cache laden statt Datenbankabfrage
            Dim parentEbeneId As Long = Convert.ToInt64(e.Node.Name)
            ' A parent without a cache entry gets no children. The node is then left empty after
            ' its placeholder is removed.
            Dim buttons = GetButtonsFromCache(parentEbeneId)
            For Each Ebene_intern As Strukturen.Daten_eintraege In buttons
                ' Text für Ebene bauen
                Dim Ebene_text As String = BuildEbeneText(Ebene_intern)

                ' Neuen Node erstellen und Farbe setzen
                Dim newnode As New TreeNode(Ebene_text) With {.Name = Ebene_intern.id.ToString}
                SetNodeColor(newnode, Ebene_intern.id)
                e.Node.Nodes.Add(newnode)

                ' Prüfen ob diese Ebene Kinder hat (für Platzhalter)
                Dim kinderButtons = GetButtonsFromCache(Ebene_intern.id)
                If kinderButtons.Count > 0 Then
                    newnode.Nodes.Add(New TreeNode("...wird geladen...") With {.Name = "placeholder"})
                End If
            Next
        End If
    End Sub

    Private Sub Colapse_start_tree(sender As TreeView, e As EventArgs)
        ' Blocks Click_tree until AfterCollapse or AfterExpand clears the flag.
        colspassperre = True
    End Sub

    Private Sub Colapse_end_tree(sender As TreeView, e As EventArgs)
        colspassperre = False
    End Sub

    ''' <summary>
    ''' Returns the live list, so later double-clicks keep changing what the caller holds.
    ''' </summary>
    Public Function GetRef() As List(Of Long)
        Return refids
    End Function
#End Region

End Class
