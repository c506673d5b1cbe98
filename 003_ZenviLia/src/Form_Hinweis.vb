' Shows a usage notice loaded from the database and asks the user to confirm it before the program
' goes on. Load fetches the notice row and shows it in German or English according to the current
' language. The flag pictures and later LanguageChanged events run the same sprache routine again.
' Accepting clears bestaetigungoffen before sending the row's id through the API, so the close
' that follows is not counted as a refusal. Columns 0, 2 and 3 of the first row hold the id, the
' German content and the English content.
Imports IxmeTo

Public Class Form_Hinweis

    Public Property Api As API

    Public Property database As Class_sqli
    Private hinweisdaten As DataTable
    ''' <summary>
    ''' Stays True until the accept button is clicked; FormClosing reads it to tell a refusal from
    ''' an acceptance.
    ''' </summary>
    Public bestaetigungoffen = True
    ''' <summary>
    ''' Raised only from FormClosing while bestaetigungoffen is still True, so the owner can react
    ''' to a refusal.
    ''' </summary>
    Public Event UC_hinweis_cancled(sender As Object, e As EventArgs)
    Private Sub CheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged, CheckBox1.CheckedChanged
        ' Both boxes must be ticked to enable the button, and unticking either one disables it
        ' again.
        Button_akzeptieren.Enabled = CheckBox1.Checked And CheckBox2.Checked
    End Sub

    Private Sub Form_Hinweis_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Einmaliges Abonnement auf den LanguageChanged-Event
        AddHandler LanguageManager.Instance.LanguageChanged, AddressOf OnLanguageChanged

        ' Must be loaded before any sprache call, since sprache reads columns 2 and 3 of the first
        ' row.
        hinweisdaten = database.GetCurrentHinweisForDialog()
        Dim currentLanguage As LanguageData = LanguageManager.Instance.CurrentLanguage
        If currentLanguage IsNot Nothing Then
            ' Only the two English codes select "gb"; every other code, and a missing current
            ' language, falls back to German.
            Select Case currentLanguage.LanguageCode
                Case "en-US", "en-GB"
                    sprache("gb")
                Case Else
                    sprache("de")
            End Select
        Else
            sprache("de")
        End If
    End Sub

    Private Sub PictureBox_deutsch_Click(sender As Object, e As EventArgs) Handles PictureBox_deutsch.Click
        sprache("de")
    End Sub

    Private Sub PictureBox_englisch_Click(sender As Object, e As EventArgs) Handles PictureBox_englisch.Click
        sprache("gb")
    End Sub

    Private Sub Button_akzeptieren_Click(sender As Object, e As EventArgs) Handles Button_akzeptieren.Click
        'Bestatigung erhalten
        bestaetigungoffen = False
        ' Column 0 of the first row is converted to Long and sent as the notice id. The flag was
        ' already cleared, so the close that follows counts as accepted even when the send fails;
        ' the message says the notice will show again next start.
        If Api.update.SendHinweis(CLng(hinweisdaten.Rows(0)(0))) = True Then
            MsgBox(LanguageManager.Instance.GetText("Form_Hinweis.Message.Success", "Erfolgreich gespeichert" & vbNewLine & vbNewLine & "Successfully saved"))
            Me.Close()
        Else
            MsgBox(LanguageManager.Instance.GetText("Form_Hinweis.Message.SaveError", "Wir konnten es nicht bei der Dravivex AG Speichern, villeicht haben Sie keine Internetverbindung. beim nächsten Programmstart werden Sie den hinweis erneut erhalten." & vbNewLine & vbNewLine & "We could not save it at Dravivex AG, perhaps you do not have an internet connection. the next time you start the programme, you will receive the message again."))
            Me.Close()
        End If
    End Sub

    Private Sub Form_Hinweis_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Any close before Button_akzeptieren is clicked counts as a refusal. The close itself is
        ' never cancelled; the event only tells the caller. The language manager lives on, so the
        ' closed form leaves its LanguageChanged event.
        RemoveHandler LanguageManager.Instance.LanguageChanged, AddressOf OnLanguageChanged
        If bestaetigungoffen Then
            MsgBox(LanguageManager.Instance.GetText("Form_Hinweis.Message.CloseWithoutConfirmation", "Ohne Bestätigung wird das Programm nun geschlossen" & vbNewLine & "Without confirmation the programme is now closed"))
            RaiseEvent UC_hinweis_cancled(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Only "de" and "gb" change anything; any other value leaves all texts as they are. The
    ''' English keys use an ".EN" suffix with English fallback texts.
    ''' </summary>
    Public Sub sprache(sprache As String)
        If sprache = "de" Then
            '##########################################################
            'deutsch
            '###########################################################
            Button_akzeptieren.Text = LanguageManager.Instance.GetText("Form_Hinweis.Button.Accept", "Hinweis gelesen und akzeptiert")
            Me.Text = LanguageManager.Instance.GetText("Form_Hinweis.Title", "Hinweise zur Bestimmungsgemäßen Verwendung")
            ' Me.Text must be set first, because its new value is quoted in this text. Likewise
            ' Button_akzeptieren.Text for CheckBox2 below.
            CheckBox1.Text = LanguageManager.Instance.GetText("Form_Hinweis.CheckBox1.Text", "Ich habe die '{0}' gelesen und bin damit Einverstanden").Replace("{0}", Me.Text)
            CheckBox2.Text = LanguageManager.Instance.GetText("Form_Hinweis.CheckBox2.Text", "Mit Klick auf '{0}' wird das Formular gespeichert und an die Dravivex AG übermittelt." & vbNewLine & "Ich bin mit der Übermittlung einverstanden.").Replace("{0}", Button_akzeptieren.Text)
            Try
                ' The content is first read as base64-encoded RTF; if decoding or RTF parsing
                ' throws, the raw column value is shown as plain text instead.
                RichTextBox1.Rtf = Class_base64.FromBase64(hinweisdaten.Rows(0)(2))
            Catch ex As Exception
                RichTextBox1.Text = hinweisdaten.Rows(0)(2)
            End Try
        ElseIf sprache = "gb" Then
            '##########################################################
            'englisch
            '###########################################################
            Button_akzeptieren.Text = LanguageManager.Instance.GetText("Form_Hinweis.Button.Accept.EN", "Notes read and accepted")
            Me.Text = LanguageManager.Instance.GetText("Form_Hinweis.Title.EN", "Notes On proper use")
            CheckBox1.Text = LanguageManager.Instance.GetText("Form_Hinweis.CheckBox1.Text.EN", "I have read the '{0}' and agree with them.").Replace("{0}", Me.Text)
            CheckBox2.Text = LanguageManager.Instance.GetText("Form_Hinweis.CheckBox2.Text.EN", "By clicking on '{0}', the form will be saved and transmitted to Dravivex AG." & vbNewLine & "I agree with the transmission.").Replace("{0}", Button_akzeptieren.Text)
            Try
                ' Same fallback as the German branch, using the English content in column 3.
                RichTextBox1.Rtf = Class_base64.FromBase64(hinweisdaten.Rows(0)(3))
            Catch ex As Exception
                RichTextBox1.Text = hinweisdaten.Rows(0)(3)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Unlike the load handler, this leaves the current texts unchanged when there is no current
    ''' language, instead of switching to German.
    ''' </summary>
    Private Sub OnLanguageChanged()
        Dim currentLanguage As LanguageData = LanguageManager.Instance.CurrentLanguage
        If currentLanguage IsNot Nothing Then
            Select Case currentLanguage.LanguageCode
                Case "en-US", "en-GB"
                    sprache("gb")
                Case Else
                    sprache("de")
            End Select
        End If
    End Sub
End Class
