' Shows an enlarged XZ map by drawing a background image, overlaying a semi-transparent chart
' bitmap from MapCreater, and copying the result into the form's BackgroundImage. NewMap stores
' all the drawing inputs, and the Set and Change methods each replace one of them. Each of these
' then calls DrawMap, which redraws only once data exists, the client area is non-empty and the
' form is visible. Double-clicking toggles ExtMapImageFlag, which switches between DrawMap1 and
' DrawMap2. The window position is restored on load and saved on close.
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports Plugin
Imports Plugin.DataCreater

Public Class FormExtendMap

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' True selects DrawMap1, which scales the whole background to fit; False selects DrawMap2,
    ''' which shows only the NoiseMapRect region. Setting it from outside takes effect at the next
    ''' DrawMap call.
    ''' </summary>
    Property ExtMapImageFlag As Boolean = True
    Private Data As AreaData
    Private GradBarValue As GradientBar
    ''' <summary>
    ''' Given in background-image pixels: DrawMap2 uses it as a source rectangle, while DrawMap1
    ''' scales it by the same Rate as the background.
    ''' </summary>
    Private NoiseMapRect As Rectangle
    Private TrIdx1, TrIdx2 As Integer
    Private MapKind As Integer
    Private NoiseOpacity As Double = 0.7
    Private ReadOnly GridColor As Color = Color.DarkGray
    Private ReadOnly GridWidth As Integer = 1
    ''' <summary>
    ''' When true, the chart covers only the Y index IndexY; when false, it covers every index from
    ''' 0 to CountY - 1.
    ''' </summary>
    Private DispEach As Boolean
    Private IndexY As Integer = 0

    Private Sub FormExtendMap_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim FormInfo = New FormInfo(Me)
        FormInfo.ResumePosition(False)
        ' Both draw paths produce bitmaps no larger than the client area, so centering leaves an
        ' even margin instead of tiling the image.
        Me.BackgroundImageLayout = ImageLayout.Center
    End Sub

    Private Sub FormExtendMap_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim FormInfo = New FormInfo(Me)
        FormInfo.WritePosition()
        Me.Visible = False
        ' Cancelling a close by the user or by Close and hiding keeps the instance and its map
        ' state alive; an exit or shutdown closes it. The position is saved on every close.
        e.Cancel = (e.CloseReason = CloseReason.UserClosing)
    End Sub

    Private Sub FormExtendMap_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        DrawMap()
    End Sub

    Private Sub FormExtendMap_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        ExtMapImageFlag = Not ExtMapImageFlag
        DrawMap()
    End Sub

    Public Sub NewMap(ByVal Data As AreaData, ByVal Grad As GradientBar, ByVal NoiseMapRect As Rectangle, ByVal TraceIndex1 As Integer, ByVal TraceIndex2 As Integer, ByVal MapKind As Integer, ByVal NoiseOpacity As Double, ByVal ResDispEach As Boolean, ByVal IndexY As Integer)
        Me.Data = Data
        Me.GradBarValue = Grad
        Me.TrIdx1 = TraceIndex1
        Me.TrIdx2 = TraceIndex2
        Me.MapKind = MapKind
        Me.NoiseOpacity = NoiseOpacity
        Me.DispEach = ResDispEach
        Me.IndexY = IndexY
        Me.NoiseMapRect = NoiseMapRect
        DrawMap()
    End Sub

    Public Sub SetMapKind(ByVal MapKind As Integer)
        Me.MapKind = MapKind
        DrawMap()
    End Sub

    Public Sub SetOpacity(ByVal Opacity As Double)
        Me.NoiseOpacity = Opacity
        DrawMap()
    End Sub

    Public Sub ChangeGradationValue(ByVal Grad As GradientBar)
        Me.GradBarValue = Grad
        DrawMap()
    End Sub

    Public Sub SetTraceZone(ByVal TraceIndex1 As Integer, ByVal TraceIndex2 As Integer)
        Me.TrIdx1 = TraceIndex1
        Me.TrIdx2 = TraceIndex2
        DrawMap()
    End Sub

    Private Sub DrawMap()
        If IsNothing(Data) Then Exit Sub
        If ClientSize.Width = 0 Then Exit Sub
        If ClientSize.Height = 0 Then Exit Sub
        ' While hidden, nothing is drawn; the stored inputs remain, so the next DrawMap call after
        ' the form is shown renders them.
        If Not Visible Then Exit Sub
        If ExtMapImageFlag Then
            DrawMap1()
        Else
            DrawMap2()
        End If
        Refresh()
    End Sub


    Private Sub DrawMap1()
        If IsNothing(Data) Then Exit Sub
        Dim W As Integer
        Dim H As Integer
        Dim Rate As Double
        Dim BackW As Integer
        Dim BackH As Integer
        Dim NRectW As Integer
        Dim NRectH As Integer
        Dim GrXNum As Integer
        Dim GrZNum As Integer
        Dim GrNum As Integer
        Dim DstBmp As Bitmap
        Dim DstRect As Rectangle
        Dim BackDstRect As Rectangle
        Dim g As Graphics
        Dim NBmp As Bitmap
        Dim IdxYMin As Integer
        Dim IdxYMax As Integer

        If ClientSize.Width = 0 Then Exit Sub
        If ClientSize.Height = 0 Then Exit Sub
        If Not Visible Then Exit Sub
        W = ClientSize.Width
        H = ClientSize.Height

        ' Fits the background while keeping its aspect ratio. For a client area of 800x400 (ratio
        ' 2) and an image of 1000x1000 (ratio 1), height limits the fit: Rate = 0.4, giving a
        ' 400x400 bitmap.
        If W / H > Data.CalInfo.BackgroundImage.Width / Data.CalInfo.BackgroundImage.Height Then
            Rate = H / Data.CalInfo.BackgroundImage.Height
            BackW = CInt(Data.CalInfo.BackgroundImage.Width * Rate)
            BackH = H
        Else
            Rate = W / Data.CalInfo.BackgroundImage.Width
            BackW = W
            BackH = CInt(Data.CalInfo.BackgroundImage.Height * Rate)
        End If

        ' Pixels per grid cell along each axis, rounded by CInt. Taking the smaller value keeps
        ' cells square; for example, 400 / 20 columns gives 20.
        GrXNum = CInt(BackW / Data.CountX)
        GrZNum = CInt(BackH / Data.CountZ)
        GrNum = Math.Min(GrXNum, GrZNum)
        DstBmp = New Bitmap(BackW, BackH)
        BackDstRect = New Rectangle(0, 0, BackW, BackH)
        g = Graphics.FromImage(DstBmp)
        g.DrawImage(Data.CalInfo.BackgroundImage, BackDstRect)
        g.Dispose()

        IdxYMin = IndexY
        IdxYMax = IndexY

        If Not DispEach Then
            IdxYMin = 0
            IdxYMax = Data.CountY - 1
        End If
        NBmp = CType(MapCreater.CreateChart(Data, MapKind, "XZ", IdxYMin, IdxYMax, TrIdx1, TrIdx2, GradBarValue, GrNum, GridColor, GridWidth), Bitmap)
        BitmapEx.Transparent(NBmp, CSng(NoiseOpacity))
        ' Scales the chart's rectangle by the same Rate as the background, so the chart lands over
        ' the matching region. At Rate 0.4, an X of 100 becomes 40.
        BackDstRect.X = CInt(NoiseMapRect.X * Rate)
        BackDstRect.Y = CInt(NoiseMapRect.Y * Rate)
        BackDstRect.Width = CInt(NoiseMapRect.Width * Rate)
        BackDstRect.Height = CInt(NoiseMapRect.Height * Rate)
        BitmapEx.OverPaint(DstBmp, NBmp, BackDstRect)
        ' The composed image replaces the form's background, after which both temporary bitmaps
        ' are released.
        BitmapEx.Copy(DstBmp, BackgroundImage)
        BitmapEx.DisposeBitmap(DstBmp)
        BitmapEx.DisposeBitmap(NBmp)
        Refresh()
    End Sub


    Private Sub DrawMap2()
        Dim Gr1, Gr2, GrNum As Integer
        Dim W, H, NW, NH As Integer
        Dim DstBmp As Bitmap
        Dim DstRect As Rectangle
        Dim NBmp As Bitmap
        Dim g As Graphics
        Dim IdxYMin As Integer
        Dim IdxYMax As Integer

        ' Integer division, clamped to at least 1 pixel per cell. For a 500x300 client area with
        ' 30 columns and 20 rows, the cell sizes are 16 and 15, so GrNum is 15 and the bitmap is
        ' 450x300.
        Gr1 = Math.Max(1, ClientSize.Width \ Data.CountX)
        Gr2 = Math.Max(1, ClientSize.Height \ Data.CountZ)
        GrNum = Math.Min(Gr1, Gr2)

        W = GrNum * Data.CountX
        H = GrNum * Data.CountZ

        DstRect = New Rectangle(0, 0, W, H)
        DstBmp = New Bitmap(W, H)
        g = Graphics.FromImage(DstBmp)
        ' Only the NoiseMapRect part of the background is stretched to W x H, so the background
        ' and the chart cover the same area without any scale factor.
        g.DrawImage(Data.CalInfo.BackgroundImage, DstRect, NoiseMapRect, GraphicsUnit.Pixel)
        g.Dispose()
        IdxYMin = IndexY
        IdxYMax = IndexY

        If Not DispEach Then
            IdxYMin = 0
            IdxYMax = Data.CountY - 1
        End If
        NBmp = DirectCast(MapCreater.CreateChart(Data, MapKind, "XZ", IdxYMin, IdxYMax, TrIdx1, TrIdx2, GradBarValue, GrNum, GridColor, GridWidth), Bitmap)
        BitmapEx.Transparent(NBmp, CSng(NoiseOpacity))
        BitmapEx.OverPaint(DstBmp, NBmp, DstRect)
        BitmapEx.Copy(DstBmp, BackgroundImage)
        BitmapEx.DisposeBitmap(DstBmp)
        ' No Refresh is called here, unlike DrawMap1; DrawMap calls it after this method returns.
        BitmapEx.DisposeBitmap(NBmp)

    End Sub
End Class
