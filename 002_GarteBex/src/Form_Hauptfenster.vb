' Main window that browses a tree of levels kept in a local cache database, one per license key,
' and shows each level's labels, child buttons, dropdowns and documents. The constructor opens the
' cache, and Load refreshes it, may show a notice and then builds the first level through
' EbeneLaden. EbeneLaden reads everything for a level into the shared ebene structure and fills
' the two panels with user controls. Button clicks call back into EbeneLaden, dropdown changes
' into selectChange, and document clicks into Dokument_click. Navigation state lives in
' aktuelleEbene and in the parallel lists zurückspeicher and zurückspeicher_titel, while timers
' and a background worker check for cache and program updates.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.IO
Imports System.Windows.Forms
Imports IxmeTo
Imports ZenviLia
Imports ZenviLia.Strukturen
Imports Newtonsoft

#End Region

Partial Public Class Form_Hauptfenster

#Region "Felder"

    ''' <summary>
    ''' Raised at the end of every EbeneLaden and selectChange with the level now shown, after all
    ''' new controls have been added.
    ''' </summary>
    Public Event HF_Reloaded(sender As Object, ebene As Long)
    Public Event HF_keypressed(sender As Object, e As KeyEventArgs)
    ''' <summary>
    ''' Used by Dokument_click to stamp a document before it is displayed.
    ''' </summary>
    Friend Pdf As New PDF

    ''' <summary>
    ''' Must be assigned before Load runs, because Load, the timers and every EbeneLaden call use it
    ''' for the key, version, admin flag and downloads.
    ''' </summary>
    Public Property Api As API
    ''' <summary>
    ''' Optional. When set, Load hides it and FormClosing closes it and ends the application.
    ''' </summary>
    Public Property FL As Form_lizenzpruefung
    ''' <summary>
    ''' Either "de" or "gb". It is passed to every created control and to GetLng, and
    ''' PictureBox_Sprache_Click switches it.
    ''' </summary>
    Friend Sprache As String = "de"
    ''' <summary>
    ''' Id of the level on screen, where 0 is the root. EbeneLaden sets it, and Load may preset it
    ''' from the command line.
    ''' </summary>
    Dim aktuelleEbene As Integer = 0
    ''' <summary>
    ''' Rebuilt on each EbeneLaden. selectChange reuses its dokumente list to redraw the level's
    ''' default documents.
    ''' </summary>
    Dim ebene As ZenviLia.Strukturen.Daten_einzelebene
    Friend zurückspeicher As New List(Of Integer)
    ''' <summary>
    ''' Always receives the same ids as zurückspeicher, in the same order. It is read only to build
    ''' the title text.
    ''' </summary>
    Friend zurückspeicher_titel As New List(Of Integer)
    ''' <summary>
    ''' Started by Load only when no program update was found at startup.
    ''' </summary>
    Dim WithEvents timer_update As New Timer
    Public database As Class_sqli
    ''' <summary>
    ''' Written on the background worker's thread and read by the next Timer_cacheupdate tick, so
    ''' the highlight shows the result of the previous check.
    ''' </summary>
    Dim updatevorhanden As Boolean = False
#End Region

#Region "Initialisieren"



    ''' <summary>
    ''' InitializeComponent runs before the key is checked, so an empty key throws only after the
    ''' designer controls exist. Api and FL are not set here; the caller assigns them before the
    ''' form loads.
    ''' </summary>
    Public Sub New(key As String)


        InitializeComponent()

        If String.IsNullOrWhiteSpace(key) Then
            Throw New ArgumentException("Der Schlüssel (key) darf nicht leer oder NULL sein.", NameOf(key))
        End If

        Application.DoEvents()

        ' Vollständiger Pfad zur Datenbankdatei
        Dim dbPfad As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Dravivex",
                                            key, $"dravivex_cache_{key}.db")
        ' Each license key gets its own folder and cache file, so caches of different licenses
        ' never share a database. For key "K" the file is
        ' <Documents>\Dravivex\K\dravivex_cache_K.db.
        Dim ordnerPfad As String = Path.GetDirectoryName(dbPfad)

        ' Überprüfen, ob das Verzeichnis existiert, und es ggf. erstellen
        If Not Directory.Exists(ordnerPfad) Then
            Directory.CreateDirectory(ordnerPfad)
        End If

        ' Every later method reads and writes through this one connection.
        database = New Class_sqli(dbPfad)
    End Sub

    ''' <summary>
    ''' Runs when the notice form is cancelled. It closes the database connection before closing the
    ''' form.
    ''' </summary>
    Private Sub exitapp()

        database.CloseConnection()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Asks the Api for a program update on each tick. A non-Nothing answer stops polling, and the
    ''' answer is not used any further.
    ''' </summary>
    Private Sub updatetimer() Handles timer_update.Tick
        Dim pUpdate = Api.programmupdate()
        If IsNothing(pUpdate) = False Then
            timer_update.Stop()


        End If
    End Sub

    ''' <summary>
    ''' The mouse back button (XButton1) acts like the back picture box. Load attaches this handler
    ''' to the form and its panels.
    ''' </summary>
    Private Sub Maus_zurück(sender As Object, e As MouseEventArgs)

        If e.Button = Windows.Forms.MouseButtons.XButton1 Then
            EbeneLaden(0, True)
        End If
    End Sub


    ''' <summary>
    ''' Has no declared return type, so callers receive the Integer boxed as Object.
    ''' </summary>
    Public Function GetAktuelleEbene()
        Return aktuelleEbene
    End Function


    Private Sub Form_Hauptfenster_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' When a license form exists, closing this window also closes that form and ends the
        ' application; without one, only this form closes. Application.Exit raises FormClosing
        ' again (Mono does so without a guard), and that call must not exit once more.
        If IsNothing(FL) = False AndAlso e.CloseReason <> CloseReason.ApplicationExitCall Then
            FL.Close()
            Application.Exit()
        End If

    End Sub

    ''' <summary>
    ''' Loads the root as forward navigation. Because the target is 0, nothing is pushed and the
    ''' back stack is kept, so Back stays enabled if it was enabled before.
    ''' </summary>
    Private Sub PictureBox_Home_Click(sender As Object, e As EventArgs) Handles PictureBox_Home.Click

        EbeneLaden(0)

    End Sub

    ''' <summary>
    ''' Matches the UC_Click signature of UserControl_button. It ignores sender and e and navigates
    ''' forward to the given level.
    ''' </summary>
    Public Sub EbeneLaden(sender As Object, e As EventArgs, _aktuelleEbene As Long)


        EbeneLaden(_aktuelleEbene)

    End Sub

    ''' <summary>
    ''' Main navigation. Going forward pushes the level being left unless the target is 0, the
    ''' level itself (a reload) or the top entry already equals it. Going back pops the top entry
    ''' and loads it. Example: 0 -&gt; 5 -&gt; 7 leaves [0, 5]; back loads 5 and leaves [0]; a
    ''' second back loads 0 and clears the stack and the titles.
    ''' </summary>
    Public Sub EbeneLaden(_aktuelleEbene As Long, Optional IstZurück As Boolean = False)


        If IstZurück Then

            ' With an empty stack, Back lands on the root.
            If zurückspeicher.Count = 0 Then
                _aktuelleEbene = 0
            Else
                ' Pops from both lists together so they keep the same length.
                _aktuelleEbene = zurückspeicher.Last()
                zurückspeicher.RemoveAt(zurückspeicher.Count - 1)
                zurückspeicher_titel.RemoveAt(zurückspeicher_titel.Count - 1)
            End If

            ' Reaching the root empties the back stack and the title list together, so the
            ' breadcrumb starts fresh and both stay the same length.
            If _aktuelleEbene = 0 Then
                zurückspeicher.Clear()
                zurückspeicher_titel.Clear()
            End If
        End If

        If Not IstZurück Then

            If _aktuelleEbene <> 0 AndAlso _aktuelleEbene <> aktuelleEbene Then


                ' The guard compares only with the top entry. Example: going from 0 to 5 gives
                ' [0]; Home returns to 0; going to 5 again finds top 0 equal to aktuelleEbene 0
                ' and pushes nothing.
                If zurückspeicher.Count > 0 Then

                    'zweimal hintereinander?
                    If zurückspeicher.Last() <> aktuelleEbene Then
                        zurückspeicher.Add(aktuelleEbene)
                        zurückspeicher_titel.Add(aktuelleEbene)
                    End If

                Else
                    zurückspeicher.Add(aktuelleEbene)
                    zurückspeicher_titel.Add(aktuelleEbene)
                End If

            End If

        End If


        'buttons schalten
        If zurückspeicher.Count = 0 Then
            PictureBox_zurück.Enabled = False
            PictureBox_zurück.BackColor = Color.LightGray
        Else
            PictureBox_zurück.Enabled = True
            PictureBox_zurück.BackColor = Color.Transparent
        End If

        ' Old controls are disposed before aktuelleEbene changes and before any new control is
        ' created.
        Reinigen()
        aktuelleEbene = _aktuelleEbene

        'Einstellungen von Fleche Laden
        ebene.ebene = database.getEinzelebene(_aktuelleEbene)
        ebene.buttons = New List(Of ZenviLia.Strukturen.Daten_eintraege)

        'Uberebenen Laden
        Dim _refreverse = database.GetEbeneRefsReverse(ebene.ebene.id)
        If IsNothing(_refreverse) = False Then
            For Each item In _refreverse.Rows

                ebene.buttons.Add(database.getEinzelebene(item("ebene_id")))

            Next
        End If


        'Dokumente laden
        ebene.dokumente = New List(Of Daten_dokumente)

        'alle ebenen laden
        Dim _übergeordneteEbenen = New List(Of Long)
        If _aktuelleEbene <> 0 Then

            Dim zielebene = _aktuelleEbene
            ' This walks up the parent chain until it reaches 0 or below, and the 0 itself is
            ' added. Example: level 7 with parent 5, and 5 with parent 0, gives [5, 0]. Every
            ' level on the chain needs at least one ref row; a level met a second time (levels
            ' that are each other's parents) ends the walk.
            Do While zielebene > 0

                ' Only the first ref row is followed, so a level with several parents takes
                ' inherited documents from one chain only.
                zielebene = database.GetEbeneRefs(zielebene).Rows(0)("ref_ebene_id")

                If _übergeordneteEbenen.Contains(zielebene) Then Exit Do
                _übergeordneteEbenen.Add(zielebene)

            Loop

        End If


        ' Documents of the level itself plus those of every ancestor found above. For the root the
        ' ancestor list is empty.
        Dim _tabledokumente = database.GetDokumenteByEbene(_aktuelleEbene, _übergeordneteEbenen)


        ' Behandle mehrere Dokumente, die dieser Ebene zugeordnet sind

        If IsNothing(_tabledokumente) = False Then
            For Each dokumentRow In _tabledokumente.Rows ' Hier wird jede DataRow behandelt
                Dim dokument As ZenviLia.Strukturen.Daten_dokumente
                dokument.dateiname = dokumentRow("dateiname")
                dokument.dateiart = dokumentRow("dateiart")
                dokument.id = dokumentRow("datei_id")
                dokument.size = dokumentRow("size")

                ' A missing text row or bad JSON leaves name at its default, and the document is
                ' still added.
                Try ' Zugriff auf die Tabelle über den Column-Namen
                    Dim _text_de = database.GetTexte("de", dokument.id, "datei").Rows(0)
                    Dim _text_gb = database.GetTexte("gb", dokument.id, "datei").Rows(0)

                    ' The display format comes from the German row's format JSON. Its texts are
                    ' then replaced by the plain inhalt of each language.
                    dokument.name = Json.JsonConvert.DeserializeObject(Of Daten_textformat)(_text_de("format").ToString)

                    dokument.name.text.lng_gb = _text_gb("inhalt")
                    dokument.name.text.lng_de = _text_de("inhalt")

                Catch ex As Exception
                End Try


                'Wird das Dokument noch woanders verwendet?
                dokument.ref = New List(Of Long)
                ' Collects every level that references this file; the list travels to the control
                ' inside Dokumenteninhalt.
                Dim _dateirefs As DataTable = database.GetDateiRefs_reverse(dokument.id)

                For Each _ebene As DataRow In _dateirefs.Rows
                    dokument.ref.Add(_ebene("ebene_id"))
                Next

                ebene.dokumente.Add(dokument)
            Next

        End If

        ' Erstellen der Datenstruktur für die Ebene mit Selects
        ebene.selects = New List(Of ZenviLia.Strukturen.Daten_selecteintraege)


        'DropDowlist laden laden
        Dim _selecttable = database.GetSelectsByEbene(_aktuelleEbene)

        If IsNothing(_selecttable) = False Then
            For Each _select In _selecttable.Rows
                Dim _selectmitdaten As New Daten_selecteintraege
                '-Kopfzeile (Oneselect)
                _selectmitdaten.oneselect = New Daten_oneselect
                _selectmitdaten.oneselect.text1 = New Daten_text
                _selectmitdaten.oneselect.text2 = New Daten_text
                _selectmitdaten.oneselect.icon = _select("icon_id")
                _selectmitdaten.oneselect.alpha = _select("alpha")
                _selectmitdaten.oneselect.r = _select("r")
                _selectmitdaten.oneselect.g = _select("g")
                _selectmitdaten.oneselect.b = _select("b")
                _selectmitdaten.oneselect.internebezeichnung = _select("internebezeichnung")

                ' Text1 and text2 are read per language. Only the German table is checked for
                ' Nothing, and the English one is read alongside it.
                Dim texttable1_de = database.GetTexte("de", _select("selects_id"), "select_field_text1")
                Dim texttable1_gb = database.GetTexte("gb", _select("selects_id"), "select_field_text1")

                If IsNothing(texttable1_de) = False Then
                    _selectmitdaten.oneselect.text1.lng_de = texttable1_de.Rows(0)("inhalt")
                    _selectmitdaten.oneselect.text1.lng_gb = texttable1_gb.Rows(0)("inhalt")
                End If

                Dim texttable2_de = database.GetTexte("de", _select("selects_id"), "select_field_text2")
                Dim texttable2_gb = database.GetTexte("gb", _select("selects_id"), "select_field_text2")

                If IsNothing(texttable2_de) = False Then
                    _selectmitdaten.oneselect.text2.lng_de = texttable2_de.Rows(0)("inhalt")
                    _selectmitdaten.oneselect.text2.lng_gb = texttable2_gb.Rows(0)("inhalt")
                End If

                ' Options are keyed by selects_content_id. A duplicate key makes Add throw, and
                ' the Try below then drops that option.
                _selectmitdaten.oneselect.options = New Dictionary(Of Long, Daten_oneselect_options)

                '-Optionen einfügen (onselect_options)
                Dim _tableselectoptionen = database.GetSelectsInhalt(_select("selects_id"))
                For Each _selectoption In _tableselectoptionen.Rows
                    ' Each option has its own Try, so an option lacking a text row is skipped
                    ' while its siblings are kept.
                    Try
                        Dim _selectoptionsdate As Daten_oneselect_options
                        _selectoptionsdate.text = New Daten_text

                        Dim _selectoptiontable_de = database.GetTexte("de", _selectoption("selects_content_id"), "select_text")
                        Dim _selectoptiontable_gb = database.GetTexte("gb", _selectoption("selects_content_id"), "select_text")

                        _selectoptionsdate.text.lng_de = _selectoptiontable_de.Rows(0)("inhalt")
                        _selectoptionsdate.text.lng_gb = _selectoptiontable_gb.Rows(0)("inhalt")

                        _selectoptionsdate.dateien = New List(Of Long)

                        ' Each option carries the file ids it adds. selectChange later collects
                        ' them from the controls through getaktuelledateien.
                        Dim _selectoptiontable_dateien = database.GetSelectsInhaltDateien(_selectoption("selects_content_id"))
                        For Each _selectoptiontable_dateirow In _selectoptiontable_dateien.Rows
                            _selectoptionsdate.dateien.Add(_selectoptiontable_dateirow("datei_id"))
                        Next

                        _selectmitdaten.oneselect.options.Add(_selectoption("selects_content_id"), _selectoptionsdate)

                    Catch ex As Exception
                    End Try
                Next

                ebene.selects.Add(_selectmitdaten)
            Next
        End If


        ' The panel takes the level's ARGB colour. FromArgb throws if any component lies outside 0
        ' to 255.
        FlowLayoutPanel_ebene.BackColor = Color.FromArgb(ebene.ebene.ebene.alpha, ebene.ebene.ebene.r, ebene.ebene.ebene.g,
                                                         ebene.ebene.ebene.b)

        Dim ebenentext = ""

        'Gehe alle Ebenen durch die wir schon geöffnet hatten
        If zurückspeicher_titel.Count > 0 Then
            ' Adds one "->" segment with its level's name per remembered entry (the root has none);
            ' the "=>" segment below always closes the text.
            For Each _Ebene As Integer In zurückspeicher_titel
                ebenentext &= "->" & GetLng(Sprache, database.getEinzelebene(_Ebene).name)
#Disable Warning BC42016 ' Umwandlung von "Integer" in "String".
            Next

        End If

        ' Example: titles [0, 5] while showing level 7 give "->N0->N5=>N7", where Nx is the level
        ' name in the current language.
        ebenentext &= "=>" & GetLng(Sprache, ebene.ebene.name)

#Enable Warning BC42016 ' Umwandlung von "Integer" in "String".

        ' Admins see the level id in both the title bar and Label_Admin; other users see only the
        ' breadcrumb. The timestamp is the cache's latest change.
        If Api.GetAdmin() Then
            Me.Text = "easyVERSION 6." & Api.GetVersion() & " (" & database.getLatestChanges().ToString("dd.MM.yyyy HH:mm") & ") " & " ->[" & aktuelleEbene & "]" & ebenentext
            Label_Admin.Text = "(" & database.getLatestChanges().ToString("dd.MM.yyyy HH:mm") & ") " & " ->[" & aktuelleEbene & "]" & ebenentext
            Label_Admin.Visible = True
        Else
            Me.Text = "easyVERSION 6." & Api.GetVersion() & " (" & database.getLatestChanges().ToString("dd.MM.yyyy HH:mm") & ") " & "->" & ebenentext
        End If


        'Neue Objekte Erstellen
        Dim c As Integer = 0


        If IsNothing(ebene.ebene.ebenentexte) = False Then
            For Each _ebenentext In ebene.ebene.ebenentexte

                Dim rahmengröße As New Size
                ' The label spans the panel width minus its own x offset. Example: a panel 800
                ' wide and x 40 give 760, with a fixed height of 100.
                rahmengröße.Width = FlowLayoutPanel_ebene.Width - _ebenentext.x
                rahmengröße.Height = 100

                Dim Label = New UserControl_Label With {.labelinhalt = _ebenentext, .Sprache = Sprache, .Api = Api,
                                                        .Ebene_id = ebene.ebene.id, .Size = rahmengröße, .Labelnummer = c}
                FlowLayoutPanel_ebene.Controls.Add(Label)
                c = c + 1
            Next

        End If

        If IsNothing(ebene.buttons) = False Then
            For Each _button In ebene.buttons
                Dim Waehler = New UserControl_button With {.Buttoninhalt = _button, .Sprache = Sprache, .Api = Api}
                ' Each button is wired to the three-argument overload, so clicking it is forward
                ' navigation.
                AddHandler Waehler.UC_Click, AddressOf EbeneLaden
                FlowLayoutPanel_ebene.Controls.Add(Waehler)
            Next
        End If

        If IsNothing(ebene.selects) = False Then
            For Each _select In ebene.selects

                Dim Waehler = New UserControl_select With {.Buttoninhalt = _select, .Sprache = Sprache, .Api = Api}
                AddHandler Waehler.UC_Change, AddressOf selectChange

                FlowLayoutPanel_ebene.Controls.Add(Waehler)
            Next
        End If

        ' Documents are stacked at y = count*(height+10)+10. Example: with height 50, the third
        ' document sits at 2*60+10 = 130.
        Dim count = 0
        If IsNothing(ebene.dokumente) = False Then
            For Each _dateiinhalt As ZenviLia.Strukturen.Daten_dokumente In ebene.dokumente

                Dim _dokument = New UserControl_dokument With {.Sprache = Sprache, .Api = Api, .Dokumenteninhalt = _dateiinhalt}
                _dokument.Location = New Point(10, count * (_dokument.Height() + 10) + 10)

                AddHandler _dokument.UC_Click, AddressOf Dokument_click

                Panel_dokumente.Controls.Add(_dokument)

                count = count + 1
            Next

        End If

        RaiseEvent HF_Reloaded(Me, aktuelleEbene)

    End Sub

    ''' <summary>
    ''' Rebuilds the document panel whenever any dropdown changes. It takes the changed select from
    ''' the ComboBox's parent, redraws the level's defaults, then adds the files currently chosen in
    ''' every select on the level. Every document drawn here, defaults included, is tagged with the
    ''' changed select's internebezeichnung.
    ''' </summary>
    Private Sub selectChange(sender As Object, e As EventArgs, dateien As List(Of Long))

        Dim SelectValue As ComboBox = CType(sender, ComboBox)
        Dim MyControl As UserControl_select = CType(SelectValue.Parent(), UserControl_select)

        'löscht vorhandene Dokumente

        Dim count = 0
        ' ToList copies the controls first, because disposing one removes it from the collection
        ' being enumerated. The cast throws if the panel holds any other control type.
        For Each _oldcontroll As UserControl_dokument In Panel_dokumente.Controls.Cast(Of UserControl_dokument)().ToList()
            _oldcontroll.Dispose()
        Next

        'fügt die defaultdokumente an.

        If IsNothing(ebene.dokumente) = False Then
            For Each _dateiinhalt As ZenviLia.Strukturen.Daten_dokumente In ebene.dokumente

                Dim _dokument = New UserControl_dokument With {
                    .Sprache = Sprache, .Api = Api, .Dokumenteninhalt = _dateiinhalt, .quelltyp = MyControl.Buttoninhalt.oneselect.internebezeichnung}
                _dokument.Location = New Point(10, count * (_dokument.Height() + 10) + 10)

                AddHandler _dokument.UC_Click, AddressOf Dokument_click

                Panel_dokumente.Controls.Add(_dokument)

                count = count + 1
            Next
        End If

        Dim neueDateilist As New List(Of Long)

        ' Reads every select on the level, not only the changed one. A file chosen in two selects
        ' is therefore added twice.
        For Each uc As UserControl_select In FlowLayoutPanel_ebene.Controls.OfType(Of UserControl_select)()

            For Each _datei In uc.getaktuelledateien()

                neueDateilist.Add(_datei)

            Next

        Next

        ' fügt die neuen Hinzu

        If IsNothing(neueDateilist) = False Then
            For Each _datei In neueDateilist

                Try

                    ' If a file id has no row, the message shows the id and the loop continues.
                    ' count is not advanced, so no gap is left.
                    Dim _dateiinhalt = getDatei(_datei)


                    Dim neuesDokument = New UserControl_dokument With {
                    .Sprache = Sprache, .Api = Api, .Dokumenteninhalt = _dateiinhalt, .quelltyp = MyControl.Buttoninhalt.oneselect.internebezeichnung}
                    neuesDokument.Location = New Point(10, count * (neuesDokument.Height() + 10) + 10)

                    AddHandler neuesDokument.UC_Click, AddressOf Dokument_click

                    Panel_dokumente.Controls.Add(neuesDokument)

                    count = count + 1
                Catch ex As Exception
                    MsgBox(String.Format(LanguageManager.Instance.GetText(
                                             "Form_Hauptfenster.Message.CannotLoadFile", "Kann die Datei mit der ID: {0} nicht Laden"),
                                         _datei))
                End Try

            Next
        End If


        RaiseEvent HF_Reloaded(Me, aktuelleEbene)


    End Sub

    ''' <summary>
    ''' Builds a document entry from the cache row with the same text handling as EbeneLaden. Its
    ''' ref list is left unset.
    ''' </summary>
    Private Function getDatei(datei_id As Long) As ZenviLia.Strukturen.Daten_dokumente

        ' Rows(0) throws when the id has no row, and callers catch this.
        Dim _dateirow As DataRow = database.GetDokument(datei_id).Rows(0)
        Dim _dateiinhalt As ZenviLia.Strukturen.Daten_dokumente


        _dateiinhalt.dateiart = _dateirow("dateiart")
        _dateiinhalt.id = _dateirow("datei_id")
        _dateiinhalt.dateiname = _dateirow("dateiname")
        _dateiinhalt.size = _dateirow("size")

        Try ' Zugriff auf die Tabelle über den Column-Namen
            Dim _text_de = database.GetTexte("de", _dateiinhalt.id, "datei").Rows(0)
            Dim _text_gb = database.GetTexte("gb", _dateiinhalt.id, "datei").Rows(0)

            _dateiinhalt.name = Json.JsonConvert.DeserializeObject(Of Daten_textformat)(_text_de("format").ToString)

            _dateiinhalt.name.text.lng_gb = _text_gb("inhalt")
            _dateiinhalt.name.text.lng_de = _text_de("inhalt")

        Catch ex As Exception
        End Try

        Return _dateiinhalt

    End Function


    ''' <summary>
    ''' Fetches the file through the Api and stamps it with the name of the first customer row for
    ''' the license key. It then opens a non-modal window titled with the name; each click opens
    ''' another window.
    ''' </summary>
    Private Sub Dokument_click(dokumentenid As Long, name As String)


        Dim _dokument As Stream = Api.GetDokument(getDatei(dokumentenid))


        ' Lizensnehmer
        Dim lizenznehmer = database.GetKundenByLicense(Api.GetSchlüssel()).Rows(0)


        'Stempel hinzufügen

        Dim vorlage As Stream = Pdf.InfoPDFErstellen(_dokument, lizenznehmer("name"))

        Dim dokumentfenster = New Form_Dokument With {.Dokumenteninhalt = vorlage, .Text = name}

        dokumentfenster.Show()


    End Sub


    ''' <summary>
    ''' Empties both panels. EbeneLaden calls this before building a new level.
    ''' </summary>
    Public Sub Reinigen()

        Reinige_ebene()
        Reinige_dokumente()

    End Sub

    Public Sub Reinige_ebene()

        ' Disposing a control removes it from Controls during the For Each, which ends or breaks
        ' the enumeration. The outer loop repeats and the Try absorbs the error until the panel is
        ' empty.
        Do While FlowLayoutPanel_ebene.Controls.Count > 0

            Try

                For Each item In FlowLayoutPanel_ebene.Controls
                    item.dispose
                Next

            Catch ex As Exception

            End Try


        Loop

    End Sub

    ''' <summary>
    ''' Uses the same repeat-until-empty disposal as Reinige_ebene, for the document panel.
    ''' </summary>
    Public Sub Reinige_dokumente()

        Do While Panel_dokumente.Controls.Count > 0

            Try

                For Each item In Panel_dokumente.Controls
                    item.dispose
                Next
            Catch ex As Exception

            End Try


        Loop

    End Sub
