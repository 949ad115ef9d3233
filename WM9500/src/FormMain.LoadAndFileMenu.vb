' Starts and stops the main window and handles its measurement buttons and File menu. The
' constructor sets the UI culture and reads application settings before the designer code runs.
' Load picks measurement or viewer mode, initializes that mode, embeds the result form and starts
' the clock timer. Shown then loads any data folder given for viewer mode. Saving rewrites the
' result files and only afterwards switches the form to the saved folder, while the comparison
' commands check a result folder and open it in a separate viewer process. Option Compare Text
' makes every VB = and <> string test here case-insensitive, paths included.
Option Compare Text

Imports ChartDirector
Imports Microsoft.DirectX.Direct3D
Imports SpectrumAnalyzerInterfaces
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports WM9500.ConditionInfo
Imports WM9500.InstUnit
Imports Point = System.Drawing.Point
Imports Size = System.Drawing.Size
Imports Math = System.Math

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Folder where the open-data and new-comparison browsers start. It is shared, so all FormMain
    ''' instances in the process see the same value, and it is filled from SysInfo.FolderData while
    ''' empty.
    ''' </summary>
    Public Shared DataPath As String = ""

    Private WithEvents TraceTest As ITraceWindow '' テストLorentz表示
    Private WithEvents PictCondNoise As PictureNoise   '' 基準状態のノイズデータの等高線図
    Private WithEvents PictTestNoise As PictureNoise   '' 検査状態のノイズデータの等高線図

    ''' <summary>
    ''' Returns the WMI captions of attached USB devices that match a vendor ID, a product ID and an
    ''' optional serial number. Each Win32_USBControllerDevice link is scanned, and its Dependent
    ''' text must contain VID_xxxx and PID_xxxx (normalized by CheckPID_VID and upper-cased). When
    ''' SerialNo is non-empty, that text must also contain the serial, compared case-insensitively.
    ''' Matching device IDs are looked up in Win32_PnPEntity and every caption found is added, so
    ''' one link can add several. Any exception is logged and gives an empty array.
    ''' </summary>
    Public Shared Function CheckUSB(Vid As String, Pid As String, SerialNo As String) As String()

        Dim lsHit As New List(Of String)
        Try
            Dim VID_DEV As String
            Dim PID_DEV As String

            VID_DEV = ("VID_" & CheckPID_VID(Vid)).ToUpper
            PID_DEV = ("PID_" & CheckPID_VID(Pid)).ToUpper

            Dim CntDevs As Integer = 0 ' カウントデバイス設定
            Dim lpszComputer = "."
            ' The WMI objects are late bound, so ExecQuery, Dependent and Caption are resolved at
            ' run time.
            Dim objRoot = GetObject("winmgmts:{impersonationLevel = impersonate}! \\ " & lpszComputer & " \ root \ cimv2")

            Dim objUsbDevices = objRoot.ExecQuery("Select * From Win32_USBControllerDevice")


            For Each objItem In objUsbDevices
                Dim strVidPid As String
                strVidPid = objItem.Dependent
                If strVidPid.Contains(VID_DEV) Then
                    If PID_DEV = "" OrElse strVidPid.Contains(PID_DEV) Then
                        If SerialNo = "" OrElse strVidPid.ToUpper.Contains(SerialNo.ToUpper) Then
                            CntDevs += 1    '該当デバイスが見つかった
                            ' Dependent is an object path ending in DeviceID="...". Removing the
                            ' quotes and taking the segment after the first '=' leaves the bare
                            ' device ID that the Win32_PnPEntity query compares against.
                            Dim pattern As String = """"
                            strVidPid = Replace(strVidPid, pattern, "")
                            strVidPid = Split(strVidPid, "=")(1)

                            Dim objWmiService = objRoot.ExecQuery("Select * From Win32_PnPEntity Where DeviceID = '" & strVidPid & "'")
                            For Each item In objWmiService
                                lsHit.Add(item.Caption)
                            Next

                        End If
                    End If
                End If
            Next

            Return lsHit.ToArray
        Catch ex As Exception
            Logging.LogError(ex)
        End Try

        Return New String() {}
    End Function

    ''' <summary>
    ''' Turns an ID string into the four hex digits used in USB device paths. A six-character
    ''' "&amp;H"/"&amp;h" form loses its prefix, so "&amp;H04B4" gives "04B4". Decimal text is
    ''' converted, so "1234" gives "04D2". Anything else is padded on the left with zeros or cut to
    ''' its last four characters, so "ABC" gives "0ABC". Because the numeric test comes first, an
    ''' all-digit ID such as "0403" is read as decimal 403 and becomes "0193".
    ''' </summary>
    Public Shared Function CheckPID_VID(IDstr As String) As String
        Dim Res As String = IDstr
        Dim sNo As String = "0000"
        If Res.Length = 6 And Res.IndexOf("Ox") = 0 Then
            Res = Res.Substring(2)
        ElseIf Res.Length = 6 And (Res.IndexOf("&H") = 0 Or Res.IndexOf("&h") = 0) Then
            Res = Res.Substring(2)
        ElseIf IsNumeric(Res) Then
            Res = CInt(Res).ToString("X4")
        Else
            Res = Microsoft.VisualBasic.Right(sNo + Res, 4)
        End If
        Return Res
    End Function

    ''' <summary>
    ''' Count of FormMain instances that were created and not yet closed. The first instance takes
    ''' its mode from AppInfo.ViewerMode, Load forces every later one into viewer mode, and only the
    ''' last one to close saves the window position.
    ''' </summary>
    Private Shared InstanceCount As Integer = 0

    ''' <summary>
    ''' Culture and settings are prepared before InitializeComponent so that the localized designer
    ''' resources load in the selected language. The first instance created becomes MyInstance, and
    ''' later ones leave it unchanged.
    ''' </summary>
    Public Sub New()
        PreInitializeComponentSub()
        InitializeComponent()

        If MyInstance Is Nothing Then
            MyInstance = Me
        End If
        InstanceCount += 1
        If InstanceCount = 1 Then
            IsViewForm = AppInfo.ViewerMode
        End If
    End Sub

    ''' <summary>
    ''' Opens a window in viewer mode for one data folder. Only the path is stored here; the data
    ''' itself is loaded by the Shown handler.
    ''' </summary>
    Public Sub New(FolderName As String)
        PreInitializeComponentSub()
        InitializeComponent()

        If MyInstance Is Nothing Then
            MyInstance = Me
        End If
        InstanceCount += 1

        IsViewForm = True
        SetPathForMeasData(FolderName)
    End Sub

    '' テストコード
    Private Sub DebgSub()
        Dim Obj As New LogScaleX
        Dim LogMin As Double = 100
        Dim LogMax As Double = 10 * 1000
        Dim LogScaleArray() As Double = {}
        For i As Integer = 0 To Obj.CalcScales(LogMin, LogMax, LogScaleArray).Length - 1
        Next
    End Sub

    ''' <summary>
    ''' The order matters: the culture is set first, then the system folders are checked, then the
    ''' settings are read with AppInfo.Read(False).
    ''' </summary>
    Private Sub PreInitializeComponentSub()
        CaltureSet()
        CheckSystemFolder()
        AppInfo.Read(False)
    End Sub

    ''' <summary>
    ''' Chooses the program language from Language.set beside the executable, falling back to the OS
    ''' UI language when the file is missing, unreadable or blank. Only ja and zh are kept and
    ''' anything else becomes en, so a German system gives "de" and then "en". The code is applied
    ''' to the application and the current thread. It is written to Language.set only when that file
    ''' did not exist, so the first detected language is kept for later runs.
    ''' </summary>
    Public Sub CaltureSet()
        Dim LoadStr As String = ""
        Dim FileName As String = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "Language.set")

        Try
            If File.Exists(FileName) Then
                LoadStr = File.ReadAllText(FileName, System.Text.Encoding.Default).Trim
            End If
        Catch ex As Exception
            Logging.LogError(ex)
            Logging.Write("Err File : " & FileName, Logging.Level.Msg)
        End Try
        If IsNothing(LoadStr) OrElse LoadStr = "" Then
            Dim ci As CultureInfo = CultureInfo.CurrentCulture
            Dim ci1 As CultureInfo = CultureInfo.CurrentUICulture
            Logging.Write($"ci={ci1.ToString},  ci1={ci.ToString}", Logging.Level.Msg)
            LoadStr = ci1.TwoLetterISOLanguageName
        End If
        ' Under Option Compare Text this test ignores case, so "JA" or "Zh" in the file also pass.
        If Not (LoadStr = "ja" Or LoadStr = "zh") Then
            LoadStr = "en"
        End If
        Try
            My.Application.ChangeUICulture(LoadStr)

            ' CreateSpecificCulture gives a region-specific culture for formatting. The UI culture
            ' copied on the next line is then replaced by the neutral culture built from the same
            ' code.
            Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture(LoadStr)
            Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture

            Thread.CurrentThread.CurrentUICulture = New CultureInfo(LoadStr)
            My.Application.ChangeCulture(LoadStr)

            If Not File.Exists(FileName) Then
                File.WriteAllText(FileName, LoadStr, System.Text.Encoding.Default)
            End If
        Catch ex As Exception
            Logging.LogError(ex)
        End Try
    End Sub

    ''
    ''   フォームイベント
    ''     Load => [FormLoad] => InitForm
    '' 　　   Shown => [FormShown] => LoadDispTestData(ロード after)
    '' 　　 　Closing => [FormClosing] => GetCond, CondInfo.WriteLastCond(最終)
    '' 　　　 FormClosing => [FormFormClosing]

    Private Sub FormMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Logging starts at Msg level so that startup is fully recorded. The level from the
        ' settings, "Warn" by default, is applied only near the end of Load.
        Logging.StartLog(Logging.Level.Msg, 10)
        ' Viewer mode is forced in any of these cases: another FormMain exists, the process is not
        ' named WM9500 or WM9500.vshost, another process with this name is running, or the single
        ' argument is an existing folder or the word VIEWER. A folder argument also becomes the
        ' data path that Shown loads.
        If InstanceCount > 1 Then
            IsViewForm = True
        End If
        If Not (System.Diagnostics.Process.GetCurrentProcess().ProcessName = "WM9500.vshost" Or System.Diagnostics.Process.GetCurrentProcess().ProcessName = "WM9500") Then
            IsViewForm = True
        End If
        ' 複数起動されているか調べる
        Dim ps As Process() =
          Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess().ProcessName)
        If ps.Length > 1 Then
            IsViewForm = True
        End If
        Dim args As String() = My.Application.CommandLineArgs.ToArray()
        If args.Length = 1 Then
            If Directory.Exists(args(0)) Then
                SetPathForMeasData(args(0))
                IsViewForm = True
            End If
            If args(0).ToUpper.Trim = "VIEWER" Then
                IsViewForm = True
            End If
        End If

        Dim rErr As Integer = 0

        Call mOptionCheck.CheckOptions()

        ' InitFormView and InitForm return 0 on success. Any other value, or an exception, closes
        ' the form and skips the rest of Load.
        Try
            If IsViewForm Then
                Logging.Write("★★★★ Progrum Start ★★★★   ビューアーモード", Logging.Level.Msg)
                rErr = InitFormView()
            Else
                Logging.Write("★★★★ Progrum Start ★★★★   測定モード", Logging.Level.Msg)
                rErr = InitForm()
            End If
        Catch ex As Exception
            Logging.LogError(ex)
            rErr = -1
        End Try
        If rErr <> 0 Then
            Close()
            Return
        End If

        Try
            ' The result form is hosted inside the result tab as a borderless, non-top-level child
            ' that fills the page. Its cloned font is assigned explicitly, so it keeps its own
            ' font rather than inheriting the tab page's once it is added.
            If IsNothing(FormR) Then

                FormR = New FormResult
                Dim Fnt As Font = DirectCast(FormR.Font.Clone, Font)
                FormR.TopLevel = False
                FormR.Font = Fnt
                FormR.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
                FormR.Dock = System.Windows.Forms.DockStyle.Fill
                FormR.AppInfo = AppInfo
                TabPageResult.Controls.Add(FormR)
                FormR.Visible = True
            End If

        Catch ex As Exception
            Logging.LogError(ex)
            Close() '' フォームのクローズ
            Return
        End Try

        ' The clock timer ticks every 100 ms. IsLoaded is set only after initialization and the
        ' result form succeeded.
        TimerClock.Interval = 100
        TimerClock.Enabled = True
        IsLoaded = True

        ' In measurement mode without a live stereo camera, the dummy manipulator is opened at
        ' position (0, 0.001, 0). FormClosing closes it under the same condition.
        If Not IsViewForm AndAlso Not AppInfo.LiveStereoCamera Then
            Dim Z As New Position(0, 1.0 / 1000, 0)
            DummyManipulator.Singleton.Open(Z)
        End If

        Logging.LogLevel = Logging.FromStr(ApplicationInfo.GetValue("Special processing", "LogLevel", "Warn"))

        ' When a minimum free space is configured, the free gigabytes on the data drive are shown
        ' with one decimal, for example "C: 12.3GB". A value below HdRemain shows a warning and
        ' turns the label red.
        If Not IsViewForm AndAlso AppInfo.HdRemain > 0.0 Then
            Dim Drv As String = ApplicationInfo.DocFolder.First
            Dim w As Double = FileEx.RemainDiskFree(Drv)
            StatusLabelMsg.Text = $"{Drv}: {w.ToString("F1")}GB"
            If w < AppInfo.HdRemain Then
                MsgBox(String.Format(My.Resources.ResourceFormMain.MsgInitFormView9, AppInfo.HdRemain), MsgBoxStyle.Exclamation)
                StatusLabelMsg.ForeColor = Color.Red
            End If
        End If

        menuFileDataTool.Visible = False

    End Sub

    ''' <summary>
    ''' Loading happens here rather than in Load, so the window is already visible. It runs only in
    ''' viewer mode when a data path came from the folder constructor or a folder argument.
    ''' </summary>
    Private Sub FormMain_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If (IsViewForm AndAlso PathOfMeasData <> "") Then
            LoadDispTestData(PathOfMeasData)          '' データパスが指定されていた場合読み込み
        End If
    End Sub

    ''' <summary>
    ''' WinForms raises Closing before FormClosing. In measurement mode the current conditions are
    ''' therefore saved as the last condition even if FormClosing then cancels the close.
    ''' </summary>
    Private Sub FormMain_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not IsViewForm Then
            GetCond(CondInfo)
            CondInfo.WriteLastCond() '' 測定画面での終了、測定終了時に条件保存
        End If
    End Sub

    ''' <summary>
    ''' Closing is refused while a measurement runs, and unsaved data in the temporary folder must
    ''' be confirmed first; accepting deletes that folder. After that the close goes ahead: the
    ''' instance count drops, the last window stores its position, devices are closed in measurement
    ''' mode, and the embedded result form is closed and disposed.
    ''' </summary>
    Private Sub FormMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If IsMeasure Then

            MessageBox.Show(My.Resources.ResourceFormMain.MsgClose1, Application.ProductName, MessageBoxButtons.OK _
           , MessageBoxIcon.Information)
            e.Cancel = True '' フォームが閉じられるのをキャンセル
            Return
        ElseIf PathOfTempData <> "" AndAlso FileEx.IsUnderDirectory(PathOfTempData, SysInfo.FolderTemp) Then
            If MsgBox(My.Resources.ResourceFormMain.MsgClose2, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question) = MsgBoxResult.Cancel Then
                e.Cancel = True '' フォームが閉じられるのをキャンセル
                Return
            Else
                FileEx.DeleteFolder(PathOfTempData, False, 1) ''  一時フォルダ削除
            End If
        End If

        Me.Cursor = Cursors.WaitCursor
        InstanceCount -= 1
        If InstanceCount <= 0 Then
            Dim FormInfo As New FormInfo(Me)
            FormInfo.WritePosition()
        End If

        If Not IsViewForm Then
            CloseDevices()
        End If
        If Not IsNothing(FormR) Then
            FormR.Close()
            FormR.Dispose()
        End If


        If Not IsViewForm AndAlso Not AppInfo.LiveStereoCamera Then
            DummyManipulator.Singleton.Close()
        End If
    End Sub

    Private Sub ButtonMeasureCtrl_Click(sender As Object, e As EventArgs) Handles ButtonMeasureCtrl.Click
        FormMeasureControlProcess()         '' 測定コントロール処理
    End Sub

    ''' <summary>
    ''' The button is disabled first so that a second click cannot start another run.
    ''' StartTest(True) starts a new run, while Restart passes False.
    ''' </summary>
    Private Sub ButtonStart_Click(sender As Object, e As EventArgs) Handles ButtonStart.Click
        ButtonStart.Enabled = False
        Logging.WriteSub("")
        StartTest(True)
    End Sub

    '' データーの中止
    Private Sub ButtonAbort_Click(sender As Object, e As EventArgs) Handles ButtonAbort.Click
        ' Sets AbortTest and the IsAbort flag of all five device plugins, and disables the button
        ' so it acts once. DoEvents then processes pending window messages.
        Logging.WriteSub("")
        AbortTest = True
        ButtonAbort.Enabled = False
        PlugSa.IsAbort = True
        PlugTs.IsAbort = True
        PlugDio.IsAbort = True
        PlugWebCam.IsAbort = True
        PlugStereoCam.IsAbort = True
        Application.DoEvents()
    End Sub

    Private Sub ButtonRestart_Click(sender As Object, e As EventArgs) Handles ButtonRestart.Click
        Logging.WriteSub("")
        StartTest(False)
    End Sub

    '' データー保存ボタン
    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        ' Data still in the temporary folder is named by the user, rewritten there and moved to
        ' the chosen folder; data stored elsewhere is rewritten in place. The proposed name is the
        ' measurement start time in the form yyyyMMdd_HHmmss. On success the form switches to the
        ' saved folder and returns to the Initialized button state; otherwise a save-failure
        ' message appears.
        Dim rVal As Integer = 0
        Dim pepOld As String = PathOfTempData
        Dim FullTarget As String = ""
        If FileEx.IsUnderDirectory(pepOld, SysInfo.FolderTemp) Then
            Dim ParentFolder As String = GetSaveParentPath()
            Dim StartTime As DateTime
            ReadStartTime(pepOld, StartTime)
            Dim DefSave As String = StartTime.ToString("yyyyMMdd_HHmmss")
            Dim Abort As Boolean = False
            Dim DNames As New FormDataName(ParentFolder, DefSave, True)
            If DNames.ShowDialog = DialogResult.OK Then
                rVal = ReSaveData(pepOld)
                If FormR.SaveAs(pepOld) <> 0 Then rVal = -1
                Directory.CreateDirectory(ParentFolder)
                FullTarget = DNames.DataFolderPath
                ' The move runs only when both ReSaveData and FormR.SaveAs returned 0. A failed
                ' rewrite therefore leaves the data in the temporary folder, and the temporary
                ' path stays set.
                If rVal = 0 Then rVal = MoveData(pepOld, FullTarget)
                '' 個別保存測定は削除
                If File.Exists(Path.Combine(FullTarget, "AllTrace.csv")) Then
                    ' When the combined AllTrace.csv exists, the individually saved files are
                    ' removed. These are names starting with X and containing Y, Z and .csv, such
                    ' as X10Y0Z5.csv.
                    Dim ss As String() = Directory.GetFiles(FullTarget)
                    For i As Integer = 0 To ss.Count - 1

                        Dim Fn As String = Path.GetFileName(ss(i))
                        If Fn.First = "X"c AndAlso Fn.Contains("Y") AndAlso Fn.Contains("Z") AndAlso Fn.Contains(".csv") Then
                            File.Delete(Path.Combine(FullTarget, Fn))
                        End If
                    Next
                End If

            Else
                Abort = True
            End If
            DNames.Dispose()
            If Abort Then
                Return
            End If
        Else
            rVal = ReSaveData(pepOld)
            If FormR.SaveAs(pepOld) <> 0 Then rVal = -1
            FullTarget = pepOld
        End If
        '' viewerへ
        If rVal = 0 Then
            SetPathForTempData("")
            SetPathForMeasData(FullTarget)
            PathOfRebuildData = ""
            SetButtonsState(MeasureState.Initialized)
            MenuFileOpenDiff.Enabled = True
            ' Difference comparison stays disabled for NardaEHP50F units, which matches the early
            ' return in MenuFileOpenDiff_Click.
            If InstUnit.Kind = iKind.NardaEHP50F Then
                MenuFileOpenDiff.Enabled = False
            End If
        Else
            MessageBox.Show(My.Resources.ResourceFormMain.MsgSave)
        End If
    End Sub

    '' データ読み込み
    Private Sub MenuFileOpenData_Click(sender As Object, e As EventArgs) Handles MenuFileOpenData.Click
        ' A chosen folder is accepted if it is a result folder itself, or if it holds exactly one
        ' subfolder that is one. DataPath is remembered only in the first case. The data is loaded
        ' before the measurement path is set.
        If DataPath = "" Then
            DataPath = SysInfo.FolderData
        End If

        Logging.Write("DataPath=" & DataPath, Logging.Level.Msg)
        Dim FullTarget As String = FolderBrowserDialogShow(DataPath)
        If FullTarget = "" Then
            Return
        End If
        Dim BrDone As Boolean = False
        If CheckResultDataFolder(FullTarget) Then
            BrDone = True
            DataPath = FullTarget
        Else
            Dim BrFolder = FileEx.GetFoldersTopOnly(FullTarget)
            If BrFolder.Count = 1 AndAlso CheckResultDataFolder(BrFolder(0)) Then
                FullTarget = BrFolder(0)
                BrDone = True
            End If
        End If
        If Not BrDone Then
            MessageBox.Show(My.Resources.ResourceFormMain.Msg01)
            Return
        End If
        LoadDispTestData(FullTarget)      '' データパスが指定されていた場合読み込み
        SetPathForMeasData(FullTarget)
    End Sub

    '' result保存
    Private Sub MenuFileSaveHeaderData_Click(sender As Object, e As EventArgs) Handles MenuFileSaveHeaderData.Click
        ' Rewrites the result files of the opened data in place. The message appears only when
        ' ReSaveData returns 0.
        If PathOfMeasData <> "" AndAlso ReSaveData(PathOfMeasData) = 0 Then
            MsgBox(My.Resources.ResourceFormMain.Msg14, MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub MenuFileSave_Click(sender As Object, e As EventArgs) Handles MenuFileSave.Click
        If IsNothing(FormR) OrElse PathOfMeasData = "" Then Return
        Dim FullTarget As String = PathOfMeasData
        Dim ds As MsgBoxResult = MsgBox(My.Resources.ResourceFormMain.MsgOverwrite2, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information Or MsgBoxStyle.DefaultButton1)
        If ds = MsgBoxResult.Cancel Then
            Return
        End If
        SaveAs(FullTarget)
    End Sub

    ''' <summary>
    ''' The target must be either the current folder, after an overwrite confirmation, or a folder
    ''' that does not exist yet. Any other existing folder is rejected with a message.
    ''' </summary>
    Private Sub MenuFileSaveAs_Click(sender As Object, e As EventArgs) Handles MenuFileSaveAs.Click
        If IsNothing(FormR) OrElse PathOfMeasData = "" Then
            Return
        End If
        Dim FullTarget As String = ""

        Dim DataName As String = Path.GetFileName(PathOfMeasData)
        Dim ParentFolder As String = Directory.GetParent(PathOfMeasData).ToString
        Dim DNames As New FormDataName(ParentFolder, DataName, False)
        If DNames.ShowDialog = DialogResult.OK Then
            FullTarget = DNames.DataFolderPath
        End If
        DNames.Dispose()
        If FullTarget <> "" Then

            If FullTarget = PathOfMeasData Then
                Dim ds As MsgBoxResult = MsgBox(My.Resources.ResourceFormMain.MsgOverwrite, MsgBoxStyle.OkCancel Or
                                                    MsgBoxStyle.Information Or MsgBoxStyle.DefaultButton1)
                If ds = MsgBoxResult.Cancel Then
                    Return
                End If
            ElseIf Directory.Exists(FullTarget) Then
                MsgBox(My.Resources.ResourceCommon.MsgFormDataName2, MsgBoxStyle.Exclamation)
                Return
            End If
            SaveAs(FullTarget)
        End If
    End Sub

    ''' <summary>
    ''' Copies the opened data to DestName when that is a different folder, then rewrites the
    ''' results through ReSaveData and FormR.SaveAs. A different destination that already exists
    ''' ends the call without a message. PathOfMeasData is switched only after both writes return 0,
    ''' so on failure the form keeps the old folder.
    ''' </summary>
    Private Sub SaveAs(DestName As String)
        Try

            If DestName = "" Then
                Return
            End If
            If DestName <> PathOfMeasData Then
                If Directory.Exists(DestName) Then
                    Return
                End If
                FileEx.CopyFolder(PathOfMeasData, DestName, False) ''コピー
            End If
            ' Both result files are copied to .bak before they are rewritten, and the copies are
            ' deleted at the end. After a failure the .bak files remain.
            Dim ResList As String() = {"AllTrace.csv", "Result.csv"}
            For i As Integer = 0 To ResList.Count - 1
                Dim ResFileName As String = Path.Combine(DestName, ResList(i))
                Dim ResBakName As String = Path.Combine(DestName, ResList(i) & ".bak")
                If File.Exists(ResFileName) Then
                    File.Copy(ResFileName, ResBakName, True)
                End If
            Next

            If ReSaveData(DestName) <> 0 Then
                MsgBox("It failed to save data.", MsgBoxStyle.Exclamation)
                Return
            End If
            If FormR.SaveAs(DestName) <> 0 Then
                MsgBox("It failed to save data.", MsgBoxStyle.Exclamation)
                Return
            End If
            SetPathForMeasData(DestName)    ''   最後に設定
            ' The bound 1 matches the two names in ResList. A name added there also needs this
            ' loop widened.
            For i As Integer = 0 To 1
                Dim ResBakName As String = Path.Combine(DestName, ResList(i) & ".bak")
                If File.Exists(ResBakName) Then
                    File.Delete(ResBakName)
                End If
            Next
        Catch ex As Exception
            MsgBox("It failed to save data.", MsgBoxStyle.Exclamation)
            Logging.LogError(ex)
        End Try
    End Sub

    Private Sub MenuFileDataTool_Click(sender As Object, e As EventArgs) Handles menuFileDataTool.Click

        fDataTool.ShowDialog()
    End Sub

    '' conditon読み込み
    Private Sub MenuFileOpenCond_Click(sender As Object, e As EventArgs) Handles MenuFileOpenCond.Click
        LoadCond()
    End Sub

    '' conditon保存
    Private Sub MenuFileSaveCond_Click(sender As Object, e As EventArgs) Handles MenuFileSaveCond.Click
        SaveCond()
    End Sub

    '' データ比較(NewBuild)
    Private Sub MenuFileOpenNew_Click(sender As Object, e As EventArgs) Handles MenuFileOpenNew.Click

        ' Checks the chosen folder in the same way as Open Data, then starts the viewer program as
        ' a separate process. The folder is quoted so that a path with spaces stays one argument.
        If DataPath = "" Then
            DataPath = SysInfo.FolderData
        End If
        Dim FullTarget As String = FolderBrowserDialogShow(DataPath)

        If FullTarget = "" Then
            Return
        End If
        Dim BrDone As Boolean = False
        If CheckResultDataFolder(FullTarget) Then
            BrDone = True
        Else
            Dim BrFolder = FileEx.GetFoldersTopOnly(FullTarget)
            If BrFolder.Count = 1 AndAlso CheckResultDataFolder(BrFolder(0)) Then
                FullTarget = BrFolder(0)
                BrDone = True
            End If
        End If
        If Not BrDone Then
            MessageBox.Show(My.Resources.ResourceFormMain.Msg01)
            Return
        End If
        GetViewerProg()
        Shell("""" & ViewerProg & """" &
              "  " & """" & FullTarget & """",
              AppWinStyle.NormalFocus)
    End Sub

    '' データ比較(diff)
    Private Sub MenuFileOpenDiff_Click(sender As Object, e As EventArgs) Handles MenuFileOpenDiff.Click

        ' Does nothing for NardaEHP50F units. After the same folder check, CalcDiffData is given
        ' the folder and returns a path. A non-empty path is opened in the viewer program, and any
        ' exception is only logged.
        If InstUnit.Kind = iKind.NardaEHP50F Then
            Return
        End If
        Dim FullTarget As String = SelectFolderRead(DataPath)

        If FullTarget = "" Then
            Return
        End If
        Dim BrDone As Boolean = False
        If CheckResultDataFolder(FullTarget) Then
            BrDone = True
        Else
            Dim BrFolder = FileEx.GetFoldersTopOnly(FullTarget)
            If BrFolder.Count = 1 AndAlso CheckResultDataFolder(BrFolder(0)) Then
                FullTarget = BrFolder(0)
                BrDone = True
            End If
        End If
        If Not BrDone Then
            MessageBox.Show(My.Resources.ResourceFormMain.Msg01)
            Return
        End If
        '' データ計算
        Try
            Dim ToBuildPath As String = CalcDiffData(FullTarget)
            If ToBuildPath <> "" Then
                GetViewerProg()
                Shell("""" & ViewerProg & """" &
                      "  " & """" & ToBuildPath & """",
                      AppWinStyle.NormalFocus)
            End If
        Catch ex As Exception
            Logging.LogError(ex)
        End Try
    End Sub

    Private Sub MenuFilePrint_Click(sender As Object, e As EventArgs) Handles MenuFilePrint.Click
        PrintImage() '' イメージ印刷
    End Sub

    '' イメージ保存
    Private Sub MenuFileImage_Click(sender As Object, e As EventArgs) Handles MenuFileImage.Click
        ToBitmapFileForm()
    End Sub

    '' クリップボードにコピー
    Private Sub MenuFileClipboard_Click(sender As Object, e As EventArgs) Handles MenuFileClipboard.Click
        ToClipBoard()
    End Sub

End Class
