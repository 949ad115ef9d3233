' Drives a calibration window that places four marker labels over a background picture, has the
' user measure each marker's 3D coordinates with a stereo camera, optionally sets a ground-plane
' transform, and decides at close whether to write the result. The constructor fills the form's
' own info objects and keeps InitialCalInfo as a baseline. Load runs InitForm, SetData and
' CaptureStart and then starts the timers; FormClosing runs GetData and compares the result
' against that baseline. Marker positions exist twice: as pixel positions in the background image
' inside CalInfo, and as label locations on PictureImage. CalculateBackgroundDisplayRatioRange
' converts between the two in both directions. Option Compare Text makes string comparisons here
' case-insensitive, including the Select Case on the button caption, and the trim and overlay
' handlers are small state machines driven by MouseClickMode and mOverlayLineStage.
Option Compare Text

Imports System.IO.Path

''' <summary>
''' Calibration Form
''' </summary>
Partial Public Class FormCalib

#Region "Class Variable"
    ''' <summary>
    ''' Application Information
    ''' </summary>
    Private AppInfoValue As New ApplicationInfo
    ''' <summary>
    ''' Application Information
    ''' </summary>
    Public Property AppInfo() As ApplicationInfo
        Get
            Return AppInfoValue
        End Get
        Set(ByVal value As ApplicationInfo)
            ' The setter replaces the reference outright, whereas the constructor fills the form's
            ' own instance through CopyFrom, so an object assigned here afterwards is shared with
            ' the caller.
            AppInfoValue = value
        End Set
    End Property

    ''' <summary>
    ''' System Infomation
    ''' </summary>
    ''' <remarks>
    ''' system-oriented configuration
    ''' </remarks>
    Private SysInfoValue As New SystemInfo
    ''' <summary>
    ''' System Information
    ''' </summary>
    Public Property SysInfo() As SystemInfo
        Get
            Return SysInfoValue
        End Get
        Set(ByVal value As SystemInfo)
            SysInfoValue = value
        End Set
    End Property

    ''' <summary>
    ''' Calibration Information
    ''' </summary>
    ''' <remarks>
    ''' Calibration information
    ''' </remarks>
    Private CalInfoValue As New CalibrationInfo
    ''' <summary>
    ''' Calibration Information
    ''' </summary>
    Public Property CalInfo() As CalibrationInfo
        Get
            Return CalInfoValue
        End Get
        Set(ByVal value As CalibrationInfo)
            CalInfoValue = value
        End Set
    End Property

    ''' <summary>
    ''' Condition Information
    ''' </summary>
    ''' <remarks>
    ''' Test condition
    ''' </remarks>
    Private CondInfoValue As New ConditionInfo
    ''' <summary>
    ''' Condition Information
    ''' </summary>
    Public Property CondInfo() As ConditionInfo
        Get
            Return CondInfoValue
        End Get
        Set(ByVal value As ConditionInfo)
            CondInfoValue = value
        End Set
    End Property

    ''' <summary>
    ''' Measurement target surface.
    ''' </summary>
    Private ReadOnly SurfaceValue As AreaInfo.SurfaceType

    ''' <summary>
    ''' Whether the configuration succeeded
    ''' </summary>
    ''' <remarks>
    ''' True indicates that the configuration succeeded.
    ''' </remarks>
    Private ResultOkayValue As Boolean = False
    ''' <summary>
    ''' Determine if there was Setup
    ''' </summary>
    ''' <returns>
    ''' True:Setup succeeded<br/>
    ''' False:setup failed
    ''' </returns>
    Public ReadOnly Property ResultOkay() As Boolean
        Get
            ' Set to True only in the Yes branch of FormClosing; a close with no detected edits,
            ' or one answered No, leaves it False.
            Return ResultOkayValue
        End Get
    End Property

    ''' <summary>
    ''' Initial Calibration Information
    ''' </summary>
    Private ReadOnly InitialCalInfo As New CalibrationInfo

    ''' <summary>
    ''' Controller
    ''' </summary>
    Private ReadOnly PlugDio As PluginDio

    ''' <summary>
    ''' Monitor web camera
    ''' </summary>
    Private ReadOnly PlugWebCam As PluginWebCamera
    ''' <summary>
    ''' Stereo Camera
    ''' </summary>
    Private ReadOnly PlugStereoCam As PluginStereoCamera

    ''' <summary>
    ''' Number of Marker
    ''' </summary>
    Private Const MarkerNum As Integer = 4

    ''' <summary>
    ''' Marker Control
    ''' </summary>
    Private ReadOnly LabelMarker(MarkerNum - 1) As Label

    ''' <summary>
    ''' Marker Position Control
    ''' </summary>
    Private LabelMarkerPos(MarkerNum - 1) As Label

    ''' <summary>
    ''' Marker X-axis Position
    ''' </summary>
    Private ReadOnly MarkerPositionX(MarkerNum - 1) As Double

    ''' <summary>
    ''' Marker Y-axis Position
    ''' </summary>
    Private ReadOnly MarkerPositionY(MarkerNum - 1) As Double

    ''' <summary>
    ''' Marker Z-axis Position
    ''' </summary>
    Private ReadOnly MarkerPositionZ(MarkerNum - 1) As Double

    ''' <summary>
    ''' Is the Transform enabled?
    ''' </summary>
    Private IsTransform As Boolean

    ''' <summary>
    ''' two-dimensional affine transformation matrix
    ''' </summary>
    ''' <remarks> two-dimensional affine transformation matrix</remarks>
    Private TransformXZ As TransformLeftHandedXZ = Nothing

    ''' <summary>
    ''' Measurement Position Control
    ''' </summary>
    Private ReadOnly LabelTarget(1) As Label

    ''' <summary>
    ''' Bitmap to shoot
    ''' </summary>
    Private CalBackgroundImage As Bitmap = Nothing

    ''' <summary>
    ''' Captured raw image if it is livemode
    ''' CalBackgroundImage may have been through some transformations (resized, affine transformation, etc...).
    ''' </summary>
    Private BackgroundImageRaw As Bitmap = Nothing

    ''' <summary>
    ''' Is the moving allowed ?
    ''' </summary>
    Private IsMovable As Boolean

    ''' <summary>
    ''' Is the locating in progress?
    ''' </summary>
    Private IsDragging As Boolean

    ''' <summary>
    ''' moving distance
    ''' </summary>
    Private DragDiffPoint As Point

    ''' <summary>
    ''' ttp file path
    ''' </summary>
    Private TempTtpFilePath As String = ""

    ''' <summary>
    ''' Loaded flag
    ''' </summary>
    Private IsLoaded As Boolean = False

    ''' <summary>
    ''' Image acquistion flag
    ''' </summary>
    Private IsCaptured As Boolean = False

    ''' <summary>
    ''' Image reload flag
    ''' </summary>
    Private IsImageReloaded As Boolean = False

    ''' <summary>
    ''' Marker move button pressed flag
    ''' </summary>
    Private IsMoveMarkerBtn As Boolean = False

    ''' <summary>
    ''' Adjust text displayed on ButtonCalibPos
    ''' </summary>
    Private ReadOnly ButtonCalibPosAdjust As String = My.Resources.ResourceCommon.FormCalib01

    ''' <summary>
    ''' Get position text displayed on ButtonCalibPos
    ''' </summary>
    Private ReadOnly ButtonCalibPosGet As String = My.Resources.ResourceCommon.FormCalib02
#End Region

#Region "Mouse Click"
    ''' <summary>
    ''' Trimming start point
    ''' </summary>
    Private PtStart As Point

    ''' <summary>
    ''' ドラッグ範囲の左上の座標及び幅、高さ
    ''' Top left coordinates and width and height of the drag range
    ''' </summary>
    Private TrimRect As Rectangle

    ''' <summary>
    ''' Mouse Click Mode
    ''' </summary>
    ''' <remarks>0:default, 1:Trim start, 2:Trim end pending, 3:Trim complete</remarks>
    Private MouseClickMode As Integer = 0
#End Region

