' Builds and drives a settings panel for an instrument reached through a PluginSa object, and
' moves settings between the on-screen controls and a Driver.SaParameter. InitControls picks one
' layout: an embedded sub-control for a special instrument kind, a fixed NRA layout, generated
' panels for the RF001 and DefParam cases, or the designer's generic controls. The IsNRA, IsRFNet
' and IsDEF flags it sets send later SetParam and GetParam calls to the matching pair of routines.
' The send button collects the panel with GetParam, pushes it through the plugin, reads the
' instrument back and shows the result with SetParam; the read button only does the read-back.
' Option Compare Text makes = and Select Case string comparisons of model names, units and tags
' ignore case, but IndexOf, Contains and Items.Remove still match case.
Option Compare Text
#Region "Imports statements"
Imports System.IO
Imports System.ComponentModel
Imports Plugin
Imports Plugin.Driver
Imports Plugin.Common
#End Region

Public Class CtlSaParameter

#Region "Declare"
    ''' <summary>
    ''' Instrument plugin passed to the constructor. Every instrument call and every model-name test
    ''' below goes through it, so it must be assigned before InitControls runs.
    ''' </summary>
    Private PlugSa As PluginSa

    ''' <summary>
    ''' Set only by InitControls, when the model name contains the NRA marker after its first
    ''' character. It routes SetParam, GetParam, the unit handler and the send button's closing
    ''' steps to the NRA-specific code.
    ''' </summary>
    Private IsNRA As Boolean = False '2021/11/08_ADD
    ''' <summary>
    ''' Key table loaded in InitControlsNRA. It holds the per-model frequency range, the antenna
    ''' list, the level units and each antenna's entry. It stays Nothing in every other layout.
    ''' </summary>
    Private NraDef As KeyTable

    ''' <summary>
    ''' Device frequency limits in Hz. They are replaced from the definition file when its entry
    ''' parses, and the antenna limits are clamped into this range.
    ''' </summary>
    Private NraFreqMin As Double = 9000
    Private NraFreqMax As Double = 6000000
    ''' <summary>
    ''' Limits of the selected antenna in Hz. CbAntType_SelectedIndexChanged sets them and
    ''' BtnFreqCheck_Click checks against them; until an antenna is chosen these defaults apply.
    ''' </summary>
    Private AntFreqMin As Double = 9000
    Private AntFreqMax As Double = 6000000

    ''' <summary>
    ''' Set when the plugin supplies DefParam and no earlier layout matched. It selects SetParamDef
    ''' and GetParamDef.
    ''' </summary>
    Private IsDEF As Boolean = False '2023/11/08_ADD
    ''' <summary>
    ''' Set for RF001 model names. It selects the RF001 generated panel, its Set/Get pair and the
    ''' check in Botan_Click.
    ''' </summary>
    Private IsRFNet As Boolean = False

    ''' <summary>
    ''' Sub-control used in place of the whole panel for the special instrument kind. It stays
    ''' Nothing otherwise, which SetSaPalam, GetSaPalam and CheckBatteryStatus test for.
    ''' </summary>
    Private CtlNardaEHP50F As CtlParamNardaEHP50F
    ''' <summary>
    ''' Row pitch and origin of the generated layouts. Both are recomputed from designer control
    ''' positions before dynamic controls are placed, so these start values matter only when no
    ''' generated layout is built.
    ''' </summary>
    Private R0 As Integer = 0
    Private Rstep As Integer = 28

    ''' <summary>
    ''' X positions of the four generated-layout columns: title, value, unit and button. The array
    ''' reference is ReadOnly, but the generated layouts overwrite its elements from designer
    ''' controls.
    ''' </summary>
    Private ReadOnly Col() As Integer = {3, 131, 223, 292} '2023/10/20

    ''' <summary>
    ''' Number of designer controls at the point where generated controls start. The Set/Get loops
    ''' scan Me.Controls from this index, so only generated controls are matched by Tag.
    ''' </summary>
    Private CtrlIdx As Integer = 0

#End Region

#Region "Initial"

    ''' <summary>
    ''' The ByRef arguments are only read here. ActiveMode False gives a view-only panel. The other
    ''' buttons must be disabled after InitControls, because the generic layout turns btnGetParam
    ''' back on.
    ''' </summary>
    Public Sub New(ByRef saPlugin As PluginSa, ByRef SaParam As Driver.SaParameter, ActiveMode As Boolean)

        ' デザイナ サポートに必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        PlugSa = saPlugin
        If Not ActiveMode Then ButtonSendSaParam.Enabled = False
        InitControls(SaParam, ActiveMode)
        ' The send button is disabled before InitControls, so handlers gated on
        ' ButtonSendSaParam.Enabled (NraSetUnit, CbAntType_SelectedIndexChanged) make no instrument
        ' query while the layout is being built. The other buttons are disabled afterwards.
        If Not ActiveMode Then
            btnFreqCheck.Enabled = False '2021/08/13
            btnGetParam.Enabled = False
            ButtonSendSaParam.Enabled = False
            ButtonInitialize.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' For the special instrument kind the values go to the sub-control, and nothing happens if it
    ''' was never created. Otherwise SetParam picks the layout-specific display routine.
    ''' </summary>
    Public Sub SetSaPalam(ByVal SaParam As Driver.SaParameter)
        If InstUnit.Kind = InstUnit.iKind.NardaEHP50F Then
            If Not CtlNardaEHP50F Is Nothing Then
                CtlNardaEHP50F.SetSaPalam(SaParam)
            End If
        Else
            SetParam(SaParam)
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of SetSaPalam. The caller's object is filled in place from whichever layout is
    ''' active.
    ''' </summary>
    Public Sub GetSaPalam(ByRef SaParam As Driver.SaParameter)
        If InstUnit.Kind = InstUnit.iKind.NardaEHP50F Then
            If Not CtlNardaEHP50F Is Nothing Then
                CtlNardaEHP50F.GetSaPalam(SaParam)
            End If
        Else
            GetParam(SaParam)
        End If
    End Sub


    ''' <summary>
    ''' 現在の表示と異なっているパラメータがあればTRUEを返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckDifferenceNowDisplay(param As Driver.SaParameter) As Boolean
        ' The panel is read into a fresh object for the comparison. ret starts True, so a Nothing
        ' param, or any model other than the one exact name tested below, always reports a
        ' difference. Only that model gets a field-by-field test.
        Dim NowData As New Driver.SaParameter
        GetParam(NowData)
        '2020/01/07 完全一致にしてしまうと自動で調整されて値が変わった可能性が高いため
        '多少の差異を計算して比較する
        Dim ret As Boolean = True
        If Not param Is Nothing Then
            If PlugSa.ModelName = "Anritsu MS2720T" Then
                '2017/08/28
                ret = False
                ret = ret Or param.YaxisUnit <> NowData.YaxisUnit
                ret = ret Or param.FreqStartHz <> NowData.FreqStartHz
                ret = ret Or param.FreqStopHz <> NowData.FreqStopHz
                ret = ret Or param.ReferenceLevel <> NowData.ReferenceLevel
                ret = ret Or param.ReferenceLevelOffset <> NowData.ReferenceLevelOffset
                ret = ret Or param.AttDb <> NowData.AttDb
                ret = ret Or param.AttAuto <> NowData.AttAuto
                ret = ret Or param.RbwHz <> NowData.RbwHz
                ret = ret Or param.RbwAuto <> NowData.RbwAuto
                ret = ret Or param.VbwHz <> NowData.VbwHz
                ret = ret Or param.VbwAuto <> NowData.VbwAuto
                '2019/10/10
                If Not NowData.SweepTimeAuto Then
                    ' Sweep time is compared with a 5% tolerance, and only when the panel holds a
                    ' manual sweep time. Example: param 0.104 s against panel 0.100 s gives |1.04
                    ' − 1| = 0.04, no difference; 0.106 s gives 0.06, a difference. A nonzero
                    ' param against a panel value of 0 makes the ratio infinite, which counts as a
                    ' difference.
                    ret = ret Or Math.Abs(param.SweepTimeS / NowData.SweepTimeS - 1.0) > 0.05
                End If
                ret = ret Or param.SweepTimeAuto <> NowData.SweepTimeAuto
                '2019/07/10
                ret = ret Or param.Detector <> NowData.Detector
                ret = ret Or param.TraceMode <> NowData.TraceMode
                ret = ret Or param.SweepCount <> NowData.SweepCount
                ret = ret Or param.PreAmp <> NowData.PreAmp
                ret = ret Or param.TracePoints <> NowData.TracePoints
            End If
        End If

        Return ret

    End Function

#End Region

