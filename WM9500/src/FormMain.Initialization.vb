' Sets up the main window at startup, either as a measuring instance (InitForm) or as a read-only
' viewer (InitFormView). InitForm reads the system, application, device, calibration and
' measurement-control settings while reporting each step on a splash form. If any read fails it
' returns -1; otherwise it opens the instruments through OpenDevices, builds the controls,
' restores the last condition and sets the menu and button states. OpenDevices and CloseDevices
' work on the same plugin objects, chosen by DevType. SetCond and GetCond copy a ConditionInfo to
' and from the on-screen controls. Option Compare Text makes every string = and <> comparison here
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Threading
Imports Plugin
Imports Plugin.Driver
Imports WM9500.My.Resources.ResourceFormMain

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the same three settings files as InitForm, but without a splash. It creates the data
    ''' folder and turns the form into a viewer with measuring disabled. The return value and the
    ''' message box both depend only on the device-file read. Text gathered from failed system or
    ''' application reads is shown only when the device read also fails.
    ''' </summary>
    Private Function InitFormView() As Integer
        Dim MsgStr As String = ""
        Dim SysName As String = ""

        '[System.INI]読み込み
        If (SysInfo.Read(SysName) <> 0) Then
            ' Each failure adds its message after a line break, so MsgStr is a multi-line list
            ' that starts with an empty line.
            MsgStr = MsgStr & vbCrLf & Msg02
        End If

        '[Application.INI]読み込み
        If (AppInfo.Read(False) <> 0) Then
            MsgStr = MsgStr & vbCrLf & Msg03
        End If

        'Deviceファイル読み込み
        Dim rtn As Integer = DevInfo.Read(False)
        If (rtn <> 0) Then
            MsgStr = MsgStr & vbCrLf & MsgInitFormView3
        End If

        'fDataディレクトリ作成
        FileEx.CreateFolder(SysInfo.FolderData, False)

        'サイズ、ポジション調整
        TabControl.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        ' The control is anchored only at the top-left while it shrinks, then anchored on all four
        ' sides again. It then keeps the reduced size as its margin to the form's right and bottom
        ' edges when the form is resized. For example, a width of 800 with SizeAdjust_x of 20
        ' becomes 780.
        TabControl.Width = TabControl.Width - AppInfo.SizeAdjust_x
        TabControl.Height = TabControl.Height - AppInfo.SizeAdjust_y
        TabControl.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right

        ' The saved window position is restored only when InstanceCount is 1; other instances keep
        ' their default placement.
        If InstanceCount = 1 Then
            Dim FormInfo As New FormInfo(Me)
            FormInfo.ResumePosition(AppInfo.FullScreen)
        End If

        SetButtonsState(MeasureState.Disabled)
        DisableControlsForViewer()
        ' Save and Save As stay usable in the viewer, while DisableControlsForViewer turns off the
        ' condition-file menus.
        MenuFileSaveAs.Visible = True
        MenuFileSaveAs.Enabled = True
        MenuFileSave.Visible = True
        MenuFileSave.Enabled = True
        InitTesterModel()
        ' The "Viewer : " prefix is added to whatever title the form already has.
        Text = "Viewer : " & Text

        If (rtn <> 0) Then
            MsgBox(MsgStr, MsgBoxStyle.Exclamation)
        End If

        ' Returns the device-file read code, so 0 means the device file was read.
        InitFormView = rtn

    End Function

    ''' <summary>
    ''' Returns -1 when any settings read fails. Otherwise it returns the result of
    ''' CondInfo.ReadLastCond, where 0 means the last condition was applied through SetCond. A
    ''' device-open failure does not change the return value; it only disables measuring controls
    ''' further down.
    ''' </summary>
    Private Function InitForm() As Integer

        '初期化

        Dim MsgStr As String = ""
        Dim rdOK As Boolean = True
        Dim SysName As String = ""

        Logging.WriteSub("")

        '-------------------------------------
        ' SplashForm 表示
        '-------------------------------------

        Dim Splash As New FormSplash
        ' Refresh paints the splash right away, because the settings reads that follow run on the
        ' UI thread and would otherwise delay the first paint.
        Splash.ClearLog()
        Splash.Show()
        Splash.Refresh()
        Splash.AddLog("Loading...", True)
        Splash.AddLog("", True)

        '[System.INI]読み込み
        Splash.AddLog("[System]", True)
        ' Each step logs its name with False and then its outcome with True.
        Splash.AddLog("Reading SystemInfo", False)
        If (SysInfo.Read(SysName) = 0) Then
            Splash.AddLog("Completed.", True)
        Else
            Splash.AddLog("◆Read Error!!", True)
            MsgStr = MsgStr & vbCrLf & MsgInitFormView1
        End If

        '[Application.INI]読み込み
        Splash.AddLog("Reading ApplicationInfo", False)
        If (AppInfo.Read(False) = 0) Then
            Splash.AddLog("Completed.", True)
        Else
            Splash.AddLog("◆Read Error!!", True)
            MsgStr = MsgStr & vbCrLf & MsgInitFormView2
        End If

        'Deviceファイル読み込み
        Splash.AddLog("Reading DeviceInfo", False)
        If (DevInfo.Read(False) = 0) Then
            Splash.AddLog("Completed.", True)
        Else
            Splash.AddLog("◆Read Error!!", True)
            MsgStr = MsgStr & vbCrLf & MsgInitFormView3
        End If

        Splash.AddLog("Reading CalibrationInfo", False)

        'Calibrationファイル読み込み
        Dim Ret As Integer

        ' CheckValid takes the return code of Read together with the application's calibration
        ' point count and value limits. A non-zero result from either the read or the check counts
        ' as a calibration error.
        Ret = CalInfo.Read("", False)
        Ret = CalInfo.CheckValid(Ret, AppInfo.CalibrationPoints, AppInfo.CalinfoVal_min, AppInfo.CalinfoVal_max, "")
        If (Ret = 0) Then
            Splash.AddLog("Completed.", True)
        Else
            Splash.AddLog("◆Read Error!!", True)
            MsgStr = MsgStr & vbCrLf & MsgInitFormView4
        End If

        'MeasurementControlInfo 初期化
        If (File.Exists(MeasureCtrlInfo.FileFullName) = False) Then
            ' When the measurement-control file is missing, defaults are written first, so the
            ' Read below always finds a file.
            MeasureCtrlInfo.SetDefault()
            MeasureCtrlInfo.Write()
        End If

        'MeasurementControlInfo 読み込み
        MeasureCtrlInfo.Read(False)

        '-------------------------------------
        ' 読み込みエラーが発生した場合にはここで終了
        '-------------------------------------

        If (MsgStr <> "") Then
            ' A non-empty MsgStr means at least one read failed. The splash is still closed before
            ' the function leaves with -1 below.
            rdOK = False
            MsgStr = MsgStr & vbCrLf & vbCrLf & MsgInitFormView5
            MsgBox(MsgStr, MsgBoxStyle.Exclamation)
        End If

        '-------------------------------------
        ' TesterTypeの取得、機器OPEN処理
        '-------------------------------------

        Dim rtn As Integer

        ' Devices are opened only when every read succeeded. Otherwise rtn keeps its Integer
        ' default of 0, and the function exits early through rdOK anyway.
        If (MsgStr = "") Then
            DevType = GetTesterType()
            rtn = OpenDevices(Splash, SysName)
            If (rtn <> 0) Then
                MsgStr = MsgInitFormView6
                MsgBox(MsgStr, MsgBoxStyle.Exclamation)
            End If
        End If

        Splash.AddLog("", True)
        ' The 600 ms pause keeps the final splash log on screen briefly before the splash closes.
        Thread.Sleep(600)
        Splash.Close()
        Splash.Dispose()

        ' Leaving here skips all control setup, so the caller receives -1 with the form only
        ' partly initialized.
        If (rdOK = False) Then
            InitForm = -1
            Exit Function
        End If

        '-------------------------------------
        ' MainForm 初期化
        '-------------------------------------
        StatusLabelModel.Size = New Size(300, StatusLabelModel.Size.Height)
        ' The model label shows only the file name of the project path stored in the calibration
        ' info.
        StatusLabelModel.Text = Path.GetFileName(CalInfo.TTPFilePath)

        'Folderのチェック
        Ret = SysInfo.CheckCreateFolder()
        ' A folder check failure only shows an information message; initialization continues.
        If (Ret <> 0) Then
            MsgBox(MsgInitFormView7, MsgBoxStyle.Information)
        End If

        'サイズ、ポジション調整
        TabControl.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        TabControl.Width = TabControl.Width - AppInfo.SizeAdjust_x
        TabControl.Height = TabControl.Height - AppInfo.SizeAdjust_y
        TabControl.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right

        ' Unlike the viewer path, the measuring instance always restores the saved position and
        ' full-screen state.
        Dim FormInfo As New FormInfo(Me)
        FormInfo.ResumePosition(AppInfo.FullScreen)

        ' Spectrum設定の初期値を取っておく
        If (Not IsNothing(PlugSa)) Then
            ' The plugin's default spectrum parameters are copied into the condition only when the
            ' plugin exists and its DefParam array is non-empty.
            If (Not IsNothing(PlugSa.DefParam)) Then
                If (PlugSa.DefParam.Length > 0) Then
                    CondInfo.SaParam.SetDefparam(PlugSa.DefParam, True)
                End If
            End If
        End If

        'Control設定
        Ret = CondInfo.ReadLastCond()
        InstUnit.Name = SysInfo.TesterModel
        CondInfo.SaParam.SaModelName = SysInfo.TesterModel

        'Clear Condition設定
        If AppInfo.WakeupWithClearTag Then Call ClearCondition(CondInfo)

        '各コントロール初期化
        InitControls()

        ' Opening saved data is not available in the measuring instance.
        MenuFileOpenData.Enabled = False

        ' SetCond runs only when the last condition was read. On failure the controls keep the
        ' values InitControls gave them.
        If (Ret = 0) Then SetCond(CondInfo)


        '実行日付の設定
        TextDate.Text = Now.ToString("yyyy/MM/dd")

        ' TextDate is set after SetCond, so today's date replaces any date that came from the
        ' stored tag.
        LoadGradientScale()

        '測定装置接続エラーの場合
        If (rtn <> 0) Then
            ' A device-open failure overrides the Initialized button state that InitControls set
            ' and disables the instrument settings group.
            SetButtonsState(MeasureState.Disabled)
            gbSaCondSet.Enabled = False
        End If

        'センサモデルTT32の場合、メニューを使用不能にする
        If (SysInfo.SensorModel = "TrackingTools32" OrElse rtn <> 0) Then
            menuSetOffset.Enabled = False
        End If

        'Sensor情報をは常に編集不能とする
        menuNRInfoEdit.Enabled = False

        InitForm = Ret

    End Function

    '-------------------------------------
    ' デバイス類の OPEN
    '-------------------------------------

    Private Function OpenDevices(ByVal Splash As FormSplash, ByRef MsgStr As String) As Integer

        ' Opens the instrument selected by DevType, then the digital IO, the web camera and the
        ' stereo camera, logging each step. A failure appends text to MsgStr and sets ErrHandle to
        ' -1, but the later devices are still opened. The function returns 0 only when nothing
        ' failed. rtn is reused for each device.
        Dim rtn As Integer = 0
        Dim Msg As String = ""
        Dim ErrHandle As Integer = 0

        Logging.WriteSub("")

        '====================================
        'Instument設定
        '------------------------------------
        Dim SaModel As String = SysInfo.TesterModel
        Splash.AddLog("    AppInfo.OpenWithInitSa = " & AppInfo.OpenWithInitSa.ToString, True)
        Logging.Write("", Logging.Level.Msg)

        Select Case (DevType)

            ' No usable device type: an error is recorded and no instrument is opened.
            Case DeviceInfo.DeviceTypeIndex.None
                Msg = "Measuring Device Setting Error!!"
                MsgStr = MsgStr & vbCrLf & Msg
                Splash.AddLog("◆" & Msg, True)
                ErrHandle = -1

            Case DeviceInfo.DeviceTypeIndex.Sa

                '未接続で継続の場合は、Open()を通さない
                '(SAソフトと競合する場合がある)

                If (AppInfo.OpenWithInitSa <> ApplicationInfo.YesNoState.NoOpen) Then

                    '-------------------------------------
                    ' SA の内容は変更
                    '-------------------------------------

                    Splash.AddLog("[SA]", True)
                    Splash.AddLog("Open", False)

                    ' ▽Ver1.3.0.2で追加
                    '---------------------------------------------------------------------------------------
                    ' 「"Narda EHP-50F"」のみスペシャルオープンとなる、Visaリソース名を使わない。
                    ' Visaリソース名を使わないため、Port番号が必要になり、SysInfo.TesterPort を追加してそれを使う
                    ' 
                    If (SysInfo.TesterModel = "Narda EHP-50F") Then
                        ' This one model is matched case-insensitively and opened by
                        ' SysInfo.TesterPort instead of the VISA resource name.
                        rtn = PlugSa.Open(SaModel, SysInfo.TesterPort, AppInfo.LiveSa, Logging.LogLevel, Msg)
                    Else
                        rtn = PlugSa.Open(SaModel, SysInfo.VisaResourceSa, AppInfo.LiveSa, Logging.LogLevel, Msg)
                    End If
                    ' △Ver1.3.0.2で追加
                    If (rtn = 0) Then
                        Splash.AddLog("Completed.", True)
                    Else
                        Splash.AddLog("◆Open Error!!", True)
                        MsgStr = MsgStr & vbCrLf & Msg
                        ErrHandle = -1
                    End If

                    '----------------------------------------
                    ' SAの初期化
                    '----------------------------------------

                    If (rtn = 0 AndAlso PlugSa.IsOpenInitialize) Then

                        Dim bInit As Boolean = False
                        Select Case AppInfo.OpenWithInitSa
                            Case ApplicationInfo.YesNoState.Yes
                                bInit = True
                            Case ApplicationInfo.YesNoState.No
                                bInit = False
                            Case ApplicationInfo.YesNoState.Confirm
                                If MessageBox.Show(Msg04,
                                                   "Initializing Spectrum Analyzer",
                                                   MessageBoxButtons.YesNo,
                                                   MessageBoxIcon.Question,
                                                   MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                                    bInit = True
                                End If
                        End Select

                        If (bInit = True) Then
                            Console.WriteLine("初期化FLAG=" & AppInfo.ExecuteWithInitSa)
                            Console.WriteLine("_TGFLAG=" & (PlugSa.ModelName.Contains("_TG") = False))
                            Console.WriteLine("ModelName=" & PlugSa.ModelName)

                            'Initialize
                            If (rtn = 0 And AppInfo.ExecuteWithInitSa And PlugSa.ModelName.Contains("_TG") = False) Then
                                Splash.AddLog("Initializing", False)
                                rtn = PlugSa.Initialize()
                            End If
                            If (rtn = 0) Then

                                '2013.06.02
                                PlugSa.SetContinuousSweep()

                                Splash.AddLog("Completed.", True)
                            Else
                                Splash.AddLog("◆Initialize Error!!", True)
                                MsgStr = MsgStr & vbCrLf & Msg
                                ErrHandle = -1
                            End If
                        End If

                    End If

                    ' GoToLocal is sent only when the open and any initialization succeeded.
                    If (rtn = 0) Then
                        PlugSa.GoToLocal()
                    End If

                Else
                    '未接続で継続の場合、Openは行わない
                    PlugSa.Open(SaModel, SysInfo.VisaResourceSa, False, Logging.LogLevel, "")
                End If

            Case DeviceInfo.DeviceTypeIndex.Ts

                '---------------------------------------------------
                ' Testerに送信するコマンドの内容は変更
                '---------------------------------------------------

                Splash.AddLog("[Tester]", True)
                Splash.AddLog("Initializing", False)

                ' IndexOf > 0 is true only when "7904A" occurs after the first character of the
                ' model string. For other tester models nothing is opened, rtn stays 0, and
                ' "Completed." is logged.
                If SaModel.IndexOf("7904A") > 0 Then

                    Try
                        ' The tester is reached at a fixed local endpoint. Any exception from this
                        ' block is logged and treated as an open error.
                        rtn = PlugTs.Open(SaModel, "localhost:50000", AppInfo.LiveTester, Msg)

                        If Not rtn = 0 Then
                            Msg = "ELT400+7904A Open Error !! "
                        Else
                            ' A battery value above 1 is treated as low battery. The jump skips
                            ' the key lock and Initialize, with rtn set to -1, and Msg keeps
                            ' whatever text Open left in it.
                            If PlugTs.CheckBatt > 1 Then
                                rtn = -1
                                GoTo Cancel7904A_BatteryLowErr
                            End If

                            ' The keys are locked and there is a fixed 4000 ms wait before
                            ' Initialize.
                            PlugTs.KeyLock(True)
                            Thread.Sleep(4000)
                            rtn = PlugTs.Initialize()
                        End If
                    Catch ex As Exception
                        Logging.LogError(ex)
                        rtn = -1
                        Msg = "ELT400+7904A Open Error !! " & ex.Message
                    End Try
                Cancel7904A_BatteryLowErr:
                    '最前面に持って来るため
                    TopMost = True
                    TopMost = False

                End If
                If (rtn = 0) Then
                    Splash.AddLog("Completed.", True)
                Else
                    Splash.AddLog("◆Initialize Error!!", True)
                    MsgStr = MsgStr & vbCrLf & Msg
                    ErrHandle = -1
                End If


        End Select
        Splash.AddLog("", True)

        '====================================
        'IO
        '------------------------------------

        Dim DioName As String = "Km2Net USB-IO2.0(AKI)"

        Splash.AddLog("[DIO]", True)
        Splash.AddLog("Open", False)
        ' The digital IO is opened whatever happened to the instrument above.
        rtn = PlugDio.Open(DioName, AppInfo.LiveDio, Logging.LogLevel, Msg)

        If (rtn = 0) Then
            Splash.AddLog("Completed.", True)
        Else
            Splash.AddLog("◆Open Error!!", True)
            MsgStr = MsgStr & vbCrLf & Msg
            ErrHandle = -1
        End If
        Splash.AddLog("", True)
        '====================================
        'CameraDev
        '------------------------------------

        Dim CamName As String = "Logicool C920"
        Dim CamSize As Size = New Size(640, 480)

        Splash.AddLog("[Web Camera]", True)
        Splash.AddLog("Open", False)
        rtn = PlugWebCam.Open(CamName, CamSize, AppInfo.LiveWebCamera, Logging.LogLevel, Msg)

        If (rtn = 0) Then
            Splash.AddLog("Completed.", True)
            ' On success the web camera is only checked and then closed here, so CloseDevices does
            ' not close it.
            PlugWebCam.Close()
        Else
            Splash.AddLog("◆Open Error!!", True)
            MsgStr = MsgStr & vbCrLf & Msg
            ErrHandle = -1
        End If
        Splash.AddLog("", True)
        '====================================
        'StereoCam
        '------------------------------------

        Try
            ' SaModel is reused to hold the sensor model for the stereo camera.
            SaModel = SysInfo.SensorModel
            Splash.AddLog("[Stereo Camera]", True)
            Splash.AddLog("Open", False)
            rtn = PlugStereoCam.Open(SaModel, AppInfo.LiveStereoCamera, Logging.LogLevel, Msg)

            If (rtn <> 0) Then
                Splash.AddLog("◆Open Error!!", True)
                MsgStr = MsgStr & vbCrLf & Msg
                ErrHandle = -1
                ' Clearing PlugStereoCam on failure lets CloseDevices and later code skip the
                ' camera.
                PlugStereoCam = Nothing
            Else
                Splash.AddLog("Completed.", True)
            End If

            Splash.AddLog("", True)

            If (rtn = 0) Then

                Splash.AddLog("Load TTP File", False)

                Try

                    ' The calibration's project file is copied over the fixed project path,
                    ' overwriting it, and that copy is loaded. A copy or load failure sets
                    ' ErrHandle but adds nothing to MsgStr.
                    IO.File.Copy(CalInfo.TTPFilePath, TTProject.FixFilePath, True)

                    rtn = PlugStereoCam.LoadProject(TTProject.FixFilePath)

                    If (rtn = 0) Then

                        Splash.AddLog("Completed.", True)

                        'LEDの消灯
                        If MeasureCtrlInfo.LedOffMode Then
                            ' With LedOffMode set, the LEDs are switched off once the project has
                            ' loaded.
                            LedSwitch(False)
                        End If
                    Else
                        Splash.AddLog("◆Error!!", True)
                        ErrHandle = -1
                    End If

                Catch ex As Exception
                    Splash.AddLog("◆Error!!", True)
                    Logging.LogError(ex)
                    ErrHandle = -1
                End Try

            End If

        Catch ex As Exception
            ' This outer handler catches exceptions raised by the stereo camera open itself.
            Splash.AddLog("◆Error!!", True)

            Logging.LogError(ex)
            ErrHandle = -1

        End Try

        Return ErrHandle

    End Function

    '-------------------------------------
    ' デバイス類の CLOSE
    '-------------------------------------

    Private Function CloseDevices() As Integer

        ' Closes the instrument chosen by DevType, then the digital IO, then the stereo camera if
        ' it is still assigned. Nothing is assigned to the return value, so it is always the
        ' Integer default of 0.
        Select Case (DevType)
            Case DeviceInfo.DeviceTypeIndex.Sa

                PlugSa.Close()

            Case DeviceInfo.DeviceTypeIndex.Ts

                Try

                    ' Keys are unlocked and the form is hidden before the wait dialog runs. Any
                    ' exception here is logged, and PlugTs.Close is still attempted.
                    PlugTs.KeyLock(False)
                    Me.Visible = False
                    Dim fp As New FormProgress
                    fp.SetWaitTimer(-4)
                    ' The modal progress dialog blocks until it closes, and PlugTs.Close runs only
                    ' after that. The form is not made visible again here.
                    fp.ShowDialog()
                    fp.Dispose()

                    PlugTs.Close()

                Catch ex As Exception
                    Logging.LogError(ex)
                    Try
                        PlugTs.Close()
                    Catch ex2 As Exception
                        Logging.LogError(ex2)
                    End Try
                End Try
        End Select

        ' The digital IO is closed whatever DevType is.
        PlugDio.Close()

        If (IsNothing(PlugStereoCam) = False) Then
            Try
                PlugStereoCam.Close()
            Catch ex As Exception
                Logging.LogError(ex)
            End Try
        End If

    End Function

    '-------------------------------------
    ' Instrument 関連の初期化
    '-------------------------------------

    Private Sub InitControlsInstParam()

        ' Doubling "&" makes the group box show a literal ampersand instead of treating it as a
        ' mnemonic marker.
        gbSaCondSet.Text = SysInfo.TesterModel.Replace("&", "&&")

        ' The panel is emptied and both control references are cleared, so each call rebuilds the
        ' instrument control from scratch.
        PanelInstrument.Controls.Clear()
        CtlSaParam = Nothing
        CtlEltParam = Nothing

        Select Case (DevType)
            Case DeviceInfo.DeviceTypeIndex.Sa

                CondInfo.SaParam.SaModelName = SysInfo.TesterModel

                If (IsNothing(CtlSaParam)) Then

                    If CondInfo.SaParam.DefParam.Length = 0 Then
                        ' When the condition has no SA defaults yet, it takes them from the
                        ' plugin.
                        CondInfo.SaParam.SetDefparam(PlugSa.DefParam, True)
                    End If
                    ' The SA control is created only when the plugin has a model name. Otherwise
                    ' CtlSaParam stays Nothing, and SetCond and GetCond skip the SA control.
                    If Not IsNothing(PlugSa.ModelName) Then
                        'SA 用のコントロールのみ追加
                        CtlSaParam = New CtlSaParameter(PlugSa, CondInfo.SaParam, True)
                        PanelInstrument.Controls.Add(CtlSaParam)
                        CtlSaParam.Show()
                    End If
                End If

            Case DeviceInfo.DeviceTypeIndex.Ts

                'TS 用のコントロールのみ追加
                If (IsNothing(CtlEltParam)) Then
                    CtlEltParam = New CtlElt400(PlugTs, CondInfo.TesterParam)
                    PanelInstrument.Controls.Add(CtlEltParam)
                    CtlEltParam.Show()
                End If
        End Select

    End Sub

    '-------------------------------------
    ' 各コントロールの初期化
    '-------------------------------------

    '2012.2.13 Modify
    Private Sub InitControls()

        '===================================================
        ' Instrument Setting
        '---------------------------------------------------
        InitControlsInstParam()

        '==================================================
        ' Test タブ
        '--------------------------------------------------
        ProgressTest.Value = 0

        ' The scale labels get their windows first, so that the boxes' windows go into them.
        Dim LabelHandles As IntPtr() = {LabelTestGrad1.Handle, LabelTestGrad5.Handle}
        TextTestGrad1.Parent = LabelTestGrad1 'Transparentにすると背景が黒くなる
        TextTestGrad1.Dock = DockStyle.Fill

        TextTestGrad5.Parent = LabelTestGrad5 'Transparentにすると背景が黒くなる
        TextTestGrad5.Dock = DockStyle.Fill

        CheckTestAutoGrad.Checked = True

        'キャリブレーションの各項目を初期化
        InitCalibInfo()

        '各ボタンの状態を設定
        SetButtonsState(MeasureState.Initialized)

        'PictureBoxPropertiesの画像を生成
        SetPathForTempData("")

        '傾斜用のTarget表示
        InitGradientTest()

        InitTestDisplay()

        '各ボタンの状態を設定
        SetSensorStatus(False)

        'Targetマークを作成
        InitTarget()

        'Unit Type初期化
        InitUnitType()

        'ExArea Set State
        SetBtnExAreaSetText()

    End Sub

    ''' <summary>
    ''' Builds two target images, index 0 without a border and index 1 with one. On the first call
    ''' it creates hidden, transparent, fixed-size labels on PictureTestNoise. On later calls it
    ''' disposes each label's old image and assigns the new one, so it can be run again without
    ''' leaking bitmaps. LabelTarget must hold at least two slots.
    ''' </summary>
    Private Sub InitTarget()

        Dim i As Integer
        Dim TgtSize As Integer = 40     'ラベルサイズ
        Dim bBorder As Boolean


        For i = 0 To 1 'Labelは2種類


            ' IIf returns Object; Option Strict Off lets it be assigned to a Boolean.
            bBorder = IIf(i = 0, False, True)

            Dim img As Bitmap
            img = BitmapMaker.CreateTarget(SysInfo, TgtSize, bBorder, SysInfo.WidthTarget)

            'すでに作成している場合
            If Not IsNothing(LabelTarget(i)) Then

                LabelTarget(i).Image.Dispose()

                LabelTarget(i).Image = img
            Else

                Dim lb As Label = New Label
                lb.Parent = PictureTestNoise
                lb.BackColor = Color.Transparent
                lb.AutoSize = False
                lb.Size = New Size(TgtSize, TgtSize)
                lb.Image = img
                lb.Text = ""
                lb.Visible = False
                LabelTarget(i) = lb

            End If
        Next i

    End Sub

    ''' <summary>
    ''' On success the coordinates are shown to three decimals, right-aligned in nine characters;
    ''' for example, an Xmm of 12.5 shows as "X:   12.500". When success is True but Pos is Nothing,
    ''' the labels keep their previous text. On failure they show dashes.
    ''' </summary>
    Private Sub DispPosition(success As Boolean, Optional Pos As Position = Nothing)

        If (success) Then
            If (Not Pos Is Nothing) Then
                StatusLabelX.Text = String.Format("X:{0,9:0.000}", Pos.Xmm)
                StatusLabelY.Text = String.Format("Y:{0,9:0.000}", Pos.Ymm)
                StatusLabelZ.Text = String.Format("Z:{0,9:0.000}", Pos.Zmm)
            End If
        Else
            StatusLabelX.Text = "X: ---"
            StatusLabelY.Text = "Y: ---"
            StatusLabelZ.Text = "Z: ---"
        End If

    End Sub

    'NotSelected へ
    Private Sub InitTesterModel()
        StatusLabelModel.Text = ""
    End Sub

    ''' <summary>
    ''' Shows only the second space-separated word of the tester model; for example, "Maker M100
    ''' Plus" shows "M100". A model with no space is shown whole.
    ''' </summary>
    Private Sub DispTesterModel()

        Dim SensorModel As String = SysInfo.TesterModel
        Dim ary() As String = SensorModel.Split(" ")

        If ary.Count > 1 Then
            SensorModel = ary(1)
        End If

        StatusLabelModel.Text = SensorModel

    End Sub
    '-------------------------------------
    ' Calibration 関連の初期化
    '-------------------------------------

    Private Sub InitCalibInfo()

        '-----------------------------
        ' Surface 情報関連
        '-----------------------------

        'Condition Noiseをオフにする
        PictCondNoise = New PictureNoise(PictureCalibImage, True)

        '===========================================
        ' Surface 設定
        '-------------------------------------------

        Dim ary() As String
        ary = AreaInfo.SurfaceTypeStr
        ComboSurface.Items.Clear()
        ComboSurface.Items.AddRange(ary)
        ComboSurface.SelectedIndex = 0
        ComboSurface.Enabled = False    'CSV読み込みまでEnableにしない

        'エリア設定は常に最新を使用する
        CalInfo.CalibrationPoints = AppInfo.CalibrationPoints

    End Sub

    '-------------------------------------
    ' Form表示アップデート（※ボタンの制御を行っているので要注意 !!）
    '-------------------------------------

    Private Sub SetTag(ByVal Tag As TagInfo)

        TextModel.Text = Tag.Model
        TextLot.Text = Tag.Lot
        TextSerial.Text = Tag.Serial
        TextComment.Text = Tag.Comment
        TextDate.Text = Tag.TestDate
        TextOperator.Text = Tag.TestOperator
        TextTemp.Text = Tag.Temperature
        TextHumidity.Text = Tag.Humidity

    End Sub

    ''' <summary>
    ''' Each field is trimmed and has commas replaced with underscores; for example, " Lot,7 "
    ''' becomes "Lot_7". Stored tag values therefore never contain commas.
    ''' </summary>
    Private Sub GetTag(ByRef Tag As TagInfo)
        Tag.Model = TextModel.Text.Trim.Replace(","c, "_"c)
        Tag.Lot = TextLot.Text.Trim.Replace(","c, "_"c)
        Tag.Serial = TextSerial.Text.Trim.Replace(","c, "_"c)
        Tag.Comment = TextComment.Text.Trim.Replace(","c, "_"c)
        Tag.TestDate = TextDate.Text.Trim.Replace(","c, "_"c)
        Tag.TestOperator = TextOperator.Text.Trim.Replace(","c, "_"c)
        Tag.Temperature = TextTemp.Text.Trim.Replace(","c, "_"c)
        Tag.Humidity = TextHumidity.Text.Trim.Replace(","c, "_"c)
    End Sub


    '2012.2.13 Modify
    Private Sub SetCond(ByVal Cond As ConditionInfo)

        'Readした値で画面を更新

        SetTag(Cond.Tag)

        Try
            If (Cond.SaParam.DefParam.Length = 0 AndAlso Cond.SaParam.TracePoints = 0) Then
                PlugSa.SetDefaults(Cond.SaParam)
            End If

            If (Not IsNothing(CtlSaParam)) Then
                CtlSaParam.SetSaPalam(Cond.SaParam)
            End If

            If (Cond.SaParam.DefParam.Length > 0) Then
                If (TraceTest IsNot Nothing) Then
                    'Noise Conditionのトレース[Maker]は”測定条件設定”アイコンで呼び出され、設定する。
                    'Tagタブに複数のトレースがある場合、Maker設定が上書きされてしまう。
                    'このため、Tagタブのコントロールに、Maker設定されているパラメータを渡す
                    Cond.SaParam.CopyTo(TraceTest.SaParam)
                    TraceTest.DispSaParam()
                End If
            End If
        Catch Ex As Exception
            Logging.LogError(Ex)
        End Try

        Try
            If (Not IsNothing(CtlEltParam)) Then
                CtlEltParam.SetPalam(Cond.TesterParam)
            End If
        Catch Ex As Exception
            Logging.LogError(Ex)
        End Try

        ' Handlers that check IsLoaded see False while the three numeric boxes are set from the
        ' condition, and True again afterwards.
        IsLoaded = False

        SetNumericValue(NumericCondStep, Cond.Area.MoveStep)
        SetNumericValue(NumericCondHeightUpper, Cond.Area.HeightUpper)
        SetNumericValue(NumericCondHeightLower, Cond.Area.HeightLower)

        IsLoaded = True

        'Noise Conditionをコールし、値を設定する
        DispNoiseCond()

    End Sub

    ''' <summary>
    ''' Clamps the value into the control's range before assigning it, because NumericUpDown rejects
    ''' out-of-range values. With Minimum 0 and Maximum 100, 150 becomes 100 and -5 becomes 0. The
    ''' Double becomes Decimal implicitly under Option Strict Off.
    ''' </summary>
    Private Sub SetNumericValue(NumericObj As NumericUpDown, Value As Double)

        If (Value < NumericObj.Minimum) Then
            Value = NumericObj.Minimum
        End If

        If (NumericObj.Maximum < Value) Then
            Value = NumericObj.Maximum
        End If

        NumericObj.Value = Value

    End Sub

    '2012.2.13 Modify
    Private Sub GetCond(ByRef Cond As ConditionInfo)

        'コントロールをReadして、内容を更新
        '(各コントロールで変更したタイミングで書き換えないのは何故？）

        GetTag(Cond.Tag)

        'SaParamは読み出すタイミングで入れ込む
        Cond.IsGetTrace = True
        If (Not IsNothing(CtlSaParam)) Then
            CtlSaParam.GetSaPalam(Cond.SaParam)
        End If

        If (Not IsNothing(CtlEltParam)) Then
            CtlEltParam.GetPalam(Cond.TesterParam)
        End If

        GetCalibInfo(Cond.Area, CalInfo)

    End Sub

    '2012.2.13 Modify
    Private Sub SetButtonsState(ByVal state As MeasureState)
        'メニューバー、ツールバーのEnable状態を制御
        '(Readで呼ぶのは何故？）

        If (IsViewForm) Then
            '2012.09.16 自動測定で他FormはDispose する
            '2011.03.17 Menu 追加対応
            'ビューア起動時は常に無効
            state = MeasureState.Disabled
        End If

        Select Case state
            Case MeasureState.Disabled
                ButtonStart.Enabled = False
                ButtonAbort.Enabled = False
                ButtonRestart.Enabled = False
                ButtonSave.Enabled = False

                MenuTestStart.Enabled = False
                MenuTestAbort.Enabled = False
                MenuTestRestart.Enabled = False
                MenuOpenRestartData.Enabled = False

            Case MeasureState.OnMeasure
                ButtonStart.Enabled = False
                ButtonAbort.Enabled = True
                ButtonRestart.Enabled = False
                ButtonSave.Enabled = False

                MenuTestStart.Enabled = False
                MenuTestAbort.Enabled = True
                MenuTestRestart.Enabled = False
                MenuOpenRestartData.Enabled = False

            Case MeasureState.HavingData
                ButtonStart.Enabled = True
                ButtonAbort.Enabled = False
                ButtonRestart.Enabled = True
                ButtonSave.Enabled = True

                MenuTestStart.Enabled = True
                MenuTestAbort.Enabled = False
                MenuTestRestart.Enabled = True
                MenuOpenRestartData.Enabled = True

            Case MeasureState.Initialized
                ButtonStart.Enabled = True
                ButtonAbort.Enabled = False
                ButtonRestart.Enabled = False
                ButtonSave.Enabled = False

                MenuTestStart.Enabled = True
                MenuTestAbort.Enabled = False
                MenuTestRestart.Enabled = False
                MenuOpenRestartData.Enabled = True
        End Select

    End Sub

    '2011.03.17 Menu追加
    Private Sub DisableControlsForViewer()

        LayoutButton.Enabled = False
        TabControl.TabPages.Remove(TabPageCond1)
        TabControl.TabPages.Remove(TabPageTest)
        TabPageResult.Show() ' Mono leaves the page that remains selected hidden
        MenuFileOpenCond.Enabled = False
        MenuFileSaveCond.Enabled = False

        MenuConfSyst.Enabled = True     '2018.09.05
        menuSetOffset.Enabled = False   '2018.10.25

        menuPdfOut.Enabled = True       '2019.04.16

    End Sub

End Class