#Region "PictureCamera OverlayLine"
    ''' <summary>
    ''' Overlay PictureBox
    ''' </summary>
    Private WithEvents PictureOverlay As New PictureBox

    ''' <summary>
    ''' displayed-Step of one of the rectangles
    ''' 0:image display; 1:drawing the rectangle;2:draw the rectangle
    ''' </summary>
    Private mOverlayLineStage As Integer = 0

    ''' <summary>
    ''' Field of the rectangle [0.0-] Picture area for [1.0] Ratio
    ''' </summary>
    Private mRatioRect As RectangleF

    ''' <summary>
    ''' Mouse Last Ratio Position
    ''' </summary>
    Private mLastRatioPoint As PointF = New PointF()

    ''' <summary>
    ''' rectangle  - left Line selection
    ''' </summary>
    Private mFlg_L As Boolean = False

    ''' <summary>
    ''' rectangle - right Line selection
    ''' </summary>
    Private mFlg_R As Boolean = False

    ''' <summary>
    ''' rectangle - top Line selection
    ''' </summary>
    Private mFlg_T As Boolean = False

    ''' <summary>
    ''' rectangle - bottom Line selection
    ''' </summary>
    Private mFlg_B As Boolean = False

    ''' <summary>
    ''' PictureCamera Size
    ''' </summary>
    Private PictSize As Size = New Size(1920, 1080)

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="App">Application Information</param>
    ''' <param name="Sys">System Information</param>
    ''' <param name="Cal">Calibration Information</param>
    ''' <param name="Cond">Condition Information</param>
    ''' <param name="Sfc">Measurement target surface</param>
    ''' <param name="Dio">Controller</param>
    ''' <param name="WCam">Monitor web camera</param>
    ''' <param name="SCam">Stereo Camera</param>
    Public Sub New(ByVal App As ApplicationInfo, _
                   ByVal Sys As SystemInfo, _
                   ByVal Cal As CalibrationInfo, _
                   ByVal Cond As ConditionInfo, _
                   ByVal Sfc As AreaInfo.SurfaceType, _
                   ByVal Dio As PluginDio, _
                   ByVal WCam As PluginWebCamera, _
                   ByVal SCam As PluginStereoCamera)

        ' この呼び出しは、 Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.DoubleBuffered = True

        ' Each info object the form edits was created by its field initializer and is filled here
        ' with CopyFrom. InitialCalInfo receives the same calibration data and afterwards is only
        ' passed as the comparison and restore source in FormClosing.
        AppInfoValue.CopyFrom(App)
        SysInfoValue.CopyFrom(Sys)
        CalInfoValue.CopyFrom(Cal)
        InitialCalInfo.CopyFrom(Cal)
        CondInfoValue.CopyFrom(Cond)

        ' The surface and the three device plugins are kept as given and are handed on to dialogs
        ' opened later, such as FormGetAxes_New and FormZoomMon.
        SurfaceValue = Sfc
        PlugDio = Dio
        PlugWebCam = WCam
        PlugStereoCam = SCam

    End Sub

#End Region

#Region "Form Event"
    ''' <summary>
    ''' Form Load Event
    ''' </summary>
    Private Sub FormCalib_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' InitForm has to run first because it creates the LabelMarker and LabelTarget labels and
        ' the LabelMarkerPos array that SetData indexes into. SetData in turn needs the background
        ' image and PictureImage's size for the position mapping.
        Me.InitForm()

        Me.SetData(Me.CalInfo)

        ' Starts the live web-camera feed before the timers; CaptureStart does nothing unless the
        ' camera plugin is in live mode.
        Me.CaptureStart()

        ' Shows dashes in the status-bar coordinates until the first successful measurement.
        Me.DispPosition(False, Nothing)
        Me.TimerClock.Interval = 100
        Me.TimerClock.Enabled = True
        ' TimerMeasure starts disabled and is switched on only when the stereo camera already
        ' holds a project. The calibration-position button follows the same rule, since InitForm
        ' disabled it.
        Me.TimerMeasure.Interval = 100
        Me.TimerMeasure.Enabled = False
        If True = Me.PlugStereoCam.IsProjLoaded() Then
            Me.TimerMeasure.Enabled = True
            Me.ButtonCalibPos.Enabled = True
        End If

        ' Set last so that Shown and PanelCamera_SizeChanged, which can fire during layout, resize
        ' the camera area only after setup is complete.
        Me.IsLoaded = True

        ' Menu A is the idle context menu. The trim handlers remove it or swap it for menu B while
        ' a selection is in progress.
        Me.PictureImage.ContextMenuStrip = Me.ContextMenuStripTrimA

    End Sub

    ''' <summary>
    ''' Form Shown Event
    ''' </summary>
    Private Sub FormCalib_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Lays out PictureCamera once the form has its real size; PanelCamera_SizeChanged handles
        ' later resizes.
        If Me.IsLoaded = True Then
            Me.AdjustPictureCameraArea()
        End If
    End Sub

    ''' <summary>
    ''' Form closing event
    ''' </summary>
    Private Sub FormCalib_FormClosing(ByVal sender As System.Object, _
                                      ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The measure timer is stopped first so no tick touches the stereo camera or the labels
        ' while the feed closes and the data is gathered.
        Me.TimerMeasure.Enabled = False

        Me.CaptureEnd()

        ' Reads the on-screen marker positions, axis values, transform and background into
        ' CalInfo. BackupInfo1 keeps this edited state because the Yes branch refills CalInfo from
        ' the baseline and later needs the edited BallNum back.
        Me.GetData(Me.CalInfo)
        Dim BackupInfo1 As New CalibrationInfo
        BackupInfo1.CopyFrom(Me.CalInfo)

        Dim IsMarkerMoved As Boolean = False
        ' And does not short-circuit here, so CheckMarkerValuesChange runs even if the marker
        ' button was never pressed; only the two together count as a marker move. A changed
        ' ground-plane transform also counts, so either edit makes the Yes branch re-read the
        ' screen data.
        If (Me.IsMoveMarkerBtn And Me.CalInfo.CheckMarkerValuesChange(Me.InitialCalInfo)) = True Then
            IsMarkerMoved = True
        End If
        If Me.CalInfo.CheckTransformerChange(Me.InitialCalInfo) = True Then
            IsMarkerMoved = True
        End If
        Dim IsBallNumChanged As Boolean = False
        If Me.CalInfo.BallNum <> Me.InitialCalInfo.BallNum Then
            IsBallNumChanged = True
        End If


        ' Any of these edits triggers the save question: a different ball number, a newly loaded
        ' project file, moved markers or a changed transform, a new capture, or a loaded or
        ' trimmed image. With no edits the dialog is skipped and nothing is written.
        If True = (IsBallNumChanged) Or _
        "" <> Me.TempTtpFilePath Or _
        True = IsMarkerMoved Or _
        True = Me.IsCaptured Or _
        True = Me.IsImageReloaded Then
            Select Case MessageBox.Show(My.Resources.ResourceCommon.FormCalib03, _
                                        My.Resources.ResourceCommon.FormCalib04, _
                                        MessageBoxButtons.YesNo, _
                                        MessageBoxIcon.Information)
                Case Windows.Forms.DialogResult.Yes
                    ' Saving starts from the baseline and puts only the edits back. When markers,
                    ' capture or image changed, GetData re-reads the current screen state over it;
                    ' otherwise the baseline's marker data stays. For example, if only the ball
                    ' number changed, the written data is the baseline with the new BallNum.
                    Me.CalInfo.CopyFrom(Me.InitialCalInfo)
                    If True = IsMarkerMoved Or _
                       True = Me.IsCaptured Or _
                       True = Me.IsImageReloaded Then
                        Me.GetData(Me.CalInfo)
                    End If
                    ' The newly loaded project path is recorded, and the file is copied to
                    ' TTProject.FixFilePath; the True argument overwrites any file already there.
                    If "" <> Me.TempTtpFilePath Then
                        Me.CalInfo.TTPFilePath = Me.TempTtpFilePath
                        System.IO.File.Copy(Me.TempTtpFilePath, TTProject.FixFilePath, True)
                    End If
                    ' BallNum comes from BackupInfo1, the state read before CalInfo was refilled
                    ' from the baseline.
                    Me.CalInfo.BallNum = BackupInfo1.BallNum
                    ' Persists the calibration through Write before success is reported to the
                    ' caller.
                    Me.CalInfo.Write("")
                    Me.ResultOkayValue = True
                Case Else
                    ' On No, the stereo camera may still hold a project loaded during this
                    ' session, so the project at TTProject.FixFilePath, the path the Yes branch
                    ' copies to, is loaded again under a wait cursor.
                    If "" <> Me.TempTtpFilePath Then
                        Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        Me.PlugStereoCam.LoadProject(TTProject.FixFilePath)
                        Windows.Forms.Cursor.Current = Cursors.Default
                    End If
                    Me.ResultOkayValue = False
            End Select
        End If

    End Sub
#End Region

#Region "PictureImage Event"
    ''' <summary>
    ''' Event when the screen is redrawn
    ''' </summary>
    Private Sub PictureImage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureImage.Paint
        ' Nothing is drawn until a background image exists. The image is scaled into the centred
        ' rectangle from CalculateBackgroundDisplayRatioRange, the same mapping the marker labels
        ' use, so markers and picture stay aligned.
        If False = IsNothing(Me.CalBackgroundImage) Then
            Dim DispRatio As Double
            Dim DispRect As Rectangle
            Me.CalculateBackgroundDisplayRatioRange(DispRatio, DispRect)
            e.Graphics.DrawImage(Me.CalBackgroundImage, DispRect)

#Region "Drag"
            ' Disp Rectangle
            If 2 <= MouseClickMode Then
                ' TrimRect is held in image pixels and is scaled to the screen here. Example: with
                ' DispRatio 0.5 and DispRect.X 40, a TrimRect at X 100 with width 300 is drawn
                ' from x 90 with width 150. The rectangle is drawn in modes 2 and 3, while
                ' selecting and after the selection ends.
                Dim x As Integer = TrimRect.X * DispRatio + DispRect.X
                Dim y As Integer = TrimRect.Y * DispRatio + DispRect.Y
                Dim w As Integer = TrimRect.Width * DispRatio
                Dim h As Integer = TrimRect.Height * DispRatio
                e.Graphics.DrawRectangle(Pens.Red, x, y, w, h)
            End If

#End Region

        End If
    End Sub

    ''' <summary>
    ''' Adjust when PictureImage size is changed.
    ''' </summary>
    Private Sub PictureImage_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureImage.SizeChanged
        ' On resize, the labels are recomputed from the pixel positions stored in CalInfo, so each
        ' marker stays on the same image point while the scale changes. The direction overlay is
        ' then rebuilt at the new size.
        If False = IsNothing(Me.CalBackgroundImage) Then
            Me.UpdateMarkerPosition()
            Me.DrawStillOverlay()
        End If
    End Sub

#End Region

#Region "Button Event"
    ''' <summary>
    ''' Taking a picture of the button pressed
    ''' </summary>
    Private Sub ButtonCapture_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCapture.Click
        Try
            ' The web camera snaps into a throwaway PictureBox sized like PictureImage. Its image
            ' is copied into a new Bitmap and set as the background, and that background is cloned
            ' into BackgroundImageRaw so the reset menu can undo a later trim. The previous raw
            ' copy is disposed before it is replaced.
            Dim tempPictureBox As PictureBox = New PictureBox()
            tempPictureBox.Size = PictureImage.Size()
            PlugWebCam.Snap(tempPictureBox)
            If False = IsNothing(tempPictureBox.Image) Then
                Dim tempBmp As Bitmap
                tempBmp = New Bitmap(tempPictureBox.Image)
                Me.SetBackgroundImage(tempBmp)
                If BackgroundImageRaw IsNot Nothing Then
                    BackgroundImageRaw.Dispose()
                End If
                BackgroundImageRaw = CalBackgroundImage.Clone
                tempBmp.Dispose()
            End If
            tempPictureBox.Dispose()
            Me.PictureImage.Refresh()
            ' Marks the session as changed so FormClosing asks to save. Unlike loading a file, a
            ' capture keeps the current marker pixel positions.
            IsCaptured = True
        Catch ex As Exception
            ' A failure in the snap or the copy shows a message and sets no change flag; steps
            ' completed before the exception remain in effect.
            MessageBox.Show(My.Resources.ResourceCommon.FormCalib05, _
                            My.Resources.ResourceCommon.FormCalib06, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' image reading button is pressed
    ''' </summary>
    Private Sub ButtonLoadImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLoadImage.Click
        ' The dialog result is ignored. Only a non-empty FileName is acted on, and PictureImage is
        ' refreshed either way.
        Dim dialog As OpenFileDialog
        dialog = New OpenFileDialog
        dialog.InitialDirectory = _
            System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop)
        dialog.Filter = "(*.jpg;*.bmp)|*.jpg;*.bmp|All files (*.*)|*.*"
        dialog.FilterIndex = 1
        dialog.ShowDialog()
        Dim filePath As String
        filePath = dialog.FileName
        If Not filePath = "" Then
            Try
                Dim tempBmp As Bitmap
                ' AdaptBmpSize takes tempBmp ByRef. When the picture is resized it hands back the
                ' new bitmap, so the Dispose below releases whichever bitmap tempBmp then refers
                ' to.
                tempBmp = CType(Bitmap.FromFile(filePath), Bitmap)
                FormCalib.AdaptBmpSize(tempBmp)
                Me.SetBackgroundImage(tempBmp)
                If BackgroundImageRaw IsNot Nothing Then
                    BackgroundImageRaw.Dispose()
                End If
                BackgroundImageRaw = CalBackgroundImage.Clone
                tempBmp.Dispose()
                ' Markers are reset to the corner defaults, because pixel positions from the old
                ' picture can fall outside the new one.
                Me.SafeMarkersPosition()
                IsImageReloaded = True
            Catch ex As Exception
                ' Errors from reading, resizing or setting the image show a message; steps
                ' completed before the error remain in effect.
                MessageBox.Show(My.Resources.ResourceCommon.FormCalib07, _
                                My.Resources.ResourceCommon.FormCalib08, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Information)
            End Try
        End If
        Me.PictureImage.Refresh()
    End Sub

    ''' <summary>
    ''' Butotn Set GrandPlane Clicked
    ''' </summary>
    Private Sub ButtonSetGroundPlane_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSetGroundPlane.Click

        'Ask user whether to do a GrandPlane transform
        Dim selectForm As New WM9500.FormGrandPlaneSelect(Me.IsTransform)

        ' Cancelling the choice dialog returns without touching the transform or the label. On OK,
        ' a checked box runs the three-point capture, which can be cancelled or rejected and then
        ' leaves IsTransform as it was. An unchecked box turns the transform off and resets
        ' TransformXZ to its defaults.
        selectForm.ShowDialog()
        If selectForm.DialogResult = Windows.Forms.DialogResult.OK Then

            Select Case selectForm.TransformChecked
                Case True
                    Me.SetGrandPlane()
                Case Else
                    Me.IsTransform = False
                    Me.TransformXZ.SetDefaults()
            End Select

            selectForm.Dispose()
        Else
            selectForm.Dispose()
            Return
        End If

        ' The label reflects IsTransform after the choice: red text when a transform is active and
        ' black otherwise, the same rule SetData applies at load.
        If Me.IsTransform = True Then
            Me.LabelGP.Text = My.Resources.ResourceCommon.FormCalib09
            Me.LabelGP.ForeColor = Color.Red
        Else
            Me.LabelGP.Text = My.Resources.ResourceCommon.FormCalib10
            Me.LabelGP.ForeColor = Color.Black
        End If

    End Sub

    ''' <summary>
    ''' Reading settings button is Clicked
    ''' </summary>
    Private Sub ButtonLoadProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLoadProject.Click

        ' When one-ball detection is enabled, a settings dialog first edits a copy of CalInfo.
        ' Cancelling it exits before the file dialog; accepting it brings only BallNum back into
        ' CalInfo.
        If True = DestinationSetting.EnableOneBallDetection Then

            Dim tempCalInfo As New CalibrationInfo
            tempCalInfo.CopyFrom(Me.CalInfo)
            Dim settingForm As FormCalibSetting = New FormCalibSetting(tempCalInfo)
            settingForm.ShowDialog()
            If True = settingForm.ResultOkay Then
                tempCalInfo.CopyFrom(settingForm.CalInfo)
                settingForm.Dispose()
            Else
                settingForm.Dispose()
                Exit Sub
            End If
            Me.CalInfo.BallNum = tempCalInfo.BallNum
        End If
        ' Measurement is paused while the project inside the stereo camera may be swapped.
        Me.TimerMeasure.Enabled = False

        Dim dialog As OpenFileDialog = New OpenFileDialog()
        dialog.InitialDirectory = Me.SysInfo.FolderTTPf()
        dialog.Filter = "project files (*.ttp)|*.ttp|All files (*.*)|*.*"
        dialog.FilterIndex = 1

        ' A return of 0 from LoadProject is treated as success, and only then is the path stored
        ' in TempTtpFilePath, which FormClosing checks. A failed load shows a message and keeps
        ' the previous path and label.
        If System.Windows.Forms.DialogResult.OK = dialog.ShowDialog() Then
            Dim dialogfilePath As String = dialog.FileName
            If dialogfilePath <> "" Then
                Me.Refresh()
                Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Dim res = Me.PlugStereoCam.LoadProject(dialogfilePath)
                Windows.Forms.Cursor.Current = Cursors.Default
                If res = 0 Then
                    Me.TempTtpFilePath = dialogfilePath
                    Me.LabelTTPFile.Text = System.IO.Path.GetFileName(Me.TempTtpFilePath)
                    Me.ButtonCalibPos.Enabled = True
                Else
                    MessageBox.Show(My.Resources.ResourceCommon.FormCalib11, _
                                    My.Resources.ResourceCommon.FormCalib12, _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Information)
                End If
            End If
        End If
        ' Measurement resumes only if the camera now holds a project, whether just loaded or
        ' loaded earlier; otherwise the timer stays off.
        If True = Me.PlugStereoCam.IsProjLoaded() Then
            Me.TimerMeasure.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' ButtonCalibPos Clicked
    ''' </summary>
    Private Sub ButtonCalibPos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCalibPos.Click
        ' The caption doubles as the state. The Adjust caption means the markers are locked and
        ' the next click unlocks them; the Get caption means they are movable and the next click
        ' runs the measurement sequence.
        Dim IsSuccess As Boolean = True
        Select Case Me.ButtonCalibPos.Text
            Case Me.ButtonCalibPosAdjust
                Me.ButtonCalibPos.Text = ButtonCalibPosGet
            Case ButtonCalibPosGet
                ' Positions are first read into a fresh CalibrationInfo so GetAxesData can check
                ' the measured span against tmpInfo.MarkerRect. CalInfo is updated, with the newly
                ' committed axis values, only if the sequence succeeds.
                Dim tmpInfo As New CalibrationInfo
                Me.GetData(tmpInfo)

                IsSuccess = Me.GetAxesData(tmpInfo)
                If True = IsSuccess Then
                    Me.GetData(Me.CalInfo)
                    Me.ButtonCalibPos.Text = ButtonCalibPosAdjust
                End If
        End Select

        ' A failed or cancelled measurement leaves the caption at Get, IsMovable True and the
        ' marker images unchanged, so the user can adjust and retry. On success IsMovable flips
        ' and each marker image is rebuilt at the first marker's width. An extra Transparent pass
        ' at 0.5 is applied when the markers end up locked, so locked and movable markers look
        ' different.
        If True = IsSuccess Then
            Me.IsMovable = Not Me.IsMovable
            For i As Integer = 0 To Me.LabelMarker.Count - 1
                Dim W As Integer = Me.LabelMarker(0).Width
                Dim bmp As Bitmap = BitmapMaker.CreateMarkerCal(Me.SysInfo, W)
                BitmapEx.Transparent(bmp, 0.7, False)
                If False = Me.IsMovable Then
                    BitmapEx.Transparent(bmp, 0.5, False)
                End If

                ' The old label image is released before the new one is assigned, so repeated
                ' toggles do not accumulate bitmaps.
                BitmapEx.DisposeBitmap(Me.LabelMarker(i).Image)
                Me.LabelMarker(i).Image = bmp
            Next
        End If
        ' Set on every click, even after a failed measurement. FormClosing counts markers as moved
        ' only when this flag and an actual change in marker values are both present.
        Me.IsMoveMarkerBtn = True

    End Sub

    ''' <summary>
    ''' Button close is pushed
    ''' </summary>
    Private Sub ButtonClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonClose.Click
        ' Closing goes through FormClosing, which may ask to save and sets ResultOkay.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Menu File Exit
    ''' </summary>
    Private Sub MenuFileExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFileExit.Click
        Me.Close()
    End Sub

#End Region

#Region "Timer Event"
    ''' <summary>
    ''' System clock process (every 100 milliseconds each)
    ''' </summary>
    Private Sub TimerClock_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerClock.Tick
        ' Shows local time in the status bar; the 100 ms interval set at load keeps the seconds
        ' current.
        Me.StatusLabelClock.Text = Now.ToString("yyyy/MM/dd HH:mm:ss")
    End Sub

    ''' <summary>
    ''' Process to acquire timer position data
    ''' </summary>
    Private Sub TimerMeasure_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerMeasure.Tick
        ' The timer is stopped while a tick runs and restarted at its end, so a slow measurement
        ' cannot overlap the next tick.
        Me.TimerMeasure.Enabled = False

        Dim success As Boolean = False
        Dim x, y, z As Double
        Dim pos As New Position
        ' In live mode, the stereo camera measures the ball number from CalInfo, and a return of 0
        ' is treated as success. The raw x, y and z then go through the ground-plane transform
        ' when one is active. Outside live mode, DummyManipulator supplies the position instead.
        If Me.PlugStereoCam.LiveMode = True Then
            Dim ret As Integer = Me.PlugStereoCam.Measure(Me.CalInfo.BallNum, x, y, z)
            If ret = 0 Then
                success = True

                If True = Me.IsTransform Then
                    Dim final As WM9500.XYZ = Me.TransformXZ.Transform(x, y, z)
                    pos = New Position(final.x, final.y, final.z)
                Else
                    pos = New Position(x, y, z)
                End If
            End If
        Else
            success = DummyManipulator.Singleton().GetPosition(pos)
        End If
        ' ImageIndex 0 marks the target as tracked and 1 as lost. The status text and the target
        ' labels are updated on every tick; on failure the coordinates show dashes and the target
        ' is hidden.
        Me.LabelTrackable.ImageIndex = CType(IIf(success = True, 0, 1), Integer)
        Me.DispPosition(success, pos)
        Me.MoveTarget(success, pos)

        Me.TimerMeasure.Enabled = True
    End Sub

#End Region

#Region "User Function"

    ''' <summary>
    ''' initialization Form
    ''' </summary>
    Private Sub InitForm()
        ' Measurement target marks
        Dim labelLen As Integer = 50
        ' Target labels are 40 pixels square.
        labelLen = 40
        ' Two target labels are built, index 0 with the working flag False and index 1 with it
        ' True. MoveTarget moves both but shows only index 1, and only after a successful
        ' measurement.
        For i As Integer = 0 To 1
            Dim working As Boolean = IIf(i = 0, False, True)
            Dim bmp As Bitmap = BitmapMaker.CreateTarget(Me.SysInfo, labelLen, working, Me.SysInfo.WidthTarget)

            Dim targetLabel As New Label()
            ' Parenting to PictureImage puts the label's Location in PictureImage client
            ' coordinates, the space CalculateBackgroundDisplayRatioRange works in. The
            ' Transparent back colour lets the picture show through.
            targetLabel.Parent = Me.PictureImage
            targetLabel.BackColor = Color.Transparent
            targetLabel.AutoSize = False
            targetLabel.Size = New Size(labelLen, labelLen)
            targetLabel.Image = bmp
            targetLabel.Text = ""

            Me.LabelTarget(i) = targetLabel
        Next

        ' equip the Marker sign
        Dim Enablecount As Integer = 0
        labelLen = 36   ' Actual value: 9 [mm] = 36[pixel]
        ' Each marker label gets mouse handlers for dragging; IsMovable decides at run time
        ' whether a drag is allowed.
        For i As Integer = 0 To Me.LabelMarker.Count - 1 Step 1
            Dim bmp As Bitmap = BitmapMaker.CreateMarkerCal(Me.SysInfo, labelLen)
            BitmapEx.Transparent(bmp, 0.5, False)

            Dim markerLabel As New Label
            markerLabel.Parent = PictureImage
            markerLabel.BackColor = Color.Transparent
            markerLabel.ForeColor = Color.White
            markerLabel.AutoSize = False
            markerLabel.Size = New Size(labelLen, labelLen)
            markerLabel.Image = bmp
            ' The number shown is one more than the count of earlier iterations whose
            ' VisibleMarker(i + 1) was True. Example: if VisibleMarker(1) is False and
            ' VisibleMarker(2) is True, the first three labels read 1, 1 and 2.
            markerLabel.Text = (Enablecount + 1).ToString()
            markerLabel.TextAlign = ContentAlignment.MiddleCenter
            markerLabel.Font = New System.Drawing.Font("", 8, FontStyle.Bold)
            AddHandler markerLabel.MouseDown, AddressOf Me.LabelMarker_MouseDown
            AddHandler markerLabel.MouseUp, AddressOf Me.LabelMarker_MouseUp
            AddHandler markerLabel.MouseMove, AddressOf Me.LabelMarker_MouseMove

            Me.LabelMarker(i) = markerLabel

            If True = CalInfo.VisibleMarker(i + 1) Then
                Enablecount += 1
            End If
        Next

        ' The four empty slots declared for this array are replaced by the four designer labels in
        ' marker order, so index i always refers to marker i's position text.
        Me.LabelMarkerPos = New Label() {Me.LabelMarkerPos1, _
                                         Me.LabelMarkerPos2, _
                                         Me.LabelMarkerPos3, _
                                         Me.LabelMarkerPos4}

        ' The button starts disabled and in the Adjust state; Load or a successful project load
        ' enables it.
        Me.ButtonCalibPos.Enabled = False
        Me.ButtonCalibPos.Text = Me.ButtonCalibPosAdjust

        ' initialize overlay PictureBox
        Me.PictureOverlay.Parent = PictureImage
        ' The overlay fills PictureImage above the background and carries the direction mark from
        ' DrawStillOverlay. The trim handlers also listen to its mouse events, because it covers
        ' the picture.
        Me.PictureOverlay.Dock = DockStyle.Fill
        Me.PictureOverlay.BackColor = Color.Transparent
        Me.DrawStillOverlay()

    End Sub

    ''' <summary>
    ''' Set Data
    ''' </summary>
    ''' <param name="Info">Calibration information</param>
    Private Sub SetData(ByVal Info As CalibrationInfo)
        ' The background comes from the saved calibration data. BackgroundImageRaw keeps a
        ' separate clone so the reset menu can undo a trim.
        Dim tmpBmp = Info.BackgroundImage

        '1. Set Background Image
        Me.SetBackgroundImage(tmpBmp)
        BackgroundImageRaw = CalBackgroundImage.Clone

        '2. Calculate display ratio and rectangle
        Dim Ratio As Double
        Dim Rect As Rectangle
        Me.CalculateBackgroundDisplayRatioRange(Ratio, Rect)

        '3. Set marker
        Dim NumVisibleMarker As Integer = 0
        ' Each marker's stored pixel position is mapped into PictureImage and the label is centred
        ' on it. Example: with Ratio 0.5, Rect.X 40 and PosX 200, the centre is at x 140 and a
        ' 36-pixel label gets Left 122. The axis values go into MarkerPositionX/Y/Z, which
        ' GetAxesData edits and GetData writes back.
        For i As Integer = 0 To Info.Markers.Count - 1
            Dim MarkerInfo = Info(i)
            Dim SetPosX As Integer = Rect.X + MarkerInfo.PosX * Ratio
            Dim SetPosY As Integer = Rect.Y + MarkerInfo.PosY * Ratio
            Dim TopPos As Integer = SetPosY - (Me.LabelMarker(i).Height / 2)
            Dim LeftPos As Integer = SetPosX - (Me.LabelMarker(i).Width / 2)

            Me.LabelMarker(i).Location = New Point(LeftPos, TopPos)
            ' The position text is numbered from the count of visible markers before this one, so
            ' hidden markers are skipped in the numbering.
            Me.LabelMarkerPos(i).Text = Me.MarkerPosString(NumVisibleMarker, _
                                                           MarkerInfo.AxisX, _
                                                           MarkerInfo.AxisY, _
                                                           MarkerInfo.AxisZ)
            Me.LabelMarker(i).Visible = Info.VisibleMarker(i)
            Me.LabelMarkerPos(i).Visible = Info.VisibleMarker(i)

            Me.MarkerPositionX(i) = MarkerInfo.AxisX
            Me.MarkerPositionY(i) = MarkerInfo.AxisY
            Me.MarkerPositionZ(i) = MarkerInfo.AxisZ

            If True = Info.VisibleMarker(i + 1) Then
                NumVisibleMarker += 1
            End If
        Next

        Me.LabelTTPFile.Text = System.IO.Path.GetFileName(Info.TTPFilePath)

        Me.IsTransform = Info.IsTransform
        ' A new TransformLeftHandedXZ is built from the stored one, so changes made here reach
        ' Info only through GetData.
        Me.TransformXZ = New TransformLeftHandedXZ(Info.TransformXZ)
        If Me.IsTransform = True Then
            Me.LabelGP.Text = My.Resources.ResourceCommon.FormCalib09
            Me.LabelGP.ForeColor = Color.Red
        Else
            Me.LabelGP.Text = My.Resources.ResourceCommon.FormCalib10
            Me.LabelGP.ForeColor = Color.Black
        End If

        ' With two calibration points, the position labels at indices 1 and 2 move to LayoutCalib
        ' column 6, rows 3 and 2 respectively.
        If Info.CalibrationPoints = 2 Then
            Me.LayoutCalib.SetCellPosition(Me.LabelMarkerPos(1), New TableLayoutPanelCellPosition(6, 3))
            Me.LayoutCalib.SetCellPosition(Me.LabelMarkerPos(2), New TableLayoutPanelCellPosition(6, 2))
        End If

        ' Both targets start at the origin. The working target stays hidden until a successful
        ' measurement moves and shows it.
        Me.LabelTarget(0).Location = New Point(0, 0)
        Me.LabelTarget(1).Location = New Point(0, 0)

        Me.LabelTarget(1).Visible = False
        Me.PictureImage.Refresh()

    End Sub

    ''' <summary>
    ''' Get Data
    ''' </summary>
    ''' <param name="Info">Calibration information</param>
    Private Sub GetData(ByRef Info As CalibrationInfo)

        ' Inverse of the SetData mapping: each label's centre becomes image pixels again. With
        ' Ratio 0.5 and Rect.X 40, a 36-pixel label at Left 122 has its centre at 140, giving PosX
        ' (140 - 40) / 0.5 = 200. The loop bound comes from CalInfo even when Info is a different
        ' object, so Info must have at least as many markers.
        Dim Ratio As Double
        Dim Rect As Rectangle
        Me.CalculateBackgroundDisplayRatioRange(Ratio, Rect)

        Dim PicLeft As Integer
        Dim PicTop As Integer
        For i As Integer = 0 To Me.CalInfo.Markers.Count - 1
            PicLeft = Me.LabelMarker(i).Left + Me.LabelMarker(i).Width / 2
            PicTop = Me.LabelMarker(i).Top + Me.LabelMarker(i).Height / 2

            Dim px As Integer = CInt((PicLeft - Rect.X) / Ratio)
            Dim py As Integer = CInt((PicTop - Rect.Y) / Ratio)

            Info(i).Number = i + 1
            Info(i).PosX = px
            Info(i).PosY = py
            Info(i).AxisX = Me.MarkerPositionX(i)
            Info(i).AxisY = Me.MarkerPositionY(i)
            Info(i).AxisZ = Me.MarkerPositionZ(i)
        Next

        ' The transform is passed on as a new instance, so Info and the form do not share one
        ' object.
        Info.IsTransform = Me.IsTransform
        Info.TransformXZ = New TransformLeftHandedXZ(Me.TransformXZ)

        ' Info's stored background is released and filled again from CalBackgroundImage through
        ' the BitmapEx helpers. Info therefore ends up with the picture currently on screen,
        ' including any trim.
        Dim tmpBmp = Info.BackgroundImage
        BitmapEx.DisposeBitmap(tmpBmp)
        Info.BackgroundImage = tmpBmp
        BitmapEx.Copy(CalBackgroundImage, tmpBmp)
        Info.BackgroundImage = tmpBmp

    End Sub

    ''' <summary>
    ''' Update marker position
    ''' </summary>
    Private Sub UpdateMarkerPosition()

        ' Get the size of a picture disp
        Dim Ratio As Double
        ' Same mapping as in SetData but read from CalInfo, with no change to visibility or the
        ' axis arrays. It relies on CalInfo's pixel positions being current, which is why marker
        ' mouse-up and SafeMarkersPosition update them beforehand.
        Dim Rect As Rectangle
        Me.CalculateBackgroundDisplayRatioRange(Ratio, Rect)

        '[Reference] Form Load
        ' Set up a background image
        ' Set Marker

        Dim NumVisibleMarker As Integer = 0
        For i As Integer = 0 To CalInfo.Markers.Count - 1
            Dim marker As MarkerPointInfo = CalInfo(i)
            Dim SetPosX As Integer = Rect.X + marker.PosX * Ratio
            Dim SetPosY As Integer = Rect.Y + marker.PosY * Ratio
            Dim LeftPos As Integer = SetPosX - (Me.LabelMarker(i).Width / 2)
            Dim TopPos As Integer = SetPosY - (Me.LabelMarker(i).Height / 2)

            Me.LabelMarker(i).Location = New Point(LeftPos, TopPos)
            Me.LabelMarkerPos(i).Text = Me.MarkerPosString(NumVisibleMarker, _
                                                           marker.AxisX, _
                                                           marker.AxisY, _
                                                           marker.AxisZ)
            If True = Me.CalInfo.VisibleMarker(i + 1) Then
                NumVisibleMarker += 1
            End If
        Next

        Me.PictureImage.Refresh()
    End Sub

    ''' <summary>
    ''' Mouse Down Event of Marker Label
    ''' </summary>
    Private Sub LabelMarker_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' A drag starts only on a left press while markers are unlocked. DragDiffPoint records the
        ' grab point in the label's own coordinates.
        If True = Me.IsMovable Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Me.IsDragging = True
                Me.DragDiffPoint = New Point(e.X, e.Y)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mouse Up Event of Marker Label
    ''' </summary>
    Private Sub LabelMarker_MouseUp(ByVal sender As Object, ByVal e As Windows.Forms.MouseEventArgs)
        ' Ending a drag writes every label position back into CalInfo, so a later resize places
        ' the markers where they were dropped.
        If True = Me.IsMovable Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Me.IsDragging = False
                Me.GetData(Me.CalInfo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mouse move Event of Marker Label
    ''' </summary>
    Private Sub LabelMarker_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Hidden marker labels cannot be dragged.
        If True = Me.IsMovable Then
            If Not sender.Visible Then
                Exit Sub
            End If

            If True = Me.IsDragging Then
                ' The new location keeps the grab point under the cursor: the current location,
                ' plus the mouse position inside the label, minus the offset recorded on
                ' mouse-down. Because sender is an Object, Location, Width and Visible are
                ' resolved late-bound.
                Dim x As Integer = sender.Location.X + e.X - Me.DragDiffPoint.X
                Dim y As Integer = sender.Location.Y + e.Y - Me.DragDiffPoint.Y

                Dim w As Integer = sender.Width
                Dim pw As Integer = Me.PictureImage.ClientSize.Width - sender.Width
                Dim ph As Integer = Me.PictureImage.ClientSize.Height - sender.Height
                ' The label may overhang each edge by half its width, so its centre can reach
                ' every edge of PictureImage but no further. Example: client width 800 and label
                ' width 36 give Left -18 and Right 782, which means centres from 0 to 800. The
                ' vertical limits also use the width, which equals the height for these square
                ' labels.
                Dim chkArea As Rectangle = New Rectangle(CInt(-w / 2), CInt(-w / 2), pw + w, ph + w)
                If x < chkArea.Left Then
                    x = chkArea.Left
                End If
                If x > chkArea.Right Then
                    x = chkArea.Right
                End If
                If y < chkArea.Top Then
                    y = chkArea.Top
                End If
                If y > chkArea.Bottom Then
                    y = chkArea.Bottom
                End If
                sender.Location = New Point(x, y)
                sender.Refresh()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Target object(Label) does not pass the index
    ''' </summary>
    ''' <returns>
    ''' Success: Marker index<br/>
    ''' Failure: 0
    ''' </returns>
    Private Function SearchMarker(ByVal obj As Label) As Integer
        ' Labels are matched by reference with Is.
        Dim index As Integer = 0
        For i As Integer = 0 To LabelMarker.Count - 1
            If obj Is LabelMarker(i) Then
                index = i
                Exit For
            End If
        Next
        Return index
    End Function

    ''' <summary>
    ''' Create position screen display string
    ''' </summary>
    ''' <returns>Position screen display string</returns>
    Private Function MarkerPosString(ByVal idx As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double) As String
        Dim PosStr As String
        ' Builds four CRLF-terminated lines: the marker caption from the resource format with idx
        ' + 1, then X, Y and Z with three decimals and a mm unit. Example: idx 0 and x 12.3456
        ' give caption number 1 and 12.346 for X.
        Dim LabelStr As String = String.Format(My.Resources.ResourceCommon.FormCalib13, _
                                               idx + 1) + Chr(13) + Chr(10)
        Dim XStr As String = String.Format(ChrW(&H3000) + "X: {0:0.000} mm", x) + Chr(13) + Chr(10)
        Dim YStr As String = String.Format(ChrW(&H3000) + "Y: {0:0.000} mm", y) + Chr(13) + Chr(10)
        Dim ZStr As String = String.Format(ChrW(&H3000) + "Z: {0:0.000} mm", z) + Chr(13) + Chr(10)

        PosStr = String.Format("{0}{1}{2}{3}", LabelStr, XStr, YStr, ZStr)

        Return PosStr
    End Function

    ''' <summary>
    ''' Calculate background image display ratio and display range
    ''' </summary>
    ''' <param name="DispRatio">ratio of the background image when it is displayed in the PictureImage control</param>
    ''' <param name="DispRect">area of the background image from it is displayed in the PictureImage control</param>
    Private Sub CalculateBackgroundDisplayRatioRange(ByRef DispRatio As Double, ByRef DispRect As Rectangle)

        ' Callers treat the ratio as the image-to-screen scale and the rectangle's X and Y as the
        ' screen position of the image's top-left corner. The marker, target and trim conversions
        ' in this form all go through this method, so they agree with one another.
        Dim SrcSize As Size = CalBackgroundImage.Size
        Dim DstSize As Size = PictureImage.ClientSize
        Tools.CalculateCenterFitImageInfo(SrcSize, DstSize, DispRatio, DispRect)
    End Sub

    ''' <summary>
    ''' Set background image
    ''' </summary>
    Private Sub SetBackgroundImage(ByVal bmp As Bitmap)
        ' The current background is released first. Callers dispose their own bitmap afterwards
        ' and keep using CalBackgroundImage; SetData instead passes the image held by the
        ' calibration data.
        BitmapEx.DisposeBitmap(CalBackgroundImage)
        BitmapEx.Copy(bmp, CalBackgroundImage)
    End Sub

    ''' <summary>
    ''' shooting start
    ''' </summary>
    Private Sub CaptureStart()
        ' Only in live mode: the camera is reopened under its current model name at PictSize and
        ' then streams into PictureCamera. BtnZoomMon changes PictSize and calls this again, which
        ' is how a new resolution takes effect.
        If True = Me.PlugWebCam.LiveMode() Then
            Dim preModelName As String = Me.PlugWebCam.ModelName
            Me.PlugWebCam.ReOpen(preModelName, PictSize, Me.PlugWebCam.LiveMode)
            Me.PlugWebCam.CaptureStart(Me.PictureCamera)
        End If
    End Sub

    ''' <summary>
    ''' shooting end
    ''' </summary>
    Private Sub CaptureEnd()
        ' Closes the web camera only in live mode, matching CaptureStart.
        If True = Me.PlugWebCam.LiveMode() Then
            Me.PlugWebCam.Close()
        End If
    End Sub

    ''' <summary>
    ''' Display position in the status bar
    ''' </summary>
    ''' <param name="success">Whether the measurement succeeded</param>
    ''' <param name="Pos">Measured position</param>
    Private Sub DispPosition(ByVal success As Boolean, Optional ByVal Pos As Position = Nothing)
        ' A failure shows dashes, and success with no position leaves the previous text in place.
        ' Each value is right-aligned in 9 characters with three decimals; for example, 12.3456
        ' becomes three spaces followed by 12.346.
        If True = success Then
            If Pos IsNot Nothing Then
                Me.StatusLabelX.Text = String.Format("X:{0,9:0.000}", Pos.Xmm)
                Me.StatusLabelY.Text = String.Format("Y:{0,9:0.000}", Pos.Ymm)
                Me.StatusLabelZ.Text = String.Format("Z:{0,9:0.000}", Pos.Zmm)
            End If
        Else
            Me.StatusLabelX.Text = "X: ---"
            Me.StatusLabelY.Text = "Y: ---"
            Me.StatusLabelZ.Text = "Z: ---"
        End If
    End Sub

    ''' <summary>
    ''' Move measurement target
    ''' </summary>
    Private Sub MoveTarget(ByVal success As Boolean, ByVal Pos As Position)

        If True = success Then
            Dim x As Double
            Dim y As Double

            x = 0.0
            y = 0.0
            ' The surface decides which two measured axes become the map's horizontal and
            ' vertical: X/Y, Y/Z or X/Z. Any other surface leaves both values at 0.
            Select Case Me.SurfaceValue
                Case WM9500.AreaInfo.SurfaceType.XY
                    x = Pos.Xmm
                    y = Pos.Ymm
                Case WM9500.AreaInfo.SurfaceType.YZ
                    x = Pos.Ymm
                    y = Pos.Zmm
                Case WM9500.AreaInfo.SurfaceType.XZ
                    x = Pos.Xmm
                    y = Pos.Zmm
            End Select

            ' Convert to image coordinates
            Dim imgSize As Size = Me.CalBackgroundImage.Size()
            ' GetMapPosition turns the surface coordinates into a pixel in the background image.
            ' The same image-to-screen mapping used for the markers then centres both targets on
            ' that pixel.
            Dim cpoint As Point = Me.CalInfo.GetMapPosition(Me.SurfaceValue, x, y, imgSize)

            ' Get display ratio and range
            Dim working As Double
            Dim rect As Rectangle
            Me.CalculateBackgroundDisplayRatioRange(working, rect)

            ' Move target labels
            For i As Integer = 0 To 1
                Dim PosX As Integer = rect.X + cpoint.X * working
                Dim PosY As Integer = rect.Y + cpoint.Y * working
                Dim LeftPos As Integer = PosX - (Me.LabelTarget(i).Width / 2)
                Dim TopPos As Integer = PosY - (Me.LabelTarget(i).Height / 2)

                Me.LabelTarget(i).Location = New Point(LeftPos, TopPos)
            Next
        End If
        ' The idle target is hidden after every call. Only the working target is shown, and only
        ' while measurement succeeds.
        Me.LabelTarget(0).Visible = False
        Me.LabelTarget(1).Visible = success

    End Sub

#End Region

#Region "Measure"
    ''' <summary>
    '''  Acquisition of location information
    ''' </summary>
    ''' <returns>
    ''' True:success<br/>
    ''' false:failure
    ''' </returns>
    Private Function GetAxesData(ByVal cinfo As CalibrationInfo) As Boolean
        ' Live measurement and the tracking indicator are paused while the measurement dialogs use
        ' the stereo camera. Both are restored at the end, whatever the outcome.
        Me.TimerMeasure.Enabled = False
        Me.LabelTrackable.Visible = False

        Dim success As Boolean = True

        ' Create and set form
        Dim axesForm As FormGetAxes_New
        ' The dialog receives the plugins and the current transform, and it is placed near the
        ' bottom-left of this form, 10 pixels above its lower edge.
        axesForm = New FormGetAxes_New(PlugDio, PlugStereoCam, Me.TransformXZ)
        axesForm.StartPosition = FormStartPosition.Manual
        axesForm.Location = New Point(5, Me.Size.Height - axesForm.Size.Height - 10)

        ' Save Value
        Dim preX(MarkerNum - 1) As Double
        Dim preY(MarkerNum - 1) As Double
        Dim preZ(MarkerNum - 1) As Double
        ' Work is done on copies of the axis arrays, so a cancel or a rejected point leaves
        ' MarkerPositionX/Y/Z unchanged. The copies are written back only when the whole sequence
        ' succeeds.
        Array.Copy(Me.MarkerPositionX, preX, MarkerNum)
        Array.Copy(Me.MarkerPositionY, preY, MarkerNum)
        Array.Copy(Me.MarkerPositionZ, preZ, MarkerNum)

        '  Get the position information
        Dim SubCalIndex As Integer = 0
        ' Each visible marker is measured in turn. The dialog is prefilled with the previous value
        ' and titled with a running count of visible markers. A cancel or a point that fails
        ' CheckPositionValid stops the loop at once, and points already measured in this run are
        ' discarded with it.
        For i As Integer = 0 To MarkerNum - 1
            If CalInfo.VisibleMarker(i) = True Then
                axesForm.Title = String.Format(My.Resources.ResourceCommon.FormCalib14, SubCalIndex + 1)
                axesForm.CalBallNum = Me.CalInfo.BallNum
                axesForm.SetData(preX(i), preY(i), preZ(i))
                axesForm.ShowDialog()
                If False = axesForm.ResultOkay Then
                    success = False
                    Exit For
                Else
                    preX(i) = axesForm.AxisX
                    preY(i) = axesForm.AxisY
                    preZ(i) = axesForm.AxisZ
                End If

                ' This text is temporary. After the commit, the loop below rewrites the visible
                ' markers' text from the committed arrays, so on failure the old values return.
                Me.LabelMarkerPos(i).Text = Me.MarkerPosString(SubCalIndex, preX(i), preY(i), preZ(i))

                If False = CheckPositionValid(i, preX, preZ) Then
                    success = False
                    Exit For
                End If

                Wait.bj(100)
                SubCalIndex += 1
            End If
        Next

        If True = success Then
            ' The measured span between markers 0 and 2 must be in proportion to cinfo's marker
            ' rectangle. For example, a span of 200 in X over a MarkerRect width of 400 gives 0.5,
            ' which is accepted only between CalinfoVal_min and CalinfoVal_max; the same test runs
            ' on Z against the height. Indices 0 and 2 are used regardless of visibility.
            Dim RateWidth As Double = (preX(2) - preX(0)) / cinfo.MarkerRect.Width
            Dim RateHight As Double = (preZ(2) - preZ(0)) / cinfo.MarkerRect.Height
            If RateWidth < Me.AppInfoValue.CalinfoVal_min _
            OrElse Me.AppInfoValue.CalinfoVal_max < RateWidth Then
                success = False
            End If
            If RateHight < Me.AppInfoValue.CalinfoVal_min _
            OrElse Me.AppInfoValue.CalinfoVal_max < RateHight Then
                success = False
            End If
        End If

        axesForm.Dispose()

        If True = success Then
            Array.Copy(preX, Me.MarkerPositionX, MarkerNum)
            Array.Copy(preY, Me.MarkerPositionY, MarkerNum)
            Array.Copy(preZ, Me.MarkerPositionZ, MarkerNum)
        End If

        SubCalIndex = 0
        For i As Integer = 0 To MarkerNum - 1
            If CalInfo.VisibleMarker(i) = True Then
                Me.LabelMarkerPos(i).Text = Me.MarkerPosString(SubCalIndex, _
                                                               Me.MarkerPositionX(i), _
                                                               Me.MarkerPositionY(i), _
                                                               Me.MarkerPositionZ(i))
                SubCalIndex += 1
            End If
        Next

        Me.TimerMeasure.Enabled = True
        Me.LabelTrackable.Visible = True

        Return success
    End Function

    ''' <summary>
    ''' Check validity of position
    ''' </summary>
    ''' <param name="i">Current acquisition position index</param>
    ''' <param name="PosX">X-axis placement position</param>
    ''' <param name="PosZ">Z-axis placement position</param>
    ''' <returns>
    ''' True:accepted<br/>
    ''' False:denied
    ''' </returns>
    Private Function CheckPositionValid(ByVal i As Integer, ByVal PosX() As Double, ByVal PosZ() As Double) As Boolean
        ' Each point is checked against earlier ones as it arrives. The test fits the corner order
        ' SafeMarkersPosition sets up: 0 bottom-left, 1 top-left, 2 top-right and 3 bottom-right
        ' in the image.
        Dim res As Boolean = True

        Select Case Me.CalInfo.CalibrationPoints()
            ' With two points, only the third slot is checked; it must be strictly greater than
            ' the first in both X and Z. Example: (0, 0) followed by (100, 50) passes, while an
            ' equal X fails.
            Case 2
                If i = 2 Then
                    If PosX(2) <= PosX(0) Then
                        res = False
                    End If
                    If PosZ(2) <= PosZ(0) Then
                        res = False
                    End If
                End If
                If False = res Then
                    MessageBox.Show(My.Resources.ResourceCommon.FormCalib15 + vbCrLf + My.Resources.ResourceCommon.FormCalib16, _
                                    My.Resources.ResourceCommon.FormCalib18, _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Information)
                End If
            ' With four points, point 1 needs a higher Z than point 0, point 2 a higher X than
            ' point 1, and point 3 a lower Z than point 2; ties fail. Any other point count passes
            ' with no message.
            Case 4
                If i = 1 And PosZ(1) <= PosZ(0) Then
                    res = False
                End If
                If i = 2 And PosX(2) <= PosX(1) Then
                    res = False
                End If
                If i = 3 And PosZ(3) >= PosZ(2) Then
                    res = False
                End If
                If False = res Then
                    MessageBox.Show(My.Resources.ResourceCommon.FormCalib15 + vbCrLf + My.Resources.ResourceCommon.FormCalib17, _
                                    My.Resources.ResourceCommon.FormCalib18, _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Information)
                End If
            Case Else
        End Select
        Return res
    End Function

    ''' <summary>
    ''' Set Grand Plane
    ''' </summary>
    Private Sub SetGrandPlane()
        ' Uses the same pause and restore as GetAxesData. The dialog gets no transform, so the
        ' three points go into Po, Pa and Pb in order, each prompt titled from its own resource
        ' string.
        Me.TimerMeasure.Enabled = False
        Me.LabelTrackable.Visible = False

        Dim success As Boolean = True

        ' Create and set form
        Dim axesForm As FormGetAxes_New
        axesForm = New FormGetAxes_New(PlugDio, PlugStereoCam, Nothing)
        axesForm.StartPosition = FormStartPosition.Manual
        axesForm.Location = New Point(5, Me.Size.Height - axesForm.Size.Height - 10)

        ' Get Loc
        Dim Po As New XYZ
        Dim Pa As New XYZ
        Dim Pb As New XYZ
        Dim tstr As String = ""
        For i As Integer = 0 To 2
            If i = 0 Then
                tstr = My.Resources.ResourceCommon.FormCalib19
            End If
            If i = 1 Then
                tstr = My.Resources.ResourceCommon.FormCalib20
            End If
            If i = 2 Then
                tstr = My.Resources.ResourceCommon.FormCalib21
            End If
            axesForm.Title = tstr
            axesForm.CalBallNum = Me.CalInfo.BallNum

            axesForm.ShowDialog()
            If True = axesForm.ResultOkay Then
                If i = 0 Then
                    Po.x = axesForm.AxisX
                    Po.y = axesForm.AxisY
                    Po.z = axesForm.AxisZ
                End If
                If i = 1 Then
                    Pa.x = axesForm.AxisX
                    Pa.y = axesForm.AxisY
                    Pa.z = axesForm.AxisZ
                End If
                If i = 2 Then
                    Pb.x = axesForm.AxisX
                    Pb.y = axesForm.AxisY
                    Pb.z = axesForm.AxisZ
                End If
            Else
                success = False
                Exit For
            End If

            Wait.bj(100)
        Next

        axesForm.Dispose()

        ' SetPoPaPb decides whether the three points form a usable frame, and only then does the
        ' form switch the transform on with a copy of it. A rejected set shows a message, and a
        ' cancelled capture changes nothing; in both cases the previous transform and IsTransform
        ' remain.
        If True = success Then
            Dim transform As New TransformLeftHandedXZ
            If True = transform.SetPoPaPb(Po, Pa, Pb) Then
                Me.IsTransform = True
                Me.TransformXZ = New TransformLeftHandedXZ(transform)
            Else
                MessageBox.Show(My.Resources.ResourceCommon.FormCalib22)
            End If
        End If

        Me.TimerMeasure.Enabled = True
        Me.LabelTrackable.Visible = True
    End Sub

#End Region

#Region "Mouse Click"
    ''' <summary>
    ''' Trimming process
    ''' </summary>
    ''' <param name="bmp">Cut target bitmap</param>
    ''' <param name="rect">Cutting range</param>
    ''' <returns>Cutting completed Bitmap</returns>
    Private Function TrimBitMap(ByVal bmp As Bitmap, ByVal rect As Rectangle) As Bitmap
        ' Copies rect, given in bmp's pixels, into a new bitmap of the same size, and the caller
        ' keeps bmp. A zero width or height would make the Bitmap constructor throw. The trim menu
        ' acts only after a selection of at least 2 pixels in each direction.
        Dim w As Integer = rect.Width
        Dim h As Integer = rect.Height
        Dim trimmed As New Bitmap(w, h)                                     ' trimming Ex Bitmap
        Dim dstRect As New Rectangle(0, 0, w, h)      ' Ex drawing range
        Dim g As Graphics = Graphics.FromImage(trimmed)
        g.DrawImage(bmp, dstRect, rect, GraphicsUnit.Pixel)                 ' drawing
        g.Dispose()

        Return trimmed
    End Function

    ''' <summary>
    ''' image size adjustment
    ''' </summary>
    ''' <param name="bmp">target image:bmp</param>
    Public Shared Sub AdaptBmpSize(ByRef bmp As Bitmap)
        ' Scales so the longer side lies within 800..1280 and keeps the aspect ratio. Examples:
        ' 1920x1080 becomes 1280x720, 640x480 becomes 800x600, and 1000x700 is left as is. A
        ' bitmap that is replaced is disposed.
        Dim L_max As Integer = 1280     'max size
        Dim L_min As Integer = 800      'minimum size
        Dim Length As Integer = Math.Max(bmp.Width, bmp.Height)
        Dim Rnew As Double          'new ratio
        If Length > L_max Then
            Rnew = L_max / Length
        ElseIf Length < L_min Then
            Rnew = L_min / Length
        Else
            Exit Sub
        End If
        ' The new sides are rounded by the implicit Double-to-Integer conversion. Example:
        ' 1366x768 gives ratio 1280 / 1366, about 0.937, so 768 becomes 719.6 and rounds to 720.
        Dim L_new As Integer = bmp.Width * Rnew
        Dim H_new As Integer = bmp.Height * Rnew

        Dim srcBitmap As Bitmap = bmp
        Dim srcRect As New Rectangle(0, 0, bmp.Width, bmp.Height)
        Dim trimmed As New Bitmap(L_new, H_new)                                                     ' trimming Ex Bitmap
        Dim dstRect As New Rectangle(0, 0, L_new, H_new)      ' Ex drawing range
        Dim g As Graphics = Graphics.FromImage(trimmed)
        g.DrawImage(srcBitmap, dstRect, srcRect, GraphicsUnit.Pixel)                 ' drawing
        g.Dispose()
        srcBitmap.Dispose()
        ' Because bmp is ByRef, this assignment reaches the caller, which then holds the only
        ' reference to the resized bitmap.
        bmp = trimmed

    End Sub

    ''' <summary>
    ''' right-click menu start trimming click event
    ''' </summary>
    Private Sub ToolStripMenuItemStartTrim_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemStartTrim.Click
        ' Mode 1 waits for the first click. The context menu is removed until the selection ends.
        Me.MouseClickMode = 1
        Me.Cursor = Cursors.Cross
        Me.PictureImage.ContextMenuStrip = Nothing
    End Sub

    ''' <summary>
    ''' right-click menu reset click event
    ''' </summary>
    Private Sub ToolStripMenuItemResetBackgroundImage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemResetBackgroundImage.Click
        ' Reset restores the untrimmed picture from BackgroundImageRaw and disables its own menu
        ' entry until the next trim; marker pixel positions are left as they are. Clearing
        ' TrimRect's size is what BtnZoomMon checks before passing the background as a preview.
        If Not IsNothing(Me.BackgroundImageRaw) Then
            Me.SetBackgroundImage(Me.BackgroundImageRaw)
            Me.PictureImage.Refresh()
            Me.ToolStripMenuItemResetBackgroundImage.Enabled = False
        End If
        With Me.TrimRect
            .Width = 0
            .Height = 0
        End With
    End Sub

    ''' <summary>
    ''' PictureImage mouse-up event
    ''' </summary>
    Private Sub PictureImage_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PictureImage.MouseUp, PictureOverlay.MouseUp
        ' Trim selection is click, move, click rather than press and drag. The first button
        ' release (mode 1) fixes the start point in image pixels and enters mode 2, and which
        ' button was released is not checked. Example: e.X 140 with Rect.X 40 and Ratio 0.5 gives
        ' x 200.
        If Me.MouseClickMode = 1 Then
            Dim Ratio As Double
            Dim Rect As Rectangle
            Me.CalculateBackgroundDisplayRatioRange(Ratio, Rect)
            Dim x As Integer = (e.X - Rect.X) / Ratio
            Dim y As Integer = (e.Y - Rect.Y) / Ratio
            'Start point of trimming
            Me.PtStart = New Point(x, y)
            Me.TrimRect = New Rectangle(x, y, 0, 0)
            Me.MouseClickMode = 2
        ElseIf Me.MouseClickMode = 2 Then
            ' The second release ends the selection. A rectangle of 1 pixel or less in either
            ' direction is dropped and menu A returns; otherwise mode 3 shows menu B at the cursor
            ' to trim or cancel.
            Me.Cursor = Cursors.Default
            If Me.TrimRect.Width <= 1 Or _
                Me.TrimRect.Height <= 1 Then
                Me.PictureImage.ContextMenuStrip = Me.ContextMenuStripTrimA
                Me.MouseClickMode = 0
                Me.PictureImage.Refresh()
            Else
                Me.MouseClickMode = 3
                Me.PictureImage.ContextMenuStrip = Me.ContextMenuStripTrimB
                Me.ContextMenuStripTrimB.Show(Me.PictureImage, e.Location)
            End If
        End If

    End Sub

    ''' <summary>
    ''' PictureImage mouse move event
    ''' </summary>
    Private Sub PictureImage_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PictureImage.MouseMove, PictureOverlay.MouseMove
        ' In mode 2 the rectangle is rebuilt from the fixed start and the current point, so its
        ' width and height stay non-negative whichever way the cursor moves. Example: start (200,
        ' 100) and cursor (150, 160) give X 150, Y 100, width 50 and height 60.
        If Me.MouseClickMode = 2 Then
            Dim Ratio As Double
            Dim Rect As Rectangle
            Me.CalculateBackgroundDisplayRatioRange(Ratio, Rect)
            Dim x As Integer = (e.X - Rect.X) / Ratio
            Dim y As Integer = (e.Y - Rect.Y) / Ratio

            If x > Me.PtStart.X Then
                Me.TrimRect.X = Me.PtStart.X
                Me.TrimRect.Width = x - Me.PtStart.X
            Else
                Me.TrimRect.X = x
                Me.TrimRect.Width = Me.PtStart.X - x
            End If

            If y > Me.PtStart.Y Then
                Me.TrimRect.Y = Me.PtStart.Y
                Me.TrimRect.Height = y - Me.PtStart.Y
            Else
                Me.TrimRect.Y = y
                Me.TrimRect.Height = Me.PtStart.Y - y
            End If

            Me.PictureImage.Refresh()

        End If

    End Sub

    ''' <summary>
    ''' right-click menu Trimming complete click event
    ''' </summary>
    Private Sub ToolStripMenuItemTrimArea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemTrimArea.Click

        ' Only a finished selection is applied. The region is cut from the shown background,
        ' resized by AdaptBmpSize and made the new background, and the markers return to the
        ' corner defaults. BackgroundImageRaw is not touched, so the reset entry can still restore
        ' the untrimmed picture.
        If 3 <= Me.MouseClickMode Then
            Me.MouseClickMode = 0
            Dim trimmedBmp = Me.TrimBitMap(Me.CalBackgroundImage, Me.TrimRect)
            AdaptBmpSize(trimmedBmp)
            Me.SetBackgroundImage(trimmedBmp)
            trimmedBmp.Dispose()
            Me.SafeMarkersPosition()
            IsImageReloaded = True
            Me.PictureImage.Refresh()
            Me.PictureImage.ContextMenuStrip = Me.ContextMenuStripTrimA
            Me.ToolStripMenuItemResetBackgroundImage.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' right-click menu Trimming cancel click event
    ''' </summary>
    Private Sub ToolStripMenuItemTrimCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemTrimCancel.Click
        ' Leaving modes 2 and 3 removes the selection from the screen, but TrimRect itself keeps
        ' its size.
        Me.MouseClickMode = 0
        Me.PictureImage.Refresh()
        Me.PictureImage.ContextMenuStrip = Me.ContextMenuStripTrimA
    End Sub

    ''' <summary>
    ''' Set default Calibration Point after trimming.
    ''' Keep a margin of 30 pixels
    ''' </summary>
    Private Sub SafeMarkersPosition()
        ' Places the four markers 30 pixels in from the image corners: 0 bottom-left, 1 top-left,
        ' 2 top-right and 3 bottom-right. Example: on an 800x600 image they land at (30, 570),
        ' (30, 30), (770, 30) and (770, 570). The values go straight into CalInfo, and the labels
        ' are then moved from there.
        Dim edgeMargin As Integer = 30
        Me.CalInfo(0).PosX = 0 + edgeMargin
        Me.CalInfo(0).PosY = CalBackgroundImage.Height - edgeMargin

        Me.CalInfo(1).PosX = 0 + edgeMargin
        Me.CalInfo(1).PosY = 0 + edgeMargin

        Me.CalInfo(2).PosX = CalBackgroundImage.Width - edgeMargin
        Me.CalInfo(2).PosY = 0 + edgeMargin

        Me.CalInfo(3).PosX = CalBackgroundImage.Width - edgeMargin
        Me.CalInfo(3).PosY = CalBackgroundImage.Height - edgeMargin

        Me.UpdateMarkerPosition()
    End Sub

#End Region

#Region "PictureCamera OverlayLine"
    ''' <summary>
    ''' draw default image
    ''' </summary>
    Private Sub DrawStillOverlay()
        ' Builds a bitmap at PictureImage's client size, lets Tools.DrawDirectionMark draw on it
        ' and hands it to the overlay through BitmapEx.SetImage. It runs again on resize, so the
        ' mark follows the picture size.
        If False = IsNothing(PictureOverlay) Then

            Dim w As Integer = PictureImage.ClientSize.Width
            Dim h As Integer = PictureImage.ClientSize.Height
            Dim bmp As Bitmap = New Bitmap(w, h)
            Tools.DrawDirectionMark(bmp)
            BitmapEx.SetImage(PictureOverlay, bmp)
        End If
    End Sub

    ''' <summary>
    '''  Adjust image display size
    ''' </summary>
    Private Sub AdjustPictureCameraArea()
        ' BaseSize starts at 960x720 and is passed to GetVideoSize; the code below treats the
        ' result as the video size. The video is fitted into PanelCamera and centred. Example: a
        ' panel of 800x600 and a video of 1920x1080 give ratio 0.4167, so the picture is 800x450
        ' at (0, 75).
        Dim BaseSize As Size = New Size(960, 720)
        Me.PlugWebCam.GetVideoSize(BaseSize)

        Dim dspVideoSize As New Size
        dspVideoSize = Me.GetDspVideoSize(Me.PanelCamera.ClientSize, BaseSize)
        Dim pictureX As Integer = (Me.PanelCamera.ClientSize.Width - dspVideoSize.Width) / 2
        Dim pictureY As Integer = (Me.PanelCamera.ClientSize.Height - dspVideoSize.Height) / 2
        Me.PictureCamera.Location = New Point(pictureX, pictureY)
        Me.PictureCamera.Size = dspVideoSize

        Me.PlugWebCam.ChangeCaptureSize(Me.PictureCamera)
    End Sub

    ''' <summary>
    ''' Get display image size
    ''' </summary>
    ''' <param name="ClientSize">Size of the container display image</param>
    ''' <param name="NormalVideoSize">Size of the original image</param>
    ''' <returns>Camera image display size</returns>
    ''' <remarks>Does not exceed the size of the display area and set the image size.</remarks>
    Private Function GetDspVideoSize(ByVal ClientSize As Size, ByVal NormalVideoSize As Size) As Size
        ' The smaller scale factor keeps the whole video inside the client area with its aspect
        ' ratio unchanged. Each side is at least 2 pixels, so even a collapsed panel yields a
        ' usable size.
        Dim ratio As Double = Math.Min(ClientSize.Width / NormalVideoSize.Width, ClientSize.Height / NormalVideoSize.Height)
        Dim w As Integer = NormalVideoSize.Width * ratio
        Dim h As Integer = NormalVideoSize.Height * ratio
        If w < 2 Then
            w = 2
        End If
        If h < 2 Then
            h = 2
        End If
        Return New Size(w, h)
    End Function

    ''' <summary>
    ''' Interconversion FromScreenPoint[x,y]->RatioPoint_01[x01,y01]
    ''' </summary>
    ''' <param name="Area">Size of the image display</param>
    ''' <param name="ClickPt">Clicked screen position</param>
    ''' <returns>position scale</returns>
    Private Function GetRatioPoint(ByVal Area As Size, ByVal ClickPt As Point) As PointF
        ' Screen pixels become fractions of the client size, so the rectangle survives resizes;
        ' for example, x 480 in a 960-wide box gives 0.5. In VB, / on Integers yields a Double, so
        ' a zero width gives infinity or NaN rather than an exception.
        Dim val01x As Single = ClickPt.X / Area.Width
        Dim val01y As Single = ClickPt.Y / Area.Height
        Return New PointF(val01x, val01y)
    End Function

    ''' <summary>
    ''' Gets empty image
    ''' </summary>
    ''' <param name="DspSize">Size of the image display</param>
    ''' <returns>Empty image</returns>
    Private Function CreateVideoOverlayEmptyImage(ByVal DspSize As Size) As Bitmap
        ' This black frame is the overlay used when no rectangle is defined; callers dispose it
        ' after SetOverlayImage.
        Dim bmp As New Bitmap(DspSize.Width, DspSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.Clear(Color.Black)
        g.Dispose()
        Return bmp
    End Function

    ''' <summary>
    ''' Gets the rectangle image
    ''' </summary>
    ''' <param name="DspSize">Size of the image display</param>
    ''' <param name="RatioRect">rectangle - ratio</param>
    ''' <param name="flgL">rectangle - left Line selection</param>
    ''' <param name="flgR">rectangle - right Line selection</param>
    ''' <param name="flgT">rectangle - top Line selection</param>
    ''' <param name="flgB">rectangle - bottom Line selection</param>
    ''' <returns>Rectangle image</returns>
    Private Function CreateVideoOverlayRectangleImage(ByVal DspSize As Size, _
                                                      ByRef RatioRect As RectangleF, _
                                                      ByVal flgL As Boolean, _
                                                      ByVal flgR As Boolean, _
                                                      ByVal flgT As Boolean, _
                                                      ByVal flgB As Boolean) As Bitmap
        ' The fractions in RatioRect are scaled back to this bitmap's pixels. Each side is drawn
        ' as a line across the whole image, blue when its flag is set and red otherwise.
        Dim bmp As Bitmap = New Bitmap(DspSize.Width, DspSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.Clear(Color.Black)

        Dim X1 As Single = bmp.Width * RatioRect.Left
        Dim X2 As Single = bmp.Width * RatioRect.Right
        Dim Y1 As Single = bmp.Height * RatioRect.Top
        Dim Y2 As Single = bmp.Height * RatioRect.Bottom

        Dim OrdinaryPen As New Pen(Color.Red, 1)
        Dim ActivePen As New Pen(Color.Blue, 1)
        Dim drawPen As Pen

        drawPen = CType(IIf(flgL = True, ActivePen, OrdinaryPen), Pen)
        g.DrawLine(drawPen, New PointF(X1, 0), New PointF(X1, bmp.Height))
        drawPen = CType(IIf(flgR = True, ActivePen, OrdinaryPen), Pen)
        g.DrawLine(drawPen, New PointF(X2, 0), New PointF(X2, bmp.Height))
        drawPen = CType(IIf(flgT = True, ActivePen, OrdinaryPen), Pen)
        g.DrawLine(drawPen, New PointF(0, Y1), New PointF(bmp.Width, Y1))
        drawPen = CType(IIf(flgB = True, ActivePen, OrdinaryPen), Pen)
        g.DrawLine(drawPen, New PointF(0, Y2), New PointF(bmp.Width, Y2))

        g.Dispose()

        Return bmp
    End Function

    ''' <summary>
    ''' The current position and compare the rectangle coordinates, determine the match
    ''' </summary>
    ''' <param name="current">current position</param>
    ''' <param name="target">target position</param>
    ''' <returns>
    ''' True:Consistency  False:Consistent No
    ''' </returns>
    Private Function CheckOnLine(ByVal current As Single, _
                               ByVal target As Single) As Boolean

        Dim result As Boolean = False
        ' The tolerance is 0.01 of the client size, about 9.6 pixels on either side of a line on a
        ' 960-pixel-wide picture.
        If Math.Abs(current - target) < 0.01 Then
            result = True
        End If

        Return result
    End Function


    ''' <summary>
    ''' Mouse Down Event
    '''         When the drag sign can hold of one - edge
    ''' </summary>
    Private Sub PictureCamera_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PictureCamera.MouseDown
        ' A left press depends on the stage. Stage 0 starts a new rectangle at the press point,
        ' and stage 1 sets the opposite corner. Stage 2 selects whichever sides lie within
        ' tolerance of the press, so that MouseMove can drag them. mLastRatioPoint is recorded
        ' here as the base for the drag delta.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            '  convert the Screen Point[xDisp, yDisp] to the Ratio Point[x01, y01] and set the mLastRatioPoint
            Dim n As PointF = Me.GetRatioPoint(Me.PictureCamera.ClientSize, e.Location)
            Me.mLastRatioPoint = n

            '  update mRatioRect[x01, y01, w01, h01] and Rectangle display
            If (Me.mOverlayLineStage = 0) Then
                Me.mRatioRect.Location = n
                Me.mRatioRect.Size = New SizeF(0, 0)
            End If
            If (Me.mOverlayLineStage = 1) Then
                Me.mRatioRect.Size = New SizeF(n.X - Me.mRatioRect.Location.X, n.Y - Me.mRatioRect.Location.Y)
            End If
            ' The overlay is redrawn without highlights on every left press, including stage 2,
            ' before the side flags are set.
            Dim b = Me.CreateVideoOverlayRectangleImage(Me.PictureCamera.ClientSize, _
                                                        Me.mRatioRect, _
                                                        False, False, False, False)
            Me.PlugWebCam.SetOverlayImage(b)
            b.Dispose()

            '  Update flags for drag sides of rect
            If (Me.mOverlayLineStage = 2) Then
                Me.mFlg_L = Me.CheckOnLine(n.X, Me.mRatioRect.Left)
                Me.mFlg_R = Me.CheckOnLine(n.X, Me.mRatioRect.Right)
                Me.mFlg_T = Me.CheckOnLine(n.Y, Me.mRatioRect.Top)
                Me.mFlg_B = Me.CheckOnLine(n.Y, Me.mRatioRect.Bottom)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Mouse Move Event
    '''         Drawing when drag one- side
    ''' </summary>
    Private Sub PictureCamera_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PictureCamera.MouseMove

        '  convert the Point on screen [xDisp, yDisp] to the ratio Point[x01, y01]
        Dim n As PointF = Me.GetRatioPoint(Me.PictureCamera.ClientSize, e.Location)

        ' Stage 2: no button pressed, highlight the line under the cursor
        If (0 = e.Button) Then
            ' With no button held in stage 2, the sides under the cursor are highlighted as a
            ' hover hint; the drag flags are not changed.
            If (Me.mOverlayLineStage = 2) Then
                Dim bL As Boolean = Me.CheckOnLine(n.X, Me.mRatioRect.Left)
                Dim bR As Boolean = Me.CheckOnLine(n.X, Me.mRatioRect.Right)
                Dim bT As Boolean = Me.CheckOnLine(n.Y, Me.mRatioRect.Top)
                Dim bB As Boolean = Me.CheckOnLine(n.Y, Me.mRatioRect.Bottom)
                ' create image
                Dim b = Me.CreateVideoOverlayRectangleImage(Me.PictureCamera.ClientSize, _
                                                            Me.mRatioRect, _
                                                            bL, bR, bT, bB)
                Me.PlugWebCam.SetOverlayImage(b)
                b.Dispose()
            End If
        End If

        ' Stage 1: resizing the rectangle being drawn
        If (Me.mOverlayLineStage = 1) Then
            '  update mRatioRect[x01, y01, w01, h01] and Rectangle display
            Me.mRatioRect.Size = New SizeF(n.X - Me.mRatioRect.Location.X, n.Y - Me.mRatioRect.Location.Y)
            ' In stage 1 the rectangle follows the cursor whatever the button state, so it
            ' rubber-bands between the two clicks. Moving left of or above the start makes the
            ' width or height negative, and Right or Bottom then lies before Left or Top.
            Dim b = Me.CreateVideoOverlayRectangleImage(Me.PictureCamera.ClientSize, _
                                                        Me.mRatioRect, _
                                                        False, False, False, False)
            Me.PlugWebCam.SetOverlayImage(b)
            b.Dispose()
        End If

        ' Left button held: drag the selected sides of the rectangle
        If (e.Button = Windows.Forms.MouseButtons.Left) Then

            ' Dragging moves only the selected sides by the change since the last event and then
            ' rebuilds the rectangle from its four edges. Example: with Left selected and edges at
            ' 0.2 and 0.6, a 0.05 move to the right gives 0.25 to 0.6. Advancing mLastRatioPoint
            ' makes each event apply only its own step.
            If (Me.mFlg_L Or Me.mFlg_R Or Me.mFlg_T Or Me.mFlg_B = True) Then
                ' drag a distance
                Dim xx As Single = n.X - Me.mLastRatioPoint.X
                Dim yy As Single = n.Y - Me.mLastRatioPoint.Y

                Dim X1 As Single = Me.mRatioRect.Left
                Dim X2 As Single = Me.mRatioRect.Right
                Dim Y1 As Single = Me.mRatioRect.Top
                Dim Y2 As Single = Me.mRatioRect.Bottom
                ' Drag selected edge of the rectangle move
                If Me.mFlg_L = True Then : X1 = X1 + xx : End If
                If Me.mFlg_R = True Then : X2 = X2 + xx : End If
                If Me.mFlg_T = True Then : Y1 = Y1 + yy : End If
                If Me.mFlg_B = True Then : Y2 = Y2 + yy : End If
                ' update mRatioRect[x01, y01, w01, h01] and Rectangle display
                Me.mRatioRect = New RectangleF(X1, Y1, X2 - X1, Y2 - Y1)
                Dim b = Me.CreateVideoOverlayRectangleImage(Me.PictureCamera.ClientSize, _
                                                    Me.mRatioRect, _
                                                    Me.mFlg_L, Me.mFlg_R, Me.mFlg_T, Me.mFlg_B)
                '  drawing
                Me.PlugWebCam.SetOverlayImage(b)
                b.Dispose()
                ' Keep the current coordinates for the next comparison
                Me.mLastRatioPoint = n
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mouse Up Event
    '''         Camera image of the rectangle image or default image switching
    ''' </summary>
    Private Sub PictureCamera_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PictureCamera.MouseUp
        ' Any button release clears the side selection. A left release advances stage 0 to 1 and 1
        ' to 2 and stops at 2; a right release returns to stage 0 with a blank overlay.
        Me.mFlg_L = False
        Me.mFlg_R = False
        Me.mFlg_T = False
        Me.mFlg_B = False

        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            If Me.mOverlayLineStage < 2 Then
                Me.mOverlayLineStage += 1
            End If
        End If
        If (e.Button = Windows.Forms.MouseButtons.Right) Then
            Me.mOverlayLineStage = 0
            'blank image
            Dim b = Me.CreateVideoOverlayEmptyImage(Me.PictureCamera.ClientSize)
            Me.PlugWebCam.SetOverlayImage(b)
            b.Dispose()
        End If
    End Sub

    ''' <summary>
    '''  Size change of the PictureCamera Panel event
    '''     Camera and image data and display area revised display
    ''' </summary>
    Private Sub PanelCamera_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PanelCamera.SizeChanged
        ' Ignored during start-up. Afterwards the camera picture is refitted and the overlay
        ' rebuilt at the new size, from mRatioRect when a rectangle exists, since that rectangle
        ' is stored as fractions.
        If Me.IsLoaded = True Then
            Me.AdjustPictureCameraArea()
            If (Me.mOverlayLineStage = 0) Then
                ' creat image
                Dim b = Me.CreateVideoOverlayEmptyImage(Me.PictureCamera.ClientSize)
                Me.PlugWebCam.SetOverlayImage(b)
                b.Dispose()
            Else
                Dim b = Me.CreateVideoOverlayRectangleImage(Me.PictureCamera.ClientSize, _
                                                            Me.mRatioRect, _
                                                            False, False, False, False)
                Me.PlugWebCam.SetOverlayImage(b)
                b.Dispose()
            End If
        End If

    End Sub
#End Region

#Region "Menu"

    ''' <summary>
    ''' Menu File->Save PictureImage
    ''' </summary>
    Private Sub MenuSaveBackgroundImage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSaveBackgroundImage.Click

        '  open save dialog and Initial Setting
        Dim ImageSaveDialog As New SaveFileDialog With {
            .Filter = "Bitmap (*.bmp)|*.bmp|JPEG (*.jpg)|*.jpg|PNG (*.png)|*.png",
            .FilterIndex = 1
        }
        ' The filter index picks the encoding, counting from 1 in the order of the filter string,
        ' and the file name's extension is not consulted. The saved image is the background as
        ' shown, including any trim.
        If ImageSaveDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' file Save
            Dim SaveImageFilePath As String = ImageSaveDialog.FileName
            Dim SaveImageFormat As Imaging.ImageFormat = Imaging.ImageFormat.Bmp
            Select Case ImageSaveDialog.FilterIndex
                Case 1
                    SaveImageFormat = Imaging.ImageFormat.Bmp
                Case 2
                    SaveImageFormat = Imaging.ImageFormat.Jpeg
                Case 3
                    SaveImageFormat = Imaging.ImageFormat.Png
            End Select
            Me.CalBackgroundImage.Save(SaveImageFilePath, SaveImageFormat)
        End If

        ImageSaveDialog.Dispose()
    End Sub

    ''' <summary>
    ''' Menu File->Save LiveImage
    ''' </summary>
    Private Sub MenuSaveLiveImage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSaveLiveImage.Click
        ' The frame is grabbed with Snap2 first. The stream is then stopped while the save dialog
        ' is open and restarted at the end.
        Dim IsCaptureStopped As Boolean = False
        Try
            '  take a picture
            Dim SaveBitmap As Bitmap = Nothing
            Me.PlugWebCam.Snap2(SaveBitmap)
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Me.PlugWebCam.CaptureStop()
            IsCaptureStopped = True
            Windows.Forms.Cursor.Current = Cursors.Default
            Dim ImageSaveDialog As New SaveFileDialog With {
                .Filter = "Bitmap (*.bmp)|*.bmp|JPEG (*.jpg)|*.jpg|PNG (*.png)|*.png",
                .FilterIndex = 1
            }
            If ImageSaveDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' file Save
                Dim SaveImageFormat As Imaging.ImageFormat = Imaging.ImageFormat.Bmp
                Select Case ImageSaveDialog.FilterIndex
                    Case 1
                        SaveImageFormat = Imaging.ImageFormat.Bmp
                    Case 2
                        SaveImageFormat = Imaging.ImageFormat.Jpeg
                    Case 3
                        SaveImageFormat = Imaging.ImageFormat.Png
                End Select

                SaveBitmap.Save(ImageSaveDialog.FileName, SaveImageFormat)
            End If

            ImageSaveDialog.Dispose()
            SaveBitmap.Dispose()
            ' Camera start
            IsCaptureStopped = False
            Me.PlugWebCam.CaptureStart(Me.PictureCamera)
        Catch ex As Exception
            ' IsCaptureStopped tells this handler whether the stream was already stopped, so
            ' capture restarts only if this method stopped it. If Snap2 leaves SaveBitmap as
            ' Nothing, the Dispose call throws and the stream is restarted here.
            MsgBox(My.Resources.ResourceCommon.FormCalib23, vbInformation)
            If True = IsCaptureStopped Then
                Me.PlugWebCam.CaptureStart(Me.PictureCamera)
            End If
        End Try

    End Sub

#End Region

#Region " Button Event "

    ''' <summary>
    ''' Zoom Button
    ''' </summary>
    Private Sub BtnZoomMon_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnZoomMon.Click
        ' The zoom dialog shares the web-camera plugin. It receives the current background as a
        ' preview only when TrimRect holds no selection wider than 1 pixel.
        Dim sub_form As FormZoomMon
        sub_form = New FormZoomMon

        ' Preview the background image unless it is being trimmed
        sub_form.PlugWebCam = Me.PlugWebCam
        If (Me.TrimRect.Width <= 1) Then
            sub_form.PrevImage = Me.CalBackgroundImage
        Else
            sub_form.PrevImage = Nothing
        End If

        Dim DR As DialogResult = Windows.Forms.DialogResult.Cancel
        Try
            ' The camera is closed before the dialog and reopened in Finally whatever happens;
            ' PictSize is updated on OK, so CaptureStart reopens at the chosen size. Exceptions
            ' from the dialog are swallowed. After OK, the capture button's click handler runs, so
            ' a fresh frame becomes the background and IsCaptured is set.
            Me.CaptureEnd()
            ' read camera
            DR = sub_form.ShowDialog()
            ' when OK pressed , do something
            If DR = Windows.Forms.DialogResult.OK Then
                PictSize = sub_form.PictSize
            End If
        Catch ex As Exception
        Finally
            ' Camera start
            Me.CaptureStart()
            ' capture image
            ' such as after closing the screen , then do capture
            If DR = Windows.Forms.DialogResult.OK Then
                Me.BtnCapture.PerformClick()
            End If
            sub_form.Dispose()

        End Try
    End Sub
#End Region

End Class
