''' <summary>
''' A user control that shows a single styled text label and relays mouse down, up and move, whether
''' on itself or on the label, as its own events with itself as sender. On Load it fills the label
''' from labelinhalt, translating the text through Strukturen.GetLng with Sprache, so both must be
''' set before the control loads.
''' </summary>
Public Class UserControl_Label

    Public Property Ebene_id As Long
    Public Property Labelnummer As Integer
    Public labelinhalt As Strukturen.Daten_textformat
    Public Property Sprache As String
    Public Property Api As API

#Region "Aufgeworfene Ereignisse"
    Public Event UC_Edit(sender As Object, e As EventArgs)
    Public Event UC_Copy(sender As Object, e As EventArgs)
    Public Event UC_down(sender As Object, e As EventArgs)
    Public Event UC_up(sender As Object, e As EventArgs)
    Public Event UC_move(sender As Object, e As EventArgs)
#End Region
    ''' <summary>
    ''' Keeps the control as tall as the label whenever the label resizes, including when Load sets
    ''' its text and font.
    ''' </summary>
    Private Sub Label1_SizeChanged(sender As Object, e As EventArgs) Handles Label1.SizeChanged
        Me.Height = Label1.Height
    End Sub

    Private Sub UserControl_Label_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Label1.Text = Strukturen.GetLng(Sprache, labelinhalt.text)
        Label1.Font = labelinhalt.schrift
        Label1.ForeColor = labelinhalt.schriftfarbe
        Label1.BackColor = Color.MediumBlue
        Label1.Location = New Point(0, 0)
    End Sub

    ''' <summary>
    ''' The sender passed on is always this control, not the label, so listeners get one source
    ''' whichever surface was pressed.
    ''' </summary>
    Private Sub UserControl_Label_MouseDown(sender As Object, e As EventArgs) Handles MyBase.MouseDown, Label1.MouseDown
        RaiseEvent UC_down(Me, e)
    End Sub

    Private Sub UserControl_Label_MouseUp(sender As Object, e As EventArgs) Handles MyBase.MouseUp, Label1.MouseUp
        RaiseEvent UC_up(Me, e)
    End Sub

    Private Sub UserControl_Label_MouseMove(sender As Object, e As EventArgs) Handles MyBase.MouseMove, Label1.MouseMove
        RaiseEvent UC_move(Me, e)
    End Sub

End Class
