''' <summary>
''' A control that draws a vertical depth chart from AreaData and lets the user pick one Y layer by
''' clicking or left-dragging on it. The constructor, ChangeGradationValue and SetTraceZone rebuild
''' the bitmap through MapCreater.CreateDepthChart. SetArea and the mouse handlers only change
''' IndexY, repaint so that Paint draws a green crosshair at that layer, and refresh the millimetre
''' labels. Pixel and index conversion assume the image is scaled to fit and centred in
''' PictureBoxDepth, and DispYdirction flips the layer order both ways.
''' </summary>
Public Class CtlDepthIndicator
    Private ReadOnly Data As AreaData
    Private GradBarValue As GradientBar

    'チャンネル１で作成された濃淡バーを複数チャンネルで利用する場合
    '例えば，積層段差補正を複数チャンネルに対しておこなっている場合など
    Private TraceIndex1 As Integer
    Private TraceIndex2 As Integer

    ''' <summary>
    ''' The constructor replaces this default with 1000 / CountY rounded, so CountY 40 gives 25. The
    ''' value is passed to CreateDepthChart.
    ''' </summary>
    Private ReadOnly DotPixel As Integer = 30

    ''' <summary>
    ''' This is the selected layer. It starts at 0 and drives both the marker and the labels.
    ''' </summary>
    Private IndexY As Integer = 0

    ''' <summary>
    ''' Only the mouse handlers raise this event. SetArea does not raise it.
    ''' </summary>
    Public Event AreaChanged(ByVal NY As Integer)

    Public Sub New(ByVal Data As AreaData, ByVal Grad As GradientBar, ByVal TraceIndex1 As Integer, TraceIndex2 As Integer, Optional ByVal DispYdirction As Boolean = True)
        InitializeComponent()
        Me.Data = Data
        Me.GradBarValue = Grad
        Me.TraceIndex1 = TraceIndex1
        Me.TraceIndex2 = TraceIndex2
        Me.DispYdirction = DispYdirction
        ' A CountY of zero makes 1000 / 0 infinite, and CInt then throws OverflowException.
        Me.DotPixel = CInt(1000 / Data.CountY)

        Call DrawDepthIndicator()
        Call DisplayDepthRangeValue(IndexY)
    End Sub

    Public Sub SetArea(ByVal IndexY As Integer)
        ' An unchanged index skips the repaint and label update.
        If IndexY <> Me.IndexY Then
            Me.IndexY = IndexY
            PictureBoxDepth.Refresh()
            Call DisplayDepthRangeValue(Me.IndexY)
        End If
    End Sub

    Public Sub ChangeGradationValue(ByVal Grad As GradientBar)
        GradBarValue = Grad
        Call DrawDepthIndicator()
    End Sub

    Public Sub SetTraceZone(ByVal TraceIndex1 As Integer, TraceIndex2 As Integer)
        Me.TraceIndex1 = TraceIndex1
        Me.TraceIndex2 = TraceIndex2
        Call DrawDepthIndicator()
    End Sub

    Private Sub DrawDepthIndicator()
        If IsNothing(Data) Then
            Return
        End If

        ' With a zero-sized client area, no bitmap is built, so Image stays as it was.
        If (PictureBoxDepth.ClientSize.Width = 0) Or (PictureBoxDepth.ClientSize.Height = 0) Then
            Return
        End If

        Dim bmp As Bitmap = CType(MapCreater.CreateDepthChart(Data, TraceIndex1, TraceIndex2, GradBarValue, DotPixel, DispYdirction), Bitmap)

        '新しいビットマップを設定
        BitmapEx.SetImage(PictureBoxDepth, bmp)
        PictureBoxDepth.Refresh()
    End Sub

    Private Sub DisplayDepthRangeValue(index As Integer)
        Dim dbStartMilli As Double = Data.CondInfo.Area.AreaStartY      '測定範囲開始位置[mm]
        Dim dbStep As Double = Data.CondInfo.Area.MoveStep              '移動ピッチ[mm]

        ' The upper label is one MoveStep above the lower label. For example, AreaStartY 2,
        ' MoveStep 0.5 and index 3 give 3.5mm and 4mm. An out-of-range index blanks both labels.
        If (index >= 0) And (index < Data.CondInfo.Area.CountY) Then
            Dim LowerY As Double = dbStartMilli + dbStep * index
            Dim UpperY As Double = dbStartMilli + dbStep * (index + 1)

            Me.LabelLower.Text = String.Format("{0}mm", LowerY)
            Me.LabelUpper.Text = String.Format("{0}mm", UpperY)
        Else
            Me.LabelLower.Text = ""
            Me.LabelUpper.Text = ""
        End If
    End Sub

