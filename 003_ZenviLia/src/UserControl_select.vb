''' <summary>
''' Shows one selectable entry and reports the user's interaction with it to the host form. On load
''' it takes its colour, translated texts, icon and combo-box options from Buttoninhalt, so Sprache,
''' Api and Buttoninhalt must be set before the control loads. Mouse down, move and up on the
''' control, its labels and its picture are forwarded as UC_down, UC_move and UC_up, and each one
''' also records or clears a timestamp. Choosing a combo item stores that option's file id list and
''' raises UC_Change, and the save button, shown or hidden through showSave, raises UC_save.
''' </summary>
Public Class UserControl_select
    Property Sprache As String

    Property Api As API
    Public Buttoninhalt As Strukturen.Daten_selecteintraege
    Public Event UC_Click(sender As Object, e As System.EventArgs, ebene As Long)
    Public Event UC_Edit(sender As Object, e As System.EventArgs, ebene As Long)
    Public Event UC_Copy(sender As Object, e As System.EventArgs, ebene As Long)
    Public Event UC_down(sender As Object, e As System.EventArgs)
    Public Event UC_up(sender As Object, e As System.EventArgs)
    Public Event UC_move(sender As Object, e As System.EventArgs)
    Public Event UC_save(sender As Object, e As System.EventArgs)
    Public Event UC_Change(sender As Object, e As System.EventArgs, dateien As List(Of Long))


    Private Sub UserControl_select_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.BackColor = Color.FromArgb(Buttoninhalt.oneselect.alpha, Buttoninhalt.oneselect.r, Buttoninhalt.oneselect.g, Buttoninhalt.oneselect.b)

        Label1.Text = ZenviLia.Strukturen.GetLng(Sprache, Buttoninhalt.oneselect.text1)
        Label2.Text = ZenviLia.Strukturen.GetLng(Sprache, Buttoninhalt.oneselect.text2)
        Button_edit.Text = Buttoninhalt.oneselect.internebezeichnung
        ' The edit button is shown only when Api.GetAdmin() returns True.
        Button_edit.Visible = Api.GetAdmin()
        ' An icon id of 0 means there is no icon, so the picture box is hidden.
        If Buttoninhalt.oneselect.icon = 0 Then
            PictureBox1.Visible = False
        Else
            PictureBox1.Image = Api.getIconById(Buttoninhalt.oneselect.icon)
        End If
        ComboBox1.Items.Clear()
        ' Each item is a DictionaryEntry whose Key is the translated text that is displayed and
        ' whose Value is the option object that the selection handler reads dateien from.
        ComboBox1.DisplayMember = "Key"
        ComboBox1.ValueMember = "Value"
        ' When options is Nothing, the combo box stays empty.
        If Not IsNothing(Buttoninhalt.oneselect.options) Then
            For Each eintrag In Buttoninhalt.oneselect.options
                ComboBox1.Items.Add(New DictionaryEntry(ZenviLia.Strukturen.GetLng(Sprache, eintrag.Value.text), eintrag.Value))
            Next
        End If


    End Sub

    ''' <summary>
    ''' Holds the time of the last mouse down and is cleared on mouse up.
    ''' </summary>
    Dim clicksperre1 As Date
    Private Sub UserControl_select_Click(sender As Object, e As EventArgs) Handles MyBase.Click, Label1.Click
        ' The condition is true when both a press and a move happened within the last 300 ms, or
        ' when the user is not an admin. For example, a press at t, a move at t+100 and a click at
        ' t+200 make it true.
        If (clicksperre1.AddMilliseconds(300) > Now And clicksperre2.AddMilliseconds(300) > Now) Or Api.GetAdmin() = False Then

        Else

        End If
    End Sub


    Dim clicksperre2 As Date
    Private Sub PictureBox1_MouseDown(sender As Object, e As EventArgs) Handles MyBase.MouseDown, PictureBox1.MouseDown, Label1.MouseDown, Label2.MouseDown
        clicksperre1 = Now
        RaiseEvent UC_down(Me, e)
    End Sub
    Private Sub PictureBox1_MouseUp(sender As Object, e As EventArgs) Handles MyBase.MouseUp, PictureBox1.MouseUp, Label1.MouseUp, Label2.MouseUp
        ' Setting these to Nothing gives the Date its minimum value, so adding 300 ms stays in the
        ' past until the next press or move.
        clicksperre1 = Nothing
        clicksperre2 = Nothing
        RaiseEvent UC_up(Me, e)


    End Sub
    Private Sub PictureBox1_MouseMove(sender As Object, e As EventArgs) Handles MyBase.MouseMove, PictureBox1.MouseMove, Label1.MouseMove, Label2.MouseMove
        clicksperre2 = Now
        RaiseEvent UC_move(Me, e)
    End Sub

    Private Sub Button_edit_Click(sender As Object, e As EventArgs) Handles Button_edit.Click
    End Sub
    Private Sub Button_kopieren_Click(sender As Object, e As EventArgs)
    End Sub
    Public Sub showSave(Optional anzeigen As Boolean = True)
        Button_save.Visible = anzeigen
    End Sub
    Private Sub Button_save_Click(sender As Object, e As EventArgs) Handles Button_save.Click
        RaiseEvent UC_save(Me, e)
    End Sub


    Private Sub PictureBox1_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown, PictureBox1.MouseDown, Label1.MouseDown, Label2.MouseDown

    End Sub
    Private Sub PictureBox1_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove, PictureBox1.MouseMove, Label1.MouseMove, Label2.MouseMove

    End Sub
    Private Sub PictureBox1_MouseUp(sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp, PictureBox1.MouseUp, Label1.MouseUp, Label2.MouseUp

    End Sub

    Private aktuelledateien As New List(Of Long)
    ''' <summary>
    ''' Returns the field's own list object rather than a copy.
    ''' </summary>
    Function getaktuelledateien() As List(Of Long)
        Return aktuelledateien
    End Function
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            ' SelectedItem is accessed late-bound. Any failure, such as having no selection, is
            ' caught, and then the previous list is kept and no event is raised.
            aktuelledateien = ComboBox1.SelectedItem.value.dateien
            RaiseEvent UC_Change(sender, e, ComboBox1.SelectedItem.value.dateien)
        Catch ex As Exception

        End Try
    End Sub


End Class
