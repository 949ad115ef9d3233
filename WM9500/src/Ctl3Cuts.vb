' Shows three orthogonal slices (XY, YZ, XZ) of the grid in AreaData, one per picture box, with a
' red marker at the current cell. The current cell lives in IndexX, IndexY and IndexZ, which every
' drawing and marker method reads. Each Draw* method renders its slice with MapCreater.CreateChart
' at DotPixel per cell, scales it down into its box, and lets the box's Paint handler draw the
' marker on top. A click or left-drag in one box converts the pixel to a cell, updates the two
' indices that box shows, redraws only the slices that depend on them, and raises AreaChanged.
' Public setters store one display parameter and redraw all three slices through Draw3Cut.
Option Compare Text

Imports System.Drawing.Drawing2D

Public Class Ctl3Cuts

    ''' <summary>
    ''' Assigned once in the constructor from DestinationSetting. When True, SetLayout hides the
    ''' four labels and Panel1_Paint draws axis arrows instead.
    ''' </summary>
    Private ReadOnly FlgArrowMode As Boolean = False

    ''' <summary>
    ''' Raised with the new indices by SetArea and by any click or drag that moves at least one
    ''' index to another cell.
    ''' </summary>
    Public Event AreaChanged(ByVal NX As Integer, ByVal NY As Integer, ByVal NZ As Integer)

    Public Sub New(Data As AreaData, Grad As GradientBar, NoiseMapRect As Rectangle, TraceIndex1 As Integer, TraceIndex2 As Integer, MapKind As Integer, NoiseOpacity As Double)
        MyBase.New()
        Me.InitializeComponent()

        ' Must be read before SetLayout, which hides the labels based on this flag.
        FlgArrowMode = DestinationSetting.Disp3CutsArrowMode

        Me.Data = Data
        Me.GradBarValue = Grad

        Me.NoiseMapRect = NoiseMapRect
        Me.TraceIndex1 = TraceIndex1
        Me.TraceIndex2 = TraceIndex2
        Me.MapKind = MapKind
        Me.NoiseOpacity = NoiseOpacity
        ' Pixels per cell for the full-resolution chart. VB "/" divides as Double and the result
        ' is rounded when stored in the Integer, e.g. counts 20+30+10 give 1200/60 = 20.
        Me.DotPixel = 1200 / (Data.CountY + Data.CountX + Data.CountZ)
        ' InitializeComponent can raise SizeChanged before Data is set, which is why SetLayout
        ' checks Data for Nothing.
        Me.SetLayout()
    End Sub

    Public Sub ReDraw()
        ' Repaints all three slices at the current indices without raising AreaChanged.
        Me.Draw3Cut(Me.IndexX, Me.IndexY, Me.IndexZ)
    End Sub

    Public Sub SetMapKind(MapKind As Integer)
        Me.MapKind = MapKind
        Me.Draw3Cut(Me.IndexX, Me.IndexY, Me.IndexZ)
    End Sub

    Public Sub SetOpacity(Opacity As Double)
        Me.NoiseOpacity = Opacity
        Me.Draw3Cut(Me.IndexX, Me.IndexY, Me.IndexZ)
    End Sub

    Public Sub SetArea(IndexX As Integer, IndexY As Integer, IndexZ As Integer)
        ' The first call always draws and raises the event because IsShown is False. Later calls
        ' do nothing unless at least one index differs.
        If (Not IsShown) OrElse (Not (IndexX = Me.IndexX And IndexY = Me.IndexY And IndexZ = Me.IndexZ)) Then
            Me.IndexX = IndexX
            Me.IndexY = IndexY
            Me.IndexZ = IndexZ
            Me.Draw3Cut(Me.IndexX, Me.IndexY, Me.IndexZ)
            ' Set only after the first draw, so the SizeChanged handler does not redraw before any
            ' indices have been supplied.
            Me.IsShown = True
            RaiseEvent AreaChanged(Me.IndexX, Me.IndexY, Me.IndexZ)
        End If
    End Sub

    Public Sub ChangeGradationValue(Grad As GradientBar)
        Me.GradBarValue = Grad
        Me.Draw3Cut(Me.IndexX, Me.IndexY, Me.IndexZ)
    End Sub

    Public Sub SetTraceZone(TraceIndex1 As Integer, TraceIndex2 As Integer)
        Me.TraceIndex1 = TraceIndex1
        Me.TraceIndex2 = TraceIndex2
        Me.Draw3Cut(Me.IndexX, Me.IndexY, Me.IndexZ)
    End Sub

    Public Function Get3CutsImage() As Bitmap
        ' DrawToBitmap renders the whole control, child picture boxes included, at its current
        ' size. The caller receives the new bitmap.
        Dim bmp As New Bitmap(Me.Width, Me.Height)
        Me.DrawToBitmap(bmp, New Rectangle(0, 0, Me.Width, Me.Height))
        Return bmp
    End Function


