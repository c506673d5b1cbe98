''' <summary>
''' Answers every dialog that opens while it lives (message boxes and modal forms), so that a
''' MsgBox or ShowDialog in the code under test does not block the test. It keeps the titles of
''' the dialogs it closed. Await continuations run when Warten lets messages through.
''' </summary>
Friend Class Dialoge
    Implements IDisposable

    Private ReadOnly timer As New Timer With {.Interval = 150}
    Public Property Antwort As DialogResult
    ''' <summary>A dialog for which this returns True is left to it instead of being closed.</summary>
    Public Property Eigene As Func(Of Form, Boolean) = Function(f) False
    Public ReadOnly Geschlossen As New List(Of String)
    Private ReadOnly behandelt As New HashSet(Of Form)

    Public Sub New(Optional antwort As DialogResult = DialogResult.OK)
        ' Awaits in the code under test continue on this thread, as in the program.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Me.Antwort = antwort
        AddHandler timer.Tick, AddressOf Schliessen
        timer.Start()
        ' Now and then an earlier test leaves a quit behind on this thread under Mono (not only
        ' where its code called Application.Exit), and the next modal loop ends at once: a MsgBox
        ' would answer Cancel unseen. A dialog of this helper's own takes that quit first.
        Using probe As New Form With {.ShowInTaskbar = False}
            AddHandler probe.Shown, Sub() probe.BeginInvoke(Sub() probe.DialogResult = DialogResult.OK)
            probe.ShowDialog()
        End Using
        Geschlossen.Clear()
    End Sub

    Private Sub Schliessen(sender As Object, e As EventArgs)
        For Each f As Form In Offen()
            If f.Modal AndAlso Not behandelt.Contains(f) AndAlso Not Eigene(f) Then
                behandelt.Add(f)
                Geschlossen.Add(f.Text)
                ' After this tick, so that a dialog that opens while this one closes is answered too.
                f.BeginInvoke(Sub() f.DialogResult = Antwort)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The open forms, taken under the list's own lock: Mono's finalizer thread removes the forms
    ''' that nothing disposed from that list while this thread reads it.
    ''' </summary>
    Public Shared Function Offen() As List(Of Form)
        SyncLock Application.OpenForms
            Return Application.OpenForms.Cast(Of Form)().ToList()
        End SyncLock
    End Function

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