#Region "Common"

    ''' <summary>
    ''' Layouts are tried in a fixed priority: special instrument kind, NRA name, RF001 name, a
    ''' plugin-supplied DefParam, and last the designer's generic controls. Exactly one branch runs.
    ''' The IndexOf tests need the marker after index 0, so a name that starts with it falls through
    ''' to the next case.
    ''' </summary>
    Private Sub InitControls(ByVal SaParam As Driver.SaParameter, ActiveMode As Boolean)
        If InstUnit.Kind = InstUnit.iKind.NardaEHP50F Then
            InitControlsNardaEHP50F(SaParam, ActiveMode)
        Else
            If Not IsNothing(CtlNardaEHP50F) Then '2020/11/24 再生成 
                CtlNardaEHP50F = Nothing
            End If

            If PlugSa.ModelName.IndexOf("NRA-") > 0 Then '2021/11/08_ADD
                IsNRA = True        'NRA作業のための別フォーム
                InitControlsNRA()
            Else
                If PlugSa.ModelName.IndexOf("RF001") > 0 Then '2024/02/08
                    IsRFNet = True
                    InitControlsRF001(SaParam)
                Else
                    If Not IsNothing(PlugSa.DefParam) Then
                        IsDEF = True
                        InitControlsDefParam(SaParam)
                    Else
                        btnFreqCheck.Visible = False '2021/08/13 Nra専用
                        cbRefLevel.Visible = False   '2021/08/13 Nra専用
                        ' NoiseUnit.DbmTypeStr supplies the level units, and the index removals
                        ' below depend on its order.
                        ComboSaUnit.Items.Clear()
                        ComboSaUnit.Items.AddRange(NoiseUnit.DbmTypeStr) '2023/09/04
                        ComboSaUnit.SelectedIndex = 0

                        If PlugSa.ModelName.IndexOf("N932") > 0 Then
                            ' Index 2 is removed before index 1. Removing in the other order would
                            ' shift the second target down by one.
                            ComboSaUnit.Items.RemoveAt(2) 'dBm 
                            ComboSaUnit.Items.RemoveAt(1) 'dBuV
                        End If

                        ' Frequency unit combos start on the last entry, plain Hz, until SetParam
                        ' sets the prefix of the actual value.
                        Dim FrqUnits As String() = New String() {"GHz", "MHz", "kHz", "Hz"}
                        ComboFreqStartUnit.Items.Clear()
                        ComboFreqStartUnit.Items.AddRange(FrqUnits)
                        ComboFreqStartUnit.Text = FrqUnits(FrqUnits.Length - 1)

                        ComboFreqStopUnit.Items.Clear()
                        ComboFreqStopUnit.Items.AddRange(FrqUnits)
                        ComboFreqStopUnit.Text = FrqUnits(FrqUnits.Length - 1)

                        Dim RsUnits As String() = New String() {"MHz", "kHz", "Hz"}
                        cbRbwUnit.Items.Clear()
                        cbRbwUnit.Items.AddRange(RsUnits)
                        cbRbwUnit.Text = RsUnits(RsUnits.Length - 1)

                        cbVbwUnit.Items.Clear()
                        cbVbwUnit.Items.AddRange(RsUnits)
                        cbVbwUnit.Text = RsUnits(RsUnits.Length - 1)

                        '2018/02/14 SweepTime を ns から ms に
                        Dim SwpUnits() As String = New String() {"ks", "s", "ms", "us", "ns"}
                        ' The sweep unit starts on SwpUnits(2), which is "ms".
                        ComboSweepTimeUnit.Items.Clear()
                        ComboSweepTimeUnit.Items.AddRange(SwpUnits)
                        ComboSweepTimeUnit.Text = SwpUnits(2)

                        ' Quasi-peak detectors are offered only while
                        ' DestinationSetting.EnableQuasiPeak is on. One model family switches it
                        ' on here, and nothing in this control switches it back off.
                        If PlugSa.ModelName.Contains("Agilent E444") Then
                            DestinationSetting.EnableQuasiPeak = True
                        End If

                        ComboSaDetector.Items.Clear()
                        ' Detector codes 6 to 10 are skipped unless quasi-peak is enabled. Each
                        ' kept code is listed under its enum member name, which GetParam later
                        ' parses with Enum.Parse, so the text must stay the exact member name.
                        For ii As Integer = 0 To PlugSa.DetectorItems.Count - 1
                            If DestinationSetting.EnableQuasiPeak = False Then
                                Select Case PlugSa.DetectorItems(ii)
                                    Case 6, 7, 8, 9, 10
                                        Continue For
                                    Case Else
                                End Select
                            End If
                            ComboSaDetector.Items.Add(Driver.SaParameter.MemberName(PlugSa.DetectorItems(ii)))
                        Next
                        ' Selecting index 0 requires at least one detector to survive the filter.
                        ComboSaDetector.SelectedIndex = 0    'LV

                        ComboSaTraceMode.Items.Clear()
                        ' The trace mode list depends on the model. One family gets Average in
                        ' place of Actual and is the only one to get MinMaxHold. Another family is
                        ' given no VideoAverage.
                        If PlugSa.ModelName.Contains("Tektronix") Then
                            ComboSaTraceMode.Items.Add(Driver.SaParameter.MemberName(Driver.SaParameter.TraceModeType.Average))
                        Else
                            ComboSaTraceMode.Items.Add(Driver.SaParameter.MemberName(Driver.SaParameter.TraceModeType.Actual))
                        End If
                        ComboSaTraceMode.Items.Add(Driver.SaParameter.MemberName(Driver.SaParameter.TraceModeType.MaxHold))
                        ComboSaTraceMode.Items.Add(Driver.SaParameter.MemberName(Driver.SaParameter.TraceModeType.MinHold))
                        If PlugSa.ModelName.Contains("Tektronix") Then
                            ComboSaTraceMode.Items.Add(Driver.SaParameter.MemberName(Driver.SaParameter.TraceModeType.MinMaxHold))
                        End If
                        If PlugSa.ModelName.Contains("VIAVI") = False Then
                            ComboSaTraceMode.Items.Add(Driver.SaParameter.MemberName(Driver.SaParameter.TraceModeType.VideoAverage))
                        End If
                        ' Setting SelectedIndex fires ComboSaTraceMode_SelectedIndexChanged, which
                        ' sets the sweep-count controls' Enabled state for the first mode.
                        ComboSaTraceMode.SelectedIndex = 0


                        ComboSaPreAmp.Items.Clear()
                        ComboSaPreAmp.Items.AddRange(PlugSa.PreampItems)
                        ' An empty preamp list gets a single disabled "Off" entry, so GetParam
                        ' still reads a value.
                        If PlugSa.PreampItems.Length = 0 Then
                            ComboSaPreAmp.Items.Add("Off")
                            ComboSaPreAmp.Text = "Off"
                            ComboSaPreAmp.Enabled = False
                        Else
                            ComboSaPreAmp.SelectedIndex = 0
                        End If

                        ' Model-specific trims follow. The Remove calls match item text exactly
                        ' and with case, so they depend on the texts added above.
                        Select Case PlugSa.ModelName
                            Case "Anritsu MS2830A", "Anritsu MS2850A" '2021/02/09
                                ' These two models do not accept a sweep count below 2.
                                NumericTextSweepCount.Minimum = 2
                                ComboSaUnit.Items.Remove("dBuA") '2023/10/23
                            Case Else
                        End Select
                        ' For models with a fixed trace point count, the count is written into the
                        ' caller's SaParam (and, for this model, also into the control) and the
                        ' field is locked. SetParam later displays that fixed count.
                        If PlugSa.ModelName = "Rohde&Schwarz ESIB" Then
                            NumericTextTracePoints.ReadOnly = True
                            NumericTextTracePoints.Value = 500
                            SaParam.TracePoints = 500
                        End If
                        If PlugSa.ModelName = "Rohde&Schwarz FPH" Then '2021/08/24
                            ComboSaUnit.Items.Remove("dBuA") '2023/10/23
                            NumericTextTracePoints.ReadOnly = True
                            ComboSaTraceMode.Items.Remove("MaxHold")
                            ComboSaTraceMode.Items.Remove("MinHold")
                        End If

                        If PlugSa.ModelName = "BradaTec NS-30A" Then
                            ComboSaUnit.Items.Remove("dBuA") '2023/10/23
                            ComboSaUnit.SelectedIndex = 0
                            ' This model's level offset is forced to 0 in the caller's object and
                            ' locked, and nanoseconds are removed from the sweep units.
                            SaParam.ReferenceLevelOffset = 0
                            NumericTextRefLevelOffset.ReadOnly = True
                            ComboSweepTimeUnit.Items.Remove("ns")
                            ComboSaUnit.SelectedIndex = 0
                            SaParam.TracePoints = 500
                            NumericTextTracePoints.ReadOnly = True
                        End If

                        If PlugSa.ModelName = "HP 8563A" Then
                            ComboSaUnit.Items.Remove("dBuA") '2023/10/23
                            ComboSaUnit.SelectedIndex = 0
                            ComboSaTraceMode.Items.Remove("MinHold")
                            ComboSaTraceMode.SelectedIndex = 0
                            SaParam.TracePoints = 601
                            NumericTextTracePoints.ReadOnly = True
                            ComboSaPreAmp.Enabled = False
                        End If

                        If PlugSa.ModelName.Contains("Agilent E444") Then '2021/06/08 AV=off時ClearW対応
                            ComboSaTraceMode.SelectedIndex = 0
                        End If

                        '2017/10/25 MS2720T
                        '2019/07/02 MS2721B
                        If PlugSa.ModelName = "Anritsu MS2720T" Or PlugSa.ModelName = "Anritsu MS2721B" Then
                            ComboSaUnit.Items.Remove("dBuA") '2023/10/23
                            ComboSaUnit.SelectedIndex = 0
                            SaParam.TracePoints = 551
                            NumericTextTracePoints.ReadOnly = True
                            ComboSaPreAmp.Enabled = False
                        End If

                        ' This family's trace mode list is rebuilt from scratch and includes RMAvg
                        ' and Power.
                        If PlugSa.ModelName.Contains("RIGOL DSA8") Then '2022/12/15
                            ComboSaUnit.Items.Remove("dBuA") '2023/10/23
                            ComboSaTraceMode.Items.Clear()
                            ComboSaTraceMode.Items.Add(Driver.SaParameter.MemberName(Driver.SaParameter.TraceModeType.Actual))
                            ComboSaTraceMode.Items.Add(Driver.SaParameter.MemberName(Driver.SaParameter.TraceModeType.MaxHold))
                            ComboSaTraceMode.Items.Add(Driver.SaParameter.MemberName(Driver.SaParameter.TraceModeType.MinHold))
                            ComboSaTraceMode.Items.Add(Driver.SaParameter.MemberName(Driver.SaParameter.TraceModeType.RMAvg))
                            ComboSaTraceMode.Items.Add(Driver.SaParameter.MemberName(Driver.SaParameter.TraceModeType.Power))
                            ComboSaTraceMode.SelectedIndex = 0
                        End If

                        ' The generic layout always turns btnGetParam on. The DC coupling checkbox
                        ' is shown, enabled and checked only when the plugin reports DC coupling
                        ' support.
                        btnGetParam.Visible = True
                        btnGetParam.Enabled = True  '2020/01/08
                        CheckSaDCCouple.Visible = PlugSa.DcCoupl
                        CheckSaDCCouple.Enabled = PlugSa.DcCoupl
                        CheckSaDCCouple.Checked = PlugSa.DcCoupl
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The flags are tested in the same priority InitControls used, so only the routine for the
    ''' built layout runs.
    ''' </summary>
    Private Sub SetParam(ByVal SaParam As Driver.SaParameter)
        If IsNRA Then
            SetParamNRA(SaParam)    '2021/11/26
        Else
            If IsRFNet Then '2024/02/08
                SetParamRF001(SaParam)
            Else
                If IsDEF Then                 '2023/11/08_ADD
                    SetParamDef(SaParam)
                Else

                    ' On Error Resume Next lets each assignment below fail on its own, such as a
                    ' value outside a NumericUpDown's range, while the rest is still filled. The
                    ' two GoTo statements at the end clear and switch off this handling.
                    On Error Resume Next

                    '2019/7/1 ’19/06/10 再度対応
                    ComboSaUnit.Text = SaParam.YaxisUnit '2023/9/27
                    ' ConvertToValuePrefix splits Hz into a number and a prefix. The combo
                    ' receives prefix & "Hz", which must match an item for GetParam's
                    ' Replace("Hz", "") to give the prefix back.
                    Dim f As Common.ValuePrefix = UnitEx.ConvertToValuePrefix(SaParam.FreqStartHz)
                    NumericTextFreqStart.Value = f.value
                    ComboFreqStartUnit.Text = f.prefix & "Hz"
                    Dim t As Common.ValuePrefix = UnitEx.ConvertToValuePrefix(SaParam.FreqStopHz)
                    NumericTextFreqStop.Value = t.value
                    ComboFreqStopUnit.Text = t.prefix & "Hz"

                    ' The unit was set first on purpose. Changing it fires
                    ' ComboSaUnit_SelectedIndexChanged, which converts the old level, and the raw
                    ' ReferenceLevel written here overwrites that conversion.
                    NumericTextSaRefLevel.Value = SaParam.ReferenceLevel

                    '2023/9/27
                    If SaParam.YaxisUnit <> ComboSaUnit.Text Then '2023/10/23
                        ' If the combo did not take the requested unit, the level is converted
                        ' from SaParam's unit to the unit the combo actually shows, so number and
                        ' unit agree. The comparison ignores case.
                        NumericTextSaRefLevel.Value = NoiseUnit.ConvertPowerUnit(
                            NumericTextSaRefLevel.Value, SaParam.YaxisUnit, ComboSaUnit.Text)
                    End If

                    NumericTextRefLevelOffset.Value = SaParam.ReferenceLevelOffset
                    NumericTextSaAtt.Value = SaParam.AttDb
                    CheckSaAutoAtt.Checked = SaParam.AttAuto

                    Dim r As Common.ValuePrefix = UnitEx.ConvertToValuePrefix(SaParam.RbwHz)
                    NumericTextRbw.Value = r.value
                    cbRbwUnit.Text = r.prefix & "Hz"
                    CheckSaAutoRbw.Checked = SaParam.RbwAuto

                    Dim v As Common.ValuePrefix = UnitEx.ConvertToValuePrefix(SaParam.VbwHz)
                    NumericTextVbw.Value = v.value
                    cbVbwUnit.Text = v.prefix & "Hz"
                    CheckSaAutoVbw.Checked = SaParam.VbwAuto

                    Dim s As Common.ValuePrefix = UnitEx.ConvertToValuePrefix(SaParam.SweepTimeS)
                    ' Sweep time is written as text with G4, four significant digits, so a number
                    ' of 12.3456 shows as 12.35.
                    NumericTextSweepTime.Text = s.value.ToString("G4")
                    ComboSweepTimeUnit.Text = s.prefix & "s"
                    CheckSaAutoSweep.Checked = SaParam.SweepTimeAuto
                    ' Detector and trace mode are shown by enum member name, the same text
                    ' GetParam parses back.
                    ComboSaDetector.Text = Driver.SaParameter.MemberName(SaParam.Detector)

                    ComboSaTraceMode.Text = Driver.SaParameter.MemberName(SaParam.TraceMode)

                    NumericTextSweepCount.Value = SaParam.SweepCount
                    ComboSaPreAmp.Text = SaParam.PreAmp
                    NumericTextTracePoints.Value = SaParam.TracePoints
                    CheckSaDCCouple.Checked = SaParam.DcCoupling

                    On Error GoTo -1
                    On Error GoTo 0
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clamps Value into Minimum..Maximum before assigning it. For example, 150 into a 0–100
    ''' control stores 100.
    ''' </summary>
    Private Sub SetNumericValue(ByVal NumericObj As NumericUpDown, ByVal Value As Double) '2019/12/25
        If Value < NumericObj.Minimum Then
            Value = NumericObj.Minimum
        End If
        If NumericObj.Maximum < Value Then
            Value = NumericObj.Maximum
        End If
        NumericObj.Value = Value
    End Sub

    ''' <summary>
    ''' The model name is stamped first, whatever the layout. There is no error trap, so a failed
    ''' conversion, for example Enum.Parse on text that is not a member name, reaches the caller.
    ''' The send and read buttons catch it as an error code.
    ''' </summary>
    Private Sub GetParam(ByRef SaParam As Driver.SaParameter)

        SaParam.SaModelName = PlugSa.ModelName '2022/09/14

        If IsNRA Then               '2021/11/26
            GetParamNRA(SaParam)    '2021/11/26
        Else
            If IsRFNet Then '2024/02/08
                GetParamRF001(SaParam)
                ' GetSetRF001 runs after the generated controls have been copied into the DefParam
                ' values, so it works on the panel's current text.
                SaParam.GetSetRF001() '2024/03/16
            Else
                If IsDEF Then                 '2023/11/08_ADD
                    GetParamDef(SaParam)
                    ' For this model-name substring the typed fields are filled from DefParam
                    ' texts. Unit-suffixed values go through RemoveSubUnit, trace points and sweep
                    ' time are read as plain numbers, and the detector keyword is mapped to the
                    ' enum. An unknown keyword leaves Detector unchanged.
                    If SaParam.SaModelName.Contains("MXR") Then '2023/11/08_ADD
                        SaParam.FreqStartHz = UnitEx.RemoveSubUnit(SaParam.DefParamValue("Freq Start"))
                        SaParam.FreqStopHz = UnitEx.RemoveSubUnit(SaParam.DefParamValue("Freq Stop"))
                        SaParam.ReferenceLevel = UnitEx.RemoveSubUnit(SaParam.DefParamValue("Reference"))
                        SaParam.RbwHz = UnitEx.RemoveSubUnit(SaParam.DefParamValue("RBW"))
                        ' CDbl before CInt accepts decimal text such as "1001.0". CInt then rounds
                        ' to the nearest integer, with halves going to even.
                        SaParam.TracePoints = CInt(CDbl(SaParam.DefParamValue("TracePoints")))
                        SaParam.SweepTimeS = CDbl(SaParam.DefParamValue("SweepTime"))
                        Select Case SaParam.DefParamValue("Detector")
                            Case "OFF"
                                SaParam.Detector = Driver.SaParameter.DetectorType.OFF
                            Case "SAMP"
                                SaParam.Detector = Driver.SaParameter.DetectorType.SAMPLE
                            Case "PPOS"
                                SaParam.Detector = Driver.SaParameter.DetectorType.PEAK_POS
                            Case "PNEG"
                                SaParam.Detector = Driver.SaParameter.DetectorType.PEAK_NEG
                            Case "NORM"
                                SaParam.Detector = Driver.SaParameter.DetectorType.NORMAL
                            Case "AVER"
                                SaParam.Detector = Driver.SaParameter.DetectorType.AVERAGE
                            Case Else
                        End Select
                    End If
                    ' The oscilloscope's waveform: its sample count and time span, as read from it.
                    If SaParam.SaModelName = "R&S RTM-2000" Then
                        SaParam.TracePoints = CInt(CDbl(SaParam.DefParamValue("TracePoints")))
                        SaParam.SweepTimeS = UnitEx.RemoveSubUnit(SaParam.DefParamValue("SweepTime"))
                    End If
                Else
                    SaParam.YaxisUnit = ComboSaUnit.Text
                    ' The prefix comes back by removing "Hz" from the unit text: "MHz" gives "M",
                    ' and plain "Hz" gives an empty prefix.
                    Dim f As New Common.ValuePrefix With {.value = NumericTextFreqStart.Value, .prefix = ComboFreqStartUnit.Text.Replace("Hz", "")}
                    SaParam.FreqStartHz = UnitEx.ConvertFromValuePrefix(f)
                    Dim t As New Common.ValuePrefix With {.value = NumericTextFreqStop.Value, .prefix = ComboFreqStopUnit.Text.Replace("Hz", "")}
                    SaParam.FreqStopHz = UnitEx.ConvertFromValuePrefix(t)
                    SaParam.ReferenceLevel = NumericTextSaRefLevel.Value
                    SaParam.ReferenceLevelOffset = NumericTextRefLevelOffset.Value
                    SaParam.AttDb = NumericTextSaAtt.Value
                    SaParam.AttAuto = CheckSaAutoAtt.Checked

                    Dim r As New Common.ValuePrefix With {.value = NumericTextRbw.Value, .prefix = cbRbwUnit.Text.Replace("Hz", "")} '2022/06/20
                    SaParam.RbwHz = UnitEx.ConvertFromValuePrefix(r)
                    SaParam.RbwAuto = CheckSaAutoRbw.Checked

                    Dim v As New Common.ValuePrefix With {.value = NumericTextVbw.Value, .prefix = cbVbwUnit.Text.Replace("Hz", "")} '2022/06/20
                    SaParam.VbwHz = UnitEx.ConvertFromValuePrefix(v)
                    SaParam.VbwAuto = CheckSaAutoVbw.Checked

                    ' Replace("s", "") removes every s, so "ms" gives "m", "ks" gives "k" and "s"
                    ' gives an empty prefix. This works because no prefix contains an s.
                    Dim s As New Common.ValuePrefix With {.value = NumericTextSweepTime.Value, .prefix = ComboSweepTimeUnit.Text.Replace("s", "")}
                    SaParam.SweepTimeS = UnitEx.ConvertFromValuePrefix(s)
                    SaParam.SweepTimeAuto = CheckSaAutoSweep.Checked

                    ' Enum.Parse is case-sensitive and needs an exact member name, which is how
                    ' InitControls and SetParam fill these two combos.
                    SaParam.Detector = [Enum].Parse(GetType(Driver.SaParameter.DetectorType), ComboSaDetector.Text)
                    SaParam.TraceMode = [Enum].Parse(GetType(Driver.SaParameter.TraceModeType), ComboSaTraceMode.Text)

                    SaParam.SweepCount = NumericTextSweepCount.Value
                    SaParam.PreAmp = ComboSaPreAmp.Text
                    SaParam.TracePoints = NumericTextTracePoints.Value
                    SaParam.DcCoupling = CheckSaDCCouple.Checked
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Auto attenuation greys the manual field but keeps it editable. Typing into the field turns
    ''' auto off through NumericTextSaAtt_TextChanged.
    ''' </summary>
    Private Sub CheckSaAutoAtt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckSaAutoAtt.CheckedChanged '20200731
        If CheckSaAutoAtt.Checked Then
            NumericTextSaAtt.BackColor = Color.LightGray
        Else
            NumericTextSaAtt.BackColor = Color.White
        End If
    End Sub
    ''' <summary>
    ''' Only a focused control counts as user input. Values written by SetParam, which does not give
    ''' the control focus, leave the auto checkbox as it is.
    ''' </summary>
    Private Sub NumericTextSaAtt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericTextSaAtt.TextChanged '20200731
        If NumericTextSaAtt.Focused Then
            CheckSaAutoAtt.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Unlike attenuation, auto RBW also disables the unit combo. The numeric field stays usable,
    ''' so typing into it can still clear auto.
    ''' </summary>
    Private Sub CheckSaAutoRbw_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckSaAutoRbw.CheckedChanged
        If CheckSaAutoRbw.Checked Then
            NumericTextRbw.BackColor = Color.LightGray
            cbRbwUnit.Enabled = False
            cbRbwUnit.BackColor = Color.LightGray
        Else
            NumericTextRbw.BackColor = Color.White
            cbRbwUnit.Enabled = True
            cbRbwUnit.BackColor = Color.White
        End If
    End Sub
    ''' <summary>
    ''' Same focus rule as the attenuation field.
    ''' </summary>
    Private Sub NumericTextRbw_TextChanged(sender As Object, e As EventArgs) Handles NumericTextRbw.TextChanged
        If NumericTextRbw.Focused Then
            CheckSaAutoRbw.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' A unit chosen by the user also counts as a manual RBW.
    ''' </summary>
    Private Sub ComboSaRbwUnit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbRbwUnit.TextChanged
        If cbRbwUnit.Focused Then
            CheckSaAutoRbw.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Same scheme as RBW, for the video bandwidth.
    ''' </summary>
    Private Sub CheckSaAutoVbw_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckSaAutoVbw.CheckedChanged
        If CheckSaAutoVbw.Checked Then
            NumericTextVbw.BackColor = Color.LightGray
            cbVbwUnit.Enabled = False
            cbVbwUnit.BackColor = Color.LightGray
        Else
            NumericTextVbw.BackColor = Color.White
            cbVbwUnit.Enabled = True
            cbVbwUnit.BackColor = Color.White
        End If
    End Sub

    Private Sub NumericTextVbw_TextChanged(sender As Object, e As EventArgs) Handles NumericTextVbw.TextChanged
        If NumericTextVbw.Focused Then
            CheckSaAutoVbw.Checked = False
        End If
    End Sub

    Private Sub ComboSaVbwUnit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbVbwUnit.TextChanged
        If cbVbwUnit.Focused Then
            CheckSaAutoVbw.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Same scheme again, for sweep time and its unit.
    ''' </summary>
    Private Sub CheckSaAutoSweep_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckSaAutoSweep.CheckedChanged
        If CheckSaAutoSweep.Checked Then
            NumericTextSweepTime.BackColor = Color.LightGray
            ComboSweepTimeUnit.Enabled = False
            ComboSweepTimeUnit.BackColor = Color.LightGray
        Else
            NumericTextSweepTime.BackColor = Color.White
            ComboSweepTimeUnit.Enabled = True
            ComboSweepTimeUnit.BackColor = Color.White
        End If
    End Sub
    Private Sub NumericTextSweepTime_TextChanged(sender As Object, e As EventArgs) Handles NumericTextSweepTime.TextChanged
        If NumericTextSweepTime.Focused Then
            CheckSaAutoSweep.Checked = False
        End If
    End Sub

    Private Sub ComboSweepTimeUnit_TextChanged(sender As Object, e As EventArgs) Handles ComboSweepTimeUnit.TextChanged '2023/9/30
        If ComboSweepTimeUnit.Focused Then
            CheckSaAutoSweep.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Each step runs only while ercd stays 0. Auto alignment is switched off, Setup sends the
    ''' values, ReadParams reads back into the same object, and SetParam shows what the instrument
    ''' holds. Outside NRA, continuous sweep, auto alignment and local control are then restored,
    ''' but their return codes are not checked. Any exception becomes −1, and Finally re-enables the
    ''' button.
    ''' </summary>
    Private Sub ButtonSendSaParam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSendSaParam.Click
        Dim ercd As Integer = 0
        ' The host form is reached seven parents up, so the control must sit at that depth for the
        ' CType to succeed. OpenSaTs(True) must return True, otherwise the click does nothing.
        If CType(Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent, FormMain).OpenSaTs(True) = False Then Exit Sub

        Dim sw As Stopwatch = New Stopwatch '2022/05/26
        sw.Start()
        ButtonSendSaParam.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim SaParam As New Driver.SaParameter
            ' Defaults come first, so fields the active layout does not fill still carry defined
            ' values into Setup.
            SaParam.SetDefaults()
            GetParam(SaParam)

            ercd = PlugSa.SetAutoAlignment(False) '2021/08/25
            If ercd = 0 Then
                ercd = PlugSa.Setup(SaParam, True)
            End If
            If ercd = 0 Then
                ercd = PlugSa.ReadParams(SaParam, True)
            End If

            If ercd = 0 Then
                SetParam(SaParam)
            End If
            If Not IsNRA Then '2021/11/25
                If ercd = 0 Then PlugSa.SetContinuousSweep()
                If ercd = 0 Then PlugSa.SetAutoAlignment(True)
                If ercd = 0 Then PlugSa.GoToLocal()
            End If

        Catch ex As Exception
            ercd = -1
        Finally
            Cursor.Current = Cursors.Default
            ButtonSendSaParam.Enabled = True
        End Try
        sw.Stop() '2022/05/26
        If ercd <> 0 Then
            MsgBox(My.Resources.ResourceCommon.MsgCtlSaParameter1, MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' LabelSaUnitRef holds the unit the level was last shown in. The conversion must run from that
    ''' old unit to the new one before the label is updated; swapping the two steps would convert a
    ''' unit to itself. In NRA the level is a list entry, so the unit is sent to the instrument
    ''' instead.
    ''' </summary>
    Private Sub ComboSaUnit_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboSaUnit.SelectedIndexChanged
        If Not IsNRA Then '2021/11/25 
            NumericTextSaRefLevel.Value = NoiseUnit.ConvertPowerUnit(
                NumericTextSaRefLevel.Value, LabelSaUnitRef.Text, ComboSaUnit.Text)
        End If
        LabelSaUnitRef.Text = ComboSaUnit.Text '2019/10/04

        If IsNRA Then '2021/11/25 -> 2021/12/01 -> IsNRA True時のみ
            NraSetUnit(LabelSaUnitRef.Text)
        End If
    End Sub


    Private Sub ComboSaDetector_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboSaDetector.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' For two exact model names, the numeric sweep count is only usable when the trace mode is not
    ''' Actual; every other model keeps it enabled. The combo-style count is disabled whenever the
    ''' first listed trace mode is selected.
    ''' </summary>
    Private Sub ComboSaTraceMode_SelectedIndexChanged(ByVal sender As System.Object,
            ByVal e As System.EventArgs) Handles ComboSaTraceMode.SelectedIndexChanged

#Region "2021/02/09"
        Select Case PlugSa.ModelName
            Case "Anritsu MS2830A", "Anritsu MS2850A"
                If ComboSaTraceMode.Text = Driver.SaParameter.MemberName(Driver.SaParameter.TraceModeType.Actual) Then
                    NumericTextSweepCount.Enabled = False
                Else
                    NumericTextSweepCount.Enabled = True
                End If
            Case Else
                NumericTextSweepCount.Enabled = True
        End Select
#End Region

        If ComboSaTraceMode.SelectedIndex = 0 Then '2021/05/09
            cbSweepCount.Enabled = False
        Else
            cbSweepCount.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Confirmation defaults to No. After a Yes, the instrument is reset, put back into continuous
    ''' sweep and returned to local control, and none of the return codes is checked.
    ''' </summary>
    Private Sub ButtonInitialize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonInitialize.Click
        If MessageBox.Show(My.Resources.ResourceCommon.MsgCtlSaParameter2, "Initializing Spectrum Analyzer",
            MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) _
            = Windows.Forms.DialogResult.Yes Then

            If CType(Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent, FormMain).OpenSaTs(True) = False Then Exit Sub

            Dim sw As Stopwatch = New Stopwatch '2022/05/26
            sw.Start()
            ButtonInitialize.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            PlugSa.Initialize()
            PlugSa.SetContinuousSweep()
            PlugSa.GoToLocal()

            Cursor.Current = Cursors.Default
            ButtonInitialize.Enabled = True
            sw.Stop() '2022/05/26
        End If
    End Sub

    Private Sub BtnGetParam_Click(sender As System.Object, e As System.EventArgs) Handles btnGetParam.Click
        Dim ercd As Integer = 0
        ' OpenSaTs(True) must succeed before anything is read.
        If CType(Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent, FormMain).OpenSaTs(True) = False Then Exit Sub
        btnGetParam.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim SaParam As New Driver.SaParameter
            SaParam.SetDefaults()
            ' the panel's items, which the field meters read back one by one
            GetParam(SaParam)

            ' ercd is still 0 here. The later tests chain on ReadParams' result, so a failed read
            ' neither replaces the panel nor releases the instrument.
            If ercd = 0 Then
                ercd = PlugSa.ReadParams(SaParam, True)
            End If

            If ercd = 0 Then
                SetParam(SaParam) '20200713
            End If

            If ercd = 0 Then
                PlugSa.GoToLocal()
            End If

        Catch ex As Exception
            ercd = -1
        Finally
            Cursor.Current = Cursors.Default
            btnGetParam.Enabled = True
        End Try

        If ercd <> 0 Then
            MsgBox("Parameter Read Error!", MsgBoxStyle.Exclamation)
        End If
    End Sub

#End Region

#Region "NRA-010N関連"
    ''' <summary>
    ''' Builds the NRA layout once. lAntType starts hidden and is shown here, so a repeated call
    ''' cannot shift the controls a second time. The method loads the definition file, opens a row
    ''' for the antenna selector, and replaces the numeric level, RBW and VBW fields with lists
    ''' filled from instrument replies.
    ''' </summary>
    Private Sub InitControlsNRA() '2021/11/08_ADD
        ' Repeats InitControls' test, so a call for any other model clears IsNRA and returns.
        If PlugSa.ModelName.IndexOf("NRA-") <= 0 Then
            IsNRA = False
            Return
        End If

        If lAntType.Visible = False Then
            Dim filename As String = Path.Combine(ApplicationInfo.ExecSystemFolder, "NardaNRA.def")
            NraDef = New KeyTable(filename, " =")

            Try
                ' The range falls back to "9k,6G" when the model has no key. A parse failure
                ' leaves the class defaults, and the empty Catch hides it.
                Dim f As String() = NraDef.GetKey(PlugSa.ModelName, "9k,6G").Split(",")
                NraFreqMin = UnitEx.RemoveSubUnit(f(0))
                NraFreqMax = UnitEx.RemoveSubUnit(f(1))
            Catch ex As Exception

            End Try

            For Each c As Control In Me.Controls
                ' Visible controls at Top 150 or less move down 28 pixels, making room for the
                ' antenna row. Hidden controls keep their positions.
                If c.Visible AndAlso c.Top <= 150 Then '2022/04/19
                    c.Top += 28
                End If
            Next

            ButtonInitialize.Top = 5
            lAntType.Visible = True
            cbAntType.Visible = True
            ' The antenna names come from a comma split with no trimming.
            ' CbAntType_SelectedIndexChanged looks each one up by that exact text.
            cbAntType.Items.AddRange(NraDef("AntList").Split(","))

            ComboSaUnit.Items.Clear()
            ComboSaUnit.Items.AddRange(NraDef("LevelUnit").Split(","))
            ComboSaUnit.SelectedIndex = 0

            Dim FrqUnits As String() = New String() {"GHz", "MHz", "kHz", "Hz"}
            ComboFreqStartUnit.Items.Clear()
            ComboFreqStartUnit.Items.AddRange(FrqUnits)
            ' Frequency units default to GHz here, not Hz as in the generic layout.
            ComboFreqStartUnit.Text = FrqUnits(0)

            ComboFreqStopUnit.Items.Clear()
            ComboFreqStopUnit.Items.AddRange(FrqUnits)
            ComboFreqStopUnit.Text = FrqUnits(0)


            NumericTextSaRefLevel.Visible = False
            cbRefLevel.Visible = True
            lRefLevelOffset.Text = "Disp Level Offset"
            LabelSaAtt.Visible = False
            NumericTextSaAtt.Visible = False
            LabelSaUnitAtt.Visible = False
            CheckSaAutoAtt.Visible = False
            NumericTextRbw.Visible = False
            CheckSaAutoRbw.Visible = False
            ' RBW and VBW become lists placed where the numeric fields were. They start empty and
            ' are filled by SetParamNRA with one entry, or by BtnFreqCheck_Click from the
            ' instrument.
            cbRbwUnit.Location = NumericTextRbw.Location
            cbRbwUnit.Size = ComboSaDetector.Size
            cbRbwUnit.Items.Clear()
            cbRbwUnit.Text = ""

            NumericTextVbw.Visible = False
            CheckSaAutoVbw.Visible = False
            cbVbwUnit.Location = NumericTextVbw.Location
            cbVbwUnit.Size = ComboSaDetector.Size
            cbVbwUnit.Items.Clear()
            cbVbwUnit.Text = ""

            ' Sweep time is fixed to auto behind a hidden, disabled checkbox, and GetParamNRA
            ' always reports auto.
            CheckSaAutoSweep.Visible = False
            CheckSaAutoSweep.Checked = True
            CheckSaAutoSweep.Enabled = False

            Dim SwpUnits() As String = New String() {"ks", "s", "ms", "us", "ns"}
            ComboSweepTimeUnit.Items.Clear()
            ComboSweepTimeUnit.Items.AddRange(SwpUnits)
            ComboSweepTimeUnit.Text = SwpUnits(2)

            ComboSaDetector.Items.Clear()
            ' These fixed detector and trace texts are mapped by position in SetParamNRA and by
            ' text in GetParamNRA, so all three places must change together.
            ComboSaDetector.Items.AddRange(New Object() {"RMS", "PLUS_PEAK", "MINUS_PEAK"})
            ComboSaDetector.SelectedIndex = 0

            ComboSaTraceMode.Items.Clear()
            ComboSaTraceMode.Items.AddRange(New Object() {"ACT", "AVG", "MAX", "MIN"})
            ComboSaTraceMode.SelectedIndex = 0
            '---------------------------SweepCount Combo-----------2022/12/12 Sweep Count Switch
            NumericTextSweepCount.Visible = False
            ' A combo replaces the numeric sweep count. It starts disabled at "4", and the trace
            ' mode handler enables it for any mode but the first.
            cbSweepCount.Visible = True 'AddN
            cbSweepCount.Enabled = False 'AddN
            cbSweepCount.Text = "4" 'AddN
            '---------------------------------------------------------------------------------------------
            ComboSaPreAmp.Items.Clear()
            ComboSaPreAmp.Items.AddRange(New Object() {"OFF"})
            ComboSaPreAmp.SelectedIndex = 0
            ComboSaPreAmp.Enabled = False

            ' Trace points stay editable between 101 and 20001.
            NumericTextTracePoints.ReadOnly = False '2022/06/17 2022/11/22 5Can Exp毎
            NumericTextTracePoints.Minimum = 101 '2022/06/20
            NumericTextTracePoints.Maximum = 20001 '2022/06/20 2022/11/24 TP 指定 3001 -> 20001

        End If
    End Sub

    ''' <summary>
    ''' As in SetParam, On Error Resume Next lets single assignments fail without stopping the rest.
    ''' </summary>
    Private Sub SetParamNRA(ByVal SaParam As Driver.SaParameter)
        If IsNRA = False Then Return

        On Error Resume Next

        ' A change of antenna text can fire CbAntType_SelectedIndexChanged, and a change of unit
        ' can fire ComboSaUnit_SelectedIndexChanged, which in NRA talks to the instrument.
        cbAntType.Text = SaParam.NRAAntType

        ComboSaUnit.Text = SaParam.NRAUnitStr '2023/9/27
        Dim f As Common.ValuePrefix = UnitEx.ConvertToValuePrefix(SaParam.FreqStartHz)
        NumericTextFreqStart.Value = f.value
        ComboFreqStartUnit.Text = f.prefix & "Hz"
        Dim t As Common.ValuePrefix = UnitEx.ConvertToValuePrefix(SaParam.FreqStopHz)
        NumericTextFreqStop.Value = t.value
        ComboFreqStopUnit.Text = t.prefix & "Hz"

        ' The level is shown as a rounded integer followed by the unit: ReferenceLevel −20.4 with
        ' "dBm" gives "-20dBm". This text becomes the only item only while the list is empty, so a
        ' list already read from the instrument is kept.
        Dim s As String = CInt(SaParam.ReferenceLevel).ToString & ComboSaUnit.Text '2023/9/27
        If cbRefLevel.Items.Count = 0 Then cbRefLevel.Items.Add(s)
        cbRefLevel.Text = s

        NumericTextRefLevelOffset.Value = SaParam.ReferenceLevelOffset

        ' AddSubUnit writes the Hz value with a prefix, and "Hz" is appended. GetParamNRA passes
        ' the same text back through RemoveSubUnit.
        s = Common.UnitEx.AddSubUnit(SaParam.RbwHz, "") & "Hz"
        If cbRbwUnit.Items.Count = 0 Then cbRbwUnit.Items.Add(s)
        cbRbwUnit.Text = s

        s = Common.UnitEx.AddSubUnit(SaParam.VbwHz, "") & "Hz"
        ' Both Adds after the colon belong to the single-line If. The first entry is always "OFF",
        ' which stands for auto VBW.
        If cbVbwUnit.Items.Count = 0 Then cbVbwUnit.Items.Add("OFF") : cbVbwUnit.Items.Add(s)
        If SaParam.VbwAuto Then
            cbVbwUnit.Text = "OFF"
        Else
            cbVbwUnit.Text = s
        End If

        Dim ts As Common.ValuePrefix = UnitEx.ConvertToValuePrefix(SaParam.SweepTimeS)
        NumericTextSweepTime.Text = ts.value.ToString("G4")
        ComboSweepTimeUnit.Text = ts.prefix & "s"
        CheckSaAutoSweep.Checked = SaParam.SweepTimeAuto

        ' Detector and trace mode map to list positions in the fixed order set by InitControlsNRA.
        ' Any other value falls back to the first entry.
        Select Case SaParam.Detector
            Case Driver.SaParameter.DetectorType.PEAK_POS
                ComboSaDetector.SelectedIndex = 1
            Case Driver.SaParameter.DetectorType.PEAK_NEG
                ComboSaDetector.SelectedIndex = 2
            Case Else
                ComboSaDetector.SelectedIndex = 0
        End Select

        Select Case SaParam.TraceMode
            Case Driver.SaParameter.TraceModeType.VideoAverage
                ComboSaTraceMode.SelectedIndex = 1
            Case Driver.SaParameter.TraceModeType.MaxHold
                ComboSaTraceMode.SelectedIndex = 2
            Case Driver.SaParameter.TraceModeType.MinHold
                ComboSaTraceMode.SelectedIndex = 3
            Case Else
                ComboSaTraceMode.SelectedIndex = 0
        End Select

        '2022/11/29 5Can_Exp 検出精度低下対応
        Me.cbSweepCount.Text = SaParam.SweepCount.ToString
        ComboSaPreAmp.Text = "OFF"

        NumericTextTracePoints.Value = SaParam.TracePoints

        ' Attenuation is always auto and RBW always manual in this layout. Auto sweep is forced on
        ' again after the earlier assignment from SaParam.
        CheckSaAutoAtt.Checked = True
        CheckSaAutoRbw.Checked = False
        CheckSaAutoSweep.Checked = True

        On Error GoTo -1
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Several fields are fixed instead of read from the panel: attenuation is 0 with auto, RBW is
    ''' manual, sweep time is auto and preamp is "None". The sweep count is converted from the combo
    ''' text, so non-numeric text throws to the caller.
    ''' </summary>
    Private Sub GetParamNRA(ByRef SaParam As Driver.SaParameter)

        If IsNRA = False Then Return

        SaParam.NRAAntType = cbAntType.Text
        SaParam.NRAUnitStr = ComboSaUnit.Text

        ' The number and unit texts are joined before RemoveSubUnit, so "1.5" and "GHz" give
        ' "1.5GHz".
        SaParam.FreqStartHz = UnitEx.RemoveSubUnit(NumericTextFreqStart.Text & ComboFreqStartUnit.Text)

        SaParam.FreqStopHz = UnitEx.RemoveSubUnit(NumericTextFreqStop.Text & ComboFreqStopUnit.Text)

        ' Val reads the numeric start of the level list text and ignores what follows.
        SaParam.ReferenceLevel = Val(cbRefLevel.Text) '2023/9/27
        SaParam.ReferenceLevelOffset = NumericTextRefLevelOffset.Value
        SaParam.AttDb = 0
        SaParam.AttAuto = True

        SaParam.RbwHz = UnitEx.RemoveSubUnit(cbRbwUnit.Text)
        SaParam.RbwAuto = False

        If cbVbwUnit.Text = "OFF" Then
            SaParam.VbwAuto = True
            ' With VBW "OFF" the auto flag is set, and VbwHz still gets RBW/10, so 100 kHz RBW
            ' gives 10 kHz.
            SaParam.VbwHz = SaParam.RbwHz / 10 '2022/06/17 6.25 * 4= 25Hz(Auto)
        Else
            SaParam.VbwAuto = False
            SaParam.VbwHz = UnitEx.RemoveSubUnit(cbVbwUnit.Text)
        End If

        ' The unit's "s" is removed before joining, so "250" and "ms" give "250m", read as
        ' seconds.
        SaParam.SweepTimeS = UnitEx.RemoveSubUnit(NumericTextSweepTime.Text & ComboSweepTimeUnit.Text.Replace("s", ""))
        SaParam.SweepTimeAuto = True

        ' Detector and trace texts outside the fixed lists leave the enum fields unchanged.
        Select Case ComboSaDetector.Text
            Case "RMS"
                SaParam.Detector = Driver.SaParameter.DetectorType.RMS
            Case "PLUS_PEAK"
                SaParam.Detector = Driver.SaParameter.DetectorType.PEAK_POS
            Case "MINUS_PEAK"
                SaParam.Detector = Driver.SaParameter.DetectorType.PEAK_NEG
            Case Else
        End Select

        Select Case ComboSaTraceMode.Text
            Case "ACT"
                SaParam.TraceMode = Driver.SaParameter.TraceModeType.Actual
            Case "AVG"
                SaParam.TraceMode = Driver.SaParameter.TraceModeType.VideoAverage
            Case "MAX"
                SaParam.TraceMode = Driver.SaParameter.TraceModeType.MaxHold
            Case "MIN"
                SaParam.TraceMode = Driver.SaParameter.TraceModeType.MinHold
            Case Else
        End Select


        '-------------------------------2022/11/10 5Can_Exp 掃引回数切替対応-------------------------------
        SaParam.SweepCount = cbSweepCount.Text

        SaParam.PreAmp = "None"
        SaParam.TracePoints = NumericTextTracePoints.Value

    End Sub

    ''' <summary>
    ''' The antenna's entry is a comma list. Its second and third fields are the minimum and
    ''' maximum, and the "None" entry is the fallback. The result is clamped into the device range,
    ''' so a 30 MHz–8 GHz antenna on a 9 kHz–6 GHz device gives 30 MHz–6 GHz. Parse failures keep
    ''' the previous limits.
    ''' </summary>
    Private Sub CbAntType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbAntType.SelectedIndexChanged
        If ButtonSendSaParam.Enabled Then '2021/11/25_スキップ対応
            Try
                Dim f As String() = NraDef.GetKey(cbAntType.Text, NraDef("None")).Split(",")
                AntFreqMin = UnitEx.RemoveSubUnit(f(1))
                AntFreqMax = UnitEx.RemoveSubUnit(f(2))

                If AntFreqMin < NraFreqMin Then AntFreqMin = NraFreqMin
                If AntFreqMax > NraFreqMax Then AntFreqMax = NraFreqMax

                lFreqRange.Text = UnitEx.AddSubUnit(AntFreqMin, "") & " ～ " & UnitEx.AddSubUnit(AntFreqMax, "")

            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' The unit is sent first. Only if the instrument accepts it is the reference-level list
    ''' reloaded for that unit, keeping the old position where possible.
    ''' </summary>
    Private Sub NraSetUnit(Unit As String)

        If ButtonSendSaParam.Enabled Then
            Dim res As String = ""
            If PlugSa.SendRecive("UNIT " & Unit & ";", res) = 0 Then
                Dim idx As Integer = cbRefLevel.SelectedIndex

                Try
                    'REF_LEVEL_MAX_MIN? 
                    'ERR, 76.00, -164.00,MAX,MIN
                    If PlugSa.SendRecive("RL_LIST?;", res) = 0 Then
                        Dim buf As String() = res.Split(",")
                        Dim le As Integer = buf.Length
                        cbRefLevel.Items.Clear()

                        ' Every other field from index 1 is taken, stopping before the last one,
                        ' after quotes and spaces are removed and "ｵ" is replaced with "u". A
                        ' 6-field reply yields fields 1 and 3.
                        For i As Integer = 1 To le - 2 Step 2 'Arrays buf(0 TO le-1)                         
                            cbRefLevel.Items.Add(buf(i).Replace(Chr(34), "").Replace(Chr(32), "").Replace("ｵ", "u"))
                        Next
                    End If
                Catch ex As Exception
                End Try

                ' The old index is clamped to the new list, so 5 on a 3-item list becomes 2. An
                ' empty list gives −1, which clears the selection.
                If idx >= cbRefLevel.Items.Count Then
                    idx = cbRefLevel.Items.Count - 1
                End If
                cbRefLevel.SelectedIndex = idx
            End If 'REF_LEVEL_MAX_MIN? 
        End If

    End Sub

    ''' <summary>
    ''' Clears the red mark BtnFreqCheck_Click puts on an out-of-range field. sender is late-bound.
    ''' </summary>
    Private Sub NumericTextFreqStart_ValueChanged(sender As Object, e As EventArgs) Handles NumericTextFreqStart.ValueChanged, NumericTextFreqStop.ValueChanged
        sender.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Each field outside the antenna limits is marked red. Only when both pass is the instrument
    ''' configured and its RBW and VBW lists reloaded.
    ''' </summary>
    Private Sub BtnFreqCheck_Click(sender As System.Object, e As System.EventArgs) Handles btnFreqCheck.Click
        Dim ok As Boolean = True
        Dim FreqStartChk As Double = UnitEx.RemoveSubUnit(NumericTextFreqStart.Text & ComboFreqStartUnit.Text)
        Dim FreqStopChk As Double = UnitEx.RemoveSubUnit(NumericTextFreqStop.Text & ComboFreqStopUnit.Text)

        If FreqStartChk < AntFreqMin Then
            NumericTextFreqStart.BackColor = Color.IndianRed
            ok = False
        End If

        If FreqStopChk > AntFreqMax Then
            NumericTextFreqStop.BackColor = Color.IndianRed
            ok = False
        End If

        If ok Then
            Try
                Dim rbw As Double = CalcMaxRBW(FreqStartChk, FreqStopChk)
                ' The command carries centre and span: 1 MHz to 3 MHz gives centre 2000000 and
                ' span 2000000. VBW is sent as RBW/10, and the level is the numeric start of the
                ' list text. The reply to this command is ignored.
                Dim ch As Double = CDbl(FreqStopChk + FreqStartChk) / 2 '20231225
                Dim sp As Double = FreqStopChk - FreqStartChk
                Dim command As String = "SPECTRUM_CONFIG " & ch &
                    "," & sp & "," & rbw & ",OFF," & rbw / 10 & "," + Val(cbRefLevel.Text).ToString & ";"
                Dim res As String = ""
                PlugSa.SendRecive(command, res)

                'RBW_LIST? 
                '#14 , 10000Hz, 20000Hz, 50000Hz, 100000Hz, 200000Hz,
                '500000Hz, 1000000Hz, 2000000Hz, 3000000Hz, 4000000Hz, 5000000Hz,
                '5000000Hz, 10000000Hz, 20000000Hz
                If PlugSa.SendRecive("RBW_LIST?;", res) = 0 Then
                    Dim selText As String = cbRbwUnit.Text
                    Dim buf As String() = res.Split(",")
                    Dim le As Integer = buf.Length
                    cbRbwUnit.Items.Clear()

                    ' RBW entries are every other field from index 1, stopping three fields before
                    ' the end, which is one step shorter than the other two loops. A 10-field
                    ' reply yields fields 1, 3 and 5.
                    For i As Integer = 1 To le - 4 Step 2 'Arrays buf(0 TO le-1)                         
                        cbRbwUnit.Items.Add(buf(i).Replace(Chr(34), "").Replace(Chr(32), ""))
                    Next

                    ' The previous choice is kept when its exact text is still in the new list;
                    ' otherwise the first entry is selected.
                    If cbRbwUnit.Items.IndexOf(selText) < 0 Then
                        cbRbwUnit.SelectedIndex = 0
                    Else
                        cbRbwUnit.Text = selText
                    End If
                End If

                If PlugSa.SendRecive("VBW_LIST?;", res) = 0 Then
                    Dim selText As String = cbVbwUnit.Text
                    Dim buf As String() = res.Split(",")
                    Dim le As Integer = buf.Length
                    cbVbwUnit.Items.Clear()
                    ' "OFF" goes back in first, so auto VBW stays selectable and is the fallback
                    ' selection.
                    cbVbwUnit.Items.Add("OFF")

                    For i As Integer = 1 To le - 2 Step 2 'Arrays buf(0 TO le-1)                         
                        cbVbwUnit.Items.Add(buf(i).Replace(Chr(34), "").Replace(Chr(32), ""))
                    Next

                    If cbVbwUnit.Items.IndexOf(selText) < 0 Then
                        cbVbwUnit.SelectedIndex = 0
                    Else
                        cbVbwUnit.Text = selText
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' A tenth of the span is reduced to 5, 3, 2 or 1 times its decade. A step is chosen only when
    ''' the ratio is strictly above it, so a ratio of exactly 5 gives 3. The result is capped at 20
    ''' MHz. Example: 9 kHz to 6 MHz gives 599100, decade 100000 and ratio 5.991, so 500 kHz. Equal
    ''' start and stop give 0.
    ''' </summary>
    Private Function CalcMaxRBW(FMin As Double, FMax As Double) As Double
        Dim sp As Double = (FMax - FMin) / 10
        Dim p As Double = 10 ^ (Int(Math.Log10(Math.Abs(sp))))
        Dim b As Double = sp / p
        If (b > 5) Then
            sp = 5 * p
        ElseIf (b > 3) Then
            sp = 3 * p
        ElseIf (b > 2) Then
            sp = 2 * p
        Else
            sp = 1 * p
        End If

        If sp > 20000000.0 Then
            sp = 20000000.0 '広帯域機用
        End If

        Return sp
    End Function


#End Region

#Region "外部定義を使うパネルの構成 2023/11/08"

    ''' <summary>
    ''' Replaces the designer layout with controls generated from SaParam.DefParam, which is filled
    ''' from the plugin when empty. It runs once, because hiding the designer controls makes
    ''' NumericTextFreqStart.Visible False on any later call.
    ''' </summary>
    Private Sub InitControlsDefParam(SaParam As Driver.SaParameter) '2023/11/08
        If NumericTextFreqStart.Visible Then

            Me.SuspendLayout() '20230626

            If SaParam.DefParam.Length = 0 Then SaParam.SetDefparam(PlugSa.DefParam, False)

            '----Hide All Controls---20230626
            For Each c As Object In Me.Controls
                ' c is Object, so these property accesses are late-bound. Only the initialize,
                ' read and send buttons stay visible.
                If (c.name = "ButtonInitialize" Or
                    c.name = "btnGetParam" Or
                    c.name = "ButtonSendSaParam") = False Then c.visible = False '2024/02/01
            Next
            '-----------------------

            CtrlIdx = Me.Controls.Count
            ' The row pitch is measured between two designer labels and the four columns are taken
            ' from designer controls, so the generated grid follows the designer's spacing.
            ' CtrlIdx, set just above, marks where the generated controls begin.
            Rstep = LabelSaFreqStart.Top - LabelSaUnit.Top
            R0 = LabelSaUnit.Top - Rstep
            Col(0) = LabelSaUnit.Left
            Col(1) = NumericTextFreqStart.Left
            Col(2) = ComboFreqStartUnit.Left
            Col(3) = ButtonInitialize.Left

            ' k is the row. An item with Colm 1 or more starts a new row, and a negative Colm
            ' stays on the current row in column |Colm|. Colm 1, then −2, puts both on row 0 in
            ' columns 1 and 2. Colm exactly 1 also gets a title label in column 0. Rows start at y
            ' = 0.
            Dim k As Integer = -1
            For ii As Integer = 0 To SaParam.DefParam.Length - 1
                Dim item As Driver.SaParameter.DefParamItem = SaParam.DefParam(ii)
                Dim c As Integer = Math.Abs(item.Colm)
                If item.Colm >= 1 Then k += 1
                If item.Colm = 1 Then
                    Me.Controls.Add(TitleLabel(k, item.Name))
                End If
                Select Case item.Type
                    Case "L", "LV"
                        Me.Controls.Add(DataLabel(k, c, item.Name, item.Unit))
                    Case "CB"
                        Me.Controls.Add(Combo(k, c, item.Name, item.SelItems, item.Unit))
                    Case "N"
                        Me.Controls.Add(Numeric(k, c, item.Name, item.RngStart, item.RngStop, item.RngStep, item.Unit))
                    Case "T"
                        Me.Controls.Add(TextBx(k, c, item.Name, item.Unit))
                    Case "C"
                        Me.Controls.Add(CheckBx(k, c, item.Name, item.RngStart))
                    Case "BT"
                        ' The Click handler is attached to the last control in the collection,
                        ' which is the button just added.
                        Dim b As Button = Botan(k, c, item.Name, item.RngStart)
                        Me.Controls.Add(b)
                        AddHandler Me.Controls.Item(Me.Controls.Count - 1).Click, AddressOf Botan_Click '20230626
                End Select
                ' The unit label sits one column to the right of its item. An item in column 3
                ' that has a unit would therefore index past the four entries of Col.
                If item.Unit <> "" Then
                    Me.Controls.Add(UnitLabel(k, item.Name, item.Unit, c + 1))
                End If
            Next

            ' For this model-name substring the panel only reads: send and initialize are hidden
            ' and disabled.
            If PlugSa.ModelName.Contains("MXR") Then
                btnGetParam.Visible = True
                btnGetParam.Enabled = True
                ButtonSendSaParam.Visible = False
                ButtonSendSaParam.Enabled = False
                ButtonInitialize.Visible = False
                ButtonInitialize.Enabled = False
                Me.ResumeLayout() '20230626
            Else
                Me.ResumeLayout() '20230626
            End If
        End If
    End Sub
    ''' <summary>
    ''' The empty Tag keeps title labels out of Tag matching, even though they share the "lb" name
    ''' of the item's data label.
    ''' </summary>
    Private Function TitleLabel(Row As Integer, sName As String) As Label
        Dim lb As New Label

        lb.Tag = ""
        lb.Name = "lb" & sName
        lb.Location = New Point(Col(0), Row * Rstep)
        lb.AutoSize = True
        lb.Text = sName
        Return lb
    End Function
    ''' <summary>
    ''' Also tagged "", so only the value control of an item carries the item name in Tag.
    ''' </summary>
    Private Function UnitLabel(Row As Integer, sName As String, sUnit As String, Optional Cn As Integer = 2) As Label
        Dim lb As New Label

        lb.Tag = ""
        lb.Name = "lb" & sName
        lb.Location = New Point(Col(Cn), Row * Rstep)
        lb.AutoSize = True
        lb.Text = sUnit
        Return lb
    End Function

    ''' <summary>
    ''' A bordered, fixed-size label tagged with the item name. SetParamDef writes values into it
    ''' and GetParamDef reads them back.
    ''' </summary>
    Private Function DataLabel(Row As Integer, Cn As Integer, sName As String, sUnit As String) As Label
        Dim lb As New Label

        lb.Tag = sName
        lb.Name = "lb" & sName
        lb.Location = New Point(Col(Cn), Row * Rstep)
        lb.Size = GetSize(Cn, sUnit)
        lb.BorderStyle = BorderStyle.FixedSingle
        lb.BackColor = Color.White
        lb.Text = ""
        Return lb
    End Function

    Private Function Combo(Row As Integer, Cn As Integer, sName As String, sItem() As String, sUnit As String) As ComboBox
        Dim cb As New ComboBox

        cb.Tag = sName
        cb.Name = "cb" & sName

        cb.Location = New Point(Col(Cn), Row * Rstep)
        cb.Size = New Size(Me.ComboSaDetector.Size)
        ' The size from GetSize replaces the detector-combo size set on the line before.
        cb.Size = GetSize(Cn, sUnit)

        cb.DropDownStyle = ComboBoxStyle.DropDownList
        cb.Items.AddRange(sItem)
        Return cb
    End Function

    ''' <summary>
    ''' Range and step are parsed with Val. Decimal places follow the step: below 0.1 gives 2, below
    ''' 1 gives 1, otherwise 0. A step of "0.5" shows one decimal.
    ''' </summary>
    Private Function Numeric(Row As Integer, Cn As Integer, sName As String,
                             sStart As String, sStop As String, sStep As String, sUnit As String) As NumericUpDown
        Dim nu As New NumericUpDown

        nu.Tag = sName
        nu.Name = "nu" & sName
        nu.Location = New Point(Col(Cn), Row * Rstep)
        nu.Size = GetSize(Cn, sUnit)   '2020/10/28
        nu.Minimum = Val(sStart)
        nu.Maximum = Val(sStop)
        nu.Increment = Val(sStep)

        If nu.Increment < 0.1 Then
            nu.DecimalPlaces = 2
        ElseIf nu.Increment < 1 Then
            nu.DecimalPlaces = 1
        Else
            nu.DecimalPlaces = 0
        End If

        Return nu
    End Function

    Private Function TextBx(Row As Integer, Cn As Integer, sName As String, sUnit As String) As TextBox
        Dim tb As New TextBox

        tb.Tag = sName
        tb.Name = "tb" & sName
        tb.Location = New Point(Col(Cn), Row * Rstep)
        tb.Size = GetSize(Cn, sUnit)
        tb.Text = ""
        Return tb
    End Function

    ''' <summary>
    ''' The callers pass the definition's RngStart as the caption.
    ''' </summary>
    Private Function CheckBx(Row As Integer, Cn As Integer, sName As String, sLabel As String) As CheckBox
        Dim cb As New CheckBox

        cb.Tag = sName
        cb.Name = "cx" & sName
        cb.Location = New Point(Col(Cn), Row * Rstep)
        cb.AutoSize = True
        cb.Text = sLabel
        Return cb
    End Function

    ''' <summary>
    ''' The caption also comes from RngStart, and the size comes from the item's column.
    ''' </summary>
    Private Function Botan(Row As Integer, Cn As Integer, sName As String, sLabel As String) As Button
        Dim bt As New Button

        bt.Tag = sName
        bt.Name = "btn" & sName
        bt.Location = New Point(Col(Cn), Row * Rstep)
        bt.Size = GetSize(Cn, "")
        bt.Text = sLabel
        Return bt
    End Function

    ''' <summary>
    ''' Column 1 takes the detector combo's size when the item has no unit, and the frequency
    ''' field's size when a unit label follows. Columns 2 and 3 copy the unit combo and the
    ''' initialize button. Any other column gives an empty Size.
    ''' </summary>
    Private Function GetSize(Cn As Integer, sUnit As String) As Size
        Dim sz As New Size()
        Select Case Cn
            Case 1
                If sUnit = "" Then
                    sz = Me.ComboSaDetector.Size
                Else
                    sz = Me.NumericTextFreqStart.Size
                End If
            Case 2
                sz = Me.ComboFreqStartUnit.Size
            Case 3
                sz = Me.ButtonInitialize.Size
        End Select
        Return sz
    End Function

    ''' <summary>
    ''' Acts only in the RF001 layout. It reads the generated controls into a fresh object and
    ''' collects warnings: more than 1000 points of span per RBW, a stop frequency above 1000 MHz,
    ''' or reference level minus attenuation above −20. For example, a 100 MHz span at 10 kHz RBW
    ''' gives 10000 points and a warning.
    ''' </summary>
    Private Sub Botan_Click(sender As Object, e As System.EventArgs)

        Dim b As Button = CType(sender, Button)

        If IsRFNet Then
            Dim msg As String = ""

            Dim p As New Driver.SaParameter
            GetParamRF001(p)
            p.GetSetRF001()

            If CInt((p.FreqStopHz - p.FreqStartHz) / p.RbwHz) > 1000 Then
                msg = My.Resources.ResourceCommon.RF001Chk1 & vbCrLf
            End If
            If p.FreqStopMhz > 1000 Then
                msg = msg & My.Resources.ResourceCommon.RF001Chk2 & vbCrLf
            End If
            If p.ReferenceLevel - p.AttDb > -20 Then
                msg = msg & My.Resources.ResourceCommon.RF001Chk3 & vbCrLf
            End If

            If msg <> "" Then
                MsgBox(msg, MsgBoxStyle.OkOnly, "RF001 Check Error")
            Else
                MsgBox("Check OK", MsgBoxStyle.OkOnly, "RF001 Check")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes each DefParam value into every generated control whose Tag equals the item name,
    ''' casting by the item type. Under On Error Resume Next, a control of another class or an
    ''' unparsable check value is skipped. TracePoints in the caller's object is set to 1 first.
    ''' </summary>
    Private Sub SetParamDef(ByVal SaParam As Driver.SaParameter)
        If IsDEF = False Then Return

        On Error Resume Next

        SaParam.TracePoints = 1 '2023/12/15
        For ip As Integer = 0 To SaParam.DefParam.Length - 1
            For ic As Integer = CtrlIdx To Me.Controls.Count - 1
                Select Case CType(Me.Controls.Item(ic).Tag, String)
                    Case ""
                        ' Continue For here continues the inner control loop, since Select has no
                        ' loop of its own.
                        Continue For
                    ' Case Is = follows Option Compare Text, so tags match the item name
                    ' regardless of case.
                    Case Is = SaParam.DefParam(ip).Name
                        Select Case SaParam.DefParam(ip).Type
                            Case "L", "LV"
                                CType(Me.Controls.Item(ic), Label).Text = SaParam.DefParamVal(ip)
                            Case "CB"
                                CType(Me.Controls.Item(ic), ComboBox).Text = SaParam.DefParamVal(ip)
                            Case "N"
                                CType(Me.Controls.Item(ic), NumericUpDown).Text = SaParam.DefParamVal(ip)
                            Case "T"
                                CType(Me.Controls.Item(ic), TextBox).Text = SaParam.DefParamVal(ip)
                            Case "C"
                                ' Check states are stored as "True" or "False" by GetParamDef and
                                ' are read back here with CBool.
                                CType(Me.Controls.Item(ic), CheckBox).Checked = CBool(SaParam.DefParamVal(ip))
                            Case "BT"
                        End Select
                    Case Else
                        Continue For
                End Select
            Next
            ' Wait.Sleep(1) runs once per definition item.
            Wait.Sleep(1)
        Next
        On Error GoTo -1
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Copies each generated control's text or check state back into DefParamVal, creating DefParam
    ''' from the plugin if it is still empty. There is no error trap, so a cast failure reaches the
    ''' caller. SaParam is a reference, so ByVal still fills the caller's object.
    ''' </summary>
    Private Sub GetParamDef(ByVal SaParam As Driver.SaParameter)
        If IsDEF = False Then Return

        SaParam.TracePoints = 1 '2023/12/15

        If (SaParam.DefParam.Length = 0) _
            AndAlso (IsNothing(PlugSa.DefParam) = False) Then
            SaParam.SetDefparam(PlugSa.DefParam, True)
        End If

        For ip As Integer = 0 To SaParam.DefParam.Length - 1
            For ic As Integer = CtrlIdx To Me.Controls.Count - 1
                Select Case CType(Me.Controls.Item(ic).Tag, String)
                    Case ""
                    Case Is = SaParam.DefParam(ip).Name
                        Select Case SaParam.DefParam(ip).Type
                            Case "L", "LV"
                                SaParam.DefParamVal(ip) = CType(Me.Controls.Item(ic), Label).Text
                            Case "CB"
                                SaParam.DefParamVal(ip) = CType(Me.Controls.Item(ic), ComboBox).Text
                            Case "N"
                                SaParam.DefParamVal(ip) = CType(Me.Controls.Item(ic), NumericUpDown).Text
                            Case "T"
                                SaParam.DefParamVal(ip) = CType(Me.Controls.Item(ic), TextBox).Text
                            Case "C"
                                SaParam.DefParamVal(ip) = CType(Me.Controls.Item(ic), CheckBox).Checked.ToString
                            Case "BT"
                        End Select
                        ' Exit For leaves only the control loop, so the first matching control
                        ' wins, whereas SetParamDef writes to every match.
                        Exit For
                    Case Else
                End Select
            Next
        Next
    End Sub

#End Region

#Region "Rs Driver 2022/7"

    ''' <summary>
    ''' Hides every designer control and hosts a new sub-control built from the plugin and SaParam,
    ''' filled before it is shown. Later SetSaPalam and GetSaPalam calls go straight to it. The
    ''' method runs only while no sub-control exists.
    ''' </summary>
    Private Sub InitControlsNardaEHP50F(SaParam As Driver.SaParameter, ActiveMode As Boolean) '2021/07/26 2020/04/05
        If CtlNardaEHP50F Is Nothing Then

            Me.SuspendLayout()

            If SaParam.DefParam.Length = 0 Then SaParam.SetDefparam(PlugSa.DefParam, False)

            For Each c As Object In Me.Controls
                c.visible = False
            Next

            If CtlNardaEHP50F Is Nothing Then
                CtlNardaEHP50F = New CtlParamNardaEHP50F(PlugSa, SaParam, ActiveMode)

                CtlNardaEHP50F.SetSaPalam(SaParam)

                Me.Controls.Add(CtlNardaEHP50F)
                CtlNardaEHP50F.Show()
            End If
            Me.ResumeLayout()

        End If
    End Sub

    ''' <summary>
    ''' With no sub-control the status is reported as True.
    ''' </summary>
    Public Function CheckBatteryStatus() As Boolean '2023/12/15
        If Not CtlNardaEHP50F Is Nothing Then
            Return CtlNardaEHP50F.CheckBatteryStatus(True)
        End If
        Return True
    End Function

#End Region

#Region "RF001 Net"

    ''' <summary>
    ''' Builds the same generated grid as InitControlsDefParam, but every designer control is
    ''' hidden, buttons included, and there is no read-only variant. The opening test repeats
    ''' InitControls' check and clears IsRFNet for any other model.
    ''' </summary>
    Private Sub InitControlsRF001(SaParam As Driver.SaParameter) '2024/02/08
        If PlugSa.ModelName.IndexOf("RF001") <= 0 Then
            IsRFNet = False
            Return
        End If
        If NumericTextFreqStart.Visible Then

            Me.SuspendLayout() '20230626

            If SaParam.DefParam.Length = 0 Then SaParam.SetDefparam(PlugSa.DefParam, False)

            For Each c As Object In Me.Controls
                c.visible = False
            Next
            CtrlIdx = Me.Controls.Count
            Rstep = LabelSaFreqStart.Top - LabelSaUnit.Top
            R0 = LabelSaUnit.Top - Rstep
            Col(0) = LabelSaUnit.Left
            Col(1) = NumericTextFreqStart.Left
            Col(2) = ComboFreqStartUnit.Left
            Col(3) = ButtonInitialize.Left

            Dim k As Integer = -1
            For ii As Integer = 0 To SaParam.DefParam.Length - 1
                Dim item As Driver.SaParameter.DefParamItem = SaParam.DefParam(ii)
                Dim c As Integer = Math.Abs(item.Colm)
                If item.Colm >= 1 Then k += 1
                If item.Colm = 1 Then
                    Me.Controls.Add(TitleLabel(k, item.Name))
                End If
                Select Case item.Type
                    Case "L", "LV"
                        Me.Controls.Add(DataLabel(k, c, item.Name, item.Unit))
                    Case "CB"
                        Me.Controls.Add(Combo(k, c, item.Name, item.SelItems, item.Unit))
                    Case "N"
                        Me.Controls.Add(Numeric(k, c, item.Name, item.RngStart, item.RngStop, item.RngStep, item.Unit))
                    Case "T"
                        Me.Controls.Add(TextBx(k, c, item.Name, item.Unit))
                    Case "C"
                        Me.Controls.Add(CheckBx(k, c, item.Name, item.RngStart))
                    Case "BT"
                        Dim b As Button = Botan(k, c, item.Name, item.RngStart)
                        Me.Controls.Add(b)
                        AddHandler Me.Controls.Item(Me.Controls.Count - 1).Click, AddressOf Botan_Click '20230626
                End Select
                If item.Unit <> "" Then
                    Me.Controls.Add(UnitLabel(k, item.Name, item.Unit, c + 1))
                End If
            Next

            Me.ResumeLayout() '20230626
        End If
    End Sub

    ''' <summary>
    ''' Same matching and per-type writes as SetParamDef, for the RF001 layout.
    ''' </summary>
    Private Sub SetParamRF001(ByVal SaParam As Driver.SaParameter) '2024/02/08
        If IsRFNet = False Then Return

        On Error Resume Next

        SaParam.TracePoints = 1

        For ip As Integer = 0 To SaParam.DefParam.Length - 1
            For ic As Integer = CtrlIdx To Me.Controls.Count - 1
                Select Case CType(Me.Controls.Item(ic).Tag, String)
                    Case ""
                        Continue For
                    Case Is = SaParam.DefParam(ip).Name
                        Select Case SaParam.DefParam(ip).Type
                            Case "L", "LV"
                                CType(Me.Controls.Item(ic), Label).Text = SaParam.DefParamVal(ip)
                            Case "CB"
                                CType(Me.Controls.Item(ic), ComboBox).Text = SaParam.DefParamVal(ip)
                            Case "N"
                                CType(Me.Controls.Item(ic), NumericUpDown).Text = SaParam.DefParamVal(ip)
                            Case "T"
                                CType(Me.Controls.Item(ic), TextBox).Text = SaParam.DefParamVal(ip)
                            Case "C"
                                CType(Me.Controls.Item(ic), CheckBox).Checked = CBool(SaParam.DefParamVal(ip))
                            Case "BT"
                        End Select
                    Case Else
                        Continue For
                End Select
            Next
            Wait.Sleep(1)
        Next

        On Error GoTo -1
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Same as GetParamDef but without the TracePoints reset. Botan_Click calls it on a fresh
    ''' object, which is when DefParam has to be created here.
    ''' </summary>
    Private Sub GetParamRF001(ByRef SaParam As Driver.SaParameter) '2024/02/08
        If IsRFNet = False Then Return

        If (SaParam.DefParam.Length = 0) _
            AndAlso (IsNothing(PlugSa.DefParam) = False) Then
            SaParam.SetDefparam(PlugSa.DefParam, True)
        End If

        For ip As Integer = 0 To SaParam.DefParam.Length - 1
            For ic As Integer = CtrlIdx To Me.Controls.Count - 1
                Select Case CType(Me.Controls.Item(ic).Tag, String)
                    Case ""
                    Case Is = SaParam.DefParam(ip).Name
                        Select Case SaParam.DefParam(ip).Type
                            Case "L", "LV"
                                SaParam.DefParamVal(ip) = CType(Me.Controls.Item(ic), Label).Text
                            Case "CB"
                                SaParam.DefParamVal(ip) = CType(Me.Controls.Item(ic), ComboBox).Text
                            Case "N"
                                SaParam.DefParamVal(ip) = CType(Me.Controls.Item(ic), NumericUpDown).Text
                            Case "T"
                                SaParam.DefParamVal(ip) = CType(Me.Controls.Item(ic), TextBox).Text
                            Case "C"
                                SaParam.DefParamVal(ip) = CType(Me.Controls.Item(ic), CheckBox).Checked.ToString
                            Case "BT"
                        End Select
                        Exit For
                    Case Else
                End Select
            Next
        Next

    End Sub

#End Region

    ''' <summary>
    ''' For two model-name substrings, equal start and stop (same text and same unit index) means
    ''' zero span, and the sweep field changes meaning. At zero span it shows a sweep time with a
    ''' unit and auto off; otherwise it shows an acquisition time with no unit. Each switch saves
    ''' the outgoing value and restores the other one.
    ''' </summary>
    Private Sub NumericTextFreqStart_TextChanged(sender As Object, e As EventArgs) Handles NumericTextFreqStart.TextChanged, NumericTextFreqStop.TextChanged, ComboFreqStartUnit.SelectedValueChanged, ComboFreqStopUnit.SelectedValueChanged
        ' Static locals keep their values between calls for each instance. They start as Nothing,
        ' so the first switch to zero span empties the sweep time field.
        Static EqualFreqRange As Boolean = False
        Static SweepTime As String
        Static SweepTimeUnit As String
        Static AcquitionTime As String

        ' PlugSa is still Nothing while InitializeComponent runs in the constructor, and designer
        ' value assignments can raise these events then.
        If PlugSa IsNot Nothing Then '2024/03/13 Install Error
            If PlugSa.ModelName.Contains("N995xB") OrElse PlugSa.ModelName.Contains("N996xB") Then
                If (NumericTextFreqStart.Text = NumericTextFreqStop.Text) _
                AndAlso (ComboFreqStartUnit.SelectedIndex = ComboFreqStopUnit.SelectedIndex) Then
                    If EqualFreqRange = False Then
                        EqualFreqRange = True
                        AcquitionTime = NumericTextSweepTime.Text
                        LabelSaSweepTime.Text = "Sweep Time"
                        ComboSweepTimeUnit.Visible = True
                        CheckSaAutoSweep.CheckState = CheckState.Unchecked
                        CheckSaAutoSweep.Enabled = False
                        NumericTextSweepTime.Text = SweepTime
                        ComboSweepTimeUnit.SelectedItem = SweepTimeUnit
                    End If
                Else
                    If EqualFreqRange = True Then
                        EqualFreqRange = False
                        SweepTime = NumericTextSweepTime.Text
                        SweepTimeUnit = ComboSweepTimeUnit.SelectedItem
                        LabelSaSweepTime.Text = "Swp Acquisition"
                        ComboSweepTimeUnit.Visible = False
                        CheckSaAutoSweep.Enabled = True
                        NumericTextSweepTime.Text = AcquitionTime
                    End If
                End If
            End If
        End If
    End Sub

End Class
