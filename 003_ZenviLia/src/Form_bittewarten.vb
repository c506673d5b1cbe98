''' <summary>
''' A progress dialog for long work done on the UI thread. The caller sets the maximum with SetMax,
''' then reports progress with SetAktuell or SetAktuellIncrement. Each call clamps the value to the
''' maximum, repaints the bar, rewrites the count and remaining-time label, and pumps messages with
''' Application.DoEvents so the window stays responsive. Ende closes the dialog after a two-second
''' timer, while Ende_jetzt closes it at once. The form subscribes to language changes on load,
''' unsubscribes on close, and redraws the label whenever the language changes.
''' </summary>
Public Class Form_bittewarten
    Private max As Integer = 100
    Private value As Integer = 0
    Friend timer As New Timer
    ''' <summary>
    ''' Reset in Load, so the rate estimate measures from when the form appeared.
    ''' </summary>
    Private startTime As DateTime = Now
    Private lastUpdateTime As DateTime
    Private lastValue As Integer = 0

    Private Sub Form_bittewarten_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler IxmeTo.LanguageManager.Instance.LanguageChanged, AddressOf OnLanguageChanged
        ApplyLanguage()
        ProgressBar1.Visible = True
        Me.TopMost = True
        AddHandler timer.Tick, AddressOf Ende_tick
        startTime = System.DateTime.Now
        lastUpdateTime = System.DateTime.Now
    End Sub

    Public Sub SetMax(ByVal _max As Integer)
        max = _max
        ProgressBar1.Maximum = max
        ' The stored value is reapplied against the new maximum, and a ProgressBar rejects any
        ' Value outside Minimum..Maximum.
        ProgressBar1.Value = value
        ProgressBar1.Visible = True
        ProgressBar1.Refresh()
    End Sub

    Public Sub SetAktuell(ByVal aktuell As Integer, Optional ByVal status As String = Nothing)
        ' Only the upper bound is clamped: aktuell 150 with max 100 gives value 100.
        If aktuell > max Then
            value = max
        Else
            value = aktuell
        End If
        ProgressBar1.Value = value
        ProgressBar1.Visible = True
        ProgressBar1.Refresh()
        UpdateZeitAnzeige()

        If Not IsNothing(status) Then
            Label_status.Text = status
            Label_status.Visible = True
        End If
        ' Lets the form repaint and handle input while the caller's loop keeps the UI thread busy.
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' This overload changes only the status text and leaves the bar and count label as they are.
    ''' </summary>
    Public Sub SetAktuell(ByVal status As String)
        If Not IsNothing(status) Then
            Label_status.Text = status
            Label_status.Visible = True
        End If
        Application.DoEvents()
    End Sub
    Public Sub SetAktuellIncrement()
        Dim neueValue As Integer = ProgressBar1.Value + 1

        If neueValue > max Then
            value = max
        Else
            value = neueValue
        End If
        ProgressBar1.Value = value
        ProgressBar1.Visible = True
        ProgressBar1.Refresh()
        UpdateZeitAnzeige()

        Application.DoEvents()
    End Sub

    Private Sub UpdateZeitAnzeige()
        Dim now As DateTime = DateTime.Now
        Dim elapsed As TimeSpan = now.Subtract(startTime)
        
        ' For the first 20 seconds, or with no progress yet, only "value/max" is shown.
        If elapsed.TotalSeconds >= 20 AndAlso value > 0 AndAlso max > 0 Then
            ' Berechne Rate basierend auf der gesamten Zeit seit Start
            Dim rate As Double = value / elapsed.TotalSeconds
            Dim remainingItems As Integer = max - value
            
            If rate > 0 Then
                Dim remainingSeconds As Double = remainingItems / rate
                Dim remainingTime As TimeSpan = TimeSpan.FromSeconds(remainingSeconds)

                Dim zeitText As String
                If remainingTime.TotalHours >= 1 Then
                    zeitText = String.Format("{0:D2}:{1:D2}:{2:D2}", remainingTime.Hours, remainingTime.Minutes, remainingTime.Seconds)
                Else
                    zeitText = String.Format("{0:D2}:{1:D2}", remainingTime.Minutes, remainingTime.Seconds)
                End If

                ' The default template expects {0} the time, {1} the current value and {2} the
                ' maximum.
                Dim template As String = IxmeTo.LanguageManager.Instance.GetText("Form_bittewarten.Label.EstimatedTime", "Geschätzte Restzeit: {0} - {1}/{2}")
                Label_zahl.Text = String.Format(template, zeitText, value, max)
            Else
                Dim template As String = IxmeTo.LanguageManager.Instance.GetText("Form_bittewarten.Label.Calculating", "Berechne... - {0}/{1}")
                Label_zahl.Text = String.Format(template, value, max)
            End If
        Else
            Label_zahl.Text = String.Format("{0}/{1}", value, max)
        End If
        Label_zahl.Visible = True
        
        lastUpdateTime = now
        lastValue = value
    End Sub

    Public Sub Ende()
        timer.Interval = 2000
        ' Ende_tick stops the timer before closing, so it fires only once.
        timer.Start()
    End Sub

    Public Sub Ende_tick(sender As Object, e As EventArgs)
        Me.timer.Stop()
        Me.Close()
        MyBase.Dispose()
    End Sub

    Public Sub Ende_jetzt()
        Me.timer.Stop()
        Me.Close()
        MyBase.Dispose()
    End Sub

    Private Sub OnLanguageChanged()
        ApplyLanguage()
    End Sub

    Private Sub Form_bittewarten_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The language manager lives on; a closed form must not stay subscribed to it.
        RemoveHandler IxmeTo.LanguageManager.Instance.LanguageChanged, AddressOf OnLanguageChanged
    End Sub

    Private Sub ApplyLanguage()
        ' Before the handle exists there is no window to update, so the call is skipped.
        If Me.IsHandleCreated Then
            UpdateZeitAnzeige()
        End If
    End Sub
End Class