#Region " Move : エリア移動 "

    Private Sub Ctl3Cuts_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Resizing first restores full-size boxes from the layout; the Draw* methods then shrink
        ' each box to its fitted size again.
        Me.SetLayout()
        If Me.IsShown Then
            Me.Draw3Cut(Me.IndexX, Me.IndexY, Me.IndexZ)
        End If
    End Sub

    Private Sub SetLayout()
        If Not IsNothing(Data) Then
            ' Enterで呼ばれるとIsNothing(Data)でException.
            Dim w3 As Integer = CInt((Data.CountY + Data.CountX) * 0.07 + 1)
            Dim w4 As Integer = CInt((Data.CountY + Data.CountX) * 0.08 + 1)
            ' Ideal layout in cell units. The column of width CountY sits beside the column of
            ' width CountX, and the row of height CountY sits above the row of height CountZ. With
            ' CountZ=30 this gives 76 x 66.
            Dim IdealWidth As Integer = w3 + Data.CountY + w4 + Data.CountX + w3
            Dim IdealHeight As Integer = w3 + Data.CountY + w4 + Data.CountZ + w3
            ' One scale factor keeps the cells square. A 760x500 client gives r = min(10, 7.58) =
            ' 7.58, so the panel is about 576x500, centred at x = 92.
            Dim r As Double = Math.Min(Me.ClientSize.Width / IdealWidth, Me.ClientSize.Height / IdealHeight)
            Dim PanelSize As Size
            PanelSize = New Size(CInt(r * IdealWidth), CInt(r * IdealHeight))
            Dim PanelX As Double = Math.Max((Me.ClientSize.Width - PanelSize.Width) / 2, 0)
            Dim PanelY As Double = Math.Max((Me.ClientSize.Height - PanelSize.Height) / 2, 0)

            Me.Panel1.Location = New Point(PanelX, PanelY)
            Me.Panel1.Size = PanelSize

            ' XY goes top right, YZ bottom left and XZ bottom right. XZ therefore shares its
            ' column (the X axis) with XY and its row (the Z axis) with YZ. Double values convert
            ' implicitly to Integer here.
            Me.PictureBoxXY.Location = New Point(r * (w3 + Data.CountY + w4), r * w3)
            Me.PictureBoxXY.Size = New Size(r * Data.CountX, r * Data.CountY)

            Me.PictureBoxYZ.Location = New Point(r * w3, r * (w3 + Data.CountY + w4))
            Me.PictureBoxYZ.Size = New Size(r * Data.CountY, r * Data.CountZ)

            Me.PictureBoxXZ.Location = New Point(r * (w3 + Data.CountY + w4), r * (w3 + Data.CountY + w4))
            Me.PictureBoxXZ.Size = New Size(r * Data.CountX, r * Data.CountZ)

            ' Labels sit at fixed pixel offsets from the corners of the XY and YZ boxes.
            Me.LabelXY_F.Location = Me.PictureBoxXY.Location + New Point(Me.PictureBoxXY.Size.Width, Me.PictureBoxXY.Size.Height - 6)
            Me.LabelXY_R.Location = Me.PictureBoxXY.Location + New Point(Me.PictureBoxXY.Size.Width, -6)
            Me.LabelYZ_F.Location = Me.PictureBoxYZ.Location + New Point(Me.PictureBoxYZ.Size.Width - 14, Me.PictureBoxYZ.Size.Height + 2)
            Me.LabelYZ_R.Location = Me.PictureBoxYZ.Location + New Point(-7, Me.PictureBoxYZ.Size.Height + 2)

            ' Labels are only hidden, never re-shown. This is enough because FlgArrowMode cannot
            ' change after construction.
            If FlgArrowMode Then
                Me.LabelXY_F.Visible = False
                Me.LabelXY_R.Visible = False
                Me.LabelYZ_F.Visible = False
                Me.LabelYZ_R.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stretches bmpover into rect on bmpsrc with bicubic interpolation, modifying bmpsrc in place.
    ''' </summary>
    Private Sub OverPaint(ByRef bmpsrc As Bitmap, bmpover As Bitmap, rect As Rectangle)
        Dim g As Graphics = Graphics.FromImage(bmpsrc)
        g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

        g.DrawImage(bmpover, rect.Left, rect.Top, rect.Width, rect.Height)
        g.Dispose()
    End Sub

    Private Sub DrawXZ(IndexY As Integer)
        If Not IsNothing(Data) Then
            ' A box with zero width or height is skipped; creating a Bitmap of that size would
            ' throw.
            If (Me.PictureBoxXZ.ClientSize.Width = 0 Or Me.PictureBoxXZ.ClientSize.Height = 0) Then Return

            '前準備のための各種設定取得
            Dim MapKind As Integer = Me.MapKind
            Dim NoiseOpacity As Double = Me.NoiseOpacity

            '実サイズ(ピクセル)
            Dim W, H, z, zz As Integer
            ' Size in pixels of the full-resolution chart that CreateChart produces at DotPixel
            ' per cell.
            W = Me.Data.CountX * Me.DotPixel
            H = Me.Data.CountY * Me.DotPixel
            z = Me.Data.CountZ * Me.DotPixel

            '倍率r
            Dim r As Double = Math.Min(Me.PictureBoxXZ.ClientSize.Width / W, Me.PictureBoxXZ.ClientSize.Height / z)

            '縮小後のサイズ
            zz = CInt(z * r)
            ' r fits the X-by-Z chart into the box. Example: CountX=40, CountZ=30, DotPixel=20
            ' gives 800x600; a 300x240 box gives r = min(0.375, 0.4) = 0.375 and a result of
            ' 300x225. The box is then shrunk to exactly that size.
            W = CInt(W * r)

            '縮小
            Me.PictureBoxXZ.Size = New Size(W, zz)

            'ノイズマップの領域
            Dim NoiseRect As New Rectangle(0, 0, W, zz)

            'イメージ
            Dim bmpSrc As New Bitmap(Me.PictureBoxXZ.ClientSize.Width, Me.PictureBoxXZ.ClientSize.Height)
            ' The XZ background is the region NoiseMapRect of CalInfo.BackgroundImage, stretched
            ' to NoiseRect. XY and YZ use plain black instead.
            Dim gSrc As Graphics = Graphics.FromImage(bmpSrc)

            '背景を描画-----------------------------------------------------
            gSrc.DrawImage(Me.Data.CalInfo.BackgroundImage, NoiseRect, Me.NoiseMapRect, GraphicsUnit.Pixel)
            gSrc.Dispose()

            '3次元データ作成・抽出・描画
            Dim bmpOver As Bitmap = MapCreater.CreateChart(Data, MapKind, "XZ", IndexY, IndexY, Me.TraceIndex1, Me.TraceIndex2, Me.GradBarValue, Me.DotPixel, Me.GridColor, Me.GridWidth, Nothing)
            ' Only the XZ overlay uses the NoiseOpacity field. XY and YZ use a fixed 0.7.
            BitmapEx.Transparent(bmpOver, CSng(NoiseOpacity), False)
            Me.OverPaint(bmpSrc, bmpOver, NoiseRect)
            bmpOver.Dispose()

            BitmapEx.SetImage(Me.PictureBoxXZ, bmpSrc)
            ' Refresh raises Paint, which draws the marker over the new image.
            Me.PictureBoxXZ.Refresh()
        End If
    End Sub
    Private Sub DrawXY(IndexZ As Integer)
        If Not IsNothing(Data) Then
            If (Me.PictureBoxXY.ClientSize.Width = 0 Or Me.PictureBoxXY.ClientSize.Height = 0) Then Return

            '前準備のための各種設定取得
            Dim MapKind As Integer = Me.MapKind
            ' Fixed, so SetOpacity does not change this slice.
            Dim NoiseOpacity As Double = 0.7

            '実サイズ(ピクセル)
            Dim W, H, h1, z As Integer
            W = Me.Data.CountX * Me.DotPixel
            H = Me.Data.CountY * Me.DotPixel
            z = Me.Data.CountZ * Me.DotPixel

            '倍率r
            Dim r As Double = Math.Min(Me.PictureBoxXZ.ClientSize.Width / W, Me.PictureBoxXZ.ClientSize.Height / z)

            '縮小後のサイズ
            h1 = CInt(H * r)
            ' The factor r comes from the XZ box, not this one. Draw3Cut draws XZ first, so XY
            ' ends up with XZ's width, and its height is CountY scaled by the same factor.
            W = CInt(W * r)

            '縮小
            Me.PictureBoxXY.Size = New Size(W, h1)

            'ノイズマップの領域
            Dim NoiseRect As New Rectangle(0, 0, W, h1)

            'イメージ
            Dim bmpSrc As New Bitmap(Me.PictureBoxXY.ClientSize.Width, Me.PictureBoxXY.ClientSize.Height)
            ' Black fill behind the overlay, which is partly transparent.
            Dim gSrc As Graphics = Graphics.FromImage(bmpSrc)

            '背景を描画-----------------------------------------------------
            gSrc.FillRectangle(Brushes.Black, NoiseRect)
            gSrc.Dispose()

            '3次元データ作成・抽出・描画
            Dim bmpOver As Bitmap = MapCreater.CreateChart(Data, MapKind, "XY", IndexZ, IndexZ, Me.TraceIndex1, Me.TraceIndex2, Me.GradBarValue, Me.DotPixel, Me.GridColor, Me.GridWidth, Nothing)
            BitmapEx.Transparent(bmpOver, CSng(NoiseOpacity), False)
            Me.OverPaint(bmpSrc, bmpOver, NoiseRect)
            bmpOver.Dispose()

            BitmapEx.SetImage(Me.PictureBoxXY, bmpSrc)
            Me.PictureBoxXY.Refresh()
        End If
    End Sub
    Private Sub DrawYZ(IndexX As Integer)
        If Not IsNothing(Data) Then
            If (Me.PictureBoxYZ.ClientSize.Width = 0 Or Me.PictureBoxYZ.ClientSize.Height = 0) Then Return

            '前準備のための各種設定取得
            Dim MapKind As Integer = Me.MapKind
            ' Fixed, so SetOpacity does not change this slice.
            Dim NoiseOpacity As Double = 0.7

            '実サイズ(ピクセル)
            Dim W, w1, H, z As Integer
            W = Me.Data.CountX * Me.DotPixel
            H = Me.Data.CountY * Me.DotPixel
            z = Me.Data.CountZ * Me.DotPixel

            '倍率r
            Dim r As Double = Math.Min(Me.PictureBoxXZ.ClientSize.Width / W, Me.PictureBoxXZ.ClientSize.Height / z)

            '縮小後のサイズ
            w1 = CInt(H * r)
            ' Also scaled with the XZ box's factor, so the YZ height matches the XZ height and the
            ' width is CountY scaled.
            z = CInt(z * r)

            '縮小
            Me.PictureBoxYZ.Size = New Size(w1, z)

            'ノイズマップの領域
            Dim NoiseRect As New Rectangle(0, 0, w1, z)

            'イメージ
            Dim bmpSrc As New Bitmap(Me.PictureBoxYZ.ClientSize.Width, Me.PictureBoxYZ.ClientSize.Height)
            Dim gSrc As Graphics = Graphics.FromImage(bmpSrc)

            '背景を描画-----------------------------------------------------
            gSrc.FillRectangle(Brushes.Black, NoiseRect)
            gSrc.Dispose()

            '3次元データ作成・抽出・描画
            Dim bmpOver As Bitmap = MapCreater.CreateChart(Data, MapKind, "YZ", IndexX, IndexX, Me.TraceIndex1, Me.TraceIndex2, Me.GradBarValue, Me.DotPixel, Me.GridColor, Me.GridWidth, Nothing)
            BitmapEx.Transparent(bmpOver, CSng(NoiseOpacity), False)
            Me.OverPaint(bmpSrc, bmpOver, NoiseRect)
            bmpOver.Dispose()

            BitmapEx.SetImage(Me.PictureBoxYZ, bmpSrc)
            Me.PictureBoxYZ.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Full-length horizontal and vertical lines through the centre of the current cell, as given
    ''' by AreaNoToPixel.
    ''' </summary>
    Private Sub DrawMarkerXZ(ByRef g As Graphics, IndexX As Integer, IndexZ As Integer)
        Dim Pt As Point = Me.AreaNoToPixel("XZ", IndexX, IndexZ)
        Dim w As Integer = Me.PictureBoxXZ.ClientSize.Width
        Dim h As Integer = Me.PictureBoxXZ.ClientSize.Height
        ' This pen is created per call and disposed; the other markers use the shared Pens.Red,
        ' which is not disposed.
        Dim pen As New Pen(Color.Red, 1)
        g.DrawLine(pen, 0, Pt.Y, w, Pt.Y)
        g.DrawLine(pen, Pt.X, 0, Pt.X, h)
        pen.Dispose()
    End Sub
    ''' <summary>
    ''' Full-width line at the current Y row plus a 20-pixel tick at the X column.
    ''' </summary>
    Private Sub DrawMarkerXY(ByRef g As Graphics, IndexX As Integer, IndexY As Integer)
        Dim Pt As Point = Me.AreaNoToPixel("XY", IndexX, IndexY)
        Dim w As Integer = Me.PictureBoxXY.ClientSize.Width
        Dim h As Integer = Me.PictureBoxXY.ClientSize.Height
        g.DrawLine(Pens.Red, 0, Pt.Y, w, Pt.Y)
        g.DrawLine(Pens.Red, Pt.X, Pt.Y - 10, Pt.X, Pt.Y + 10)
    End Sub
    ''' <summary>
    ''' Full-height line at the current Y column plus a 20-pixel tick at the Z row.
    ''' </summary>
    Private Sub DrawMarkerYZ(ByRef g As Graphics, IndexY As Integer, IndexZ As Integer)
        Dim Pt As Point = Me.AreaNoToPixel("YZ", IndexY, IndexZ)
        Dim w As Integer = Me.PictureBoxYZ.ClientSize.Width
        Dim h As Integer = Me.PictureBoxYZ.ClientSize.Height
        g.DrawLine(Pens.Red, Pt.X - 10, Pt.Y, Pt.X + 10, Pt.Y)
        g.DrawLine(Pens.Red, Pt.X, 0, Pt.X, h)
    End Sub

    ''' <summary>
    ''' XZ must be drawn first, because DrawXY and DrawYZ take their scale from the already fitted
    ''' XZ box. Each slice receives the index perpendicular to its own plane.
    ''' </summary>
    Private Sub Draw3Cut(Optional IndexX As Integer = 0, Optional IndexY As Integer = 0, Optional IndexZ As Integer = 0)
        Me.DrawXZ(IndexY)
        Me.DrawXY(IndexZ)
        Me.DrawYZ(IndexX)
    End Sub

#Region " ピクセル座標⇔エリアNo変換 "

    Private Function PixelToAreaNo(Plane As String, Pt As Point) As Point
        Dim CountH, CountV, X, Y As Integer
        Dim sz As Size
        Select Case Plane
            Case "XZ"
                CountH = Me.Data.CountX
                CountV = Me.Data.CountZ
                sz = Me.PictureBoxXZ.ClientSize
                X = Pt.X
                ' The vertical axis is flipped so that Z grows upward. On a 225-pixel-high box
                ' with CountZ=30, Pt.Y=0 gives Y=224, which maps to row Int(29.87) = 29, the top
                ' cell.
                Y = sz.Height - Pt.Y - 1
            Case "XY"
                CountH = Me.Data.CountX
                CountV = Me.Data.CountY
                sz = Me.PictureBoxXY.ClientSize
                X = Pt.X
                Y = Pt.Y
            Case "YZ"
                CountH = Me.Data.CountY
                CountV = Me.Data.CountZ
                sz = Me.PictureBoxYZ.ClientSize
                X = Pt.X
                Y = sz.Height - Pt.Y - 1
        End Select

        ' Int floors. Example: X = 150 on a 300-pixel width with 20 cells gives column 10. Points
        ' outside the client area, as in a left-button drag that leaves the box, are clamped to the
        ' nearest cell.
        Dim PicCol As Integer = Math.Max(0, Math.Min(CountH - 1, Int(X / sz.Width * CountH)))
        Dim PicRow As Integer = Math.Max(0, Math.Min(CountV - 1, Int(Y / sz.Height * CountV)))

        Return New Point(PicCol, PicRow)
    End Function

    ''' <summary>
    ''' Inverse of PixelToAreaNo, returning the pixel at the centre of a cell. XZ and YZ flip the
    ''' vertical axis so that index 0 sits at the bottom.
    ''' </summary>
    Private Function AreaNoToPixel(Plane As String, IndexH As Integer, IndexV As Integer) As Point
        Dim CountH, CountV, X, Y As Integer
        Dim sz As Size
        Select Case Plane
            Case "XZ"
                CountH = Me.Data.CountX
                CountV = Me.Data.CountZ
                X = IndexH
                Y = CountV - IndexV - 1
                sz = Me.PictureBoxXZ.ClientSize
            Case "XY"
                CountH = Me.Data.CountX
                CountV = Me.Data.CountY
                X = IndexH
                Y = IndexV
                sz = Me.PictureBoxXY.ClientSize
            Case "YZ"
                CountH = Me.Data.CountY
                CountV = Me.Data.CountZ
                X = IndexH
                Y = CountV - IndexV - 1
                sz = Me.PictureBoxYZ.ClientSize
        End Select

        ' Example: IndexH=10, CountH=20, width 300 gives Int(10.5/20*300) = 157. Mapping back,
        ' Int(157/300*20) = 10, so the round trip returns the same cell.
        Dim PicCol As Integer = Int((X + 0.5) / CountH * sz.Width)
        Dim PicRow As Integer = Int((Y + 0.5) / CountV * sz.Height)

        Return New Point(PicCol, PicRow)
    End Function

#End Region

    ''' <summary>
    ''' The XZ box sets X and Z. A new X needs the YZ slice (cut at IndexX) redrawn, and a new Z
    ''' needs the XY slice redrawn. The XZ image itself stays, since IndexY is unchanged.
    ''' </summary>
    Private Sub PointXZ(ByRef pt As Point)
        Dim FlgChanged As Boolean = False

        Dim Result As Point = PixelToAreaNo("XZ", pt)
        Dim NX As Integer = Result.X
        Dim NZ As Integer = Result.Y
        If NX <> Me.IndexX Then
            FlgChanged = True
            Me.IndexX = NX
            Me.DrawYZ(Me.IndexX)
        End If
        If NZ <> Me.IndexZ Then
            FlgChanged = True
            Me.IndexZ = NZ
            Me.DrawXY(Me.IndexZ)
        End If
        ' All three boxes are refreshed because every marker uses two of the indices, including
        ' boxes whose image was not rebuilt. Dragging within one cell changes nothing and raises
        ' no event.
        If FlgChanged Then
            Me.PictureBoxXZ.Refresh()
            Me.PictureBoxXY.Refresh()
            Me.PictureBoxYZ.Refresh()
            RaiseEvent AreaChanged(Me.IndexX, Me.IndexY, Me.IndexZ)
        End If
    End Sub

    ''' <summary>
    ''' The XY box sets X and Y. A new X redraws YZ, and a new Y redraws XZ, which is cut at IndexY.
    ''' </summary>
    Private Sub PointXY(ByRef pt As Point)
        Dim FlgChanged As Boolean = False

        Dim Result As Point = PixelToAreaNo("XY", pt)
        Dim NX As Integer = Result.X
        Dim NY As Integer = Result.Y
        If NX <> Me.IndexX Then
            FlgChanged = True
            Me.IndexX = NX
            Me.DrawYZ(Me.IndexX)
        End If
        If NY <> Me.IndexY Then
            FlgChanged = True
            Me.IndexY = NY
            Me.DrawXZ(Me.IndexY)
        End If
        If FlgChanged Then
            Me.PictureBoxXY.Refresh()
            Me.PictureBoxYZ.Refresh()
            Me.PictureBoxXZ.Refresh()
            RaiseEvent AreaChanged(Me.IndexX, Me.IndexY, Me.IndexZ)
        End If
    End Sub

    ''' <summary>
    ''' In the YZ box the horizontal cell is Y and the vertical cell is Z, so the point's X holds
    ''' IndexY.
    ''' </summary>
    Private Sub PointYZ(ByRef pt As Point)
        Dim FlgChanged As Boolean = False

        Dim Result As Point = PixelToAreaNo("YZ", pt)
        Dim NY As Integer = Result.X
        Dim NZ As Integer = Result.Y
        If NY <> Me.IndexY Then
            FlgChanged = True
            Me.IndexY = NY
            Me.DrawXZ(Me.IndexY)
        End If
        If NZ <> Me.IndexZ Then
            FlgChanged = True
            Me.IndexZ = NZ
            Me.DrawXY(Me.IndexZ)
        End If
        If FlgChanged Then
            Me.PictureBoxYZ.Refresh()
            Me.PictureBoxXY.Refresh()
            Me.PictureBoxXZ.Refresh()
            RaiseEvent AreaChanged(Me.IndexX, Me.IndexY, Me.IndexZ)
        End If
    End Sub

    Private Sub PictureBoxXZ_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBoxXZ.MouseClick
        Dim Pt As Point = e.Location
        Me.PointXZ(Pt)
    End Sub
    Private Sub PictureBoxXY_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBoxXY.MouseClick
        Dim Pt As Point = e.Location
        Me.PointXY(Pt)
    End Sub
    Private Sub PictureBoxYZ_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBoxYZ.MouseClick
        Dim Pt As Point = e.Location
        Me.PointYZ(Pt)
    End Sub
    ''' <summary>
    ''' A move with the left button held acts as a drag. The Point* methods do nothing until the
    ''' pointer enters another cell.
    ''' </summary>
    Private Sub PictureBoxXZ_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureBoxXZ.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim Pt As Point = e.Location
            Me.PointXZ(Pt)
        End If
    End Sub
    Private Sub PictureBoxXY_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureBoxXY.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim Pt As Point = e.Location
            Me.PointXY(Pt)
        End If
    End Sub
    Private Sub PictureBoxYZ_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureBoxYZ.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim Pt As Point = e.Location
            Me.PointYZ(Pt)
        End If
    End Sub

    ''' <summary>
    ''' The marker is painted over Image on every repaint and is not stored in the bitmap. Moving it
    ''' therefore only needs Refresh, not a new chart.
    ''' </summary>
    Private Sub PictureBoxXZ_Paint(sender As Object, e As PaintEventArgs) Handles PictureBoxXZ.Paint
        Dim g As Graphics = e.Graphics
        '▼ Marker
        Me.DrawMarkerXZ(g, Me.IndexX, Me.IndexZ)
    End Sub
    Private Sub PictureBoxXY_Paint(sender As Object, e As PaintEventArgs) Handles PictureBoxXY.Paint
        Dim g As Graphics = e.Graphics
        '▼ Marker
        Me.DrawMarkerXY(g, Me.IndexX, Me.IndexY)
    End Sub
    Private Sub PictureBoxYZ_Paint(sender As Object, e As PaintEventArgs) Handles PictureBoxYZ.Paint
        Dim g As Graphics = e.Graphics
        '▼ Marker
        Me.DrawMarkerYZ(g, Me.IndexY, Me.IndexZ)
    End Sub

