' Runs one position-tracked measurement session and shows its progress on the form. Execute2
' writes the run's condition, tag, calibration and system files into the data folder, then loops:
' it reads the trigger, the tracked stage position and the orientation, maps the position to a
' grid cell, starts a sweep on the Sa or Ts device type when trigger and cell coincide, and stores
' the trace once the sweep completes. MeasureSa and GetSaTrace fetch Sa traces with retries, a
' user dialog and a simulated path, and CreateErrorTrace supplies a -999 placeholder trace.
' DrawTestAxis3 and the gradient routines redraw the position bar and the color-scale labels from
' the shared CondInfo, MeasData and GradientTest state. Option Compare Text makes string equality
' here case-insensitive, so "t" or "gaus" select the same branches as "T" or "GAUS".
Option Compare Text

Imports System.IO
Imports System.Reflection.Assembly
Imports System.Text
Imports Microsoft.WindowsAPICodePack.DirectX.Controls
Imports Plugin.Common
Imports Plugin.Device

Imports WM9500.DirectX.Controls
Imports WM9500.My.Resources

Partial Public Class FormMain
    Inherits Form

#Region "デバイス機能(RunBase)"

    ''' <summary>
    ''' Returns MeasError after the loop ends: 0 when the loop is left through AbortTest, otherwise
    ''' the nonzero device code or -1 from a caught exception. With FlgNewTest False the existing
    ''' MeasData grid, test log and Sa zone are kept, so a run can continue into data already
    ''' collected; the condition and data log files are still rewritten or appended.
    ''' </summary>
    Private Function Execute2(ByVal PathData As String, Optional ByVal FlgNewTest As Boolean = True) As Integer

        Logging.WriteSub("")
        Dim MeasError As Integer

        '開始条件

        Try
            ' Any exception from the settings lookup is swallowed, so a missing or unreadable
            ' entry leaves the check box as it was.
            If ApplicationInfo.GetValue("Special processing", "SwCheckBoxDefault", "").ToUpper = "TRUE" Then
                CheckTrigSw.Checked = True
            End If
        Catch ex As Exception
        End Try

        ' Start time for the Ts reception window; it is reset each time MeasureOne starts a
        ' measurement and compared against 1.25 s and 2.5 s below.
        Dim PrevMeasDone As Date = Now

        FileEx.CreateFolder(PathData, True)

        ' Cleared before the loop so an abort left from an earlier run does not end this one on
        ' its first pass.
        AbortTest = False

        ' Only a new test sizes the grid from the area counts and copies the condition and
        ' calibration info into MeasData; a continued test keeps both.
        If FlgNewTest Then

            Dim cntX As Integer = CondInfo.Area.CountX
            Dim cntY As Integer = CondInfo.Area.CountY
            Dim cntZ As Integer = CondInfo.Area.CountZ

            '測定データ用変数の確保
            MeasData.Allocate(cntX, cntY, cntZ)

            '置き換え
            MeasData.SetCondInfo(CondInfo)
            MeasData.SetCalInfo(CalInfo)

        End If

        ' Set on every run, new or continued, so stored data reflects the current device type.
        MeasData.DevType = DevType
        MeasData.MapDataExps = MapDataExps

        StartProgress()

        ClearElapsedTime()
        If FlgNewTest Then
            ClearTestLog()
        End If
        ' Box 0 of the position bar starts highlighted until the loop reports a real cell.
        PictTestNoise = New PictureNoise(PictureTestNoise, False)
        DrawTestAxis3(0, 0, 0)

        Select Case DevType

            ' For Sa the zone is reset only on a new test, so a continued test keeps the zone used
            ' by the peak comparison.
            Case DeviceInfo.DeviceTypeIndex.Sa
                CondInfo.SaParam.SaModelName = PlugSa.ModelName
                TraceTest.Clear()
                TraceTest.SaParam = CondInfo.SaParam
                TraceTest.StrUnit = InstUnit.MeasUnit
                TraceTest.DispSaParam()
                TraceTest.DrawAxis()
                If FlgNewTest Then
                    TraceTest.ResetZone()
                End If

            ' For Ts the zone is reset on every run, unlike the Sa branch.
            Case DeviceInfo.DeviceTypeIndex.Ts

                TraceTest.Clear()

                Dim strMode As String = CondInfo.TesterParam.ModeToString
                Dim strDetector As String = CondInfo.TesterParam.DetectorToString
                Dim strLowCut As String = CondInfo.TesterParam.LowCutToString
                Dim strRange As String = CondInfo.TesterParam.RangeToString

                TraceTest.DispEltCond(strMode, strDetector, strLowCut, strRange)
                ' The zone is drawn only when MapDataExps is False.
                TraceTest.IsViewZone = Not MapDataExps
                TraceTest.DrawZone()

                ' The plugin writes the spec line for the current operating mode into the data
                ' folder and the trace window reads it back, so the file also stays with the run's
                ' data.
                Dim ts_SpecPath As String = String.Format("{0}\{1}", PathData, "SpecLine.csv")
                PlugTs.SpecLineSave(ts_SpecPath, CInt(CondInfo.TesterParam.OperatingMode))
                TraceTest.SpecLine = SpecLineRead(ts_SpecPath)

                TraceTest.DrawAxis()

                TraceTest.ResetZone()

        End Select

        ' For this instrument the unit combo holds only the trace window's unit, so later reads of
        ' ComboTestUnit.Text return that unit.
        If InstUnit.Kind = InstUnit.iKind.NardaEHP50F Then
            ComboTestUnit.Items.Clear()
            ComboTestUnit.Items.Add(TraceTest.StrUnit)
            ComboTestUnit.SelectedIndex = 0
        End If

        InitAbortFlag()
        Dim FlgMeasureAtUntrackable As Boolean = MeasureCtrlInfo.MeasureAtUntrackable
        Dim FlgModeLedOnOff As Boolean = MeasureCtrlInfo.LedOffMode
        Dim FlgSweepInterrruptable As Boolean = True
        Dim FlgUpdateSpg As Boolean = True

        If DevType = DeviceInfo.DeviceTypeIndex.Sa Then
            PlugSa.MultiFunction("UpdateDuringSweepMode", FlgUpdateSpg)
            PlugSa.MultiFunction("SweepInterruptable", FlgSweepInterrruptable)
        Else
            ' Non-Sa devices never fetch data during a sweep; the trace is read only when the
            ' sweep completes.
            FlgUpdateSpg = False
        End If
        If InstUnit.Kind = InstUnit.iKind.ELT400 Then
            Dim fSamplTimeRespect As Boolean
            ' The setting defaults to "Respect", so a missing entry enables the option.
            fSamplTimeRespect = (ApplicationInfo.GetValue("Special processing", "ELT400SamplTime", "Respect").ToUpper = "RESPECT")
            PlugSa.MultiFunction("SamplTimeRespect", fSamplTimeRespect)
        End If

        ' When measuring at untrackable positions the manual trigger box is forced off and locked,
        ' leaving the trigger to the dummy manipulator or the DIO port.
        If FlgMeasureAtUntrackable Then
            CheckTrigSw.Checked = False
            CheckTrigSw.Enabled = False
        Else
            CheckTrigSw.Enabled = True
        End If

        '位置情報
        Dim StagePosition As New Position

        ' Loop state kept across passes: TrackableMoved says a usable position is known,
        ' HighLevelSignalDetected says a started sweep is still accepted, SweepDone says a sweep
        ' awaits completion, and the Previous indices hold the cell where that sweep began (-1
        ' before any sweep).
        Dim TrackableMoved As Boolean = False
        Dim HighLevelSignalDetected As Boolean = False
        Dim SweepDone As Boolean = False
        Dim PreviousMeasIndexX As Integer = -1
        Dim PreviousMeasIndexY As Integer = -1
        Dim PreviousMeasIndexZ As Integer = -1

        ' 表示処理の中で GradientTestコントロールの値が書き換えられるので
        ' 表示処理の前に最大最小値を取得する

        Dim fTraceMax As Double = GradientTest.StopValue
        Dim fTraceMin As Double = GradientTest.StartValue

        ' The limits are read before any drawing because the drawing rewrites GradientTest's
        ' values.
        DispNoiseTest(fTraceMin, fTraceMax)
        '前回データを削除

        File.Delete(String.Format("{0}\{1}", PathData, "Result.csv"))

        'コンデションファイル保存
        Dim CondFileName As String = String.Format("{0}\{1}", PathData, "ConditionInfo.csv")
        CondInfo.Write(CondFileName, False) 'False→条件はデータフォルダ直下に保存する

        Dim TagInfoFileName As String = Path.Combine(PathData, "TagInfo.csv")
        ' The tag write result is held in MeasError, which the loop tests at the top of each pass.
        MeasError = CondInfo.Tag.Write(TagInfoFileName, False)

        Dim SystemFolder As String
        ' Simple mode puts calibration and system info directly in the data folder; otherwise a
        ' System subfolder is created for them.
        If DestinationSetting.SimpleDataFolderMode Then
            SystemFolder = PathData
        Else
            'システムフォルダの内容を録音する準備
            SystemFolder = String.Format("{0}\{1}", PathData, "System")
            FileEx.CreateFolder(SystemFolder, False)
        End If

        CalInfo.Write(SystemFolder)

        'システム情報の保存
        Dim TargetFileName As String = Path.Combine(SystemFolder, "SystemInfo.cnf")
        FileEx.CopyFile(SysInfo.FileFullName, TargetFileName, False)

        '自動録音

        Dim DataLogPath As String = String.Format("{0}\{1}", PathData, "DataLog.csv")

        ' The file is opened for append, so a continued test into the same folder adds a second
        ' [Data] section; each stored point later appends one line under it.
        Using sw As New StreamWriter(DataLogPath, True, System.Text.Encoding.Default)
            sw.WriteLine("[Data]")

        End Using

        StatusLabelMsg.Text = ResourceFormMain.MsgStatus2

        'メインループ

        Dim Direct As New Direction

        Dim RelativePositionOn As Boolean = True

        ' In LED on/off mode the LED is lit before the loop so positions can be read; a nonzero
        ' result stops the loop on its first pass.
        If FlgModeLedOnOff Then MeasError = LedSwitch(True)
        LabelLedIndicator.Visible = FlgModeLedOnOff

        Dim mainLoopTimer As New Stopwatch

        mainLoopTimer.Start()

        Logging.Write("★★★★ メインループ", Logging.Level.Msg)

        ' Each pass sleeps 10 ms and pumps window messages so the UI and abort control stay
        ' responsive; the loop ends on any nonzero MeasError or on abort.
        Do

            If MeasError <> 0 Then
                Exit Do
            End If

            Threading.Thread.Sleep(10)

            Application.DoEvents()

            ConfirmAbort()

            If AbortTest Then Exit Do

            UpdateElapsedTime()


            'トリガー検出(実機)――――――――――――――――――――――――――――――――――――

            Dim TriggerOn As Boolean = False
            ' Per-pass values start fresh; indices of -1 mean no grid cell was found this pass.
            Dim RelativePositionDetected As Boolean = False

            Dim TrackbaleDetected As Boolean = False
            Dim ResultScanComplete As Boolean = False
            Dim MeasIndexX = -1
            Dim MeasIndexY = -1
            Dim MeasIndexZ = -1

            ' Trigger source order: the manual check box wins, then the dummy manipulator when DIO
            ' is not live, then the real port; a port exception ends the run with -1.
            If CheckTrigSw.Checked Then
                TriggerOn = True
            Else
                If Not AppInfo.LiveDio Then
                    TriggerOn = DummyManipulator.GetTriggerState()
                Else
                    '実際のポートから取得
                    Try
                        PlugDio.GetTrigger(TriggerOn)
                    Catch exG As Exception
                        Logging.LogError(exG)
                        MeasError = -1
                        Exit Do
                    End Try
                End If
            End If


            SetSensorStatus(TriggerOn)


            ' Polls for completion of an outstanding sweep. A -999 from the Sa plugin is treated
            ' as recoverable: the sweep is dropped, the error cleared, and a new sweep may start
            ' in this pass.
            If SweepDone Then
                If DevType = DeviceInfo.DeviceTypeIndex.Sa Then
                    MeasError = PlugSa.CheckSweepComplete(ResultScanComplete)
                    If MeasError = -999 Then
                        HighLevelSignalDetected = False
                        SweepDone = False
                        MeasError = 0
                    End If
                Else
                    Try
                        If PlugTs.LiveMode Then
                            ResultScanComplete = PlugTs.RcvTraceData

                            Dim screceived As Double = Now.Subtract(PrevMeasDone).TotalSeconds

                            ' Data arriving too soon is rejected: with reception after 0.8 s,
                            ' HighLevelSignalDetected is cleared, so the sweep is closed below but
                            ' nothing is stored. With no data after 2.5 s, a plugin error of 2 or
                            ' more ends the run, while lower codes only drop the sweep so another
                            ' can start.
                            If ResultScanComplete Then
                                If screceived < 1.25 Then
                                    Logging.Write(String.Format("Data reception Time = {0:0.00} s", screceived), Logging.Level.Msg)
                                    HighLevelSignalDetected = False
                                    Logging.Write("Too Short, Data Invalid", Logging.Level.Msg)
                                End If
                            Else
                                If screceived > 2.5 Then
                                    Logging.Write(String.Format("Data reception Time Over {0:0.00} s", screceived), Logging.Level.Msg)
                                    Dim tsErr As Integer = PlugTs.CheckError
                                    If tsErr >= 2 Then
                                        MeasError = tsErr
                                    End If
                                    SweepDone = False
                                    HighLevelSignalDetected = False
                                End If
                            End If
                        Else
                            ' Without a live Ts device a sweep completes on the first poll.
                            ResultScanComplete = True
                        End If
                    Catch exG As Exception
                        Logging.LogError(exG)
                        MeasError = -1
                    End Try
                End If

                If ResultScanComplete Then
                    SweepDone = False
                    LabelMeasuringIndicator.BackColor = Color.DarkGray
                    LabelMeasuringIndicator.Refresh()
                End If

                If MeasError <> 0 Then
                    Exit Do
                End If
            End If

            ' RelativePositionOn is False only while the LED is off for a sweep. Then the position
            ' is read again only after the sweep completes or is dropped: the LED is relit, one
            ' reading is discarded into stp, and detection is polled every 2 ms for up to
            ' DetectTimeAfterLedOn ms. StagePosition keeps its last value while the LED is off.
            Select Case RelativePositionOn
                Case True
                    RelativePositionDetected = GetRelativePosition(StagePosition, Direct)
                Case Else
                    If ResultScanComplete Or HighLevelSignalDetected = False Then
                        Dim stp As New Position
                        Call GetRelativePosition(stp, Direct)
                        RelativePositionOn = True
                        'データが安定するまで待つ。
                        MeasError = LedSwitch(True)
                        If MeasError <> 0 Then
                            Exit Do
                        End If

                        Dim sw As New Stopwatch
                        sw.Start()

                        Do
                            RelativePositionDetected = GetRelativePosition(StagePosition, Direct)

                            If RelativePositionDetected Then Exit Do
                            Application.DoEvents()
                            Threading.Thread.Sleep(2)
                        Loop While sw.ElapsedMilliseconds < MeasureCtrlInfo.DetectTimeAfterLedOn

                        sw.Stop()

                    End If
            End Select

            ' A lost position clears TrackableMoved unless measuring at untrackable positions is
            ' allowed, in which case the last known position stays in use.
            If RelativePositionOn Then
                If RelativePositionDetected Then
                    TrackableMoved = True
                Else

                    If FlgMeasureAtUntrackable = False Then
                        TrackableMoved = False
                    End If
                End If

                SetTrackableIndicator(RelativePositionDetected)
                LabelTrackable.Visible = True
                LabelTrackable.Refresh()
            End If
            DispPosition(RelativePositionDetected, StagePosition)

            ' The last known position is mapped to grid indices; the Boolean result decides
            ' whether a sweep may start in this pass.
            If TrackableMoved Then
                MoveTarget(StagePosition)

                TrackbaleDetected = CondInfo.Area.SearchDataIndex(StagePosition, MeasIndexX, MeasIndexY, MeasIndexZ)
            End If

            ' A failed orientation check cancels the running sweep's result and blocks a new sweep
            ' for this pass.
            If AngleCheck Then
                If DispOrientation(RelativePositionDetected, Direct) = False Then
                    HighLevelSignalDetected = False
                    TrackbaleDetected = False
                End If
            End If
            VisibleTarget(TrackbaleDetected)

            '■トリガがONでない場合は測定を行わない
            If MeasureCtrlInfo.SwitchTriggerMode = False AndAlso TriggerOn = False Then
                HighLevelSignalDetected = False
            End If

            If TrackableMoved = False Then
                HighLevelSignalDetected = False
            End If

            ' A sweep's data is kept only if the probe is still in the cell where the sweep began;
            ' after the LED is relit the position is reread above, so moving to another cell
            ' during the sweep discards it.
            If (MeasIndexX <> PreviousMeasIndexX) Or (MeasIndexY <> PreviousMeasIndexY) Or (MeasIndexZ <> PreviousMeasIndexZ) Then
                HighLevelSignalDetected = False
            End If

            '測定を行わない場合
            If HighLevelSignalDetected = False Then
                LabelMeasuringIndicator.BackColor = Color.DarkGray
                LabelMeasuringIndicator.Refresh()
                If FlgUpdateSpg = False Then TraceTest.ClearTrace()

            End If

            ' Data is fetched on every pass during an Sa sweep when FlgUpdateSpg is set, otherwise
            ' only when the sweep completes; only completed data is stored.
            If HighLevelSignalDetected Then

                Dim DataTrace(-1) As Double

                Dim nowTraceNrd As New NrdData

                'データ取得＆測定データ管理情報更新
                If FlgUpdateSpg Or ResultScanComplete Then
                    If DevType = DeviceInfo.DeviceTypeIndex.Sa Then

                        'データ取得
                        MeasError = MeasureSa(DataTrace)

                        If MeasError = 0 Then
                            ' THM1176 data is reduced to one value chosen by the two combo texts
                            ' for display, while DataTrace keeps the raw values for storage.
                            If InstUnit.Kind = InstUnit.iKind.THM1176 Then
                                nowTrace = New TraceData(DataTrace.ToList)
                                TraceTest.TraceData = New Double() {nowTrace.THMValue(CbMapDataNrd.Text, cbSelMethodTHM.Text)}
                            Else
                                TraceTest.TraceData = DirectCast(DataTrace.Clone, Double())
                            End If
                            ' An empty trace, or one whose first value is 0, is not drawn, except
                            ' that NardaEHP50F draws zero values too.
                            If DataTrace.Length >= 1 AndAlso (DataTrace(0) <> 0.0# Or InstUnit.Kind = InstUnit.iKind.NardaEHP50F) Then
                                TraceTest.DrawTrace(True)
                                Application.DoEvents()
                            End If
                        Else
                            Exit Do
                        End If

                    Else

                        Try
                            ' Live devices supply the text data through the plugin, otherwise
                            ' Ts_Get_DbgData does; the parsed NrdData feeds the X, Y, Z and S
                            ' traces.
                            Dim TsdData As StringBuilder = Nothing

                            If PlugTs.LiveMode Then
                                TsdData = PlugTs.GetData()
                            Else
                                TsdData = Ts_Get_DbgData()
                            End If
                            If IsNothing(TsdData) = False Then
                                nowTraceNrd = New NrdData(TsdData)

                                If IsNothing(nowTraceNrd.AllTrace) = False Then
                                    TraceTest.TraceDataX = nowTraceNrd.TraceX
                                    TraceTest.TraceDataY = nowTraceNrd.TraceY
                                    TraceTest.TraceDataZ = nowTraceNrd.TraceZ
                                    TraceTest.TraceDataS = nowTraceNrd.TraceS
                                    TraceTest.DrawTrace(True)
                                End If
                            End If
                        Catch exG As Exception
                            Logging.LogError(exG)
                            MeasError = -1
                        End Try

                        If MeasError <> 0 Then
                            Exit Do
                        End If
                    End If

                End If

                ' Clearing HighLevelSignalDetected lets the sweep-start step later in this same
                ' pass start a new sweep.
                If ResultScanComplete Then
                    'スイープ完了
                    HighLevelSignalDetected = False

                    Dim flgDataUpdated As Boolean = False
                    ' With peak update on, Sa data replaces the stored point only when
                    ' CheckExceedPrevData reports it exceeds the previous data over the zone
                    ' indices, and Ts data when no point exists yet or its Exposure is at least
                    ' the stored one. With peak update off every completed sweep overwrites the
                    ' point.
                    If CheckPeakUpdate.Checked Then
                        If DevType = DeviceInfo.DeviceTypeIndex.Sa Then
                            If CheckExceedPrevData(DataTrace, TraceTest.ZoneIndex1, TraceTest.ZoneIndex2,
                                                               MeasIndexX, MeasIndexY, MeasIndexZ) Then
                                flgDataUpdated = True
                            End If
                        Else
                            If IsNothing(MeasData.GetTraceNrd(MeasIndexX, MeasIndexY, MeasIndexZ)) Then
                                flgDataUpdated = True
                            Else
                                If nowTraceNrd.Exposure >= MeasData.GetTraceNrd(MeasIndexX, MeasIndexY, MeasIndexZ).Exposure Then
                                    flgDataUpdated = True
                                End If
                            End If
                        End If
                    Else
                        flgDataUpdated = True
                    End If

                    If flgDataUpdated Then

                        ' Each cell has one file name derived from its indices, so a stored update
                        ' overwrites that cell's earlier file.
                        Dim TraceFilename As String = MeasData.CreateFileName(MeasIndexX, MeasIndexY, MeasIndexZ)

                        Dim TracePathFullname As String = String.Format("{0}\{1}", PathData, TraceFilename)

                        If DevType = DeviceInfo.DeviceTypeIndex.Sa Then
                            MeasData.SetData(MeasIndexX, MeasIndexY, MeasIndexZ, StagePosition, DataTrace)

                            MeasData.SetDirect(MeasIndexX, MeasIndexY, MeasIndexZ, Direct)

                            ' NBM520 logs the first value rounded to 4 digits with its sub-unit
                            ' prefix; NardaEHP50F logs the trace window's peak, which requires
                            ' TraceTest to be a TraceWindowNardaEHP50F or the cast throws; others
                            ' log the trace maximum in the instrument unit, or the combo unit when
                            ' NRAUnitStr is set or the instrument unit is empty.
                            If InstUnit.Kind = InstUnit.iKind.NBM520 Then
                                Dim strUnit As String = ""
                                Dim strValue As String = UnitEx.RoundValueWithoutSubStr(DataTrace(0), 4, strUnit)
                                AddTestLogStr(StagePosition, strValue, strUnit & InstUnit.MeasUnit)
                            Else
                                If InstUnit.Kind = InstUnit.iKind.NardaEHP50F Then
                                    Dim strUnit As String = ""
                                    Dim strValue As String = UnitEx.RoundValueWithoutSubStr(CType(TraceTest, TraceWindowNardaEHP50F).GetPeakValue(DataTrace), 4, strUnit)
                                    AddTestLogStr(StagePosition, strValue, " " & strUnit & TraceTest.StrUnit)
                                Else
                                    Dim strUnit As String = InstUnit.MeasUnit
                                    If CondInfo.SaParam.NRAUnitStr <> "" OrElse strUnit = "" Then strUnit = ComboTestUnit.Text
                                    AddTestLog(StagePosition, DataTrace.Max, strUnit, False)
                                End If
                            End If

                            MeasData(MeasIndexX, MeasIndexY, MeasIndexZ).Write(TracePathFullname, True)
                        Else
                            MeasData.SetTraceNrd(MeasIndexX, MeasIndexY, MeasIndexZ, StagePosition, nowTraceNrd)

                            AddTestLog(StagePosition, CDbl(nowTraceNrd.ExposureRawStr), nowTraceNrd.ExposureUnit, False)

                            nowTraceNrd.Write(TracePathFullname, True)
                        End If


                        ' First column is always 0, followed by X, Y and Z in mm to three
                        ' decimals, so 12.3456 mm is written as 12.346.
                        Using sw As New StreamWriter(DataLogPath, True, System.Text.Encoding.Default)
                            sw.WriteLine("{0:0},{1:0.000},{2:0.000},{3:0.000}", _
                                         0, _
                                         StagePosition.Xmm, _
                                         StagePosition.Ymm, _
                                         StagePosition.Zmm)
                        End Using
                    End If
                End If

            Else
                Wait.bj(50)
            End If

            ' A new sweep needs the trigger and a grid cell in the same pass; when sweeps are not
            ' interruptable, an outstanding sweep blocks a new one.
            If HighLevelSignalDetected = False Then

                Dim SweepStartConditionSatisfied As Boolean = False

                If TriggerOn And TrackbaleDetected Then
                    SweepStartConditionSatisfied = True
                End If

                If FlgSweepInterrruptable = False Then
                    If SweepDone Then
                        SweepStartConditionSatisfied = False
                    End If
                End If

                If SweepStartConditionSatisfied Then

                    ' In LED on/off mode the LED is switched off and position reading suspended
                    ' before the sweep, with WaitTimeAfterLedOff ms of delay after the LED goes
                    ' dark.
                    If FlgModeLedOnOff Then
                        If RelativePositionOn Then
                            MeasError = LedSwitch(False)
                            If MeasError <> 0 Then
                                Exit Do
                            End If
                            RelativePositionOn = False

                            '■LEDが消えた後一定時間待つ
                            Application.DoEvents()
                            Threading.Thread.Sleep(MeasureCtrlInfo.WaitTimeAfterLedOff)
                        End If
                        LabelTrackable.Visible = False
                        LabelTrackable.Refresh()
                    End If


                    ' PrevMeasDone is stamped right after MeasureOne so the Ts reception window
                    ' above counts from the start of this measurement.
                    If DevType = DeviceInfo.DeviceTypeIndex.Sa Then
                        MeasError = PlugSa.Sweep(CondInfo.SaParam.TraceMode, CondInfo.SaParam.SweepCount)
                    Else
                        Try
                            PlugTs.MeasureOne()
                            PrevMeasDone = Now
                        Catch exG As Exception
                            Logging.LogError(exG)
                            MeasError = -1
                        End Try
                    End If

                    '■実際にスイープを開始した場合
                    If MeasError = 0 Then
                        SweepDone = True
                        HighLevelSignalDetected = True
                        PreviousMeasIndexX = MeasIndexX
                        PreviousMeasIndexY = MeasIndexY
                        PreviousMeasIndexZ = MeasIndexZ

                        LabelMeasuringIndicator.BackColor = Color.Aqua
                        LabelMeasuringIndicator.Refresh()
                    End If
                End If

            End If

            ' With FlgUpdateSpg set, the live trace is cleared whenever no sweep is active after
            ' the start step.
            If HighLevelSignalDetected = False Then
                If FlgUpdateSpg Then
                    TraceTest.ClearTrace()
                End If
            End If

            ' Stores this pass's indices, -1 when outside the grid; the bar then redraws with a
            ' red line at the stage Y when a position is known.
            MeasData.CurrentIndexX = MeasIndexX
            MeasData.CurrentIndexY = MeasIndexY
            MeasData.CurrentIndexZ = MeasIndexZ

            RefreshTestMonitor()
            DrawTestAxis3(MeasIndexX, MeasIndexY, MeasIndexZ, TrackableMoved, StagePosition.Ymm)

            mainLoopTimer.Reset()
            mainLoopTimer.Start()

        Loop While MeasError = 0

        ' Wrap-up runs after error, abort or the tag-write failure alike, so results and all
        ' traces are still written from whatever MeasData holds.
        LabelMeasuringIndicator.BackColor = Color.DarkGray
        LabelLedIndicator.Visible = False

        MeasData.WriteResult(PathData)
        MeasData.WriteAllTracesData(PathData)

        WriteTestTime(PathData)

        ClearProgress()

        CheckTrigSw.Checked = False
        SetSensorStatus(False)

        'LEDオフ
        If FlgModeLedOnOff Then
            LedSwitch(0)
        End If

        ' Only a user abort shows the MsgStatus3 status; every other ending, including device
        ' errors, shows MsgStatus4 and a message box.
        If AbortTest Then
            StatusLabelMsg.Text = ResourceFormMain.MsgStatus3
        Else
            StatusLabelMsg.Text = ResourceFormMain.MsgStatus4
            MsgBox(ResourceFormMain.MsgStatus4, MsgBoxStyle.Exclamation)
        End If

        Logging.Write("Execute2()-End", Logging.Level.Msg)

        Return MeasError

    End Function
    ''' <summary>
    ''' Makes up to three GetSaTrace attempts (RetryCount 0, 1, 2), then asks the user. Abort
    ''' returns the last error code; Ignore returns 0 with a trace of -999 values; any other answer,
    ''' such as Retry, starts another three attempts. Example: three failures with code 5 and Ignore
    ''' chosen give 0 and CreateErrorTrace's array.
    ''' </summary>
    Private Function MeasureSa(ByRef Trace As Double()) As Integer
        Dim RetValue As Integer = 0
        Dim fExit As Boolean = False

        Do

            '■リトライする場合は3回まで自動リトライ
            Dim RetryCount As Integer = 0
            Do
                RetValue = GetSaTrace(Trace)
                If RetValue = 0 Then Exit Do
                RetryCount += 1
            Loop While RetryCount <= 2

            If RetValue = 0 Then
                fExit = True
            Else

                Select Case MsgBox(ResourceFormMain.Msg05 & vbCrLf _
                    & "Error Code: " & RetValue.ToString & vbCrLf & vbCrLf & ResourceFormMain.Msg06, _
                                    MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Critical)

                    Case MsgBoxResult.Abort

                        fExit = True
                        Exit Select

                    Case MsgBoxResult.Ignore

                        Trace = CreateErrorTrace()
                        RetValue = 0
                        fExit = True
                        Exit Select
                End Select

            End If

        Loop While fExit = False
        Return RetValue

    End Function
    ''' <summary>
    ''' Without a live plugin the trace is simulated. NBM520, ELT400 and THM1176 get a single random
    ''' value in [0, 1). Others are stretched about their minimum by coeff = 1 + 0.4*sin(15*pi*r) +
    ''' jitter of up to 0.025, then converted from dBm to the Y-axis unit: with minimum -80, value
    ''' -60 and coeff 1.2, the result is -56 dBm before conversion. Trace.Min throws if the plugin
    ''' left an empty array.
    ''' </summary>
    Private Function GetSaTrace(ByRef Trace As Double()) As Integer
        Dim ReturnValue As Integer = 0
        If ReturnValue = 0 Then
            ReturnValue = PlugSa.GetTrace(Trace, CondInfo.SaParam.ReferenceLevel, 0.0R)
        End If
        If PlugSa.LiveMode = False Then
            Select Case InstUnit.Kind
                Case InstUnit.iKind.NBM520, InstUnit.iKind.ELT400
                    ReDim Trace(0)
                    Trace(0) = Rnd()
                    GetSaTrace = ReturnValue
                    Exit Function
                Case InstUnit.iKind.THM1176
                    ReDim Trace(0)
                    Trace(0) = Rnd()
                    GetSaTrace = ReturnValue
                    Exit Function
            End Select
            Dim switchTime As Integer = 180
            Dim coeff = 1.0
            coeff = coeff + Math.Sin(Math.PI * switchTime * Rnd() * 15.0R / 180.0R) * 0.4 + (Rnd() - 0.5) * 0.05
            Dim minvalue As Double = Trace.Min
            For I As Integer = 0 To Trace.Count - 1
                Dim val = (Trace(I) - minvalue) * coeff + minvalue
                Trace(I) = NoiseUnit.ConvertPowerUnit(val, "dBm", CondInfo.SaParam.YaxisUnit)
            Next
        End If
        GetSaTrace = ReturnValue
    End Function

    ''' <summary>
    ''' Returns TracePoints values of -999, the same marker DispNoiseTest treats as a missing value;
    ''' 501 points give indices 0 to 500, and 0 points give an empty array.
    ''' </summary>
    Private Function CreateErrorTrace() As Double()

        Dim DataTrace(CondInfo.SaParam.TracePoints - 1) As Double

        For i = 0 To DataTrace.Count - 1
            DataTrace(i) = -999

        Next
        CreateErrorTrace = DataTrace
    End Function

    Private Sub DispNoiseTest(ByVal TraceMin As Double, ByVal TraceMax As Double)

        ' トレースの最大値または最小値が取得できなかった場合 ( = -999.0) 、
        ' 描画処理と Check*** の処理を行わない

        If TraceMin <= -999 Or TraceMax <= -999 Then
            Exit Sub
        End If

        ' The gradient limits follow the data only when auto gradient is checked; the result view
        ' is redrawn either way.
        If CheckTestAutoGrad.Checked Then RefreshGradientTest(TraceMin, TraceMax, ComboTestUnit.Text)

        DrawTestResult()
    End Sub

    ''' <summary>
    ''' Draws the position bar for the axis from GetAxis3Type: one box per grid step, green where
    ''' MeasData.CheckSurfaceDone is True, orange at the current index, blue otherwise. The list is
    ''' drawn on an off-screen bitmap, scaled to fit below a 22-pixel top band, and each box's
    ''' on-screen rectangle is stored in TestDisplayBarBoxes. The step size is always MeasStepY,
    ''' whichever axis is shown.
    ''' </summary>
    Private Sub DrawTestAxis3(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer, _
                              Optional ByVal IndicateYLine As Boolean = False, _
                              Optional ByVal YaxisValue As Double = 0.0R)

        '計測軸を選ぶ

        '点の数

        '開始座標

        Dim axTypes = GetAxis3Type()
        Dim BoxPosition As Integer = 0
        Dim BoxCount As Integer = 0
        Dim BoxBase As Double = 0.0R

        With TestDisplayBarBoxes
            .Clear()
        End With

        Select Case axTypes
            Case AreaInfo.AxisType.X
                BoxPosition = IndexX
                BoxCount = CondInfo.Area.CountX
                BoxBase = CondInfo.Area.AreaStartX
            Case AreaInfo.AxisType.Y
                BoxPosition = IndexY
                BoxCount = CondInfo.Area.CountY
                BoxBase = CondInfo.Area.AreaStartY
            Case AreaInfo.AxisType.Z
                BoxPosition = IndexZ
                BoxCount = CondInfo.Area.CountZ
                BoxBase = CondInfo.Area.AreaStartZ
            Case Else
        End Select
        ' With display fix checked, the highlighted box comes from MeasData's current index rather
        ' than the index passed in.
        If CheckTestDispFix.Checked Then
            BoxPosition = MeasData.CurrentIndex(axTypes)
        End If

        Dim AxSize As Size = PictureTestAxis3.ClientSize
        Dim bt As New Bitmap(AxSize.Width, AxSize.Height)
        Dim g As Graphics = Graphics.FromImage(bt)

        Dim BoxHeight As Integer = 20
        Dim BoxWidth As Integer = 28
        Dim BoxMargin As Integer = 5
        Dim BoxStep As Double = CondInfo.Area.MeasStepY

        Dim bmBoxBlue As Bitmap = My.Resources.BoxBlue
        Dim bmBoxGreen As Bitmap = My.Resources.BoxGreen
        Dim bmBoxOrange As Bitmap = My.Resources.BoxOrange


        If AppInfo.DispYdirction = False Then
            bmBoxBlue.Dispose()
            bmBoxGreen.Dispose()
            bmBoxOrange.Dispose()
            bmBoxBlue = My.Resources.BoxBlue2
            bmBoxGreen = My.Resources.BoxGreen2
            bmBoxOrange = My.Resources.BoxOrange2
        End If

        Dim bmCamera As Bitmap = My.Resources.CameraIconXZ

        Dim CameraWidth = AxSize.Width - 10
        ' The icon keeps its aspect ratio: a width of 110 with a 100 x 50 icon gives a height of
        ' 55.
        Dim CameraHeight As Integer = CameraWidth / bmCamera.Width * bmCamera.Height

        If AppInfo.DispYdirction Then
            g.DrawImage(bmCamera, 5, 10, CameraWidth, CameraHeight)
        Else
            g.DrawImage(bmCamera, 5, AxSize.Height - 10 - CameraHeight, CameraWidth, CameraHeight)
        End If

        ' Empty padding rows above and below the boxes shrink as the box count grows: 1 box gives
        ' 7 rows, 8 boxes give 7 - 3.23 rounded to 4, 14 or more give 1.
        Dim BoxZone As Integer = 7 - (BoxCount - 1) * 6 / 13
        If BoxZone < 1 Then BoxZone = 1

        Dim btList As New Bitmap(AxSize.Width, (BoxHeight + BoxMargin) * (BoxZone + BoxCount + BoxZone))
        Dim gList As Graphics = Graphics.FromImage(btList)

        Dim TopSpace = 22
        Dim ListHeight As Integer
        Dim ListTop As Integer
        ' A list taller than the space is squeezed to fit with rate below 1; a shorter one is
        ' centered at full size with rate 1.
        If btList.Height > AxSize.Height - TopSpace Then
            ListHeight = AxSize.Height - TopSpace
            ListTop = 0
        Else
            ListHeight = btList.Height
            ListTop = (AxSize.Height - TopSpace - ListHeight) / 2
        End If
        Dim rate As Double = ListHeight / btList.Height

        Dim TickPen As New Pen(Brushes.Gray, 2)
        ' tickY marks coordinate 0, counted up from the bottom, or down from the top when Y
        ' display is off. With base -50, step 10, 4 padding rows and a 400-pixel list it lies (5 +
        ' 4) * 25 = 225 pixels from the bottom, at y = 175.
        Dim tickY As Integer = btList.Height - ((-BoxBase) / BoxStep + BoxZone) * (BoxHeight + BoxMargin)
        If AppInfo.DispYdirction = False Then
            tickY = ((-BoxBase) / BoxStep + BoxZone) * (BoxHeight + BoxMargin)
        End If
        gList.DrawLine(TickPen, 0, tickY, AxSize.Width, tickY)
        TickPen.Dispose()

        For i As Integer = 0 To BoxCount - 1

            Dim BaseValue As Double = BoxBase + BoxStep * i
            Dim BoxW = BoxWidth
            Dim BoxH = BoxHeight
            Dim BoxL As Integer = (btList.Width - BoxW) / 2
            ' The box for coordinate 0 gets a top of tickY - 22.5 and a height of 20, so it sits
            ' 2.5 pixels above the tick line.
            Dim BoxT As Integer = tickY - (BoxHeight + BoxMargin) * BaseValue / BoxStep - (BoxHeight + BoxMargin / 2)
            If AppInfo.DispYdirction = False Then
                BoxT = tickY + (BoxHeight + BoxMargin) * BaseValue / BoxStep - (BoxHeight + BoxMargin / 2) + (BoxHeight + BoxMargin)
            End If

            Dim bmBox As Bitmap = bmBoxBlue
            If MeasData.CheckSurfaceDone(axTypes, i) Then
                bmBox = bmBoxGreen
            End If
            If i = BoxPosition Then
                bmBox = bmBoxOrange
            End If

            gList.DrawImage(bmBox, BoxL, BoxT, BoxW, BoxH)

            ' Rectangles are mapped into picture coordinates using the same offset and rate as the
            ' scaled list image.
            Dim zt As Integer = TopSpace + ListTop + BoxT * rate
            Dim zh As Integer = BoxH * rate
            TestDisplayBarBoxes.Add(New Rectangle(BoxL, zt, BoxW, zh))
        Next

        If IndicateYLine Then
            Dim cPen As New Pen(Color.Red, 4)
            Dim cFrame As Integer = btList.Height - ((YaxisValue - BoxBase) / BoxStep + BoxZone) * (BoxHeight + BoxMargin)
            If AppInfo.DispYdirction = False Then
                cFrame = ((YaxisValue - BoxBase) / BoxStep + BoxZone) * (BoxHeight + BoxMargin)
            End If
            Dim cMargin As Integer = 5
            gList.DrawLine(cPen, cMargin, cFrame, AxSize.Width - cMargin, cFrame)
            cPen.Dispose()
        End If

        g.DrawImage(btList, 0, TopSpace + ListTop, bt.Width, ListHeight)
        gList.Dispose()

        btList.Dispose()

        ' A clone is handed over because bt is disposed a few lines below.
        BitmapEx.SetImage(PictureTestAxis3, bt.Clone)

        PictureTestAxis3.Refresh()

        g.Dispose()
        bt.Dispose()
        bmBoxBlue.Dispose()
        bmBoxGreen.Dispose()
        bmBoxOrange.Dispose()
        bmCamera.Dispose()

    End Sub


#End Region

#Region "ユーザーインタフェース(DemoUI)"

    ''' <summary>
    ''' LogScale is only ever set True here, for a unit text of "T"; it is not reset for other
    ''' units.
    ''' </summary>
    Private Sub InitGradientTest()
        If IsNothing(GradientTest.pictureObj) Then GradientTest.pictureObj = PictureGradientTest
        If ComboTestUnit.Text = "T" Then GradientTest.LogScale = True

        GradientTest.Refresh()
    End Sub

    ''' <summary>
    ''' Reads the two limit boxes without their sub-unit prefixes, swaps them if entered in reverse,
    ''' converts them with GetMeasureLevel, applies them without rounding (marume False), redraws,
    ''' and saves the scale.
    ''' </summary>
    Private Sub ManualGradientTest()
        Dim fTextTestGrad1 As Double = UnitEx.RemoveSubUnit(TextTestGrad1.Text)
        Dim fTextTestGrad5 As Double = UnitEx.RemoveSubUnit(TextTestGrad5.Text)

        If fTextTestGrad5 < fTextTestGrad1 Then
            Dim tmp As Double = fTextTestGrad1
            fTextTestGrad1 = fTextTestGrad5
            fTextTestGrad5 = tmp
        End If

        Dim Stop10 As Double = GetMeasureLevel(fTextTestGrad5, "")
        Dim Start10 As Double = GetMeasureLevel(fTextTestGrad1, "")

        RefreshGradientTest(Start10, Stop10, ComboTestUnit.Text, False)

        DrawTestResult()

        Call SaveGradientScale()
    End Sub

    ''' <summary>
    ''' A log scale is used for NBM520 with "T", for "GAUS" on any instrument, and for NardaEHP50F.
    ''' Linear scales get their five labels from GradientTest.GetLevelStr, which must return at
    ''' least five entries.
    ''' </summary>
    Private Sub RefreshGradientTest(ByVal MinValue As Double, ByVal MaxValue As Double, ByVal UnitStr As String, Optional ByVal marume As Boolean = True)
        GradientTest.StartValue = MinValue
        GradientTest.StopValue = MaxValue

        Dim gradientLog As Boolean = False

        If (InstUnit.Kind = InstUnit.iKind.NBM520 AndAlso ComboTestUnit.Text = "T") _
            Or ComboTestUnit.Text = "GAUS" Then
            gradientLog = True
        End If
        If InstUnit.Kind = InstUnit.iKind.NardaEHP50F Then
            gradientLog = True
        End If

        If gradientLog Then
            Dim plogMax As Double = -2.0#
            Dim plogMin As Double = -6.0#
            ' Both limits must be positive for a log scale; otherwise the labels fall back to
            ' exponents -6 to -2, while StartValue and StopValue keep the values passed in.
            If MaxValue > 0 And MinValue > 0 Then
                plogMax = Math.Log10(MaxValue)
                plogMin = Math.Log10(MinValue)
            End If
            ' Labels are spaced evenly in log10: limits 1e-5 and 1e-1 give 1e-5, 1e-4, 1e-3, 1e-2
            ' and 1e-1.
            Dim plogGap As Double = (plogMax - plogMin) / 4.0#
            LabelTestGrad1.Text = UnitEx.AddSubUnit(10 ^ (plogMin), "F1")
            LabelTestGrad2.Text = UnitEx.AddSubUnit(10 ^ (plogMin + plogGap * 1.0#), "F1")
            LabelTestGrad3.Text = UnitEx.AddSubUnit(10 ^ (plogMin + plogGap * 2.0#), "F1")
            LabelTestGrad4.Text = UnitEx.AddSubUnit(10 ^ (plogMin + plogGap * 3.0#), "F1")
            LabelTestGrad5.Text = UnitEx.AddSubUnit(10 ^ (plogMax), "F1")
            TextTestGrad1.Text = LabelTestGrad1.Text
            TextTestGrad5.Text = LabelTestGrad5.Text
        Else
            Dim MaxLevel As Double = GetDisplayLevel(MaxValue)
            Dim MinLevel As Double = GetDisplayLevel(MinValue)

            Dim GradStr() As String
            GradStr = GradientTest.GetLevelStr(MinLevel, MaxLevel, UnitStr, marume)

            LabelTestGrad1.Text = GradStr(0)
            LabelTestGrad2.Text = GradStr(1)
            LabelTestGrad3.Text = GradStr(2)
            LabelTestGrad4.Text = GradStr(3)
            LabelTestGrad5.Text = GradStr(4)
            TextTestGrad1.Text = GradStr(0)
            TextTestGrad5.Text = GradStr(4)
            ' The color range is reset from the rounded end labels so the gradient matches the
            ' text shown.
            GradientTest.StartValue = GetMeasLevel(UnitEx.RemoveSubUnit(GradStr(0)))
            GradientTest.StopValue = GetMeasLevel(UnitEx.RemoveSubUnit(GradStr(4)))

        End If

        GradientTest.SetGrColor()

        GradientTest.Refresh()

        TextTestGrad1.Text = LabelTestGrad1.Text
        TextTestGrad5.Text = LabelTestGrad5.Text


    End Sub

#End Region


End Class
