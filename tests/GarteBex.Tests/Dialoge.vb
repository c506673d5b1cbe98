''' <summary>
''' Answers every dialog that opens while it lives (message boxes and modal forms), so that a
''' MsgBox or ShowDialog in the code under test does not block the test. It keeps the titles of
''' the dialogs it closed. Await continuations run when Warten lets messages through.
''' </summary>
Friend Class Dialoge
    Implements IDisposable

    Private ReadOnly timer As New Timer With {.Interval = 150}
    Public Property Antwort As DialogResult
    Public ReadOnly Geschlossen As New List(Of String)

    Public Sub New(Optional antwort As DialogResult = DialogResult.OK)
        ' Awaits in the code under test continue on this thread, as in the program.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Me.Antwort = antwort
        AddHandler timer.Tick, AddressOf Schliessen
        timer.Start()
    End Sub

    Private Sub Schliessen(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.Modal Then
                Geschlossen.Add(f.Text)
                f.DialogResult = Antwort
            End If
        Next
    End Sub

    ''' <summary>Lets queued window messages and timers run until the condition holds.</summary>
    Public Shared Function Warten(bedingung As Func(Of Boolean), Optional sekunden As Integer = 30) As Boolean
        Dim ende = Date.Now.AddSeconds(sekunden)
        Do Until bedingung() OrElse Date.Now > ende
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return bedingung()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Stop()
        timer.Dispose()
    End Sub
End Class
