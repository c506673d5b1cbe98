' Shows one data entry as a clickable tile and passes clicks to the host as events carrying the
' entry's id. The host must set Buttoninhalt, Sprache and Api before Load runs. Load uses them to
' colour the background, fill and style both labels through Strukturen.GetLng, choose an icon, and
' show the edit button only for admins. Clicks on the icon, either label or the background raise
' UC_Click, and the edit button raises UC_Edit.
Imports System.Web

Public Class UserControl_button

    Public Property Sprache As String
    ''' <summary>
    ''' Api referenz.
    ''' </summary>
    Public Property Api As API

    Public Buttoninhalt As Strukturen.Daten_eintraege
    Public clicksperre As Boolean = False

    Event UC_Click As UC_ClickEventHandler
    ''' <summary>
    ''' In every raise shown here, ebene receives Buttoninhalt.id rather than a level.
    ''' </summary>
    Delegate Sub UC_ClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByVal ebene As Long)

    Event UC_Edit As UC_EditEventHandler
    Delegate Sub UC_EditEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByVal ebene As Long)

    Event UC_Copy As UC_CopyEventHandler
    Delegate Sub UC_CopyEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByVal ebene As Long)

    Event UC_down As UC_downEventHandler
    Delegate Sub UC_downEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    Event UC_up As UC_upEventHandler
    Delegate Sub UC_upEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    Event UC_move As UC_moveEventHandler
    Delegate Sub UC_moveEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    Event UC_save As UC_saveEventHandler
    Delegate Sub UC_saveEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Sub UserControl_button_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Color.FromArgb throws ArgumentException if alpha, r, g or b falls outside 0–255.
        Me.BackColor = System.Drawing.Color.FromArgb(Buttoninhalt.format.alpha, Buttoninhalt.format.r, Buttoninhalt.format.g, Buttoninhalt.format.b)

        Label1.Text = Strukturen.GetLng(Sprache, Buttoninhalt.format.text1.text)
        Label1.Font = Buttoninhalt.format.text1.schrift
        Label1.ForeColor = Buttoninhalt.format.text1.schriftfarbe
        Label2.Text = Strukturen.GetLng(Sprache, Buttoninhalt.format.text2.text)
        Label2.Font = Buttoninhalt.format.text2.schrift
        Label2.ForeColor = Buttoninhalt.format.text2.schriftfarbe

        ' An icon id of 0 means no icon, so the picture box is hidden and Api is not asked for an
        ' image.
        If Buttoninhalt.format.icon = 0 Then
            PictureBox1.Visible = False
        Else
            PictureBox1.Image = Api.getIconById(Buttoninhalt.format.icon)
        End If

        Button_edit.Visible = Api.GetAdmin()


    End Sub

    ''' <summary>
    ''' One handler covers four sources, so the whole tile behaves as a single button.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click, Label2.Click, Label1.Click, MyBase.Click
        RaiseEvent UC_Click(Me, e, Buttoninhalt.id)


    End Sub

    Private Sub Button_edit_Click(sender As Object, e As EventArgs) Handles Button_edit.Click
        RaiseEvent UC_Edit(Me, e, Buttoninhalt.id)
    End Sub

    Private Sub Button_kopieren_Click(sender As Object, e As EventArgs)
        RaiseEvent UC_Copy(Me, e, Buttoninhalt.id)
    End Sub


    Private Sub Button_save_Click(sender As Object, e As EventArgs) Handles Button_save.Click

    End Sub
End Class