#Region "任意の要素のヒットテスト"
    Private Function GetDisplayedBitmapRect() As Rectangle
        Dim clientSize As Size = PictureBoxDepth.ClientSize
        ' Image must already be set by DrawDepthIndicator, or this line fails.
        Dim imgSize As Size = PictureBoxDepth.Image.Size

        Dim scaleX As Double = CDbl(clientSize.Width) / imgSize.Width
        Dim scaleY As Double = CDbl(clientSize.Height) / imgSize.Height
        ' The smaller scale keeps the whole image visible. For example, a client of 200x500 and an
        ' image of 100x1000 give scale 0.5, a shown size of 50x500 and an xOffset of 75.
        Dim scale As Double = Math.Min(scaleX, scaleY)

        ' Zoomモードの場合は中央配置
        Dim xOffset As Integer = CInt((clientSize.Width - imgSize.Width * scale) / 2)
        Dim yOffset As Integer = CInt((clientSize.Height - imgSize.Height * scale) / 2)

        Dim left As Integer = xOffset
        Dim right As Integer = CInt(xOffset + imgSize.Width * scale)
        Dim top As Integer = yOffset
        Dim bottom As Integer = CInt(yOffset + imgSize.Height * scale)

        Return New Rectangle(left, top, right - left, bottom - top)
    End Function

    ' ピクセル→インデックス変換
    Private Function PixelToAreaNo(ByVal Pt As Point) As Integer
        Dim displayedRect As Rectangle = GetDisplayedBitmapRect()

        ' Measured up from the bitmap's bottom edge. Example: height 100, CountY 10, a click 25 px
        ' above the bottom gives 2.5, which Int truncates to 2. The top pixel row and clicks outside
        ' the bitmap are clamped to the nearest layer.
        Dim relativeY As Double = CDbl(displayedRect.Bottom - Pt.Y) / displayedRect.Height
        Dim areaIndex As Integer = CInt(Int(Data.CountY * relativeY))
        areaIndex = Math.Max(0, Math.Min(Data.CountY - 1, areaIndex))

        ' With reversed order, the index is mirrored: for CountY 10, index 2 becomes 7.
        If Not DispYdirction Then
            areaIndex = Data.CountY - areaIndex - 1
        End If

        Return areaIndex
    End Function

    ' インデックス→ピクセル変換（中央点）
    Private Function AreaNoToPixel(ByVal IndexV As Integer) As Point
        Dim displayedRect As Rectangle = GetDisplayedBitmapRect()

        ' 横方向の中央なので 0.5
        Dim relativeY As Double = 0.5
        Dim pixelX As Integer = CInt(displayedRect.Left + displayedRect.Width * relativeY)

        ' 各チップの縦方向中央位置
        Dim verticalPos As Double = (IndexV + 0.5) / Data.CountY

        If Not DispYdirction Then
            verticalPos = (Data.CountY - IndexV - 0.5) / Data.CountY
        End If

        Dim pixelY As Integer = CInt(displayedRect.Top + displayedRect.Height * (1.0 - verticalPos))

        Return New Point(pixelX, pixelY)
    End Function
#End Region

#Region "描画"
    Private Sub DrawMarker(ByRef g As Graphics, ByVal IndexY As Integer)
        Dim Pos As Point = AreaNoToPixel(IndexY)

        Using pen As New Pen(Color.Green, 1)
            ' The crosshair is 21 px wide and tall, centred on the layer midpoint.
            g.DrawLine(pen, Pos.X - 10, Pos.Y, Pos.X + 10, Pos.Y)
            g.DrawLine(pen, Pos.X, Pos.Y - 10, Pos.X, Pos.Y + 10)
        End Using
    End Sub
#End Region

#Region "ClickEvent"
    Private Sub PictureBoxDepth_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBoxDepth.MouseClick
        ' A click raises AreaChanged even when it lands on the already selected layer.
        IndexY = PixelToAreaNo(e.Location)
        PictureBoxDepth.Refresh()
        Call DisplayDepthRangeValue(IndexY)
        RaiseEvent AreaChanged(IndexY)
    End Sub

    Private Sub PictureBoxDepth_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureBoxDepth.MouseMove
        ' While dragging, the event is raised only when the layer under the cursor changes.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim OldIndexY As Integer = IndexY
            IndexY = PixelToAreaNo(e.Location)
            If IndexY <> OldIndexY Then
                PictureBoxDepth.Refresh()
                Call DisplayDepthRangeValue(IndexY)
                RaiseEvent AreaChanged(IndexY)
            End If
        End If
    End Sub

    Private Sub PictureBoxDepth_Paint(sender As Object, e As PaintEventArgs) Handles PictureBoxDepth.Paint
        Dim g As Graphics = e.Graphics
        ' The marker is drawn only here, so each Refresh after IndexY changes is what moves it.
        DrawMarker(g, IndexY)
    End Sub
#End Region

    ''' <summary>
    ''' This field is initialised before the constructor body runs, and the constructor's argument
    ''' then overrides it.
    ''' </summary>
    Private ReadOnly DispYdirction As Boolean = True  'アンプ基板の極性を反転する時 False


End Class