#End Region


    ''' <summary>
    ''' Any value other than "de" or "gb" is left unchanged. The reload targets the current level,
    ''' so nothing is pushed.
    ''' </summary>
    Private Sub PictureBox_Sprache_Click(sender As Object, e As EventArgs) Handles PictureBox_Sprache.Click

        If Sprache = "de" Then
            PictureBox_Sprache.Image = My.Resources.GH_englisch
            Sprache = "gb"
        ElseIf Sprache = "gb" Then
            PictureBox_Sprache.Image = My.Resources.GH_deutsch
            Sprache = "de"
        End If

        EbeneLaden(aktuelleEbene)


    End Sub

    ''' <summary>
    ''' The 0 argument is ignored, because Back takes its target from the stack.
    ''' </summary>
    Private Sub PictureBox_zurück_Click(sender As Object, e As EventArgs) Handles PictureBox_zurück.Click

        EbeneLaden(0, True)

    End Sub
    Private Sub PictureBox_Impressum_Click(sender As Object, e As EventArgs) Handles PictureBox_Impressum.Click

        Seite_öffnen("https://www.dravivex.example/impressum")

    End Sub

    Private Sub PictureBox_Hilfe_Click(sender As Object, e As EventArgs) Handles PictureBox_Hilfe.Click

        Seite_öffnen("https://app.dravivex.example/software/documents/")

    End Sub

    ''' <summary>
    ''' Opens a web page. Where the runtime does not hand an address on (Mono), the desktop's
    ''' opener is started instead.
    ''' </summary>
    Private Sub Seite_öffnen(adresse As String)
        ' Only Win32Exception triggers the fallback. Any other exception propagates to the click
        ' handler.
        Try
            System.Diagnostics.Process.Start(adresse)
        Catch ex As Win32Exception
            System.Diagnostics.Process.Start("xdg-open", adresse)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a check only when none is running, then colours the button from the previous result.
    ''' Setting BackColor to Nothing returns it to its default colour.
    ''' </summary>
    Private Sub Timer_cacheupdate_Tick(sender As Object, e As EventArgs) Handles Timer_cacheupdate.Tick

        'Startet einen Hintergrund-Thread, in dem das Updatechecken passiert.
        If BackgroundWorker_cacheupdate.IsBusy <> True Then

            BackgroundWorker_cacheupdate.RunWorkerAsync()

        End If

        If updatevorhanden Then
            PictureBox_Aktuallisieren.BackColor = Color.LightSalmon

        Else

            PictureBox_Aktuallisieren.BackColor = Nothing

        End If

    End Sub

    Private Sub Form_Hauptfenster_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Giebt die Taste an alle UCs weiter
        RaiseEvent HF_keypressed(sender, e)
    End Sub


    ''' <summary>
    ''' Runs on the worker's thread and queries both the Api and the cache database from there.
    ''' </summary>
    Private Sub BackgroundWorker_cacheupdate_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker_cacheupdate.DoWork
        ' A server stand newer than the cache's latest change means the cache is out of date.
        updatevorhanden = Api.update.GetCacheTime() > database.getLatestChanges()

    End Sub

    ''' <summary>
    ''' The cache is refreshed before anything is built. The remaining order is: hide FL, arm the
    ''' update poll, show the notice if needed, handle the command line, load the first level, then
    ''' attach the mouse handlers and start the cache timer.
    ''' </summary>
    Private Async Sub Form_Hauptfenster_Load(sender As Object, e As EventArgs) Handles Me.Load


        ' The key is fetched first because notice confirmation is stored per license.
        Dim Schlüssel As String = Api.GetSchlüssel()

        Await database.datenupdate(sender, e)

        Try

            If IsNothing(FL) = False Then
                FL.Visible = False
            End If

        Catch ex As Exception

        End Try

        Try
            'Prüft, ob ein neues Programmupdate vorhanden ist... Wenn man keins bekommt, daann wir für 10 Minuten die Suche pausiert.
            If IsNothing(Api.programmupdate) Then

                timer_update.Interval = 10 * 60000
                timer_update.Start()
            End If


        Catch ex As Exception

        End Try

        'Hinweisseite anzeigen

        If database.IsCurrentHinweisConfirmedForLicense(Schlüssel) = False Then

            Try
                Dim hinweisForm As New Form_Hinweis
                ' Cancelling the notice runs exitapp. ShowDialog blocks loading until the notice
                ' is closed; Mono ignores exitapp's Close while the notice is still up, so a notice
                ' left unconfirmed closes the window here, and no level is built.
                AddHandler hinweisForm.UC_hinweis_cancled, AddressOf exitapp
                hinweisForm.database = database
                hinweisForm.Api = Api
                hinweisForm.ShowDialog()
                If hinweisForm.bestaetigungoffen Then Me.Close() : Exit Sub

            Catch ex As Exception

                ' Any error while showing the notice ends the application.
                Application.Exit()

            End Try

        End If

        'Bei Changeevent Titel neuschreiben
        AddHandler LanguageManager.Instance.LanguageChanged, AddressOf OnLanguageChanged

        ' args(0) is the program path, so Count > 2 means at least two arguments were passed and
        ' the second one is used.
        Dim args() As String = Environment.GetCommandLineArgs()

        If args.Count > 2 Then
            ' Versuchen als Ebene: die Zeichen: "ev6://" ", "/" löschen.
            aktuelleEbene = args(2).Replace("ev6://", "").Replace("/", "")
            Dim msg = String.Format(
                LanguageManager.Instance.GetText(
                    "Form_Hauptfenster.Message.JumpToLevel", "Springe direkt zu ebene: {0}"), aktuelleEbene)


            MsgBox(msg)
        End If

        ' With a command-line level such as 42, aktuelleEbene already equals the target, so
        ' nothing is pushed. Back stays disabled and, when used, goes to 0.
        EbeneLaden(aktuelleEbene)

        ' These handlers fire only on the bare form and panel surfaces, not on the child controls
        ' placed on them.
        AddHandler Me.MouseDown, AddressOf Maus_zurück
        AddHandler Panel_dokumente.MouseDown, AddressOf Maus_zurück
        AddHandler Panel_menue.MouseDown, AddressOf Maus_zurück
        AddHandler FlowLayoutPanel_ebene.MouseDown, AddressOf Maus_zurück

        Timer_cacheupdate.Start()


    End Sub

    ''' <summary>
    ''' Shows a progress form, refreshes the cache, then downloads every document and then every
    ''' icon through the Api one after another, and finally reloads the current level.
    ''' </summary>
    Private Async Sub PictureBox_Aktuallisieren_Click(sender As Object, e As EventArgs) Handles PictureBox_Aktuallisieren.Click

        Dim fortschritt As Integer = 3
        Dim bittewarten As New Form_bittewarten
        bittewarten.SetMax(3)
        bittewarten.Show()
        Application.DoEvents()

        'Cache aktualisieren
        Await database.datenupdate(sender, e)
        bittewarten.SetAktuell(1, Nothing)
        Application.DoEvents()

        'Dokumente laden
        Try
            Dim _tabledokumente As DataTable = database.GetDokumente()
            If IsNothing(_tabledokumente) = False AndAlso _tabledokumente.Rows.Count > 0 Then

                bittewarten.SetMax(_tabledokumente.Rows.Count)
                bittewarten.SetAktuell(0, "Lade Dokumente...")
                Application.DoEvents()

                For Each dokumentRow As DataRow In _tabledokumente.Rows
                    Dim datei_id As Long = Convert.ToInt64(dokumentRow("datei_id"))
                    bittewarten.SetAktuell(fortschritt, Nothing)
                    fortschritt = fortschritt + 1
                    Application.DoEvents()

                    Dim _dokument As New ZenviLia.Strukturen.Daten_dokumente
                    _dokument.id = datei_id
                    _dokument.dateiname = dokumentRow("dateiname").ToString()
                    _dokument.dateiart = dokumentRow("dateiart").ToString()
                    ' Narrowing to Integer throws OverflowException above the Int32 range. The
                    ' outer Try then ends the document loop, and the icons are still tried.
                    _dokument.size = CInt(Convert.ToInt64(dokumentRow("size")))

                    ' The returned value is not kept. Awaiting each call on the thread pool keeps
                    ' the window responsive while the downloads run in sequence.
                    Await Task.Run(Sub() Api.GetDokument(_dokument))
                Next

            End If
        Catch ex As Exception
        End Try

        'Icons laden
        Try
            Dim _tableicons As DataTable = database.GetIcons()
            If IsNothing(_tableicons) = False AndAlso _tableicons.Rows.Count > 0 Then

                ' The counter restarts at 0 for icons, while for documents it continued from 3.
                fortschritt = 0
                bittewarten.SetAktuell(fortschritt, Nothing)
                bittewarten.SetMax(_tableicons.Rows.Count)
                bittewarten.SetAktuell(0, "Lade Icons...")
                Application.DoEvents()

                For Each iconRow As DataRow In _tableicons.Rows
                    Dim icon_id As Long = Convert.ToInt64(iconRow("icon_id"))
                    bittewarten.SetAktuell(fortschritt, Nothing)
                    fortschritt = fortschritt + 1
                    Application.DoEvents()

                    Dim _icon As New ZenviLia.Strukturen.Daten_icon
                    _icon.id = icon_id
                    _icon.dateiname = iconRow("dateiname").ToString()
                    _icon.dateiart = iconRow("dateiart").ToString()
                    _icon.size = CInt(Convert.ToInt64(iconRow("size")))

                    Await Task.Run(Sub() Api.GetIcon(_icon))
                Next

            End If
        Catch ex As Exception
        End Try

        bittewarten.Ende()
        ' Reloads the level on screen without touching the back stack.
        EbeneLaden(aktuelleEbene)

    End Sub

    ''' <summary>
    ''' Rewrites the window title after a language change. Here the breadcrumb lists the raw level
    ''' ids from zurückspeicher_titel rather than their names. Label_Admin is written whenever the
    ''' level is above 0, whatever the admin flag, and every exception is swallowed.
    ''' </summary>
    Private Sub OnLanguageChanged()

        If Not Me.IsHandleCreated Then

            ' Handle ist noch nicht erstellt, daher kann ein Invoke nicht verwendet werden

            Return

        End If


        Try


            'Anpassung der Texte

            Dim ebenentext = ""


            'Gehe alle Ebenen durch die wir schon geöffnet hatten
            If zurückspeicher_titel.Count > 0 Then
                For x As Integer = 0 To zurückspeicher_titel.Count - 1
                    ebenentext &= " -> " & zurückspeicher_titel(x)

                Next

            End If

            If aktuelleEbene > 0 Then
                Me.Text = "easyVERSION 6." & Api.GetVersion() & " (" & database.getLatestChanges().ToString("dd.MM.yyyy HH:mm") & ")  ->[" & aktuelleEbene & "]" & ebenentext
                Label_Admin.Text = "(" & database.getLatestChanges().ToString("dd.MM.yyyy HH:mm") & ")  ->[" & aktuelleEbene & "]" & ebenentext
            Else
                Me.Text = "easyVERSION 6." & Api.GetVersion() & " (" & database.getLatestChanges().ToString("dd.MM.yyyy HH:mm") & ") ->" & ebenentext
            End If

        Catch ex As Exception

        End Try

    End Sub


End Class
