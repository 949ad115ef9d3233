' Shows a progress bar that fills or empties over a set number of seconds and closes the form when
' that time is up. SetWaitTimer starts the run, and a 50 ms timer tick reads the stopwatch to move
' the bar.
Option Strict On
Option Explicit On

Public Class FormProgress

    Private SetTimeSec As Double = 0
    Private ReadOnly SW As New Stopwatch

    Public Sub SetWaitTimer(sec As Double)
        SetTimeSec = sec
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = 100
        If SetTimeSec > 0 Then
            ProgressBar1.Value = ProgressBar1.Minimum
        Else
            ProgressBar1.Value = ProgressBar1.Maximum
        End If
        SW.Reset()
        SW.Start()
        Timer1.Interval = 50
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Math.Abs makes a negative time last just as long as a positive one. For example, with
        ' sec = -4, one second in gives rate 0.25 and the bar shows 75.
        Dim rate As Double = SW.Elapsed.TotalSeconds / Math.Abs(SetTimeSec)
        If rate >= 1 Then
            SW.Stop()
            Timer1.Stop()
            Me.Close()
        End If
        ' The clamp matters because a tick can land after the end time, and a rate above 1 would
        ' put Value past Maximum.
        If rate > 1.0# Then rate = 1.0#

        If SetTimeSec > 0 Then
            ProgressBar1.Value = CInt(rate * CDbl(ProgressBar1.Maximum))
        Else ' sec<0 ではBarが残量表示
            ProgressBar1.Value = CInt((1.0# - rate) * CDbl(ProgressBar1.Maximum))
        End If
    End Sub

End Class
