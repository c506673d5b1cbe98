''' <summary>
''' Shows one document as a clickable tile: Load fills Label1 with the localized name, falling back
''' to the file name, applies its font and colour, and shows the id and the edit button only to
''' admins. Clicks on the picture, the label or the control itself raise UC_Click with the id and
''' the localized name, and the edit button raises UC_Edit. Sprache, Api and Dokumenteninhalt must
''' be set before the control loads, because Load reads all three.
''' </summary>
Public Class UserControl_dokument
    Public Property Sprache
    Public Property Api As API
    Public Property Dokumenteninhalt As Daten_dokumente
    Public Property quelltyp As String = ""

    ''' <summary>
    ''' definiere neues Event wenn man auf das UserControl clickt
    ''' </summary>
    ''' <param name="dokument"></param>
    ''' <param name="name"></param>
    Event UC_Click(ByVal dokument As Long, ByVal name As String)
    Event UC_Edit(ByVal sender As Object, ByVal e As System.EventArgs, ByVal ebene As Long)

    Private Sub UserControl_dokument_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' An empty translation means the current language has no text, so the file name is shown
        ' instead.
        If GetLng(Sprache, Dokumenteninhalt.name.text) = "" Then
            Label1.Text = Dokumenteninhalt.dateiname
        Else
            Label1.Text = GetLng(Sprache, Dokumenteninhalt.name.text)
        End If
        Label1.Font = Dokumenteninhalt.name.schrift
        Label1.ForeColor = Dokumenteninhalt.name.schriftfarbe

        Label_id.Text = Dokumenteninhalt.id
        Button_edit.Visible = Api.GetAdmin
        Label_id.Visible = Api.GetAdmin
    End Sub
    ''' <summary>
    ''' Start Rückgabe
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click, Label1.Click, MyBase.Click
            RaiseEvent UC_Click(Dokumenteninhalt.id, GetLng(Sprache, Dokumenteninhalt.name.text))
    End Sub
    Private Sub Button_edit_Click(sender As Object, e As EventArgs) Handles Button_edit.Click
        ' The document id is passed as the ebene argument.
        RaiseEvent UC_Edit(Me, e, Dokumenteninhalt.id)
    End Sub

End Class