#End Region

    ''' <summary>
    ''' Draws two axis arrows near one corner of each box on the panel behind them. Each arrow is a
    ''' 36-pixel shaft starting 17 pixels from an origin offset 12 pixels outside the corner, with
    ''' two 6x2 barbs and a letter.
    ''' </summary>
    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint
        If Me.FlgArrowMode Then
            ' The font and pen are created on each paint and disposed at the end; the brush is the
            ' shared Brushes.White.
            Dim fnt As New Font("MS UI Gothic", 9)
            Dim pen As Pen = New Pen(Brushes.White)
            Dim brs As Brush = Brushes.White
            Dim org As Point, pt1 As Point, pt2 As Point, pt3 As Point
            Dim len As Integer = 36
            Dim ura As Integer = 6
            Dim tate As Integer = 2
            '▼ 左下
            org = New Point(Me.PictureBoxXZ.Location.X, Me.PictureBoxXZ.Location.Y + Me.PictureBoxXZ.Height) + New Point(-12, 12)
            'Z-X
            pt1 = org + New Point(17, 0)
            pt2 = pt1 + New Point(len, 0)
            pt3 = New Point(-ura, tate)
            Dim pt3a As New Point(-ura, -tate)
            e.Graphics.DrawLine(pen, pt1, pt2)
            e.Graphics.DrawLine(pen, pt2, pt2 + pt3)
            e.Graphics.DrawLine(pen, pt2, pt2 + pt3a)
            e.Graphics.DrawString("X", fnt, brs, pt2 + New Point(3, -5))
            'Z-Z
            pt1 = org + New Point(0, -17)
            pt2 = pt1 + New Point(0, -len)
            pt3 = New Point(tate, ura)
            Dim pt3b As New Point(-tate, ura)
            e.Graphics.DrawLine(pen, pt1, pt2)
            e.Graphics.DrawLine(pen, pt2, pt2 + pt3)
            e.Graphics.DrawLine(pen, pt2, pt2 + pt3b)
            e.Graphics.DrawString("Z", fnt, brs, pt2 + New Point(-5, -16))

            '▼ 右下
            org = New Point(Me.PictureBoxYZ.Location.X, Me.PictureBoxYZ.Location.Y + Me.PictureBoxYZ.Height) + New Point(-12, 12)
            'Y-Y
            pt1 = org + New Point(17, 0)
            pt2 = pt1 + New Point(len, 0)
            pt3 = New Point(-ura, tate)
            Dim pt3c As New Point(-ura, -tate)
            e.Graphics.DrawLine(pen, pt1, pt2)
            e.Graphics.DrawLine(pen, pt2, pt2 + pt3)
            e.Graphics.DrawLine(pen, pt2, pt2 + pt3c)
            e.Graphics.DrawString("Y", fnt, brs, pt2 + New Point(3, -5))
            'Y-Z
            pt1 = org + New Point(0, -17)
            pt2 = pt1 + New Point(0, -len)
            pt3 = New Point(tate, ura)
            Dim pt3d As New Point(-tate, ura)
            e.Graphics.DrawLine(pen, pt1, pt2)
            e.Graphics.DrawLine(pen, pt2, pt2 + pt3)
            e.Graphics.DrawLine(pen, pt2, pt2 + pt3d)
            e.Graphics.DrawString("Z", fnt, brs, pt2 + New Point(-5, -16))

            '▼ 右上
            org = New Point(Me.PictureBoxXY.Location.X, Me.PictureBoxXY.Location.Y) + New Point(-12, -12)
            'X-X
            pt1 = org + New Point(17, 0)
            pt2 = pt1 + New Point(len, 0)
            pt3 = New Point(-ura, tate)
            Dim pt3e As New Point(-ura, -tate)
            e.Graphics.DrawLine(pen, pt1, pt2)
            e.Graphics.DrawLine(pen, pt2, pt2 + pt3)
            e.Graphics.DrawLine(pen, pt2, pt2 + pt3e)
            e.Graphics.DrawString("X", fnt, brs, pt2 + New Point(3, -5))
            'X-Y
            pt1 = org + New Point(0, 17)
            pt2 = pt1 + New Point(0, len)
            pt3 = New Point(tate, -ura)
            Dim pt3f As New Point(-tate, -ura)
            e.Graphics.DrawLine(pen, pt1, pt2)
            e.Graphics.DrawLine(pen, pt2, pt2 + pt3)
            e.Graphics.DrawLine(pen, pt2, pt2 + pt3f)
            e.Graphics.DrawString("Y", fnt, brs, pt2 + New Point(-5, 7))
            fnt.Dispose()
            pen.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Colour scale passed to CreateChart for all three slices.
    ''' </summary>
    Private GradBarValue As GradientBar
    Private ReadOnly Data As AreaData

    ''' <summary>
    ''' Source rectangle within CalInfo.BackgroundImage, used only for the XZ background.
    ''' </summary>
    Private NoiseMapRect As Rectangle

    ''' <summary>
    ''' The pair is passed unchanged to CreateChart for every slice.
    ''' </summary>
    Private TraceIndex1 As Integer
    Private TraceIndex2 As Integer
    Private MapKind As Integer
    ''' <summary>
    ''' Replaced by the constructor. Only DrawXZ reads it.
    ''' </summary>
    Private NoiseOpacity As Double = 0.7
    ''' <summary>
    ''' The default is replaced by the computed value in the constructor.
    ''' </summary>
    Private ReadOnly DotPixel As Integer = 30
    Private ReadOnly GridColor As Color = Color.DarkGray
    Private ReadOnly GridWidth As Integer = 1
    ''' <summary>
    ''' Set by SetArea and by clicks or drags. SetArea does not clamp the values to the data counts.
    ''' </summary>
    Private IndexX As Integer = 0
    Private IndexY As Integer = 0
    Private IndexZ As Integer = 0
    ''' <summary>
    ''' False until the first SetArea. It forces that first call to draw and blocks redraws on
    ''' resize before then.
    ''' </summary>
    Private IsShown As Boolean = False


End Class
