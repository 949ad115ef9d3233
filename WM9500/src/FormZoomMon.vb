' Shows a live camera preview through the PluginWebCamera plugin at a selectable capture size,
' lets the user mark a rectangle on it as a line overlay, and can blend a previous image over the
' preview with adjustable transparency. Load restores the window position, sets up the overlay
' PictureBox and starts the camera; FormClosing stops it and saves the position. The mouse
' handlers move through a three-stage state in mOverlayLineStage. They keep the rectangle as
' fractions of the displayed image area, and on each change they render a new bitmap and hand it
' to the plugin. The Capture and Close buttons end the dialog with OK or Cancel.
Imports SA_Interface

Public Class FormZoomMon
    ''' <summary>
    ''' Must be assigned before the form loads, because Load, FormClosing and the mouse handlers
    ''' call into it.
    ''' </summary>
    Private _PlugWebCam As PluginWebCamera
    Public Property PlugWebCam() As PluginWebCamera
        Get
            Return _PlugWebCam
        End Get
        Set(ByVal value As PluginWebCamera)
            _PlugWebCam = value
        End Set
    End Property

    ''' <summary>
    ''' Set before showing the form; Load enables the overlay controls only when it is present and
    ''' takes PictSize from its dimensions.
    ''' </summary>
    Private _PrevImage As Image = Nothing
    Public Property PrevImage() As Image
        Get
            Return _PrevImage
        End Get
        Set(ByVal value As Image)
            _PrevImage = value
        End Set
    End Property

    ''' <summary>
    ''' Created in code rather than the designer and parented to PictureCamera in Load; it holds the
    ''' semi-transparent copy of PrevImage.
    ''' </summary>
    Dim PbOverRay As New PictureBox
    ''' <summary>
    ''' True only from the end of Load until FormClosing starts; the mouse handlers do nothing while
    ''' it is false.
    ''' </summary>
    Dim IsLoaded As Boolean = False

    ''' <summary>
    ''' Capture size passed to ReOpen; it comes from PrevImage at load or from the size combo box
    ''' later.
    ''' </summary>
    Public PictSize As Size

    ''' <summary>
    ''' True only while MoniterStart has opened the camera in live mode, so a size change restarts
    ''' the camera only if it is running.
    ''' </summary>
    Private isRun As Boolean = False

    Private Sub FormZoomMon_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim clsFm As New FormInfo(Me)
        clsFm.ResumePosition(False)

        'オーバーレイ用PictureBoxの設定
        With PbOverRay
            .Visible = False
            .Location = New Point(0, 0)
            .Size = PictureCamera.Size
            .BackColor = Color.Transparent

            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            .SizeMode = PictureBoxSizeMode.Zoom
            ' Parenting to PictureCamera makes the transparent background show the camera picture
            ' underneath instead of the form.
            .Parent = PictureCamera
        End With

        If PrevImage Is Nothing Then
            ChkPrevImage.Enabled = False
            TbTransparency.Enabled = False
        Else
            ChkPrevImage.Enabled = True
            TbTransparency.Enabled = True
            ' Opens the live capture at the same pixel size as the previous image.
            PictSize = New Size(PrevImage.Size.Width, PrevImage.Size.Height)
        End If

        ' Called after PictSize is settled, because MoniterStart reads it; IsLoaded is set
        ' afterwards so mouse input during startup is ignored.
        MoniterStart()

        IsLoaded = True

    End Sub

    Private Sub FormZoomMon_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cleared first so mouse events arriving during shutdown stop sending overlays to a camera
        ' that is being closed.
        IsLoaded = False
        MoniterEnd()
        Dim clsFm As New FormInfo(Me)
        clsFm.WritePosition()
    End Sub

    Private Sub CbSize_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles CbSize.SelectedIndexChanged
        ' Expects text such as "640 x 480": split on 'x', each part trimmed and converted with
        ' CInt. Text without an 'x' leaves sp(1) out of range, and non-numeric parts make CInt
        ' throw.
        Dim sp As String() = CbSize.Text.Split("x"c)
        PictSize = New System.Drawing.Size(CInt(sp(0).Trim), CInt(sp(1).Trim))

        If isRun Then
            MoniterEnd()
            ' Clears and repaints the old frame, and DoEvents lets pending messages run before the
            ' camera is reopened at the new size.
            PictureCamera.Image = Nothing
            PictureCamera.Refresh()
            Application.DoEvents()
            MoniterStart()
        End If

    End Sub

    Private Sub TrackBarBright_Scroll(sender As System.Object, e As System.EventArgs)
    End Sub

    Private Sub BtnCapture_Click(sender As System.Object, e As System.EventArgs) Handles BtnCapture.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub BtnClose_Click(sender As System.Object, e As System.EventArgs) Handles BtnClose.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub TbTransparency_Scroll(sender As Object, e As System.EventArgs) Handles TbTransparency.Scroll
        DispPrevImage()
    End Sub

    Private Sub BtnProperty_Click(sender As System.Object, e As System.EventArgs) Handles BtnProperty.Click
        PlugWebCam.DispProperty()
    End Sub

    Private Sub MoniterStart()
        ' Both start and stop act only in live mode; otherwise isRun stays false and size changes
        ' never restart anything.
        If PlugWebCam.LiveMode Then
            Dim ModelName As String
            ModelName = PlugWebCam.ModelName
            ' Reopens the same model with the current PictSize and mode, then directs the capture
            ' into PictureCamera.
            PlugWebCam.ReOpen(ModelName, PictSize, PlugWebCam.LiveMode)
            PlugWebCam.CaptureStart(PictureCamera)
            isRun = True
        End If

    End Sub

    Private Sub MoniterEnd()
        If PlugWebCam.LiveMode Then
            PlugWebCam.Close()
            isRun = False

        End If
    End Sub

    ''' <summary>
    ''' 0 means the next left click anchors a corner, 1 means the opposite corner follows the
    ''' pointer, and 2 means the rectangle is finished and its edges can be dragged. A left button
    ''' release advances the stage, and a right button release resets it to 0.
    ''' </summary>
    Private mOverlayLineStage As Integer = 0
    ''' <summary>
    ''' Stored in fractions of the displayed image area, so a left of 0.25 on a 640-pixel-wide
    ''' picture lands at 160 px. The size can be negative when the second corner is above or left of
    ''' the first.
    ''' </summary>
    Private mRatioRect As RectangleF
    ''' <summary>
    ''' Pointer position at the previous drag step; edge drags move by the difference from it.
    ''' </summary>
    Private mLastRatioPoint As PointF = New PointF()
    ''' <summary>
    ''' Edge-grab flags, set on a stage-2 mouse down when the pointer is within tolerance of that
    ''' edge and cleared on every mouse up; two can be set at once near a corner.
    ''' </summary>
    Private mFlg_L As Boolean = False
    Private mFlg_R As Boolean = False
    Private mFlg_T As Boolean = False
    Private mFlg_B As Boolean = False

    Private Sub PictureCamera_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureCamera.MouseDown
        If IsLoaded = False Then
            Return
        End If
        If e.Button = MouseButtons.Left Then
            Dim AreaRect As Rectangle
            ' Shifts the click from control coordinates to an offset inside the zoomed image
            ' rectangle before converting it to a ratio.
            AreaRect = PbImageRect.ImageRectangleFromSizeMode(PictureCamera)
            Dim ClickPt As Point
            ClickPt = New Point(e.X - AreaRect.X, e.Y - AreaRect.Y)
            Dim SelectRatio As PointF
            SelectRatio = GetRatioPoint(AreaRect.Size, ClickPt)
            mLastRatioPoint = SelectRatio

            ' Stage 0 anchors the rectangle at the click with zero size; stage 1 stretches it to
            ' the click.
            If mOverlayLineStage = 0 Then
                mRatioRect.Location = SelectRatio
                mRatioRect.Size = New SizeF(0, 0)
            End If

            If mOverlayLineStage = 1 Then
                mRatioRect.Size = New SizeF(SelectRatio.X - mRatioRect.Location.X, SelectRatio.Y - mRatioRect.Location.Y)
            End If
            Dim OverlayImage As Bitmap
            OverlayImage = CreateVideoOverlayRectangleImage(PictureCamera.ClientSize, mRatioRect, False, False, False, False)
            PlugWebCam.SetOverlayImage(OverlayImage)
            OverlayImage.Dispose()
            ' In stage 2 a press near an edge grabs it for the drag handled in MouseMove.
            If mOverlayLineStage = 2 Then
                mFlg_L = CheckOnLine(SelectRatio.X, mRatioRect.Left)
                mFlg_R = CheckOnLine(SelectRatio.X, mRatioRect.Right)
                mFlg_T = CheckOnLine(SelectRatio.Y, mRatioRect.Top)
                mFlg_B = CheckOnLine(SelectRatio.Y, mRatioRect.Bottom)
            End If
        End If
    End Sub

    Private Sub PictureCamera_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureCamera.MouseMove
        If IsLoaded = False Then
            Return
        End If
        Dim AreaRect As Rectangle
        AreaRect = PbImageRect.ImageRectangleFromSizeMode(PictureCamera)
        Dim ClickPt As Point
        ClickPt = New Point(e.X - AreaRect.X, e.Y - AreaRect.Y)
        Dim SelectRatio As PointF
        SelectRatio = GetRatioPoint(AreaRect.Size, ClickPt)

        ' With no button pressed in stage 2, edges within tolerance of the pointer are drawn blue
        ' as a hover hint.
        If e.Button = 0 Then
            If mOverlayLineStage = 2 Then
                Dim OnL As Boolean = CheckOnLine(SelectRatio.X, mRatioRect.Left)
                Dim OnR As Boolean = CheckOnLine(SelectRatio.X, mRatioRect.Right)
                Dim OnT As Boolean = CheckOnLine(SelectRatio.Y, mRatioRect.Top)
                Dim OnB As Boolean = CheckOnLine(SelectRatio.Y, mRatioRect.Bottom)

                Dim OverlayImage As Bitmap
                OverlayImage = CreateVideoOverlayRectangleImage(PictureCamera.ClientSize, mRatioRect, OnL, OnR, OnT, OnB)
                PlugWebCam.SetOverlayImage(OverlayImage)
                OverlayImage.Dispose()
            End If
        End If
        ' Rubber-band stage: the free corner follows the pointer whether or not a button is held.
        If mOverlayLineStage = 1 Then
            mRatioRect.Size = New SizeF(SelectRatio.X - mRatioRect.Location.X, SelectRatio.Y - mRatioRect.Location.Y)
            Dim OverlayImage As Bitmap
            OverlayImage = CreateVideoOverlayRectangleImage(PictureCamera.ClientSize, mRatioRect, False, False, False, False)
            PlugWebCam.SetOverlayImage(OverlayImage)
            OverlayImage.Dispose()
        End If

        ' Moves only the grabbed edges by the pointer delta. Example: left grabbed and the pointer
        ' goes from 0.30 to 0.32, so nL becomes 0.32 while nR stays put and the width shrinks by
        ' 0.02.
        If (e.Button = MouseButtons.Left) AndAlso (mFlg_L Or mFlg_R Or mFlg_T Or mFlg_B) Then
            Dim OffX As Single = SelectRatio.X - mLastRatioPoint.X
            Dim OffY As Single = SelectRatio.Y - mLastRatioPoint.Y
            Dim nL As Single = mRatioRect.Left
            Dim nR As Single = mRatioRect.Right
            Dim nT As Single = mRatioRect.Top
            Dim nB As Single = mRatioRect.Bottom
            If mFlg_L Then
                nL += OffX
            End If
            If mFlg_R Then
                nR += OffX
            End If
            If mFlg_T Then
                nT += OffY
            End If
            If mFlg_B Then
                nB += OffY
            End If
            ' Rebuilt from edges so width and height stay consistent with the moved sides.
            mRatioRect = New RectangleF(nL, nT, nR - nL, nB - nT)
            Dim OverlayImage As Bitmap
            OverlayImage = CreateVideoOverlayRectangleImage(PictureCamera.ClientSize, mRatioRect, mFlg_L, mFlg_R, mFlg_T, mFlg_B)
            PlugWebCam.SetOverlayImage(OverlayImage)
            OverlayImage.Dispose()
            ' Updating the reference point makes each move apply only the change since the
            ' previous event.
            mLastRatioPoint = SelectRatio
        End If

    End Sub

    Private Sub PictureCamera_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureCamera.MouseUp
        If IsLoaded = False Then
            Return
        End If
        mFlg_L = False
        mFlg_R = False
        mFlg_T = False
        mFlg_B = False
        If (e.Button = MouseButtons.Left) Then
            ' Capped at 2, so further left clicks on a finished rectangle only grab edges.
            If mOverlayLineStage < 2 Then
                mOverlayLineStage += 1
            End If
        End If

        ' Right release discards the rectangle: back to stage 0 and an overlay with no lines.
        If (e.Button = MouseButtons.Right) Then
            mOverlayLineStage = 0
            Dim OverlayImage As Bitmap
            OverlayImage = CreateVideoOverlayEmptyImage(PictureCamera.ClientSize)
            PlugWebCam.SetOverlayImage(OverlayImage)
            OverlayImage.Dispose()
        End If
    End Sub

    Private Sub PanelCamera_SizeChanged(sender As Object, e As System.EventArgs) Handles PictureCamera.SizeChanged
        If IsLoaded = False Then
            Return
        End If
    End Sub

    ''' <summary>
    ''' Divides the offset by the area size, so 320 in a 640-wide area gives 0.5. Points outside the
    ''' image give values below 0 or above 1, and a zero-width area gives an infinite or NaN ratio,
    ''' because VB's / operator divides in floating point.
    ''' </summary>
    Private Function GetRatioPoint(ByVal Area As Size, ByVal ClickPt As Point) As PointF
        Dim RatioX As Single
        Dim RatioY As Single
        RatioX = ClickPt.X / Area.Width
        RatioY = ClickPt.Y / Area.Height

        Return New PointF(RatioX, RatioY)
    End Function

    ''' <summary>
    ''' Builds a black bitmap of the display size with four lines at the rectangle's edges, each
    ''' spanning the full bitmap. Flagged edges are drawn blue and the others red. Example: width
    ''' 640 and Left 0.25 give x1 = 160. The caller disposes of the result after passing it to
    ''' SetOverlayImage.
    ''' </summary>
    Private Function CreateVideoOverlayRectangleImage(ByVal DspSize As Size, ByRef RatioRect As RectangleF, ByVal flgL As Boolean, ByVal flgR As Boolean, ByVal flgT As Boolean, ByVal flgB As Boolean) As Bitmap
        Dim OverlayImage As Bitmap
        OverlayImage = New Bitmap(DspSize.Width, DspSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

        Dim g As Graphics
        g = Graphics.FromImage(OverlayImage)
        g.Clear(Color.Black)

        Dim x1 As Single = OverlayImage.Width * RatioRect.Left
        Dim x2 As Single = OverlayImage.Width * RatioRect.Right
        Dim y1 As Single = OverlayImage.Height * RatioRect.Top
        Dim y2 As Single = OverlayImage.Height * RatioRect.Bottom

        Dim PenR As Pen = New Pen(Color.Red, 1)
        Dim PenB As Pen = New Pen(Color.Blue, 1)

        Dim pen As Pen

        ' IIf returns Object and evaluates both arguments; the chosen pen is converted back to Pen
        ' on assignment.
        pen = IIf(flgL, PenB, PenR)
        g.DrawLine(pen, New PointF(x1, 0.0F), New PointF(x1, OverlayImage.Height))
        pen = IIf(flgR, PenB, PenR)
        g.DrawLine(pen, New PointF(x2, 0.0F), New PointF(x2, OverlayImage.Height))
        pen = IIf(flgT, PenB, PenR)
        g.DrawLine(pen, New PointF(0.0F, y1), New PointF(OverlayImage.Width, y1))
        pen = IIf(flgB, PenB, PenR)
        g.DrawLine(pen, New PointF(0.0F, y2), New PointF(OverlayImage.Width, y2))

        g.Dispose()
        PenR.Dispose()
        PenB.Dispose()
        Return OverlayImage
    End Function

    ''' <summary>
    ''' The tolerance is in ratio units, so on a 640-pixel-wide picture it is about 6.4 px either
    ''' side of the edge.
    ''' </summary>
    Private Function CheckOnLine(ByVal now As Single, ByVal target As Single) As Boolean
        Dim flg As Boolean = False
        If Math.Abs(now - target) < 0.01 Then
            flg = True
        End If
        Return flg
    End Function

    ''' <summary>
    ''' Same size and black fill as the rectangle image but with no lines, used to clear the
    ''' overlay.
    ''' </summary>
    Private Function CreateVideoOverlayEmptyImage(ByVal DspSize As Size) As Bitmap
        Dim OverlayImage As Bitmap
        OverlayImage = New Bitmap(DspSize.Width, DspSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics
        g = Graphics.FromImage(OverlayImage)
        g.Clear(Color.Black)
        g.Dispose()
        Return OverlayImage
    End Function

    Private Sub AdjustPictureCameraArea()
        Dim NormalVideoSize As Size = New Size(960, 720)

        PlugWebCam.GetVideoSize(NormalVideoSize)
        Dim dspVideoSize As Size
        dspVideoSize = GetDspVideoSize(PictureCamera.ClientSize, NormalVideoSize)

        Dim AreaOffsetX As Integer
        Dim AreaOffsetY As Integer
        AreaOffsetX = (PictureCamera.ClientSize.Width - dspVideoSize.Width) / 2
        AreaOffsetY = (PictureCamera.ClientSize.Height - dspVideoSize.Height) / 2
        PictureCamera.Location = New Point(AreaOffsetX, AreaOffsetY)
        PictureCamera.Size = dspVideoSize

        PlugWebCam.ChangeCaptureSize(PictureCamera)

    End Sub

    Private Function GetDspVideoSize(ByVal ClientSize As Size, ByVal NormalVideoSize As Size) As Size
        Dim sc As Double
        sc = Math.Min(ClientSize.Width / NormalVideoSize.Width, ClientSize.Height / NormalVideoSize.Height)
        Dim v_width As Integer = NormalVideoSize.Width * sc
        Dim v_height As Integer = NormalVideoSize.Height * sc

        If v_width < 2 Then v_width = 2
        If v_height < 2 Then v_height = 2

        Return New Size(v_width, v_height)
    End Function

    Private Sub ChkPrevImage_CheckedChanged(sender As Object, e As EventArgs) Handles ChkPrevImage.CheckedChanged
        ' The overlay is drawn before it is shown, and the transparency slider is shown or hidden
        ' with it.
        If ChkPrevImage.Checked Then
            If _PrevImage IsNot Nothing Then
                DispPrevImage()
                PbOverRay.Visible = True
                TbTransparency.Visible = True
            End If
        Else
            PbOverRay.Visible = False
            TbTransparency.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Fits PrevImage inside PbOverRay while keeping its aspect ratio, centred on the spare axis.
    ''' Example: a 640x480 client and a 1280x720 image give sw 0.5 and sh 0.667; sc is 0.5, so
    ''' w=640, h=360, l=0 and t=(480-360)/2=60.
    ''' </summary>
    Private Sub DispPrevImage()
        If PrevImage IsNot Nothing Then
            Dim l As Integer
            Dim t As Integer
            Dim w As Integer
            Dim h As Integer

            Dim sh As Double
            Dim sw As Double
            Dim sc As Double

            sw = PbOverRay.ClientSize.Width / PrevImage.Width
            sh = PbOverRay.ClientSize.Height / PrevImage.Height
            If sw > sh Then
                sc = sh
                w = PrevImage.Width * sc + 0
                h = (_PrevImage.Height * sc) + 0
                l = (PbOverRay.ClientSize.Width - (_PrevImage.Width * sc)) / 2
                t = 0
            Else
                sc = sw
                w = (_PrevImage.Width * sc) + 0
                h = (_PrevImage.Height * sc) + 0
                l = 0
                t = (PbOverRay.ClientSize.Height - (_PrevImage.Height * sc)) / 2
            End If

            ' A new blank bitmap is created on each call, so areas outside the fitted image stay
            ' transparent and earlier renderings do not remain.
            BitmapEx.SetImage(PbOverRay, New Bitmap(PbOverRay.ClientSize.Width, PbOverRay.ClientSize.Height))
            Dim g As Graphics = Graphics.FromImage(PbOverRay.Image)

            '透過率を設定する
            Dim matrix As New System.Drawing.Imaging.ColorMatrix() ' ColorMatrix オブジェクトの作成
            matrix.Matrix00 = 1.0F
            matrix.Matrix11 = 1.0F
            matrix.Matrix22 = 1.0F
            ' Only the alpha row is scaled: a slider value of 40 draws the image at 0.4 opacity,
            ' and the colour channels pass through unchanged.
            matrix.Matrix33 = TbTransparency.Value / 100.0 ' アルファ値を設定
            matrix.Matrix44 = 1.0F

            Dim attr As New System.Drawing.Imaging.ImageAttributes()
            attr.SetColorMatrix(matrix) ' attr に、作成した ColorMatrix を関連付ける

            ' Draws the whole source image scaled into the fitted rectangle through the alpha
            ' matrix.
            g.DrawImage(_PrevImage, New Rectangle(l, t, w, h), 0, 0, _PrevImage.Width, _PrevImage.Height, GraphicsUnit.Pixel, attr)
            g.Dispose()
            attr.Dispose()
            PbOverRay.Refresh()
        End If
    End Sub

End Class
