' Lists the license keys read at startup in a list box and opens the main window for the chosen
' key. This happens when the button is clicked or, if exactly one key is read, automatically
' through a short timer. Load does all the setup (language handler, timer handler, key list, first
' selection) before Weiter can run, because Weiter reads the selected list entry. Weiter builds
' the main window, sets its database to the active key, creates the API object over that database,
' and passes both the API and this form to the main window, then hides this form. Failing to read
' keys, or finding only blank ones, ends the application.
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Public Class Form_lizenzpruefung
    ''' <summary>
    ''' Created with empty arguments so the field is not Nothing before Weiter replaces it with an
    ''' API bound to the chosen key.
    ''' </summary>
    Friend Api As New ZenviLia.API("", "", Nothing)
    Friend Hauptfenster As Form_Hauptfenster
    Friend Wibu As ZenviLia.Wibu
    Friend Timerweiter As New Timer
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Call Weiter()

    End Sub

    Private Sub Form_lizenzpruefung_Load(sender As Object, e As EventArgs) Handles Me.Load
        AddHandler IxmeTo.LanguageManager.Instance.LanguageChanged, AddressOf OnLanguageChanged
        ApplyLanguage()

        Dim cmds As String() = System.Environment.GetCommandLineArgs
        If My.Settings.debug Then
            For Each cmd In cmds
                MsgBox(String.Format(IxmeTo.LanguageManager.Instance.GetText("Form_lizenzpruefung.Message.Debug", "debug: {0}"), cmd))
            Next
            If cmds.Count > 2 Then MsgBox(String.Format(IxmeTo.LanguageManager.Instance.GetText("Form_lizenzpruefung.Message.DebugJump", "DEBUG: Springe direkt zu ebene: {0}"), cmds(2).Replace("ev6://", "").Replace("/", "")))
        End If

        ' The tick is handled through the message loop, so with 10 ms Weiter runs only after Load
        ' has returned.
        Timerweiter.Interval = 10
        AddHandler Timerweiter.Tick, Sub()
                                         Call Weiter()

                                     End Sub

        ' Exit Sub keeps the rest of Load from using a key object that was never created.
        Try
            Wibu = New ZenviLia.Wibu
        Catch ex As Exception
            MsgBox(ex.Message)
            Application.Exit()
            Exit Sub
        End Try

        ' Applies process-wide to later requests made through ServicePointManager.
        ServicePointManager.Expect100Continue = True
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        ListBox_Lizenzen.Items.Clear()
        ' Nothing or an empty array ends the program here, and the later count check also ends it
        ' when every entry is blank.
        Dim liste = Wibu.GetKey
        If liste Is Nothing OrElse liste.Length = 0 Then
            MsgBox(IxmeTo.LanguageManager.Instance.GetText("Form_lizenzpruefung.Message.NoKeysFound", "Keine Lizenzen gefunden"), vbCritical)
            Application.Exit()
            Exit Sub
        End If
        ' Lizenzen in ListBox eintragen
        For Each lizenz As String In liste
            If Not String.IsNullOrWhiteSpace(lizenz) Then
                ListBox_Lizenzen.Items.Add(lizenz)
            End If
        Next
        
        ' Prüfen, ob überhaupt Einträge hinzugefügt wurden
        If ListBox_Lizenzen.Items.Count = 0 Then
            MsgBox(IxmeTo.LanguageManager.Instance.GetText("Form_lizenzpruefung.Message.NoValidLicenses", "Keine gültigen Lizenzen gefunden"), vbCritical)
            Application.Exit()
            Exit Sub
        End If
        
        ' At least one item exists at this point, so selecting the first one gives Weiter a key
        ' even without user action.
        Try
            ' Auswahl setzen, wenn Items vorhanden sind
            ListBox_Lizenzen.SelectedIndex = 0
        Catch ex As Exception
        End Try
        
        ' GetKey is read again and raw entries are counted, blanks included: two entries with one
        ' blank give 2, so there is no automatic continue although only one key is listed.
        Try
            If Wibu.GetKey.Count = 1 Then
                Timerweiter.Start()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub
    Function Zertifikat(sender As Object, certificate As X509Certificate, chain As X509Chain, sslPolicyErrors As SslPolicyErrors)
        If IsNothing(sslPolicyErrors) Then

        End If
        Return sslPolicyErrors = SslPolicyErrors.None

    End Function
    Public Function AcceptAllCertifications(sender As Object, certification As X509Certificate, chain As X509Chain, sslPolicyErrors As SslPolicyErrors) As Boolean
        Return sslPolicyErrors = SslPolicyErrors.None
    End Function
    ''' <summary>
    ''' Stopping the timer first means a timer-started run happens once. On a missing or blank
    ''' selection the form stays usable for another choice.
    ''' </summary>
    Private Sub Weiter()
        ' Stoppe den Timer
        Timerweiter.Stop()
        
        Dim lizenz = ListBox_Lizenzen.SelectedItem
        
        ' Prüfen, ob ein Element ausgewählt wurde
        If lizenz Is Nothing Then
            MsgBox(IxmeTo.LanguageManager.Instance.GetText("Form_lizenzpruefung.Message.NoLicenseSelected", "Bitte wählen Sie eine Lizenz aus"), vbExclamation)
            Me.UseWaitCursor = False
            Exit Sub
        End If
        
        ' Den ausgewählten Lizenzeintrag holen und sicherstellen, dass es sich um einen String handelt
        Dim lizenzSchluessel As String = lizenz.ToString().Trim()
        
        ' Sicherstellen, dass der Schlüssel nicht leer ist
        If String.IsNullOrWhiteSpace(lizenzSchluessel) Then
            MsgBox(IxmeTo.LanguageManager.Instance.GetText("Form_lizenzpruefung.Message.InvalidLicenseKey", "Die ausgewählte Lizenz ist ungültig"), vbExclamation)
            Me.UseWaitCursor = False
            Exit Sub
        End If
        
        ' Cursor auf Wait setzen, während Initialisierung stattfindet
        Me.UseWaitCursor = True
        
        ' The database gets the key before the API is built from it, and Api and FL are set before
        ' Show, so both are already assigned when the main window loads.
        Try
            Hauptfenster = New Form_Hauptfenster(lizenzSchluessel)
            Hauptfenster.database.setActualKey(lizenzSchluessel)
            Api = New ZenviLia.API("https://license-server.example", lizenzSchluessel, Hauptfenster.database)
            Hauptfenster.Api = Api
            Hauptfenster.FL = Me
            Hauptfenster.Show()
            ' Hidden rather than closed, so the object passed as FL keeps existing.
            Me.Visible = False
            
        Catch ex As Exception
            ' Cursor freigeben bei Fehler
            Me.UseWaitCursor = False
            MsgBox(String.Format(IxmeTo.LanguageManager.Instance.GetText("Form_lizenzpruefung.Message.InitError", "Fehler beim Initialisieren: {0}"), ex.Message), vbCritical)
            Exit Sub
        End Try
        
        ' Cursor wieder freigeben
        Me.UseWaitCursor = False
    End Sub
    ''' <summary>
    ''' Registered in Load, so the texts follow every later language change.
    ''' </summary>
    Private Sub OnLanguageChanged()
        ApplyLanguage()
    End Sub
    Private Sub ApplyLanguage()
        Me.Text = IxmeTo.LanguageManager.Instance.GetText("Form_lizenzpruefung.Title", "License Check")
        Button1.Text = IxmeTo.LanguageManager.Instance.GetText("Form_lizenzpruefung.Button_Retry.Text", "Select License")
        
    End Sub
End Class
