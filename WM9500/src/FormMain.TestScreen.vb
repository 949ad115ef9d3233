' Drives the main form's Test and Result screens. It converts levels between the instrument's unit
' and the unit picked in ComboTestUnit, builds the trace window for the current device type and
' redraws the noise map. It also wraps the file and folder dialogs, screen capture to the
' clipboard, a bitmap file or the printer, and the saving and loading of conditions, gradient
' scale and test time. LoadDispTestData reads a saved measurement folder into MeasData, copies its
' conditions to the UI through SetCond, hands the data to FormR and then enables menus to match.
' Option Compare Text makes the = and <> string tests here case-insensitive, so "db" also matches
' "dB".
Option Compare Text

Imports Plugin.Common

Imports System.IO
Imports System.Runtime.InteropServices

Imports System.IO.Ports

Imports WM9500.MyMath

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "測定機器関連"

#Region "Test画面に関する処理"

    ''' <summary>
    ''' Converts a level from the instrument's unit (InstUnit.MeasUnit) to the unit selected in
    ''' ComboTestUnit, for display; GetMeasLevel does the reverse with the same guards, so the two
    ''' must stay in step.
    ''' </summary>
    Private Function GetDisplayLevel(level As Double) As Double
        Dim dlevel As Double = 0.0#

        ' Only spectrum-analyser data is converted; every guard below returns the input unchanged,
        ' so only a real unit change reaches the Select Case.
        If (MeasData.DevType <> DeviceInfo.DeviceTypeIndex.Sa) Then
            '-積分値測定時はそのままの値
            Return level
        End If

        '-測定単位変換-
        If (ComboTestUnit.Text = "dB") Then
            '-dB表示の場合、そのままの値
            Return level
        End If

        '-NRAの単位（外部入力）
        If (MeasData.CondInfo.SaParam.NRAUnitStr <> "") Then
            Return level
        End If

        ' The comparison ignores case under Option Compare Text, so units differing only in case
        ' count as equal and skip conversion.
        Dim ui_unit As String = InstUnit.MeasUnit
        Dim ui_CombUnit As String = ComboTestUnit.Text
        If ui_unit = ui_CombUnit Then
            Return level
        End If

        ' Each instrument family has its own converter, called with (value, from, to); here "from"
        ' is the instrument unit and "to" is the UI unit.
        Select Case InstUnit.Kind
            Case InstUnit.iKind.ELTw7904
            Case InstUnit.iKind.NormalSA
                dlevel = CType(NoiseUnit.ConvertPowerUnit(level, ui_unit, ui_CombUnit), Double)
            Case InstUnit.iKind.NBM520
                dlevel = CType(NoiseUnit.ConvertUnitNBM(level, ui_unit, ui_CombUnit), Double)
            Case InstUnit.iKind.THM1176
                dlevel = CType(NoiseUnit.ConvertUnitTHM(level, ui_unit, ui_CombUnit), Double)
            Case InstUnit.iKind.NardaEHP50F
                Return level
            Case Else
        End Select
        Return dlevel

    End Function


    ''' <summary>
    ''' Inverse of GetDisplayLevel: turns a level typed or shown in the UI unit back into the
    ''' instrument's unit before it is used as measurement data.
    ''' </summary>
    Private Function GetMeasLevel(level As Double) As Double
        Dim dlevel As Double = 0.0#

        If (MeasData.DevType <> DeviceInfo.DeviceTypeIndex.Sa) Then
            '-積分値測定時はそのままの値
            Return level
        End If

        '-測定単位変換-
        If (ComboTestUnit.Text = "dB") Then
            '-dB表示の場合、そのままの値
            Return level
        End If

        '-NRAの単位（外部入力）
        If (MeasData.CondInfo.SaParam.NRAUnitStr <> "") Then
            Return level
        End If

        Dim ui_unit As String = InstUnit.MeasUnit
        Dim ui_CombUnit As String = ComboTestUnit.Text
        If ui_unit = ui_CombUnit Then
            Return level
        End If

        ' Same converters as GetDisplayLevel, but with the unit arguments swapped (UI unit first,
        ' instrument unit second).
        Select Case InstUnit.Kind
            Case InstUnit.iKind.ELTw7904
            Case InstUnit.iKind.NormalSA
                dlevel = CType(NoiseUnit.ConvertPowerUnit(level, ui_CombUnit, ui_unit), Double)
            Case InstUnit.iKind.NBM520
                dlevel = CType(NoiseUnit.ConvertUnitNBM(level, ui_CombUnit, ui_unit), Double)
            Case InstUnit.iKind.THM1176
                dlevel = CType(NoiseUnit.ConvertUnitTHM(level, ui_CombUnit, ui_unit), Double)
            Case InstUnit.iKind.NardaEHP50F
                Return level
            Case Else
        End Select
        Return dlevel
    End Function

    ''' <summary>
    ''' Returns the bar to an empty continuous style; StartProgress switches it to marquee, which
    ''' shows activity without a position.
    ''' </summary>
    Private Sub ClearProgress()
        ProgressTest.Value = 0
        ProgressTest.Style = ProgressBarStyle.Continuous
    End Sub

    Private Sub StartProgress()
        ProgressTest.Style = ProgressBarStyle.Marquee
    End Sub

    ''' <summary>
    ''' Resets the elapsed-time label to the prefix text followed by a zero time in the same
    ''' hours:minutes:seconds layout that UpdateElapsedTime writes.
    ''' </summary>
    Private Sub ClearElapsedTime()
        LabelTestPast.Text = My.Resources.ResourceFormMain.Msg07
        LabelTestPast.Text += "0000:00:00"
    End Sub

    ''' <summary>
    ''' Measures from TimeStart to now and folds whole days into the hour field, so hours can exceed
    ''' 24.
    ''' </summary>
    Private Sub UpdateElapsedTime()
        Dim time As Date = Now()
        Dim ts As TimeSpan = time.Subtract(Me.TimeStart)
        ' Example: 1 day 2 h 3 min 4 s gives d = 26 and the label ends in "0026:03:04".
        Dim d As Integer = (ts.Hours + (ts.Days * 24))
        LabelTestPast.Text = My.Resources.ResourceFormMain.Msg07
        LabelTestPast.Text += String.Format("{0:D4}:{1:D2}:{2:D2}", _
           d, ts.Minutes, ts.Seconds)
    End Sub

    ''' <summary>
    ''' Rebuilds the test trace area for the current device type, then redraws the map and clears
    ''' the log. It must run before DrawTestResult, which reads TraceTest.ZoneIndex1 and ZoneIndex2.
    ''' </summary>
    Private Sub InitTestDisplay()
        '-Test画面のトレース表示初期化-
        LayoutTestTrace.Controls.Clear()
        Me.CbMapDataNrd.Visible = False
        Me.cbSelMethodTHM.Visible = False
        ' TraceMaster is reset here and set again only in the Sa branch, so for Ts and other types
        ' it stays Nothing.
        MeasData.TraceMaster = Nothing

        Select Case Me.DevType
            Case DeviceInfo.DeviceTypeIndex.Sa
                '-スペアナの場合-
                If (InstUnit.Kind = InstUnit.iKind.NardaEHP50F) Then
                    ' Only the EHP50F window is added to LayoutTestTrace explicitly in this
                    ' method; the TraceWindowSa and TraceWindowNrd branches do not add the window
                    ' here.
                    TraceTest = New TraceWindowNardaEHP50F(LayoutTestTrace)
                    LayoutTestTrace.Controls.Add(TraceTest)
                Else
                    TraceTest = New TraceWindowSa(LayoutTestTrace)
                End If
                TraceTest.IsViewZone = True

                ' A default parameter set carrying only the model name is shown until real
                ' measurement parameters arrive.
                Dim tempSaParam As New Plugin.Driver.SaParameter
                tempSaParam.SetDefaults()
                tempSaParam.SaModelName = InstUnit.Name
                TraceTest.SaParam = tempSaParam
                TraceTest.DispSaParam()
                TraceTest.DrawAxis()
                TraceTest.ResetZone()
                MeasData.TraceMaster = TraceTest

            Case DeviceInfo.DeviceTypeIndex.Ts
                '-Test画面のトレース表示初期化-
                TraceTest = New TraceWindowNrd(LayoutTestTrace)
                TraceTest.IsViewZone = False

                ' The measurement conditions are shown only when the parameter control exists;
                ' otherwise the Ts trace displays just axes and zones.
                If Not IsNothing(CtlEltParam) Then
                    '-エレクトロニクス計測器の条件-
                    Dim eltparam As New Plugin.Driver.FieldTesterParameter
                    CtlEltParam.GetPalam(eltparam)
                    Dim mode As String = eltparam.ModeToString
                    Dim detector As String = eltparam.DetectorToString
                    Dim lowcut As String = eltparam.LowCutToString
                    Dim range As String = eltparam.RangeToString
                    TraceTest.DispEltCond(mode, detector, lowcut, range)
                End If

                TraceTest.DrawAxis()
                TraceTest.ResetZone()
            Case Else

        End Select

        '2023/6/14
        If InstUnit.Kind = iKind.THM1176 Then
            ' For this probe, the map-data and method selectors are filled, shown and reset to
            ' their first entry ("B" and "Raw"); other probes leave them hidden, as set at the top
            ' of this method.
            MeasData.isTHM1176 = True
            CbMapDataNrd.Items.Clear()
            CbMapDataNrd.Items.AddRange(New String() {"B", "Bx", "By", "Bz"})
            CbMapDataNrd.Visible = True
            CbMapDataNrd.SelectedIndex = 0

            cbSelMethodTHM.Items.Clear()
            cbSelMethodTHM.Items.AddRange(New String() {"Raw", "sDev", "P-P", "AbsPk", "RMS"})
            cbSelMethodTHM.Visible = True
            cbSelMethodTHM.SelectedIndex = 0
        End If

        ' The map is drawn after TraceTest exists because the drawing uses its zone indices.
        DrawTestResult()
        ClearTestLog()
        RadioTestDispEach.Checked = True

    End Sub

    '-フォルダー選択ダイアログ表示-
    Private Function SelectFolderRead(Optional Path As String = "") As String
        ' Activate and DoEvents bring the form to the front and flush pending UI messages before
        ' the modal dialog opens.
        Activate()
        Application.DoEvents()

        Dim fbdlg As New FolderBrowserDialog
        fbdlg.ShowNewFolderButton = True
        ' The dialog starts in the data folder unless the caller passes a Path.
        fbdlg.SelectedPath = SysInfo.FolderData

        If Path <> "" Then
            fbdlg.SelectedPath = Path
        End If
        fbdlg.ShowNewFolderButton = False

        Dim ret As DialogResult = fbdlg.ShowDialog(Me)
        Dim dispath As String = ""
        ' Returns an empty string on cancel, which callers use as the "nothing chosen" signal.
        If ret = DialogResult.OK Then
            dispath = fbdlg.SelectedPath
        End If
        Return dispath
    End Function

    '-フォルダー選択ダイアログ表示-
    Private Function SelectFolderWrite(Optional initParent As String = "", Optional initDir As String = "") As String
        Activate()
        Application.DoEvents()
        Dim DirPath As String = ""

        ' An empty initParent falls back to the data folder.
        If initParent = "" Then
            initParent = SysInfo.FolderData
        End If

        Dim sfd As New SaveFileDialog
        sfd.InitialDirectory = initParent
        sfd.Filter = "Data folder|folder|All files (*.*)|*.*"
        sfd.FilterIndex = 1
        ' OverwritePrompt makes the dialog ask for confirmation when the typed name already
        ' exists.
        sfd.OverwritePrompt = True
        sfd.ValidateNames = False
        sfd.AddExtension = False
        sfd.CheckPathExists = True
        sfd.DefaultExt = ""
        sfd.FileName = initDir

        '**ダイヤログを表示する
        If sfd.ShowDialog() = DialogResult.OK Then
            '**OKボタンがクリックされたとき、選択されたファイル名
            DirPath = sfd.FileName
        End If

        sfd.Dispose()

        Return DirPath

    End Function


    ''' <summary>
    ''' Returns the chosen bitmap path, or an empty string on cancel; InitDir is trimmed before use.
    ''' </summary>
    Private Function SelectFileImageWrite(ByVal InitDir As String) As String
        '保存
        Dim sfd As New SaveFileDialog()
        Dim Outfile As String = ""
        Dim Initialdir As String = InitDir.Trim()

        sfd.InitialDirectory = Initialdir
        sfd.Filter = "bitmap files (*.bmp)|*.bmp|All files (*.*)|*.*"
        sfd.FilterIndex = 1

        If sfd.ShowDialog() = DialogResult.OK Then
            Outfile = sfd.FileName
        End If
        sfd.Dispose()

        Return Outfile

    End Function

    '-設定保存のファイル名をユーザーが指示
    Private Function SelectFileCondWrite() As String
        Dim Infile As String = ""

        '保存
        Dim sfd As New SaveFileDialog()

        Dim Initialdir As String = SysInfo.FolderCond

        sfd.InitialDirectory = Initialdir
        sfd.Filter = "csv files (*.csv)|*.csv|All files (*.*)|*.*"
        sfd.FilterIndex = 1

        If sfd.ShowDialog() = DialogResult.OK Then
            Infile = sfd.FileName
        End If

        sfd.Dispose()

        Return Infile

    End Function

    '-設定保存のファイル名を読み出し要求-
    Private Function SelectFileCondRead() As String
        Dim Infile As String = ""

        Dim ofd As New OpenFileDialog()

        Dim Initialdir As String = SysInfo.FolderCond

        ofd.InitialDirectory = Initialdir
        ofd.Filter = "csv files (*.csv)|*.csv|All files (*.*)|*.*"
        ofd.FilterIndex = 1

        If ofd.ShowDialog() = DialogResult.OK Then
            Infile = ofd.FileName
        End If

        ofd.Dispose()

        Return Infile

    End Function


    ''' <summary>
    ''' データ保存のファイル名をユーザーが指示
    ''' </summary>
    Private Function SelectFileCsvWrite() As String
        Dim Infile As String = ""

        Dim sfd As New SaveFileDialog()
        Dim Initialdir As String = SysInfo.FolderData
        sfd.InitialDirectory = Initialdir
        sfd.Filter = "csv files (*.csv)|*.csv|All files (*.*)|*.*"
        sfd.FilterIndex = 1

        If sfd.ShowDialog() = DialogResult.OK Then
            Infile = sfd.FileName
        End If

        sfd.Dispose()

        Return Infile
    End Function

    ''' <summary>
    ''' 測定用の一時定数を保存
    ''' </summary>
    ''' <remarks>変数に保存</remarks>
    Private Sub SetPathForTempData(ByVal FileName As String)
        '-測定用の一時データを保存しておく-
        PathOfTempData = FileName
    End Sub

    ''' <summary>
    ''' 計測データを保存しておく
    ''' </summary>
    Private Sub SetPathForMeasData(ByVal FileName As String)
        ' The status bar shows only the file-name part, while the full path is kept in
        ' PathOfMeasData.
        PathOfMeasData = FileName
        StatusLabelMsg.Text = Path.GetFileName(FileName)
    End Sub

    Private Sub ToClipBoard()
        ' This captures the form's client area as the screen shows it (Mono's DrawToBitmap paints
        ' the form without its controls).
        Dim bmp As Bitmap = ControlCapture.Capture2(Me)
        ' Not disposed: Mono's clipboard keeps the bitmap itself, not a copy.
        System.Windows.Forms.Clipboard.SetImage(bmp)

        ' The confirmation is shown only after the image has been placed on the clipboard.
        MsgBox(My.Resources.ResourceFormMain.Msg08, MsgBoxStyle.Information)
    End Sub

    Private Sub ToBitmapFileForm()
        ' The file name is asked for first, so cancelling skips the screen capture entirely.
        Dim FileName As String = SelectFileImageWrite("")
        If FileName = "" Then
            Exit Sub
        End If
        ' Copied from the screen: Mono's DrawToBitmap paints the form without its controls.
        Dim bmp As Bitmap = ControlCapture.Capture2(Me)
        bmp.Save(FileName)
        bmp.Dispose()
        MsgBox(My.Resources.ResourceFormMain.Msg09, MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Saves the result map image taken from FormR; the user picks a file before the image is
    ''' checked, so a missing FormR or image ends in the Msg10 notice with nothing written.
    ''' </summary>
    Private Sub ToBitmapNoiseImage2()
        Dim FileName As String = SelectFileImageWrite("")
        If FileName = "" Then
            Exit Sub
        End If

        Dim bmp As Bitmap = Nothing

        If Not IsNothing(FormR) Then
            bmp = FormR.GetMapImage
        End If

        If IsNothing(bmp) Then
            MsgBox(My.Resources.ResourceFormMain.Msg10, MsgBoxStyle.Information)
            Exit Sub
        End If

        bmp.Save(FileName)
        bmp.Dispose()

        MsgBox(My.Resources.ResourceFormMain.Msg11, MsgBoxStyle.Information)
    End Sub

    ' The screen as it was before the preview covered it (Capture2 copies from the screen).
    Private PrintShot As Bitmap

    ''' <summary>
    ''' Captures the form, then opens a landscape print preview sized to the form; PrintImagePage
    ''' draws PrintShot on each page request, so PrintShot must be set before ShowDialog and may be
    ''' disposed only after it returns.
    ''' </summary>
    Private Sub PrintImage()
        Dim ppd As New PrintPreviewDialog
        Dim pd As New System.Drawing.Printing.PrintDocument
        AddHandler pd.PrintPage, AddressOf PrintImagePage
        PrintShot = ControlCapture.Capture2(Me)
        pd.DefaultPageSettings.Landscape = True
        ' With OriginAtMargins, drawing coordinates start at the top-left margin, so
        ' PrintImagePage can draw from (0,0); the margins are in hundredths of an inch.
        pd.OriginAtMargins = True
        pd.DefaultPageSettings.Margins.Top = 71
        pd.DefaultPageSettings.Margins.Left = 87
        ppd.Document = pd
        ppd.SetBounds(0, 0, Me.Width, Me.Height)
        ' Mono's preview toolbar (a ToolBar) leaves its Print button undone: print through the printer's own controller.
        For Each bar As ToolBar In ppd.Controls.OfType(Of ToolBar)()
            ' The first toolbar button prints directly; StandardPrintController prints without the
            ' progress window a preview-driven print would show.
            AddHandler bar.ButtonClick, Sub(s, a)
                                            If a.Button Is bar.Buttons(0) Then
                                                pd.PrintController = New System.Drawing.Printing.StandardPrintController
                                                pd.Print()
                                            End If
                                        End Sub
        Next
        ppd.ShowDialog(Me)
        ' Safe to release here because ShowDialog is modal and no more pages are rendered after it
        ' returns.
        PrintShot.Dispose()
    End Sub

    '-画像印刷の関数-
    Private Sub PrintImagePage(ByVal sender As Object, _
                           ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Mono's DrawToBitmap paints the form without its controls.
        Dim bmp As New Bitmap(PrintShot)
        ' A4 short AspectSize 1 : 1.4
        Dim pWidth As Integer = 1024
        ' 1024 / sqrt(2) gives 724, a box with the ratio of a landscape A4 sheet (about 1.414).
        Dim pHeight As Integer = CInt(pWidth / Math.Sqrt(2))
        Dim aspectA4 As Double = pWidth / pHeight
        Dim aspectBmp As Double = bmp.Width / bmp.Height

        Dim left As Integer
        Dim top As Integer
        Dim w As Integer
        Dim h As Integer
        '-余白を設定する-
        If (aspectA4 < aspectBmp) Then
            w = pWidth
            h = CInt(pWidth / aspectBmp)
            left = 0
            top = CInt((pHeight - h) / 2)
        Else
            w = CInt(pHeight * aspectBmp)
            h = pHeight
            left = CInt((pWidth - w) / 2)
            top = 0
        End If
        e.Graphics.DrawImage(bmp, left, top, w, h)
        ' The capture always fits on one page.
        e.HasMorePages = False
        ' Only the per-page copy is disposed; PrintShot itself stays alive for later previews or
        ' the direct print.
        bmp.Dispose()

    End Sub

    ''' <summary>
    ''' Collects the current UI conditions into a new ConditionInfo (seeded with plugin defaults
    ''' when a plugin exists) and writes it only if the user picks a file; cancelling discards it.
    ''' </summary>
    Private Sub SaveCond()
        Dim cinfo As New ConditionInfo
        If Not IsNothing(PlugSa) AndAlso Not IsNothing(PlugSa.DefParam) Then
            cinfo.SaParam.SetDefparam(PlugSa.DefParam, True)
        End If
        GetCond(cinfo)
        Dim FileName As String = SelectFileCondWrite()
        If FileName <> "" Then
            cinfo.Write(FileName, True)
        End If

    End Sub

    ''' <summary>
    ''' Reads into a scratch ConditionInfo and copies it into CondInfo and the UI only when Read
    ''' returns 0, so a failed read leaves the current conditions unchanged.
    ''' </summary>
    Private Sub LoadCond()
        Dim FileName As String = SelectFileCondRead()
        If FileName <> "" Then

            Dim cinfo As New ConditionInfo
            If Not IsNothing(PlugSa) AndAlso Not IsNothing(PlugSa.DefParam) Then
                If Not IsNothing(PlugSa.DefParam) Then
                    cinfo.SaParam.SetDefparam(PlugSa.DefParam, True)
                End If
            End If

            If cinfo.Read(FileName, True) = 0 Then
                CondInfo.CopyFrom(cinfo)
                SetCond(CondInfo)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Appends three lines (start, stop and elapsed time) to TestTime.csv in PathName. Returns 0,
    ''' or the VB error number after showing the exception message; the writer is closed in every
    ''' case.
    ''' </summary>
    Private Function WriteTestTime(PathName As String) As Integer
        Dim csv As StreamWriter = Nothing
        Dim errnum As Integer = 0
        Try
            Dim FileName As String = String.Format("{0}\{1}", PathName, "TestTime.csv")
            ' True appends, so repeated calls add further blocks to an existing file;
            ' Encoding.Default is the system's ANSI code page.
            csv = New StreamWriter(FileName, True, System.Text.Encoding.Default)

            Dim time As Date = Now()
            Dim ts As TimeSpan = time.Subtract(Me.TimeStart)
            Dim d As Integer = (ts.Hours + (ts.Days * 24))
            Dim sTime As String = String.Format("{0:D4}:{1:D2}:{2:D2}",
                d, ts.Minutes, ts.Seconds)

            ' The dates carry month and day only, no year; the elapsed time uses the same
            ' day-folding as UpdateElapsedTime.
            csv.WriteLine("{0},{1}", "Start Time", TimeStart.ToString("MM/dd HH:mm:ss"))
            csv.WriteLine("{0},{1}", "Stop Time ", time.ToString("MM/dd HH:mm:ss"))
            csv.WriteLine("{0},{1}", "Spent Time", sTime)

        Catch ex As Exception
            errnum = Err().Number
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If csv IsNot Nothing Then
                csv.Close()
            End If
        End Try

        Return errnum
    End Function


    ''' <summary>
    ''' 保存された測定データを読み込む
    ''' </summary>
    Private Sub LoadDispTestData(ByVal PathData As String)

        If IsNothing(FormR) Then
            Exit Sub
        End If

        TabPageTest.Enabled = False
        TabPageResult.Enabled = True
        TabControl.SelectTab(TabPageResult)

        '-ファイル読み込み-
        Dim tempsysinfo As New SystemInfo
        ' System information is read from a "System" subfolder when one exists, otherwise from the
        ' data folder itself.
        tempsysinfo.Path = Path.Combine(PathData, "System")
        If (Not Directory.Exists(tempsysinfo.Path)) Then
            tempsysinfo.Path = PathData
        End If
        Dim err As Integer = tempsysinfo.Read()
        ' This local DevType hides the form's DevType member, so the checks below use the type
        ' recorded in the data, not the live instrument's.
        Dim DevType As DeviceInfo.DeviceTypeIndex = DevInfo.GetDeviceType(tempsysinfo.TesterModel)
        MeasData.DevType = DevType
        InstUnit.Name = tempsysinfo.TesterModel

        ' A progress form owned by and centred over the main form shows ReadResult's progress;
        ' Using disposes it once reading ends.
        Using FormProgress As New FormProgress
            FormProgress.StartPosition = FormStartPosition.Manual
            FormProgress.Owner = Me
            FormProgress.Show()
            FormProgress.Left = Me.Left + (Me.Width - FormProgress.Width) \ 2
            FormProgress.Top = Me.Top + (Me.Height - FormProgress.Height) \ 2
            MeasData.ModelName = tempsysinfo.TesterModel
            err = MeasData.ReadResult(PathData, DevType, FormProgress.ProgressBar1)
        End Using

        MeasData.CondInfo.SaParam.SaModelName = tempsysinfo.TesterModel

        ' This relies on the enum order of iKind: kinds from HP upward, and RF001, take their unit
        ' from the "Unit" default parameter; the others use the Y-axis unit, and EHP50F is cleared
        ' to an empty unit afterwards.
        If InstUnit.Kind >= iKind.HP Or InstUnit.Kind = iKind.RF001 Then
            InstUnit.MeasUnit = MeasData.CondInfo.SaParam.DefParamValue("Unit")
        Else
            InstUnit.MeasUnit = MeasData.CondInfo.SaParam.YaxisUnit
        End If

        If InstUnit.Kind = iKind.NardaEHP50F Then
            InstUnit.MeasUnit = ""
        End If

        Refresh()

        ' The data counts as difference data only when the tag comment starts with DiffTagComment;
        ' FormR gets the same flag.
        If (MeasData.CondInfo.Tag.Comment.IndexOf(DiffTagComment) = 0) Then
            Me.isDiffreceData = True
        Else
            Me.isDiffreceData = False
        End If

        FormR.isDiffreceData = Me.isDiffreceData

        CondInfo.CopyFrom(MeasData.CondInfo)
        SetCond(CondInfo)

        If DevType = DeviceInfo.DeviceTypeIndex.Ts Then
            Dim SpecFile As String = String.Format("{0}\{1}", PathData, "SpecLine.csv")
            FormR.SpecLine = SpecLineRead(SpecFile)
        End If

        Dim pointMOde As Integer = 1
        ' Read errors are reported but loading continues, so partly read data is still shown.
        If err = 0 Then
        Else
            Dim msg As String = My.Resources.ResourceFormMain.Msg12 & vbCrLf
            msg += My.Resources.ResourceFormMain.Msg13 & err.ToString & "／" & pointMOde
            MsgBox(msg, MsgBoxStyle.Critical)
        End If

        Dim PointStart As Integer = 0
        Dim PointStop As Integer

        ' For Sa data the point range is the trace's point count minus one (e.g. 501 points give
        ' 0..500); other types use the fixed end index 7590.
        If DevType = DeviceInfo.DeviceTypeIndex.Sa Then
            PointStop = MeasData.CondInfo.SaParam.TracePoints - 1
        Else
            PointStop = 7590
        End If

        DataPath = PathData
        FormR.SetData(tempsysinfo.TesterModel, MeasData, PointStart, PointStop, Nothing)

        ' Angle checking is passed on only when the extended area is in effect and its angle check
        ' is also set.
        FormR.AngleCheck = CondInfo.Area.ExArea.ExAreaEffect And CondInfo.Area.ExArea.AngleCheck

        ' For difference data the Open-Diff menu is left as it was; for EHP50F it is always
        ' disabled.
        If Me.isDiffreceData = False Then
            MenuFileOpenDiff.Enabled = True
        End If

        If (InstUnit.Kind = iKind.NardaEHP50F) Then
            MenuFileOpenDiff.Enabled = False
        End If

        ' The NR-info editor stays enabled only for non-NBM520, non-Ts data with more than 5 trace
        ' points, distinct start and stop frequencies, and a kind other than EHP50F; the checks
        ' after this one can only disable it.
        If (InstUnit.Kind <> iKind.NBM520 AndAlso DevType <> DeviceInfo.DeviceTypeIndex.Ts) Then
            menuNRInfoEdit.Enabled = True
        Else
            menuNRInfoEdit.Enabled = False
        End If

        If MeasData.CondInfo.SaParam.TracePoints <= 5 Then
            menuNRInfoEdit.Enabled = False
        End If

        If MeasData.CondInfo.SaParam.FreqStartHz = MeasData.CondInfo.SaParam.FreqStopHz Then
            menuNRInfoEdit.Enabled = False
        End If


        If (InstUnit.Kind = iKind.NardaEHP50F) Then
            menuNRInfoEdit.Enabled = False
        End If

    End Sub

    ' 2010/11/08
    Private Function ReSaveData(ByVal DataPath As String) As Integer
        Dim err As Integer
        Dim FileName As String

        If DataPath = "" Then
            Return -1
        End If

        GetTag(MeasData.CondInfo.Tag)

        FileName = Path.Combine(DataPath, "TagInfo.csv")
        err = MeasData.CondInfo.Tag.Write(FileName, False)
        If err <> 0 Then
            Return err
        End If

        FileName = Path.Combine(DataPath, "ConditionInfo.csv")
        err = MeasData.CondInfo.Write(FileName, False)

        Return err

    End Function

    ''' <summary>
    ''' Blanks the tag text fields and turns trace capture on; for NormalSA it also resets analyser
    ''' settings to fixed values.
    ''' </summary>
    Private Sub ClearCondition(ByVal Cond As ConditionInfo)
        Cond.Tag.Model = ""
        Cond.Tag.Lot = ""
        Cond.Tag.Serial = ""
        Cond.Tag.Comment = ""
        Cond.Tag.TestOperator = ""
        Cond.Tag.Temperature = ""
        Cond.Tag.Humidity = ""
        Cond.IsGetTrace = True
        If (InstUnit.Kind = iKind.NormalSA) Then
            Cond.SaParam.FreqStartHz = 9000
            Cond.SaParam.FreqStopHz = 9000
            Cond.SaParam.ReferenceLevel = 0.0#
            Cond.SaParam.AttDb = 0
            Cond.SaParam.AttAuto = True
            ' RBW and VBW take the last entry of the plugin's item lists, so PlugSa must be set
            ' and both lists non-empty.
            Cond.SaParam.RbwHz = CInt(PlugSa.RbwItemsHz(PlugSa.RbwItemsHz.Count - 1))
            Cond.SaParam.RbwAuto = True
            Cond.SaParam.VbwHz = CInt(PlugSa.VbwItemsHz(PlugSa.VbwItemsHz.Count - 1))
            Cond.SaParam.VbwAuto = True
            Cond.SaParam.SweepTimeMs = 10
            Cond.SaParam.SweepTimeAuto = True
            Cond.SaParam.Detector = Plugin.Driver.SaParameter.DetectorType.Peak
            Cond.SaParam.TraceMode = Plugin.Driver.SaParameter.TraceModeType.Write
            Cond.SaParam.SweepCount = 1
            Cond.SaParam.PreAmp = False
            Cond.SaParam.TracePoints = 501
        Else
            Dim n As Integer = Cond.SaParam.DefParam.Length
        End If
    End Sub

    ''' <summary>
    ''' Runs only when an abort has been requested: answering No withdraws the request and
    ''' re-enables the Abort button, while Yes leaves AbortTest set.
    ''' </summary>
    Private Sub ConfirmAbort()
        If (AbortTest) Then
            Dim ret As MsgBoxResult
            ret = MsgBox(My.Resources.ResourceFormMain.Msg15, MsgBoxStyle.Question Or MsgBoxStyle.YesNo)
            If (ret = MsgBoxResult.No) Then
                AbortTest = False
                ButtonAbort.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved gradient range and its auto flag; if the read fails (nonzero), the
    ''' current scale is kept.
    ''' </summary>
    Private Sub LoadGradientScale()

        Dim GradInfo As New GradientScaleInfo
        If GradInfo.Read(False) = 0 Then
            Dim Max As Double = GradInfo.Max
            Dim Min As Double = GradInfo.Min

            RefreshGradientTest(Min, Max, ComboTestUnit.Text, False)
            CheckTestAutoGrad.Checked = GradInfo.Auto
        End If

    End Sub

    ''' <summary>
    ''' Stores the gradient limits in the instrument's unit: the top box (TextTestGrad5) becomes Max
    ''' and the bottom box (TextTestGrad1) becomes Min, each converted with GetMeasureLevel. Text
    ''' that doesn't parse leaves that limit at its default.
    ''' </summary>
    Private Sub SaveGradientScale()
        Dim err As Integer = 0
        Dim GradInfo As New GradientScaleInfo

        Dim Min As Double = 0.0#

        ' Skipped while the form cannot take focus, for example when it is hidden or disabled.
        If Not Me.CanFocus Then
            Exit Sub
        End If

        Try
            GradInfo.Auto = CheckTestAutoGrad.Checked

            If Double.TryParse(TextTestGrad5.Text, Min) Then
                GradInfo.Max = GetMeasureLevel(Min)
            End If

            If Double.TryParse(TextTestGrad1.Text, Min) Then
                GradInfo.Min = GetMeasureLevel(Min)
            End If

            ' For NBM520 the converted values are replaced by the raw box texts passed through
            ' UnitEx.RemoveSubUnit.
            If (InstUnit.Kind = iKind.NBM520) Then
                GradInfo.Max = Plugin.Common.UnitEx.RemoveSubUnit(TextTestGrad5.Text)
                GradInfo.Min = Plugin.Common.UnitEx.RemoveSubUnit(TextTestGrad1.Text)
            End If

            err = GradInfo.Write()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Redraws the test noise map from MeasData, using the current area, gradient and the trace
    ''' window's zone indices, so TraceTest must already exist.
    ''' </summary>
    Private Sub DrawTestResult()
        If (IsNothing(PictTestNoise)) Then
            Exit Sub
        End If

        Dim size As New Size(PictureTestNoise.ClientSize.Width, PictureTestNoise.ClientSize.Height)

        Dim Area As New AreaInfo
        Area = CondInfo.Area

        '-強制的にデータ表示する-
        If CheckTestDispFix.Checked Then
            Dim axis As AreaInfo.AxisType = GetAxis3Type()
            MeasData.CurrentIndex(axis) = TestDisplayFixIndex
        End If

        PictTestNoise.BackgroundImage = CalInfo.BackgroundImage
        PictTestNoise.NoiseMapRect = GetNoiseMapRect(Area.Surface, CalInfo, CondInfo.Area)
        PictTestNoise.DisplayAll = TestDisplayAllFlag
        PictTestNoise.GridColor = SysInfo.ColorGrid
        PictTestNoise.GridWidth = SysInfo.WidthGrid

        PictTestNoise.DrawTestNoise2(MeasData, Area,
                                    TraceTest.ZoneIndex1, TraceTest.ZoneIndex2, _
                                    GradientTest, size)

        PictureTestNoise.Refresh()
    End Sub

    ''' <summary>
    ''' Keeps the gradient's current start and stop values and refreshes it in the newly selected
    ''' unit; only Sa traces also relabel and redraw.
    ''' </summary>
    Private Sub ChangeUnitTest()
        Dim min As Double = GradientTest.StartValue
        Dim max As Double = GradientTest.StopValue
        If TraceTest IsNot Nothing Then
            RefreshGradientTest(min, max, ComboTestUnit.Text, False)
            If DevType = DeviceInfo.DeviceTypeIndex.Sa Then
                TraceTest.StrUnit = ComboTestUnit.Text
                TraceTest.DispSaParam()
                TraceTest.ReDraw()
            Else
            End If
        End If
    End Sub

    ''' <summary>
    ''' NBM variant: the trace label takes the given unit instead of the combo text, and the trace
    ''' is not redrawn.
    ''' </summary>
    Private Sub ChangeUnitTestNBM(unit As String)
        Dim min As Double = GradientTest.StartValue
        Dim max As Double = GradientTest.StopValue
        If TraceTest IsNot Nothing Then
            RefreshGradientTest(min, max, ComboTestUnit.Text, False)
            TraceTest.StrUnit = unit
            TraceTest.DispSaParam()
        End If
    End Sub

    Private Function GetUnitSeries() As NoiseUnit.Series
        Dim uType As NoiseUnit.Series = InstUnit.UnitType
        Return uType
    End Function

    Private Function GetUnitTypeTest() As String
        Return ComboTestUnit.Text
    End Function


    Private Sub InitUnitType()
        '-Noise測定単位の選択ボックス初期化-
        Dim uType As NoiseUnit.Series = GetUnitSeries()
        SetUnitType(uType)
    End Sub

    ''' <summary>
    ''' Fills the unit combo and selects its first entry. An external NRA unit string replaces the
    ''' whole list with that one entry.
    ''' </summary>
    Private Sub SetUnitType(ByVal series As Object)
        '-Noise測定単位の選択ボックス初期化-

        If CondInfo.SaParam.NRAUnitStr <> "" Then
            ComboTestUnit.Items.Clear()
            ComboTestUnit.Items.Add(CondInfo.SaParam.NRAUnitStr)
            ComboTestUnit.SelectedIndex = 0
            Exit Sub
        End If

        ' A series not handled by the Select Case keeps this single empty entry.
        Dim list() As String = {""}

        Select Case series
            Case NoiseUnit.Series.dBm
                list = NoiseUnit.DbmTypeStr
            Case NoiseUnit.Series.Tesla
                list = NoiseUnit.TeslaTypeStr
            Case NoiseUnit.Series.Percent
                list = NoiseUnit.PercentTypeStr
            Case NoiseUnit.Series.Vm
                list = NoiseUnit.VmTypeStr
            Case NoiseUnit.Series.THM
                list = NoiseUnit.THMTypeStr
            Case NoiseUnit.Series.Volt
                list = NoiseUnit.VoltTypeStr
        End Select
        ComboTestUnit.Items.Clear()
        ComboTestUnit.Items.AddRange(list)
        ComboTestUnit.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Converts a value from the UI unit (or unittype when given) into the instrument's unit, with
    ''' none of the early returns used by GetMeasLevel. NRA_SA, ELTw7904 and EHP50F values pass
    ''' through unchanged.
    ''' </summary>
    Private Function GetMeasureLevel(ByVal level As Double, Optional unittype As String = "") As Double
        Dim mlevel As Double = 0.0#
        Dim Ms_Unit As String = InstUnit.MeasUnit
        Dim Ui_Unit As String = ComboTestUnit.Text

        If unittype <> "" Then
            Ui_Unit = unittype
        End If

        Select Case InstUnit.Kind
            Case iKind.NormalSA
                mlevel = CType(NoiseUnit.ConvertPowerUnit(level, Ui_Unit, Ms_Unit), Double)
            Case iKind.NBM520
                mlevel = CType(NoiseUnit.ConvertUnitNBM(level, Ui_Unit, Ms_Unit), Double)
            Case iKind.THM1176
                mlevel = CType(NoiseUnit.ConvertUnitTHM(level, Ui_Unit, Ms_Unit), Double)
            Case iKind.NRA_SA
                mlevel = level
            Case iKind.ELTw7904
                mlevel = level
            Case iKind.NardaEHP50F
                mlevel = level
        End Select
        Return mlevel
    End Function

    Private Sub ClearTestLog()
        TextTestLog.Clear()
    End Sub
#End Region

#End Region '-期間測定機器関連終わり

End Class
