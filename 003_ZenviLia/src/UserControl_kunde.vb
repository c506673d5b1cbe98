''' <summary>
''' Shows one customer as a list row, or as the column header row when titel is True. Load fills the
''' labels from kunde, or with fixed header captions and a hidden delete button, so titel must be
''' set before Load. Clicks and double clicks on any label or on the control itself raise UC_Click
''' or UC_DoubleClick, and the delete button raises UC_ClickDelete, each passing kunde. kunde is not
''' read during Load of a header row.
''' </summary>
Public Class UserControl_kunde
    Public kunde As Daten_Kunden
    Property titel As Boolean = False
    Event UC_Click(ByVal sender As Object, ByVal e As System.EventArgs, ByVal kunde As Daten_Kunden)
    Event UC_ClickDelete(ByVal sender As Object, ByVal e As System.EventArgs, ByVal kunde As Daten_Kunden)
    Event UC_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByVal kunde As Daten_Kunden)
    Private Sub UserControl_kunde_Click(sender As Object, e As EventArgs) Handles Label_Name.Click, Label_ID.Click, Label_kundennummer.Click, Label1.Click, MyBase.Click
        RaiseEvent UC_Click(Me, e, kunde)
    End Sub
    Private Sub UserControl_kunde_DoubleClick(sender As Object, e As EventArgs) Handles Label_Name.DoubleClick, Label_ID.DoubleClick, Label_kundennummer.DoubleClick, Label1.DoubleClick, MyBase.DoubleClick
        RaiseEvent UC_DoubleClick(Me, e, kunde)
    End Sub
    ''' <summary>
    ''' Lets the parent recolour the row, for example to mark a selection.
    ''' </summary>
    Public Sub color(color As Color)
        Me.BackColor = color
    End Sub
    Private Sub UserControl_kunde_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If titel Then
            Label1.Text = "Anz."
            Label_ID.Text = "Interne ID"
            Label_kundennummer.Text = "Kundennummer"
            Label_Name.Text = "Kundenname"
            Button_delete.Visible = False
        Else
            Label_ID.Text = kunde.kunde_id
            Label_kundennummer.Text = kunde.kundennummer
            Label_Name.Text = kunde.name
            ' A customer without a licence list shows "(0)" without calling the counter.
            If IsNothing(kunde.lizenzen) Then
                Label1.Text = "(0)"
            Else
                Label1.Text = "(" & GetKundenanzahl() & ")"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts only licences whose licens_id is above 0, so ids 3, 0 and 7 give 2 and the row shows
    ''' "(2)". An unset list also yields 0.
    ''' </summary>
    Private Function GetKundenanzahl() As Integer
        GetKundenanzahl = 0
        If Not IsNothing(kunde.lizenzen) Then
            For Each element In kunde.lizenzen
                If element.licens_id > 0 Then
                    GetKundenanzahl = GetKundenanzahl + 1
                End If
            Next
        End If
    End Function

    Private Sub Button_delete_Click(sender As Object, e As EventArgs) Handles Button_delete.Click
        RaiseEvent UC_ClickDelete(Me, e, kunde)
    End Sub

End Class
