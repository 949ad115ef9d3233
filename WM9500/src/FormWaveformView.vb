
''' <summary>
''' Repeatedly starts a sweep on PlugSa, waits for it to finish and, while CheckBox1 is checked,
''' draws the fetched trace and shows the time since that sweep began. PlugSa and SaParam must be
''' set before the form loads. Load builds the trace view from SaParam and starts Timer1. Each tick
''' then either starts a sweep or polls for its end, with OnSaSweep recording which phase is active.
''' A non-zero driver return stops the loop.
''' </summary>
Public Class FormWaveformView
    Public PlugSa As PluginSa = Nothing
    Public SaParam As Plugin.Driver.SaParameter = Nothing

    Private WithEvents TraceView As ITraceWindow

    ''' <summary>
    ''' True from a successful Sweep call until the tick that sees that sweep complete.
    ''' </summary>
    Private OnSaSweep As Boolean = False
    ''' <summary>
    ''' Restarted whenever a sweep is issued, so the label shows the time from issuing a sweep to
    ''' the tick that fetched its trace.
    ''' </summary>
    Private ReadOnly sw As New Stopwatch

    Private Sub FormWaveformView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TraceView = New TraceWindowNardaEHP50F(Me.TableLayoutPanel1)
        Me.TableLayoutPanel1.Controls.Add(CType(TraceView, Control))
        TraceView.Clear()
        TraceView.SaParam = SaParam
        TraceView.DispSaParam()

        TraceView.DrawAxis()
        TraceView.ResetZone()

        ' An interval of 1 starts the first sweep almost at once; later ticks use 50 ms.
        Timer1.Interval = 1
        Timer1.Start()
        sw.Reset()
    End Sub

    Private Sub FormWaveformView_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Timer1.Stop()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Stopped on entry and restarted at the end only when the driver calls succeeded, so the
        ' 50 ms wait runs from the end of this tick's driver calls to the next tick.
        Timer1.Stop()

        Dim ret As Integer = 0

        If OnSaSweep Then
            Dim sweepend As Boolean = False
            ret = PlugSa.CheckSweepComplete(sweepend)
            If sweepend Then
                OnSaSweep = False
                If Me.CheckBox1.Checked Then
                    Dim data() As Double = New Double() {}
                    If ret = 0 Then
                        ret = PlugSa.GetTrace(data, SaParam.ReferenceLevel, 0.0)
                    End If
                    If ret = 0 Then
                        TraceView.TraceData = CType(data.Clone, Double())
                        TraceView.DrawTrace(True)
                    End If
                    Me.LabelInterval.Text = $"Interval time = {sw.Elapsed.TotalSeconds:0.0} s"
                End If
            End If
        End If
        ' Also reached in the same tick right after a sweep completes, so the next sweep starts
        ' without a 50 ms gap; a failed check leaves ret non-zero and no sweep is issued.
        If OnSaSweep = False Then
            sw.Reset()
            sw.Start()

            If ret = 0 Then
                ret = PlugSa.Sweep(SaParam.TraceMode, SaParam.SweepCount)
            End If

            If ret = 0 Then
                OnSaSweep = True
            End If
        End If

        If ret = 0 Then
            Timer1.Interval = 50
            Timer1.Start()
        End If

        ' Timer1 stays stopped here, so no further sweeps run.
        If ret <> 0 Then
            CheckBox1.Checked = False
            CheckBox1.Enabled = False
            MsgBox("The timer stopped because a problem occurred.", MsgBoxStyle.Exclamation, "Narda EHP-50F")
        End If
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If TraceView IsNot Nothing Then
            If Me.CheckBox1.Checked = False Then
                Me.LabelInterval.Text = "Interval time"
            End If
        End If
    End Sub
End Class
