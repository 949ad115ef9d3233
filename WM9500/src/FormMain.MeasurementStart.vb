' Runs one measurement session on the main form. StartTest checks the request and opens the
' analyzer or tester. MeasPreProcess then configures the instrument, captures the conditions and
' locks the condition controls. For a new test a time-stamped temp folder is created, Execute2
' runs, and PostProcess always runs to release the instrument and pass the results to FormR.
' MeasPreProcess reports failure by throwing, which makes StartTest show MsgStatus4 and skip
' Execute2. With Option Compare Text, the "=" and "<>" string comparisons below ignore case, but
' Contains and IndexOf do not.
Option Compare Text
Option Explicit On

Imports System
Imports System.Math
Imports System.Windows
Imports Plugin
Imports Plugin.FileEx
Imports WM9500.FileEx
Imports Plugin.Driver
Imports ChartDirector
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports SpectrumAnalyzerInterfaces
Imports System.Xml.Serialization
Imports Plugin.Stat
Imports System.Xml.XPath
Imports Microsoft.WindowsAPICodePack.DirectX.Controls

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "変数定義"
#End Region

#Region "測定開始"
    ''' <summary>
    ''' NewTestSw True starts a fresh test; False resumes, keeping the current CondInfo and writing
    ''' into the existing temp data folder.
    ''' </summary>
    Private Sub StartTest(Optional ByVal NewTestSw As Boolean = True)
        Logging.WriteSub("")
        Dim ret As Integer = 0
        ' Stays PathOfTempData when resuming; only a new test replaces it with a folder named from
        ' TimeStart.
        Dim PathData As String = PathOfTempData

        If CheckStart(NewTestSw) = False Then Return

        ' Nothing has been started yet, so on an open failure the controls are restored to the
        ' same state as at the normal end of this method.
        If OpenSaTs(True) = False Then
            Me.IsMeasure = False
            SetButtonsState(MeasureState.HavingData)
            Me.NumericCondStep.Enabled = True
            Me.NumericCondHeightUpper.Enabled = True
            Me.NumericCondHeightLower.Enabled = True
            Me.ButtonCalib.Enabled = True
            If IsNothing(CtlSaParam) = False Then
                CtlSaParam.Enabled = True
            End If
            Me.ButtonMeasureCtrl.Enabled = True

            Logging.Write("StartTest()-End  SA/TSのOpen Error", Logging.Level.Msg)

            Return
        End If
        SetButtonsState(MeasureState.Disabled)

        ' A failed battery check aborts before any preparation and leaves the buttons in the
        ' Initialized state instead of HavingData.
        If InstUnit.Kind = InstUnit.iKind.NardaEHP50F Then
            If CtlSaParam.CheckBatteryStatus = False Then
                SetButtonsState(MeasureState.Initialized)
                Return
            End If
        End If

        Me.StatusLabelMsg.Text = My.Resources.ResourceFormMain.MsgStatus1
        Cursor.Current = Cursors.WaitCursor
        ' A new test gets today's date and clears both the rebuild path and the temp data path
        ' before any data is written.
        If NewTestSw = True Then
            Me.TextDate.Text = Now.ToString("yyyy/MM/dd")
            PathOfRebuildData = ""
            SetPathForTempData("")
        End If
        Try
            ' Throws if the instrument setup returns nonzero; the catch turns that into ret = -1,
            ' so Execute2 is skipped.
            MeasPreProcess(NewTestSw)
            IsMeasure = True
            TimeStart = Now
            If NewTestSw = True Then
                PathData = GetTempTimePath(TimeStart)
                CreateFolder(PathData, True)
                WriteStartTime(PathData, TimeStart)
            End If
            ' The angle status is shown only when both the extra-area effect and its angle check
            ' are on.
            AngleCheck = CondInfo.Area.ExArea.ExAreaEffect AndAlso CondInfo.Area.ExArea.AngleCheck
            SetStatusLabelVisivle(AngleCheck)
        Catch ex As Exception
            Logging.LogError(ex)
            ret = -1
        End Try
        If (ret <> 0) Then
            Me.StatusLabelMsg.Text = My.Resources.ResourceFormMain.MsgStatus4
            MsgBox(My.Resources.ResourceFormMain.MsgStatus4, MsgBoxStyle.Exclamation)
        End If
        ' Errors from Execute2 are logged and shown but do not stop the cleanup below.
        If ret = 0 Then
            Try
                ret = Execute2(PathData, NewTestSw)
            Catch ex As Exception
                Logging.LogError(ex)
                Me.StatusLabelMsg.Text = My.Resources.ResourceFormMain.MsgStatus4
                MsgBox(My.Resources.ResourceFormMain.MsgStatus4, MsgBoxStyle.Exclamation)
            End Try
        End If
        ' Always reached, even after a failure, so the analyzer is set back to continuous sweep
        ' and local control.
        Try
            PostProcess(PathData)
        Catch ex As Exception
            Logging.LogError(ex)
        End Try
        ' Re-enables the controls that MeasPreProcess disabled at its end.
        Me.IsMeasure = False
        SetButtonsState(MeasureState.HavingData)
        Me.NumericCondStep.Enabled = True
        Me.NumericCondHeightUpper.Enabled = True
        Me.NumericCondHeightLower.Enabled = True
        Me.ButtonCalib.Enabled = True
        If IsNothing(CtlSaParam) = False Then
            CtlSaParam.Enabled = True
        End If
        Me.ButtonMeasureCtrl.Enabled = True
        Logging.Write("StartTest()-End", Logging.Level.Msg)
    End Sub
    ''' <summary>
    ''' Prepares the device for the current DevType, then for a new test rebuilds CondInfo from the
    ''' screen, saves it and switches to the test tab in the measuring state. Any nonzero driver
    ''' result becomes an exception for StartTest.
    ''' </summary>
    Private Sub MeasPreProcess(ByVal NewTestSw As Boolean)
        Dim ret As Integer = 0
        ' When resuming, the stored CondInfo is applied with SetCond first; a new test instead
        ' collects a fresh ConditionInfo further down.
        If NewTestSw = False Then
            SetCond(Me.CondInfo)
        End If
        Dim TesterModel As String = SysInfo.TesterModel
        Dim Error_msg As String = ""
        Select Case DevType

            Case DeviceInfo.DeviceTypeIndex.Sa
                ' Outside live mode the trace point count is forced to 401.
                If Me.PlugSa.LiveMode = False Then
                    Me.CtlSaParam.NumericTextTracePoints.Value = 401
                End If

                MeasData.IsTrace = True
                'SA(RBW,VBW,DET,TraceScaleは、TestParam等に付与する。)
                If IsNothing(CtlSaParam) = False Then
                    ' The EHP-50F is reopened on the serial tester port; every other model uses
                    ' the VISA resource string.
                    If SysInfo.TesterModel = "Narda EHP-50F" Then
                        If ret = 0 Then ret = PlugSa.ReOpen(TesterModel, SysInfo.TesterPort, AppInfo.LiveSa, Error_msg)
                    Else
                        If ret = 0 Then ret = PlugSa.ReOpen(TesterModel, SysInfo.VisaResourceSa, AppInfo.LiveSa, Error_msg)
                    End If

                    Console.WriteLine("初期化FLAG=" & AppInfo.ExecuteWithInitSa)
                    Console.WriteLine("_TGFLAG=" + (PlugSa.ModelName.Contains("_TG") = False).ToString)
                    Console.WriteLine("ModelName=" + PlugSa.ModelName)
                    ' Initialization runs only if the reopen succeeded, the init-on-start setting
                    ' is on and the model name has no "_TG".
                    If ret = 0 And AppInfo.ExecuteWithInitSa = True And PlugSa.ModelName.Contains("_TG") = False Then
                        PlugSa.Initialize()
                    End If
                    ' Auto alignment stays off for the measurement; PostProcess turns it back on.
                    PlugSa.SetAutoAlignment(False)

                    ' For the MS2720T, the instrument's current settings are read first. Only when
                    ' they differ from the control are the control's values sent, read back and
                    ' shown, so a matching instrument is left untouched.
                    If TesterModel = "Anritsu MS2720T" Then
                        Dim pCtlSaParams As New Plugin.Driver.SaParameter
                        pCtlSaParams.CopyFrom(CondInfo.SaParam)
                        ret = PlugSa.ReadParams(pCtlSaParams, True)
                        If CtlSaParam.CheckDifferenceNowDisplay(pCtlSaParams) = True Then
                            Dim pCtlSaParams2 As New Plugin.Driver.SaParameter
                            pCtlSaParams2.CopyFrom(CondInfo.SaParam)
                            CtlSaParam.GetSaPalam(pCtlSaParams2)
                            PlugSa.Setup(pCtlSaParams2, True)
                            ret = PlugSa.ReadParams(pCtlSaParams2, True)
                            CtlSaParam.SetSaPalam(pCtlSaParams2)
                        End If
                    Else
                        Dim pCtlSaParams As New Plugin.Driver.SaParameter
                        pCtlSaParams.CopyFrom(CondInfo.SaParam)
                        CtlSaParam.GetSaPalam(pCtlSaParams)
                        ' Control settings are sent only when the local-setting box is off and the
                        ' same init conditions as above hold. The read-back below always refreshes
                        ' the control.
                        If cbUseLocalSetting.Checked = False Then
                            If ret = 0 And AppInfo.ExecuteWithInitSa = True And PlugSa.ModelName.Contains("_TG") = False Then
                                PlugSa.Setup(pCtlSaParams, True)
                            End If
                        End If
                        ret = PlugSa.ReadParams(pCtlSaParams, True)
                        ' Picks the measurement unit for each instrument kind; THM1176 and NRA_SA
                        ' also force the Y axis unit to the NRA unit string.
                        Select Case InstUnit.Kind
                            Case InstUnit.iKind.NBM520
                                InstUnit.MeasUnit = pCtlSaParams.DefParamValue("Unit")
                            Case InstUnit.iKind.THM1176
                                InstUnit.MeasUnit = pCtlSaParams.DefParamValue("Unit")
                                pCtlSaParams.YaxisUnit = pCtlSaParams.NRAUnitStr
                            Case InstUnit.iKind.NRA_SA
                                InstUnit.MeasUnit = pCtlSaParams.NRAUnitStr
                                pCtlSaParams.YaxisUnit = pCtlSaParams.NRAUnitStr
                            Case Else
                                InstUnit.MeasUnit = pCtlSaParams.YaxisUnit
                        End Select
                        ' ELT400 uses the Y axis unit, with an empty value defaulting to "%". "%"
                        ' selects Percent and any other unit, e.g. "mT", selects Tesla.
                        If InstUnit.Kind = InstUnit.iKind.ELT400 Then
                            InstUnit.MeasUnit = pCtlSaParams.YaxisUnit
                            If InstUnit.MeasUnit = "" Then InstUnit.MeasUnit = "%"
                            If InstUnit.MeasUnit = "%" Then
                                InstUnit.UnitType = NoiseUnit.Series.Percent
                            Else
                                InstUnit.UnitType = NoiseUnit.Series.Tesla
                            End If

                            MeasData.CondInfo.SaParam.CopyFrom(pCtlSaParams)
                        End If
                        CtlSaParam.SetSaPalam(pCtlSaParams)
                    End If
                    ' ret here comes from the last ReadParams, so a failed read also skips the
                    ' single-sweep setup.
                    If ret = 0 Then ret = PlugSa.SetSingleSweep()
                    If AppInfo.QueryErrorSa = True Then
                        PlugSa.QueryError()
                    End If
                    ' The wait length comes from the "ELT400StartIgnore" setting (default "60")
                    ' and is shown in a modal progress dialog before measuring starts.
                    If InstUnit.Kind = InstUnit.iKind.ELT400 Then
                        '観測時間延長
                        Dim waitTime As Double = ApplicationInfo.GetValue("Special processing", "ELT400StartIgnore", "60")
                        Dim fw As New FormProgress
                        fw.SetWaitTimer(waitTime)
                        fw.ShowDialog()
                        fw.Dispose()
                    End If
                End If
                'SA以外(TS,DMM,PM,PLL)は、TestParamに付与する。
            Case DeviceInfo.DeviceTypeIndex.Ts
                ' IndexOf > 0 requires "7904A" after the first character; a model name starting
                ' with it does not match.
                If TesterModel.IndexOf("7904A") > 0 Then
                    MeasData.IsTrace = True
                    If IsNothing(CtlEltParam) = False Then
                        Try
                            CtlEltParam.GetPalam(CondInfo.TesterParam)
                            ret = PlugTs.CheckBatt
                            ' A low-battery result returns without throwing, so the rest of this
                            ' method, including the control lock, is skipped.
                            If (ret = 1) Then
                                MsgBox(My.Resources.ResourceFormMain.Msg18, MsgBoxStyle.Exclamation)
                                Return
                            End If
                            If ret = 0 Then
                                Dim Retry As Boolean = True
                                ret = PlugTs.Setup(CondInfo.TesterParam, Retry)
                                ' If Retry is still True after Setup, a 12-unit progress wait is
                                ' shown before continuing.
                                If (Retry) Then
                                    Dim fw As New FormProgress
                                    fw.SetWaitTimer(12)
                                    fw.ShowDialog()
                                    fw.Dispose()
                                End If
                            End If
                        Catch ex As Exception
                            Logging.LogError(ex)
                            ret = -1
                        End Try
                    End If
                End If
        End Select
        If (ret <> 0) Then
            Throw New Exception(My.Resources.ResourceFormMain.MsgStatus4)  'この関数から抜ける
        End If
        If NewTestSw Then
            ' Starts from the driver's default parameters, when the driver has them, then overlays
            ' the screen values through GetCond before replacing CondInfo.
            Dim NewCondInfo As New ConditionInfo
            If Not IsNothing(PlugSa) AndAlso Not IsNothing(PlugSa.DefParam) Then
                NewCondInfo.SaParam.SetDefparam(PlugSa.DefParam, True)
            End If
            GetCond(NewCondInfo)
            CondInfo.CopyFrom(NewCondInfo)
        End If
        Me.NumericCondStep.Enabled = False
        Me.NumericCondHeightUpper.Enabled = False
        Me.NumericCondHeightLower.Enabled = False
        Me.ButtonCalib.Enabled = False
        If IsNothing(CtlSaParam) = False Then
            CtlSaParam.Enabled = False
        End If
        Me.ButtonMeasureCtrl.Enabled = False
        ' Saves the conditions actually used, after CondInfo has been finalised above.
        CondInfo.WriteLastCond()
        Me.TabPageTest.Enabled = True
        Me.TabPageResult.Enabled = False
        TabControl.SelectTab(Me.TabPageTest)
        InitUnitType()
        ' Changes the unit combo only when the instrument reported a non-empty unit that differs,
        ' ignoring case, from the current text.
        If InstUnit.MeasUnit <> "" AndAlso InstUnit.MeasUnit <> Me.ComboTestUnit.Text Then Me.ComboTestUnit.Text = InstUnit.MeasUnit
        SetPathForTempData("")
        SetPathForMeasData("")
        ' Resets the test display options to their measurement defaults.
        Me.CheckTrigSw.Checked = False
        Me.RadioTestDispEach.Checked = True
        Me.CheckTestAutoGrad.Checked = True
        Me.CheckTestDispFix.Checked = False
        Me.CheckPeakUpdate.Checked = True

        SetButtonsState(MeasureState.OnMeasure)
        Cursor.Current = Cursors.Default
    End Sub


    ''' <summary>
    ''' Releases the instrument after a run, points the temp path at this run's folder and, when a
    ''' result form exists, loads it with the data and shows the result tab.
    ''' </summary>
    Private Sub PostProcess(ByVal PathData As String)
        Dim ret As Integer = 0
        SetStatusLabelVisivle(False)
        Select Case DevType
            Case DeviceInfo.DeviceTypeIndex.Sa
                PlugSa.SetContinuousSweep()
                PlugSa.SetAutoAlignment(True)
                PlugSa.GoToLocal()
            Case DeviceInfo.DeviceTypeIndex.Ts
        End Select
        SetPathForTempData(PathData)
        If (ret = 0) Then
            ' A maximized monitor is restored by clicking the same toggle button the user would
            ' use.
            If IsTestMonitorMaximized Then
                Me.ButtonTestMaximum.PerformClick()
            End If
            If IsNothing(FormR) = False Then
                If DevType = DeviceInfo.DeviceTypeIndex.Ts Then
                    ' For testers the spec line is read from SpecLine.csv in this run's data
                    ' folder.
                    Dim fn As String = String.Format("{0}\{1}", PathData, "SpecLine.csv")
                    FormR.SpecLine = SpecLineRead(fn)
                End If
                FormR.SetData(SysInfo.TesterModel, MeasData, TraceTest.ZoneIndex1, TraceTest.ZoneIndex2, TraceTest)
                ' Same condition as AngleCheck in StartTest; non-short-circuit And gives the same
                ' result for two Boolean values.
                FormR.AngleCheck = CondInfo.Area.ExArea.ExAreaEffect And CondInfo.Area.ExArea.AngleCheck
                FormR.SetUnit(Me.ComboTestUnit.SelectedIndex)
                Me.TabPageTest.Enabled = False
                Me.TabPageResult.Enabled = True
                TabControl.SelectTab(Me.TabPageResult)
            End If
        Else
            Me.TabPageTest.Enabled = True
            Me.TabPageResult.Enabled = True
            TabControl.SelectTab(Me.TabPageCond1)
        End If

    End Sub

#End Region

End Class
