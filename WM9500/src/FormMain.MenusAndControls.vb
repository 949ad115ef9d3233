' Form event handlers and helpers that drive the measurement workflow: results menus hand work to
' FormR, the settings and calibration dialogs edit copies that are copied back only on OK, and the
' test-tab controls redraw the live noise display. Saved measurement folders are reopened by
' checking calibration and tester model, loading conditions, then rebuilding data. Test starts
' pass through CheckStart, which uses PathOfTempData and PathOfRebuildData to choose between a new
' run and continuing old data. Option Compare Text makes every string comparison here, such as the
' tester model checks, ignore case.
Option Compare Text

Imports System.IO
Imports System.Xml.Serialization
Imports Plugin.Driver
Imports WM9500.My.Resources
Imports WM9500.NoiseCondition
Imports WM9500.NoiseUnit

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    '変数
#Region "System Info"
#End Region

#Region "Condition Info"
#End Region

#Region "Calibration Info"
#End Region

#Region "Measure Data Info"
#End Region

#Region "Dispray of Noise data"
#End Region

    '表示設定（テストタブ）
#Region "Dispray of Noise Trace"
#End Region

    '作業データ（計測準備から測定終了まで）

    Private Sub MenuFileNoiseMap_Click(sender As Object, e As EventArgs) Handles MenuFileNoiseMap.Click
        ' The results menu items act only once a results form exists; otherwise the click does
        ' nothing.
        If Not IsNothing(FormR) Then
            ToBitmapNoiseImage2()
        End If
    End Sub

    Private Sub MenuExportTrace_Click(sender As Object, e As EventArgs) Handles MenuExportTrace.Click
        If Not IsNothing(FormR) Then
            FormR.ExportTraceCsv()
        End If
    End Sub

    Private Sub MenuPdfOut_Click(sender As Object, e As EventArgs) Handles menuPdfOut.Click
        If Not IsNothing(FormR) Then
            Dim Tag As New TagInfo()
            ' GetTag fills the new TagInfo from the tag fields on this form, and the report uses
            ' those values.
            GetTag(Tag)
            FormR.ReportOut(Tag)
        End If
    End Sub

    Private Sub MenuChangeBackGroundImage_Click(sender As Object, e As EventArgs) Handles _
        MenuChangeBackGroundImage.Click
        ' A background image change also needs a measurement data path, because FormR loads the
        ' image relative to it.
        If Not IsNothing(FormR) AndAlso PathOfMeasData <> "" Then
            FormR.ChangeBackgroundImage(PathOfMeasData)
        End If
    End Sub

    Private Sub MenuFileExit_Click(sender As Object, e As EventArgs) Handles MenuFileExit.Click
        Close()
    End Sub

    Private Sub MenuConfSyst_Click(sender As Object, e As EventArgs) Handles MenuConfSyst.Click
        ' Stays False when the dialog is cancelled, so the device is never reopened in that case.
        Dim HardChange As Boolean = False
        Dim Dlg As New FormConfig(SysInfo, DevInfo)
        Dlg.IsViewForm = IsViewForm
        Dlg.ShowDialog(Me)
        If Dlg.ResultOkay Then
            With Dlg.SysInfo
                ' Only sensor model, tester model, tester port and analyzer resource count as
                ' hardware changes; other settings are applied without reopening the device.
                If .SensorModel <> SysInfo.SensorModel Then HardChange = True
                If .TesterModel <> SysInfo.TesterModel Then HardChange = True
                If .TesterPort <> SysInfo.TesterPort Then HardChange = True
                If .VisaResourceSa <> SysInfo.VisaResourceSa Then HardChange = True
            End With
            SysInfo.CopyFrom(Dlg.SysInfo)
            InitTarget()

            'Set suggeting data allocate size
            DispNoiseCond()
        End If

        If HardChange Then

            ' After a hardware change, the data arrays are resized to the current area counts
            ' before the device is switched.
            Dim nNoiseX As Integer = CondInfo.Area.CountX
            Dim nNoiseY As Integer = CondInfo.Area.CountY
            Dim nNoiseZ As Integer = CondInfo.Area.CountZ
            MeasData.Allocate(nNoiseX, nNoiseY, nNoiseZ)

            ' The unit kind before the switch is kept, because the device is reopened
            ' automatically only if both the old and the new kind are NormalSA.
            Dim UnitKind As InstUnit.iKind = InstUnit.Kind
            TabControl.SelectTab(TabPageCond1)
            Refresh()

            Cursor.Current = Cursors.WaitCursor
            ' The old plugin is closed according to the old DevType, which is recomputed from the
            ' new settings only afterwards.
            Select Case DevType
                Case DeviceInfo.DeviceTypeIndex.Sa
                    PlugSa.Close()
                Case DeviceInfo.DeviceTypeIndex.Ts
                    PlugTs.Close()

            End Select
            Cursor.Current = Cursors.Default

            DevType = GetTesterType()
            OpenSaTs(False)
            InstUnit.Name = SysInfo.TesterModel

            ' The SA gets fresh defaults for the new model name; a tester's parameters are cleared
            ' instead.
            Select Case DevType
                Case DeviceInfo.DeviceTypeIndex.Sa
                    CondInfo.SaParam = New SaParameter() With {
                        .SaModelName = SysInfo.TesterModel
                    }
                    CondInfo.SaParam.SetDefaults()
                Case DeviceInfo.DeviceTypeIndex.Ts
                    CondInfo.TesterParam.Clear()
            End Select

            InitControlsInstParam()
            SetCond(CondInfo)
            InitTestDisplay()
            InitUnitType()

            Refresh()
            If InstUnit.Kind = InstUnit.iKind.NormalSA And UnitKind = InstUnit.iKind.NormalSA Then
                Cursor.Current = Cursors.WaitCursor
                OpenSaTs(True)
                Cursor.Current = Cursors.Default
            Else
                LayoutButton.Enabled = False
                MenuTest.Enabled = False
                GroupTag.Enabled = False
                TabControl.Enabled = False
                MsgBox(ResourceFormMain.MsgHardChange, MsgBoxStyle.Exclamation)
            End If
        End If
    End Sub

    Private Sub MenuSetOffset_Click(sender As Object, e As EventArgs) Handles menuSetOffset.Click
        Dim Dlg As New FormSetOffset()
        ' The offset dialog works on the running stereo camera plugin and the current camera
        ' project path.
        Dlg.PSC = PlugStereoCam
        Dlg.NowTpp = CalInfo.TTPFilePath
        Dlg.ShowDialog()
    End Sub

    Private Sub MenuTestStart_Click(sender As Object, e As EventArgs) Handles MenuTestStart.Click
        ' The start button stays disabled while a run is set up; CheckStart enables it again when
        ' it refuses to start.
        ButtonStart.Enabled = False
        StartTest(True)
    End Sub

    Private Sub MenuTestAbort_Click(sender As Object, e As EventArgs) Handles MenuTestAbort.Click
        ButtonAbort_Click(Nothing, Nothing)
    End Sub

    Private Sub MenuTestRestart_Click(sender As Object, e As EventArgs) Handles MenuTestRestart.Click
        ButtonStart.Enabled = False
        ' False makes StartTest continue the data in PathOfTempData instead of starting a new run.
        Dim NewTestSw = False
        StartTest(NewTestSw)
    End Sub

    Private Sub MenuOpenRestartData_Click(sender As Object, e As EventArgs) Handles MenuOpenRestartData.Click
        ' Leftover temporary data is deleted only if no rebuilt folder is open and the path lies
        ' inside the temp folder, so a reopened result folder is never deleted here.
        Dim Res As Integer
        '既存の仮データをクリアする
        If PathOfRebuildData = "" AndAlso PathOfTempData <> "" AndAlso
           FileEx.IsUnderDirectory(PathOfTempData, SysInfo.FolderTemp) Then
            Dim Ans As MsgBoxResult
            Ans = MsgBox(ResourceFormMain.MsgOpenRestartData1, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question)
            If Ans = MsgBoxResult.Cancel Then Return

            ' If deletion fails, the handler stops and the old path stays set.
            Res = FileEx.DeleteFolder(PathOfTempData, True, 1)
            If Res <> 0 Then Return
        End If
        ' The paths and buttons are reset before the folder prompt, so cancelling the prompt still
        ' leaves the form in the initialized state.
        SetPathForTempData("")
        SetButtonsState(MeasureState.Initialized)

        'ユーザーにファイルを選択させる
        Dim DataFolder As String = SelectFolderRead("")
        If DataFolder = "" Then Return

        Dim Sensed As Boolean = False
        ' A folder counts as resumable only if it holds DataLog.csv.
        If CheckResultDataFolderRebuild(DataFolder) Then Sensed = True
        If Not Sensed Then
            MessageBox.Show(ResourceFormMain.MsgOpenRestartData2)
            Return
        End If

        ' Calibration files are read from a System subfolder if it exists, otherwise from the data
        ' folder itself.
        Dim FolderCal As String = $"{DataFolder}\System"
        If Not Directory.Exists(FolderCal) Then
            FolderCal = DataFolder
        End If

        Dim CalibInfoOpen = New CalibrationInfo()
        CalibInfoOpen.Read(FolderCal)
        Dim FixedValChanged = False
        ' Data taken with a different transformer or different marker values is refused, because
        ' positions in it would not match the current calibration.
        If CalibInfoOpen.CheckTransformerChange(CalInfo) Then FixedValChanged = True
        If CalibInfoOpen.CheckMarkerValuesChange(CalInfo) Then FixedValChanged = True
        If FixedValChanged Then
            MsgBox(ResourceFormMain.MsgOpenRestartData3, MsgBoxStyle.Information)
            Return
        End If

        'SysInfoを読み込む
        Dim ReadSysInfoFilePath As String = Path.Combine(FolderCal, "SystemInfo.cnf")
        Dim ReadSysInfo = New SystemInfo()
        ReadSysInfo.ReadFile(ReadSysInfoFilePath)
        ' Data from another tester model is refused. CalInfo is replaced only after this
        ' check.
        If ReadSysInfo.TesterModel <> SysInfo.TesterModel Then
            MsgBox(ResourceFormMain.MsgOpenRestartData4, MsgBoxStyle.Information)
            Return
        End If
        CalInfo.CopyFrom(CalibInfoOpen)

        Dim CondFilePath As String = Path.Combine(DataFolder, "ConditionInfo.csv")
        If Not File.Exists(CondFilePath) Then
            MsgBox(ResourceFormMain.MsgOpenRestartData5)
            Return
        End If

        Dim ReadCondInfo = New ConditionInfo()

        '起動中のSAをＳ／Ｗパラメータの初期値に設定
        ReadCondInfo.SaParam.SetDefaults()

        ' The running SA's default parameters are applied before the file is read, so settings
        ' missing from ConditionInfo.csv keep the values of the connected instrument.
        If Not IsNothing(PlugSa) Then
            If Not IsNothing(PlugSa.DefParam) Then
                ReadCondInfo.SaParam.SetDefparam(PlugSa.DefParam, True)
            End If
        End If


        Res = ReadCondInfo.Read(CondFilePath, True)
        ' A nonzero result from Read ends the handler; CondInfo has not been changed yet.
        If Res <> 0 Then Return

        Dim TagFilePath As String = Path.Combine(DataFolder, "TagInfo.csv")
        ReadCondInfo.Tag.Read(TagFilePath, False)
        ' The model name always follows the connected tester, whatever the file holds.
        ReadCondInfo.SaParam.SaModelName = SysInfo.TesterModel

        'SysInfoをCalibrationInfoにコピーした後に、ConditionInfoに反映させないと　最後にConditionInfoをコピーすると
        'TTPファイルが変わってしまう

        CondInfo.CopyFrom(ReadCondInfo)

        Dim Kind As NoiseUnit.Series  'インスタンス配列の計測位置
        ' The unit type is set from the loaded sensor before SetCond, so the condition controls
        ' are filled for the right unit series.
        Kind = CondInfo.Sensor.UnitType
        SetUnitType(Kind)

        SetCond(ReadCondInfo)

        TabPageTest.Enabled = True
        TabPageResult.Enabled = False
        TabControl.SelectTab(TabPageTest)

        InitUnitType()
        SetButtonsState(MeasureState.Disabled)

        'CondInfoから計測データを構築
        Cursor.Current = Cursors.WaitCursor
        ' Any exception while rebuilding counts as failure (-1) and is shown, so the form drops
        ' back to the initialized state instead of keeping half-built data.
        Try
            Res = RebuildData(DataFolder)
        Catch ex As Exception
            Res = -1
            MsgBox(ex.Message)
        End Try

        If Res = 0 Then
            ' On success the opened folder becomes both the temp data path and the rebuild path,
            ' which CheckStart later uses to tell a restart from a new test.
            SetPathForTempData(DataFolder)
            PathOfRebuildData = DataFolder
            SetButtonsState(MeasureState.HavingData)
            ButtonStart.Enabled = False
        Else
            SetButtonsState(MeasureState.Initialized)
        End If
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub MenuHelpAbout_Click(sender As Object, e As EventArgs) Handles MenuHelpAbout.Click
        Dim Dlg As New FormAbout()
        Dlg.ShowDialog(Me)
    End Sub

    Private Sub TextTag_KeyPress(sender As Object, e As KeyPressEventArgs) Handles _
        TextLot.KeyPress, TextModel.KeyPress, TextSerial.KeyPress,
        TextComment.KeyPress, TextDate.KeyPress, TextOperator.KeyPress
        ' Commas are refused in tag fields, which are read back from the CSV file TagInfo.csv.
        Select Case e.KeyChar
            Case ","c
                e.Handled = True
        End Select
    End Sub
    Private Sub TextTempHumi_KeyPress(sender As Object, e As KeyPressEventArgs) Handles _
        TextHumidity.KeyPress, TextTemp.KeyPress
        ' Temperature and humidity keep commas out for the same CSV reason.
        Select Case e.KeyChar
            Case ","c
                e.Handled = True
        End Select
    End Sub

    Private Sub NumericCondStep_ValueChanged(sender As Object, e As EventArgs) Handles NumericCondStep.ValueChanged
        ' Nothing runs while the form is still loading, when values are being set from code.
        If IsLoaded Then
            ' The height range must cover at least one step: with lower 20, upper 50 and step 40,
            ' the range 30 is too small, so upper becomes 60.
            If NumericCondHeightUpper.Value - NumericCondHeightLower.Value < NumericCondStep.Value Then
                NumericCondHeightUpper.Value = NumericCondHeightLower.Value + NumericCondStep.Value
            End If

            ' Spinning down from 10 with increment 10 clamps at the minimum 1; the value is moved
            ' to 9 instead, and that assignment raises this event again, which does the remaining
            ' work.
            If NumericCondStep.Value = 1 AndAlso NumericCondStep.Increment = 10 Then
                NumericCondStep.Value = 9
                Return
            End If

            ' If the point count would not fit, the step is raised by one; each raise runs this
            ' handler again, so the step grows until the size check passes.
            If Not CheckDataAllocateSize() Then
                NumericCondStep.Value += 1
                Return
            End If

            ' The control is disabled while the extended area and condition display are
            ' recomputed, to keep the user from changing it in the middle.
            sender.Enabled = False
            If CondInfo.Area.ExArea.ExAreaEffect Then
                ' The extended area gets pitch equal to the step and check radius half of it on
                ' all three axes, e.g. step 10 gives pitch 10 and radius 5.
                Dim mstep = CDbl(NumericCondStep.Value)
                CondInfo.Area.ExArea.mXPitch = mstep
                CondInfo.Area.ExArea.mXCheckR = mstep / 2
                CondInfo.Area.ExArea.mYPitch = mstep
                CondInfo.Area.ExArea.mYCheckR = mstep / 2
                CondInfo.Area.ExArea.mZPitch = mstep
                CondInfo.Area.ExArea.mZCheckR = mstep / 2
            End If
            DispNoiseCond()
            sender.Enabled = True
        End If
    End Sub

    Private Sub NumericCondStep_Enter(sender As Object, e As EventArgs) Handles NumericCondStep.Enter
        ' Fine and coarse ranges are chosen on entry: value 5 gives minimum 1 and increment 1, 10
        ' gives minimum 1 and increment 10, 30 gives minimum 10 and increment 10.
        If NumericCondStep.Value <= 10 Then
            NumericCondStep.Minimum = 1
        Else
            NumericCondStep.Minimum = 10
        End If
        If NumericCondStep.Value < 10 Then
            NumericCondStep.Increment = 1
        Else
            NumericCondStep.Increment = 10
        End If

    End Sub

    Private Sub ButtonCalib_Click(sender As Object, e As EventArgs) Handles ButtonCalib.Click
        Logging.WriteSub("")

        ' In LED-off mode the fixed camera project is loaded before calibrating, and the LED is
        ' switched off again at the end.
        If MeasureCtrlInfo.LedOffMode Then
            PlugStereoCam.LoadProject(TTProject.FixFilePath)
        End If

        ' The calibration form edits a copy, so cancelling leaves CalInfo unchanged.
        Dim CalTmp = New CalibrationInfo()
        CalTmp.CopyFrom(CalInfo)

        Dim SurfaceType As AreaInfo.SurfaceType
        SurfaceType = GetSurfaceType()

        Dim FormCal As New FormCalib(AppInfo, SysInfo, CalTmp, CondInfo, SurfaceType, PlugDio, PlugWebCam, PlugStereoCam)
        ' The dialog opens over this form at the same position, size and maximized state.
        FormCal.StartPosition = FormStartPosition.Manual
        FormCal.Location = Location
        FormCal.Size = Size
        If WindowState = FormWindowState.Maximized Then FormCal.WindowState = FormWindowState.Maximized
        FormCal.ShowDialog()

        If FormCal.ResultOkay Then
            CalInfo.CopyFrom(FormCal.CalInfo)

            'NoiseCalibrationの変更を反映
            'AreaInfoの再計算を行う
            Dim AreaTmp = New AreaInfo()
            GetCalibInfo(AreaTmp, CalInfo)
            Call AreaTmp.ExAreaInit()

            CondInfo.Area.ExArea.CopyFrom(AreaTmp.ExArea)
            AreaTmp = Nothing

            DispNoiseCond()
        End If
        FormCal.Dispose()

        ' The status bar shows the camera project file in use, whether or not the calibration was
        ' accepted.
        StatusLabelModel.Text = Path.GetFileName(CalInfo.TTPFilePath)

        '一回下げる
        If MeasureCtrlInfo.LedOffMode Then
            LedSwitch(False)
        End If
    End Sub

    Private Sub PictureCalibImage_SizeChanged(sender As Object, e As EventArgs) Handles PictureCalibImage.SizeChanged
        If IsLoaded Then
            DispNoiseCondMarkers()
        End If
    End Sub

    Private Sub TraceTest_ZoneCanged(Index1 As Integer, Index2 As Integer) Handles TraceTest.ZoneChanged
        ' PauseNoiseMapDraw blocks reentry while a redraw from a zone change is running, and
        ' nothing is drawn before trace data exists.
        If TraceTest.TraceData Is Nothing OrElse MeasData.ArrayTraceData.Length = 0 OrElse PauseNoiseMapDraw Then
            Return
        End If
        PauseNoiseMapDraw = True
        ' The gradient's stop value is the minimum and its start value the maximum of the color
        ' scale.
        Dim MinValCh = GradientTest.StopValue
        Dim MaxValCh = GradientTest.StartValue
        DispNoiseTest(MaxValCh, MinValCh)
        PauseNoiseMapDraw = False
    End Sub

    Private Sub ComboTestUnit_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles ComboTestUnit.SelectedIndexChanged
        If TraceTest Is Nothing Then Return
        ChangeUnitTest()
    End Sub

    Private Sub RadioTestDispAll_CheckedChanged(sender As Object, e As EventArgs) Handles RadioTestDispAll.CheckedChanged
        ' Both radio handlers act only for the button that became checked, so one switch redraws
        ' once rather than twice.
        If RadioTestDispAll.Checked Then
            TestDisplayAllFlag = True
            ' Fixing one layer means nothing when all layers are shown, so the option is cleared
            ' and disabled.
            CheckTestDispFix.Checked = False
            CheckTestDispFix.Enabled = False
            DrawTestResult()
        End If
    End Sub

    Private Sub RadioTestDispEach_CheckedChanged(sender As Object, e As EventArgs) Handles _
        RadioTestDispEach.CheckedChanged
        If RadioTestDispEach.Checked Then
            TestDisplayAllFlag = False
            CheckTestDispFix.Enabled = True
            DrawTestResult()
        End If
    End Sub

    Private Sub CheckTestDispFix_CheckedChanged(sender As Object, e As EventArgs) Handles _
        CheckTestDispFix.CheckedChanged
        If CheckTestDispFix.Checked Then
            Dim axis3 = GetAxis3Type()
            ' Checking the box fixes the display to the layer currently measured on the third
            ' axis.
            TestDisplayFixIndex = MeasData.CurrentIndex(axis3)
            DrawTestResult()
        End If
    End Sub

    Private Sub PictureTestAxis3_Click(sender As Object, e As EventArgs) Handles PictureTestAxis3.Click
        ' A click on the picture box carries MouseEventArgs, giving the point to hit-test.
        Dim eX = CType(e, MouseEventArgs).X
        Dim eY = CType(e, MouseEventArgs).Y
        Dim Index As Integer
        Index = SearchTestDisplayBox(eX, eY)
        ' A click outside every box (-1) keeps the previous fixed layer, but the display is still
        ' redrawn.
        If Index >= 0 Then
            TestDisplayFixIndex = Index
        End If
        DrawTestResult()
        If PlugStereoCam.LiveMode = False AndAlso Index >= 0 Then
            Dim PosY As Double
            ' Without live camera input, the clicked box moves the dummy manipulator to its centre
            ' in Y: with first AxisY 100, index 2 and step 10, PosY is 100 + 2.5 * 10 = 125.
            PosY = MeasData.CalInfo.Item(0).AxisY + (Index + 0.5) * MeasData.CondInfo.Area.MeasStepX
            DummyManipulator.Singleton().DbgPosSet(Double.MinValue, PosY, Double.MinValue)
        End If
    End Sub

    Private Sub PictureTestAxis3_SizeChanged(sender As Object, e As EventArgs) Handles PictureTestAxis3.SizeChanged
        ' Nothing to redraw before data is allocated.
        If MeasData.ArrayTraceData.Length = 0 Then
            Return
        End If
        Dim nix As Integer = MeasData.CurrentIndexX
        Dim niy As Integer = MeasData.CurrentIndexY
        Dim niz As Integer = MeasData.CurrentIndexZ
        Call DrawTestAxis3(nix, niy, niz, False, 0)
    End Sub

    Private Sub CheckTestAutoGrad_CheckedChanged(sender As Object, e As EventArgs) Handles CheckTestAutoGrad.CheckedChanged
        ' With automatic scaling the manual entry boxes are hidden; switching back seeds them with
        ' the scale values currently shown.
        If CheckTestAutoGrad.Checked Then
            TextTestGrad1.Visible = False
            TextTestGrad5.Visible = False
        Else
            TextTestGrad1.Visible = True
            TextTestGrad5.Visible = True
            TextTestGrad1.Text = LabelTestGrad1.Text
            TextTestGrad5.Text = LabelTestGrad5.Text
        End If
        SaveGradientScale()
    End Sub

    Private Sub TextTestGrad_KeyDown(sender As Object, e As KeyEventArgs) Handles _
        TextTestGrad1.KeyDown, TextTestGrad5.KeyDown
        If e.KeyCode = Keys.Enter Then ManualGradientTest()
    End Sub

    ''' <summary>
    ''' Only digits, minus, point and backspace can be typed; the whole value is checked when it is
    ''' applied.
    ''' </summary>
    Private Sub TextTestGrad_KeyPress(sender As Object, e As KeyPressEventArgs) Handles _
        TextTestGrad1.KeyPress, TextTestGrad5.KeyPress
        Select Case e.KeyChar
            Case "0"c To "9"c, "-"c, "."c, ControlChars.Back
                ' 処理なし
            Case Else
                e.Handled = True ' イベントハンドラでの処理を終了する。
        End Select
    End Sub

    Private Sub TextTestGrad_Leave(sender As Object, e As EventArgs) Handles _
        TextTestGrad1.Leave, TextTestGrad5.Leave
        ManualGradientTest()
    End Sub

    Private Sub ButtonTestMaximum_Click(sender As Object, e As EventArgs) Handles ButtonTestMaximum.Click
        ' The tab control's visibility is the maximized flag, so the button text and icon follow
        ' the state it reads.
        If Not IsTestMonitorMaximized Then
            MaximizeTestMonitor(True)
            ButtonTestMaximum.Text = ResourceFormMain.ButtonTextTabMin
            ButtonTestMaximum.ImageIndex = 1
        Else
            MaximizeTestMonitor(False)
            ButtonTestMaximum.Text = ResourceFormMain.ButtonTextTabMax
            ButtonTestMaximum.ImageIndex = 0
        End If
    End Sub

    Private Sub TabPageTest_GotFocus(sender As Object, e As EventArgs)
        If TraceTest IsNot Nothing Then
            TraceTest.ReDraw()
        End If
    End Sub

    ''' <summary>
    ''' Same key filter as the test gradient boxes.
    ''' </summary>
    Private Sub TextResGrad_KeyPress(sender As Object, e As KeyPressEventArgs)
        Select Case e.KeyChar
            Case "0"c To "9"c, "-"c, "."c, ControlChars.Back
                ' 処理なし
            Case Else
                e.Handled = True ' イベントハンドラでの処理を終了する。
        End Select
    End Sub

    Private Sub TimerClock_Tick(sender As Object, e As EventArgs) Handles TimerClock.Tick
        ' Updated on each timer tick.
        StatusLabelClock.Text = Now.ToString("yyyy/MM/dd HH:mm:ss")
    End Sub

#Region "Mode normal"
    ''' <summary>
    ''' The monitor counts as maximized exactly when the tab control is hidden.
    ''' </summary>
    Private ReadOnly Property IsTestMonitorMaximized() As Boolean
        Get
            Dim Ret As Boolean = False
            Select Case TabControl.Visible
                Case False
                    Ret = True
            End Select
            Return Ret
        End Get
    End Property

    ''' <summary>
    ''' Directory.Move is tried first; if it throws, for instance across volumes, FileEx.MoveFolder2
    ''' is used, and its return code is the result, 0 meaning success.
    ''' </summary>
    Private Function MoveData(PathName As String, FolderDst As String) As Integer
        Dim Res As Integer = 0
        Try
            System.IO.Directory.Move(PathName, FolderDst)
        Catch ex As Exception
            Res = FileEx.MoveFolder2(PathName, FolderDst, False)
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' The folder is named after the second space-separated word of the tester model, or the whole
    ''' model if it has one word: model "A B" gives {FolderTemp}\B\yyyyMMdd_HHmmss.
    ''' </summary>
    Private Function GetTempTimePath(Time As Date)
        Dim Model As String
        Dim AryModel() = SysInfo.TesterModel.Split(CType(" ", Char))
        Model = SysInfo.TesterModel
        If AryModel.Count > 1 Then
            Model = AryModel(1)
        End If
        Return $"{SysInfo.FolderTemp}\{Model}\{Time.ToString("yyyyMMdd_HHmmss")}"
    End Function

    ''' <summary>
    ''' Same model-name rule as GetTempTimePath, under the data folder instead of the temp folder.
    ''' </summary>
    Private Function GetSaveParentPath()
        Dim Model As String
        Dim AryModel() = SysInfo.TesterModel.Split(CType(" ", Char))
        Model = SysInfo.TesterModel
        If AryModel.Count > 1 Then
            Model = AryModel(1)
        End If
        Return $"{SysInfo.FolderData}\{Model}"
    End Function

    ''' <summary>
    ''' The run start time is stored as an XML-serialized Date in TimeFirst.xml; any error gives
    ''' False rather than an exception, and the stream is closed in every case.
    ''' </summary>
    Private Function WriteStartTime(DataPath As String, Time As Date) As Boolean
        Dim Ret As Boolean = True
        Dim S As StreamWriter = Nothing
        Try
            Dim FilePath As String = Path.Combine(DataPath, "TimeFirst.xml")
            S = New StreamWriter(FilePath)
            Dim XMLSerial As New System.Xml.Serialization.XmlSerializer(GetType(Date))
            XMLSerial.Serialize(S, Time)
        Catch ex As Exception
            Ret = False
        Finally
            If Not IsNothing(S) Then S.Close()
        End Try
        Return Ret
    End Function
    ''' <summary>
    ''' Reads the value written by WriteStartTime; on failure it returns False and Time keeps the
    ''' value it came in with.
    ''' </summary>
    Private Function ReadStartTime(DataPath As String, ByRef Time As Date) As Boolean
        Dim Ret As Boolean = True
        Dim S As StreamReader = Nothing
        Try
            Dim FilePath As String = Path.Combine(DataPath, "TimeFirst.xml")
            S = New StreamReader(FilePath)
            Dim XMLSerial As New System.Xml.Serialization.XmlSerializer(GetType(Date))

            Time = CType(XMLSerial.Deserialize(S), Date)
        Catch ex As Exception
            Ret = False
        Finally
            If Not IsNothing(S) Then S.Close()
        End Try
        Return Ret
    End Function

    Private Function CheckStart(NewTestSw As Boolean) As Boolean
        ' A new test discards previous work: an open rebuilt folder needs confirmation only, while
        ' temp data inside the temp folder must also be deleted successfully.
        If NewTestSw Then
            Dim Message As String = ""
            If PathOfRebuildData <> "" Then
                Message = ResourceFormMain.MsgCheckStart1
                Dim Ans As MsgBoxResult
                Ans = MsgBox(Message, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2)
                If Ans = MsgBoxResult.Cancel Then Return False

            ElseIf PathOfTempData <> "" AndAlso FileEx.IsUnderDirectory(PathOfTempData, SysInfo.FolderTemp) Then
                Message = ResourceFormMain.MsgCheckStart2
                Dim Ans As MsgBoxResult
                Ans = MsgBox(Message, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question)
                If Ans = MsgBoxResult.Cancel Then
                    ButtonStart.Enabled = True
                    Return False
                End If
                If FileEx.DeleteFolder(PathOfTempData, True, 1) <> 0 Then
                    ButtonStart.Enabled = True
                    Return False
                End If
            End If
            ' After the new-test checks both paths are cleared, so the run creates fresh data.
            PathOfRebuildData = ""
            SetPathForTempData("")
        Else
            ' A restart needs existing temp data, set by an earlier run or by reopening a folder.
            If PathOfTempData = "" Then Return False
        End If

        'Camera model calibration
        If Not PlugStereoCam.IsProjLoaded Then
            MessageBox.Show(ResourceFormMain.MsgCheckStart3, Application.ProductName, MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
            ButtonCalib_Click(Nothing, Nothing)
            ButtonStart.Enabled = True
            Return False
        End If

        Dim Message5 As String = ""
        ' Range and size problems are collected into one message so the user sees all of them
        ' together.
        If NumericCondHeightUpper.Value - NumericCondHeightLower.Value < NumericCondStep.Value Then
            Message5 &= ResourceFormMain.MsgCheckStart4
        End If
        If Not CheckDataAllocateSize() Then Message5 &= ResourceFormMain.MsgCheckStart5
        If Message5 <> "" Then
            MsgBox(Message5, MsgBoxStyle.Exclamation)
            ButtonStart.Enabled = True
            Return False
        End If

        Return True
    End Function

    Private Sub GetViewerProg()
        ' The result is cached in ViewerProg and worked out only once.
        If ViewerProg = "" Then
            Dim Prog As String = Path.Combine(ApplicationInfo.ExecFolder, "WM9500viewer.exe")
            Try
                ' GetVersionInfo on the viewer beside this program throws if it is missing, and
                ' the catch then falls back to that same path.
                Dim Ver1 As FileVersionInfo = FileVersionInfo.GetVersionInfo(Prog)
                Dim ProgInst As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
                ' Removing "(x86)" turns the 32-bit Program Files path into the 64-bit one; a
                ' viewer installed there is used without a version check.
                ProgInst = ProgInst.Replace("(x86)", "").Trim
                ProgInst = Path.Combine(ProgInst, "RenteVio\WM9500viewer\WM9500viewer.exe")
                If (File.Exists(ProgInst)) Then
                    ViewerProg = ProgInst
                Else
                    ProgInst = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
                    ProgInst = Path.Combine(ProgInst, "RenteVio\WM9500viewer\WM9500viewer.exe")
                    If (File.Exists(ProgInst)) Then
                        Dim Ver2 As FileVersionInfo = FileVersionInfo.GetVersionInfo(ProgInst)
                        ' A copy in this process's Program Files is used only if it is not older
                        ' than the one beside this program.
                        If Ver2Long(Ver2) >= Ver2Long(Ver1) Then
                            ViewerProg = ProgInst
                        Else
                            ViewerProg = Prog
                        End If
                    Else
                        ViewerProg = Prog
                    End If
                End If
            Catch ex As Exception
                ViewerProg = Prog
            End Try
        End If
    End Sub

    Private Function Ver2Long(Ver As FileVersionInfo) As Long
        Return CType(Ver.ProductMajorPart * 1000000, Long) + CType(Ver.ProductMinorPart * 10000, Long) +
               Ver.ProductBuildPart * 100 + Ver.ProductPrivatePart * 1
    End Function

    ''' <summary>
    ''' Fills the Y = 0 plane with traces read from randomly chosen CSV files in a DummyData folder,
    ''' then writes them as a normal result would be written.
    ''' </summary>
    Private Sub Aaa()
        Dim X1 = MeasData.ArrayTraceData.GetUpperBound(0)
        Dim Z1 = MeasData.ArrayTraceData.GetUpperBound(2)
        Dim Step1 As Double = CondInfo.Area.MoveStep
        Dim Y1 = 0
        For k1 = 0 To Z1
            For m1 = 0 To X1
                Try
                    Dim ListTraceWork(MeasData.CondInfo.SaParam.TracePoints - 1) As Double
                    Dim TraceData1 = New TraceData()
                    ' Rnd() * 17 rounded to Integer picks a file index from 0 to 17, formatted as
                    ' two digits.
                    Dim i1 As Integer = CType(Rnd() * 17, Integer)

                    Dim FolderTest As String = $"{Application.StartupPath}\DummyData"
                    Dim PathFile As String = $"{FolderTest}\Trace{i1.ToString("00")}.csv"
                    Call TraceData1.Read(PathFile, True)
                    ListTraceWork = TraceData1.ListTrace.ToArray

                    ' Each cell is placed at its centre: x index 2 with step 5 gives 12.5.
                    Dim RelativePosition As Position = New Position(CType(((m1 + 0.5) * Step1), Object),
                                                                    CType(((Y1 + 0.5) * Step1), Object),
                                                                    CType(((k1 + 0.5) * Step1), Object))
                    MeasData.SetData(m1, Y1, k1, RelativePosition, ListTraceWork)
                    Dim RelativeDirection As Direction = New Direction(m1, Y1, k1)
                    MeasData.SetDirect(m1, Y1, k1, RelativeDirection)

                    Dim FileNameTrace As String = MeasData.CreateFileName(m1, Y1, k1)
                    Dim FilePathTrace As String = $"{DataPath}\{FileNameTrace}"
                    ' A cell whose read or write throws is skipped silently, and the loop goes on.
                    MeasData.Item(m1, Y1, k1).Write(FilePathTrace, True)
                Catch ex As Exception

                End Try
            Next
        Next

        ' The result and combined trace files are written once all cells are done.
        MeasData.WriteResult(DataPath)
        MeasData.WriteAllTracesData(DataPath)
    End Sub

    ''' <summary>
    ''' A folder holding Result.csv is treated as a finished result.
    ''' </summary>
    Private Function CheckResultDataFolder(PathName As String) As Boolean
        Dim FilePath As String = System.IO.Path.Combine(PathName, "Result.csv")
        Return System.IO.File.Exists(FilePath)
    End Function

    ''' <summary>
    ''' Reopening for a restart looks for DataLog.csv instead of Result.csv.
    ''' </summary>
    Private Function CheckResultDataFolderRebuild(PathName As String) As Boolean
        Dim FilePath As String = System.IO.Path.Combine(PathName, "DataLog.csv")
        Return System.IO.File.Exists(FilePath)
    End Function
#End Region
End Class
