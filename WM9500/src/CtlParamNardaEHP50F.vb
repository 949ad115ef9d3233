' Provides the settings panel for a field-meter plugin. It fills the span and input-range lists
' from shared arrays, loads the controls from a SaParameter through SetSaPalam and writes them
' back through GetSaPalam. The input-range choice decides which of two stacked unit boxes is
' shown. In active mode a timer polls the plugin's battery reading and draws it as a bar;
' otherwise the battery display and waveform button are hidden. The waveform button checks the
' battery, pushes the current settings to the plugin and reads them back, then opens a waveform
' dialog.
Option Compare Text
Imports Plugin.Driver

Public Class CtlParamNardaEHP50F

    Private ReadOnly PlugSa As PluginSa
    Private ReadOnly Param As SaParameter

    ''' <summary>
    ''' Param keeps the caller's object, so the input-range handler reads its stored magnetic unit
    ''' later.
    ''' </summary>
    Public Sub New(ByRef plugSa As PluginSa, ByRef SaParam As SaParameter, ByVal ActiveMode As Boolean)
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期化を InitializeComponent() 呼び出しの後で追加します。
        Me.PlugSa = plugSa
        Me.Param = SaParam
        InitControls(SaParam)

        If ActiveMode Then
            PanelBar.Width = 0
            ' A 1 ms first interval gives an almost immediate first battery reading; the tick
            ' handler then switches to 2000 ms.
            Me.Timer1.Interval = 1
            Me.Timer1.Start()
        Else
            ButtonWaveform.Visible = False
            LabelBatteryVolt.Visible = False
            PanelBattery.Visible = False
        End If
    End Sub

    Public Sub SetSaPalam(ByVal SaParam As SaParameter)
        SetParam(SaParam)
    End Sub

    Public Sub GetSaPalam(ByRef SaParam As SaParameter)
        GetParam(SaParam)
    End Sub

    Private Sub InitControls(ByVal SaParam As SaParameter)
        ComboBoxSpan.Items.Clear()
        ComboBoxSpan.Items.AddRange(ClassNardaEHP50F.SpanArray)
        ComboBoxInputRange.Items.Clear()
        ComboBoxInputRange.Items.AddRange(ClassNardaEHP50F.InputRangeArray)

        ComboBoxYUnitE.Visible = False
        ComboBoxYUnitM.Visible = False
        ' Both unit boxes share one position, and the input-range handler keeps exactly one of
        ' them visible.
        ComboBoxYUnitM.Location = ComboBoxYUnitE.Location

        ComboBoxYUnitE.Items.Clear()
        ComboBoxYUnitE.Items.AddRange(New String() {"V/m"})
        ComboBoxYUnitE.SelectedIndex = 0
        ComboBoxYUnitE.Enabled = False

        ComboBoxYUnitM.Items.Clear()
        ComboBoxYUnitM.Items.AddRange(New String() {"T", "A/m"})
        ComboBoxYUnitM.SelectedIndex = 0
        ComboBoxYUnitM.Enabled = True

    End Sub

    Private Sub SetParam(ByVal SaParam As SaParameter)
        ' Setting SelectedIndex raises SelectedIndexChanged on the input-range box, which swaps
        ' the visible unit box before the unit texts below are applied.
        ComboBoxSpan.SelectedIndex = SaParam.DefParamValue("Span")
        ComboBoxInputRange.SelectedIndex = SaParam.DefParamValue("Input/Range")
        Dim UnitE As String
        Dim UnitM As String
        ' If the unit keys cannot be read, the defaults V/m and T are used instead.
        Try
            UnitE = SaParam.DefParamValue("yUnitE")
            UnitM = SaParam.DefParamValue("yUnitM")
        Catch ex As Exception
            UnitE = "V/m"
            UnitM = "T"
        End Try

        ComboBoxYUnitE.Text = UnitE
        ComboBoxYUnitM.Text = UnitM

    End Sub

    Private Sub GetParam(ByRef SaParam As SaParameter)
        SaParam.SaModelName = PlugSa.ModelName
        ' An empty parameter set is first seeded from the plugin's defaults, so the keys written
        ' below have entries.
        If SaParam.DefParam.Length = 0 Then
            If Not IsNothing(PlugSa.DefParam) Then
                SaParam.SetDefparam(PlugSa.DefParam, True)
            End If
        End If
        ' Indices are stored as strings, and SetParam reads them back into SelectedIndex.
        SaParam.DefParamValue("Span") = ComboBoxSpan.SelectedIndex.ToString
        SaParam.DefParamValue("Input/Range") = ComboBoxInputRange.SelectedIndex.ToString
        SaParam.DefParamValue("yUnitE") = ComboBoxYUnitE.Text
        SaParam.DefParamValue("yUnitM") = ComboBoxYUnitM.Text

    End Sub

    Private Sub ComboBoxInputRange_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxInputRange.SelectedIndexChanged
        ' Indices 0 and 1 show the single electric unit. For example, index 2 shows the magnetic
        ' box with the stored unit, or "T" when the unit is missing or empty.
        If ComboBoxInputRange.SelectedIndex <= 1 Then
            ComboBoxYUnitE.SelectedIndex = 0
            ComboBoxYUnitE.Visible = True
            ComboBoxYUnitM.Visible = False
        Else
            Dim UnitM As String
            Try
                UnitM = Param.DefParamValue("yUnitM")
            Catch ex As Exception
                UnitM = "T"
            End Try
            If UnitM = "" Then
                UnitM = "T"
            End If
            ComboBoxYUnitM.Text = UnitM
            ComboBoxYUnitM.Visible = True
            ComboBoxYUnitE.Visible = False
        End If

    End Sub

    Private Sub ButtonWaveform_Click(sender As Object, e As EventArgs) Handles ButtonWaveform.Click
        Dim ret As Integer = 0

        Cursor.Current = Cursors.WaitCursor
        ButtonWaveform.Enabled = False
        PanelFocusShelter.Focus()

        Try
            ' Passing False skips the low-voltage prompt. An early exit still runs Finally, and
            ' ret stays 0, so no error box appears.
            Dim bRet As Boolean = CheckBatteryStatus(False)
            If Not bRet Then
                Exit Sub
            End If

            Dim SaUpdateParam As New SaParameter
            SaUpdateParam.SetDefaults()
            GetParam(SaUpdateParam)
            ' Each step runs only while every earlier step returned 0.
            If ret = 0 Then ret = PlugSa.Setup(SaUpdateParam, True)
            If ret = 0 Then ret = PlugSa.ReadParams(SaUpdateParam, True)
            If ret = 0 Then SetParam(SaUpdateParam)
            Cursor.Current = Cursors.Default

            If ret = 0 Then
                Dim frm As New FormWaveformView With {
                    .StartPosition = FormStartPosition.CenterParent,
                    .Size = New Size(1000, 600),
                    .PlugSa = PlugSa,
                    .SaParam = SaUpdateParam
                }
                frm.ShowDialog()
            End If
        Catch ex As Exception
            ' Any exception is turned into a nonzero code, so the message box below is shown.
            ret = -1
        Finally
            Cursor.Current = Cursors.Default
            ButtonWaveform.Enabled = True
        End Try

        If ret <> 0 Then
            MsgBox(My.Resources.ResourceCommon.MsgCtlSaParameter1, vbExclamation)
        End If

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The timer is stopped while the reading is taken, so ticks cannot overlap, and it
        ' restarts after the display is updated.
        Timer1.Stop()
        Dim BatteryStatus As String = PlugSa.GetBatteryStatus(False)
        ShowBatteryStatus(BatteryStatus)
        Timer1.Interval = 2000
        Timer1.Start()

    End Sub

    Private Sub ShowBatteryStatus(ByVal BatteryStatus As String)

        ' The bar maps voltage linearly between these limits. For example, 3.73 V gives
        ' (3.73-3.25)/(4.21-3.25) = 0.5, which is half of the frame width.
        Dim FullVoltage As Double = 4.21
        Dim CutOffVoltage As Double = 3.25

        If BatteryStatus = "---" Then
            LabelBatteryVolt.Text = BatteryStatus
            PanelBar.BackColor = PanelFrame.BackColor
            Exit Sub
        End If
        LabelBatteryVolt.Text = BatteryStatus & "V"

        Dim BatteryVoltValue As Double = 0.0
        ' If parsing fails, the value stays 0, the rate goes negative, and the clamp below turns
        ' it into an empty bar.
        Double.TryParse(BatteryStatus, BatteryVoltValue)
        Dim rate As Double = (BatteryVoltValue - CutOffVoltage) / (FullVoltage - CutOffVoltage)
        If rate < 0.0 Then
            rate = 0.0
        End If
        If rate > 1.0 Then
            rate = 1.0
        End If
        PanelBar.Width = CInt(PanelFrame.ClientSize.Width * rate)
        ' Colour follows the raw voltage rather than the clamped rate.
        If BatteryVoltValue < ClassNardaEHP50F.WarningLowVoltage Then
            PanelBar.BackColor = Color.Red
        Else
            PanelBar.BackColor = Color.LawnGreen
        End If
    End Sub

    Public Function CheckBatteryStatus(ByVal CheckLowVolt As Boolean) As Boolean
        Dim BatteryStatus As String = PlugSa.GetBatteryStatus(True)
        ShowBatteryStatus(BatteryStatus)
        ' "---" means no reading was obtained; the display is greyed and the caller is told to
        ' stop.
        If BatteryStatus = "---" Then
            MsgBox("Check Power On or Communication.", vbExclamation, "Narda EHP-50F")
            Return False
        Else
            If CheckLowVolt Then
                ' With CheckLowVolt set, a voltage under the warning level asks the user, and any
                ' answer other than Yes returns False.
                If CDbl(BatteryStatus) < ClassNardaEHP50F.WarningLowVoltage Then
                    Dim result As MsgBoxResult = MsgBox("Battery voltage is low. Do you want to continue?" & vbCrLf & vbCrLf & BatteryStatus & "V", vbQuestion Or vbYesNo, "Narda EHP-50F")
                    If result <> MsgBoxResult.Yes Then
                        Return False
                    End If

                End If
            End If
        End If

        Return True
    End Function

End Class
