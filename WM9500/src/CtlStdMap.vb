''' <summary>
''' Shows an XZ noise map for one AreaData over its background image, and lets the user pick an X/Z
''' cell with the mouse. Every redraw goes through DrawXZ, which rebuilds the map bitmap from the
''' current map kind, opacity, gradient, trace range and Y-layer choice; each setter stores its
''' value and then calls it. The green cross marker is drawn separately in the Paint handler, so a
''' change of selection only needs Refresh. Screen points are turned into cells through the
''' displayed noise-map rectangle, and each selection change raises AreaChanged with the X, Y and Z
''' indexes.
''' </summary>
Public Class CtlStdMap

    Private IsShown As Boolean = False

    Public Event AreaChanged(ByVal NX As Integer, ByVal NY As Integer, ByVal NZ As Integer)

    Private ReadOnly Data As AreaData

    Private GradBarValue As GradientBar

    Private NoiseMapRect As Rectangle
    ''' <summary>
    ''' The trace range is passed both to the chart builder and to PeakLevel, so changing it alters
    ''' both the map and the peak-layer search.
    ''' </summary>
    Private TraceIndex1 As Integer
    Private TraceIndex2 As Integer
    Private MapKind As Integer

    ''' <summary>
    ''' Opacity applied to the chart bitmap before it is painted over the background.
    ''' </summary>
    Private NoiseOpacity As Double = 0.7

    'ノイズマップに重ねて描画する項目
    Private ReadOnly DotPixel As Integer = 30
    Private ReadOnly GridColor As System.Drawing.Color = Color.DarkGray
    Private ReadOnly GridWidth As Integer = 1


    '現在の選択座標値(Data上の座標)
    Private IndexX As Integer = 0
    ''' <summary>
    ''' IndexY can become -1 in summary mode when PeakIndexY finds no layer above InvalidLevel.
    ''' </summary>
    Private IndexY As Integer = 0
    Private IndexZ As Integer = 0

    Public ReadOnly Property ResDispEach() As Boolean
        Get
            Return RadioResDispEach.Checked
        End Get
    End Property

    ''' <summary>
    ''' The cells listed here are cleared from the trace array on every redraw through
    ''' GetDrawingData; the three-integer Add ignores duplicates.
    ''' </summary>
    Public ReadOnly ReductionIndexes As IndexCollection = New IndexCollection()

    Public Sub New(ByVal Data As AreaData, ByVal Grad As GradientBar, ByVal NoiseMapRect As Rectangle, ByVal TraceIndex1 As Integer, ByVal TraceIndex2 As Integer, _
                   ByVal MapKind As Integer, ByVal NoiseOpacity As Double)

        InitializeComponent()

        Me.Data = Data
        Me.GradBarValue = Grad

        Me.NoiseMapRect = NoiseMapRect
        Me.TraceIndex1 = TraceIndex1
        Me.TraceIndex2 = TraceIndex2
        Me.MapKind = MapKind
        Me.NoiseOpacity = NoiseOpacity

        ' Sets the cell size in pixels so that the larger of the X and Z counts spans about 1000
        ' pixels; for example, CountX 20 and CountZ 50 give CInt(1000 / 50) = 20.
        DotPixel = CInt(1000.0 / Math.Max(Me.Data.CountX, Me.Data.CountZ))

        RadioResDispEach.Checked = True

    End Sub

    Public Sub ReDraw()
        Call DrawXZ()
    End Sub

    Public Sub SetMapKind(ByVal MapKind As Integer)
        Me.MapKind = MapKind
        Call DrawXZ()
    End Sub

    Public Sub SetOpacity(ByVal Opacity As Double)
        NoiseOpacity = Opacity
        Call DrawXZ()
    End Sub

    Public Sub SetArea(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer)

        ' Before the first display, every call draws and raises AreaChanged even when the indexes
        ' are unchanged; after that, an identical selection is ignored.
        If (IsShown) Then
            If (IndexX = Me.IndexX And IndexY = Me.IndexY And IndexZ = Me.IndexZ) Then Exit Sub
        End If

        Me.IndexX = IndexX
        Me.IndexY = IndexY
        Me.IndexZ = IndexZ

        DrawXZ()

        ' Setting IsShown here also lets SizeChanged redraw from now on.
        IsShown = True

        RaiseEvent AreaChanged(Me.IndexX, Me.IndexY, Me.IndexZ)
    End Sub

    Public Sub ChangeGradationValue(ByVal Grad As GradientBar)

        'グラデーション変更処理
        Me.GradBarValue = Grad

        Call DrawXZ()

    End Sub

    Public Sub SetTraceZone(ByVal TraceIndex1 As Integer, ByVal TraceIndex2 As Integer)
        Me.TraceIndex1 = TraceIndex1
        Me.TraceIndex2 = TraceIndex2
        Call DrawXZ()
    End Sub

    Public Function GetMapImage() As Bitmap

        ' The displayed image holds the map without the marker, because the marker is drawn only
        ' during Paint.
        Return DirectCast(PictureBoxXZ.Image.Clone, Bitmap)

    End Function
    ''' <summary>
    ''' Places the cross at the cell centre inside NoiseMapRect in image coordinates, with Z running
    ''' upward: for NoiseMapRect left 100, width 400, CountX 10 and IndexX 2, gtx gives 2.5 / 10 =
    ''' 0.25 and markX = 100 + 400 × 0.25 = 200, while Z uses 1 − gtx so that Z = 0 sits at the
    ''' bottom.
    ''' </summary>
    Public Function GetMapImageWithMarker() As Bitmap

        Dim nmr = NoiseMapRect
        Dim gtx As Func(Of Integer, Integer, Double) = Function(idx, cnt) (idx + 0.5) / cnt
        Dim ht As Func(Of Integer, Integer, Double, Integer) = Function(off, len, rto) off + len * rto
        Dim markX = ht(nmr.Left, nmr.Width, gtx(IndexX, Data.CountX))
        Dim markY = ht(nmr.Top, nmr.Height, 1.0 - gtx(IndexZ, Data.CountZ))

        ' Drawing on a clone keeps the marker off PictureBoxXZ's own image.
        Dim bm As Object = PictureBoxXZ.Image.Clone

        Using g = Graphics.FromImage(bm)

            Using p = New Pen(Color.Green, 1.0F)
                g.DrawLine(p, markX - 10, markY, markX + 10, markY)
                g.DrawLine(p, markX, markY - 10, markX, markY + 10)
            End Using

        End Using

        Return bm

    End Function

    Public Function GetMapImage(ByVal withMarker As Boolean) As Bitmap
        Return If(withMarker, GetMapImageWithMarker(), GetMapImage())
    End Function

    Private Sub CtlStdMap_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If (IsShown) Then DrawXZ()
    End Sub

    Private Sub DrawXZ()

        If (IsNothing(Data)) Then Exit Sub

        If (PictureBoxXZ.ClientSize.Width = 0 Or PictureBoxXZ.ClientSize.Height = 0) Then Exit Sub

        Dim tMapKind As Integer = MapKind
        Dim tNoiseOpacity As Double = NoiseOpacity

        Dim bm As Bitmap = Nothing

        '基本イメージ作成
        BitmapEx.Copy(Data.CalInfo.BackgroundImage, bm)

        'XZ図
        Dim indexyStart As Integer = IndexY
        Dim indexyEnd As Integer = IndexY
        ' Per-layer mode charts only layer IndexY; summary mode passes the full range 0 to CountY
        ' − 1, so the map then does not depend on IndexY.
        If (RadioResDispSummary.Checked) Then
            indexyStart = 0
            indexyEnd = Data.CountY - 1
        End If
        Dim bm2 = DirectCast(MapCreater.CreateChart(GetDrawingData(), tMapKind, "XZ", indexyStart, indexyEnd, TraceIndex1, TraceIndex2, GradBarValue, DotPixel, GridColor, GridWidth, Nothing), Bitmap)
        Dim tNoiseMapRect As Rectangle = NoiseMapRect

        ' The chart is made partly transparent and painted into NoiseMapRect on the background
        ' copy; the result is copied into the picture box before both temporary bitmaps are
        ' disposed.
        BitmapEx.Transparent(bm2, CSng(tNoiseOpacity), False)
        BitmapEx.OverPaint(bm, bm2, tNoiseMapRect, False)
        BitmapEx.Copy(bm, PictureBoxXZ.Image)

        BitmapEx.DisposeBitmap(bm)
        BitmapEx.DisposeBitmap(bm2)

        ' Refresh raises Paint, which draws the marker on top of the new image.
        PictureBoxXZ.Refresh()

    End Sub


    ''' <summary>
    ''' データを簡易または標準モードにした相関表示用AreaData を返す
    ''' </summary>
    Function GetDrawingData() As AreaData
        ' The clearing happens in place on Data's trace array, so cleared cells stay empty for
        ' later draws and for any other holder of this AreaData; the same object is returned.
        If (ReductionIndexes.Count <> 0) Then
            ReduceData(Data?.ArrayTraceData, ReductionIndexes)
        End If
        Return Data
    End Function

    ''' <summary>
    ''' Sets each listed cell to Nothing; an index at or past an array dimension's length is
    ''' skipped.
    ''' </summary>
    Sub ReduceData(obj As TraceData(,,), items As IEnumerable(Of Index3D))

        If obj Is Nothing Then Exit Sub
        If items Is Nothing Then Exit Sub

        Dim Len = Function(i As Integer) obj.GetLength(i)
        Dim valid = Function(idx As Index3D) idx.X < Len(0) AndAlso idx.Y < Len(1) AndAlso idx.Z < Len(2)

        For Each i In items
            If valid(i) = False Then Continue For
            obj(i.X, i.Y, i.Z) = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Round-trips the object through BinaryFormatter and returns Nothing when serialization or
    ''' deserialization throws.
    ''' </summary>
    Function DeepCopy(Of T)(ByVal obj As T) As T
        Using stream As New IO.MemoryStream
            Try
                Dim Formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Formatter.Serialize(stream, obj)
                stream.Position = 0L
                Return CType(Formatter.Deserialize(stream), T)
            Catch
                Return Nothing
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Maps NoiseMapRect from image to client coordinates, for an image scaled by the smaller of
    ''' the width and height ratios and centred: a 1200×600 image in a 600×600 client gives Rate 0.5
    ''' and OffsetY (600 − 300) / 2 = 150, so image row 100 appears at client row 200.
    ''' </summary>
    Private Function GetDisplayedNoisMapRect() As Rectangle

        'PictureBoxに表示されている領域
        Dim ClientSize As Size = PictureBoxXZ.ClientSize
        Dim ImageSize As Size = PictureBoxXZ.Image.Size
        Dim RateX As Double = CDbl(ClientSize.Width) / CDbl(ImageSize.Width)
        Dim RateY As Double = CDbl(ClientSize.Height) / CDbl(ImageSize.Height)
        Dim Rate As Double = Math.Min(RateX, RateY)
        Dim OffsetX As Integer = CInt((ClientSize.Width - ImageSize.Width * Rate) / 2)
        Dim OffsetY As Integer = CInt((ClientSize.Height - ImageSize.Height * Rate) / 2)

        Dim NoiseLeft As Integer = CInt(OffsetX + NoiseMapRect.Left * Rate)
        Dim NoiseRight As Integer = CInt(OffsetX + NoiseMapRect.Right * Rate)
        Dim NoiseTop As Integer = CInt(OffsetY + NoiseMapRect.Top * Rate)
        Dim NoiseBottom As Integer = CInt(OffsetY + NoiseMapRect.Bottom * Rate)

        Return New Rectangle(NoiseLeft, NoiseTop, NoiseRight - NoiseLeft, NoiseBottom - NoiseTop)

    End Function

    'ピクセル座標をエリア番号に変換する
    Public Function PixelToAreaNo(ByVal Pt As Point) As Point

        'ノイズマップの場所
        Dim DisplayedNoisMapRect As Rectangle = GetDisplayedNoisMapRect()

        ' RateY is measured up from the bottom edge, so Z = 0 is the lowest row. Int floors, so
        ' points left of or below the rectangle give negative indexes and points past it give
        ' indexes at or above the count; callers check this range. The returned Point holds the X
        ' index in X and the Z index in Y.
        Dim RateX As Double = (Pt.X - DisplayedNoisMapRect.Left) / DisplayedNoisMapRect.Width
        Dim RateY As Double = (DisplayedNoisMapRect.Bottom - Pt.Y) / DisplayedNoisMapRect.Height

        Dim IndexX As Integer = CInt(Int(Data.CountX * RateX))
        Dim IndexY As Integer = CInt(Int(Data.CountZ * RateY))

        Return New Point(IndexX, IndexY)

    End Function

    Private Function AreaNoToPixel(ByVal IndexH As Integer, ByVal IndexV As Integer) As Point

        'ノイズマップの場所
        Dim DisplayedNoisMapRect As Rectangle = GetDisplayedNoisMapRect()

        ' The +0.5 aims at the cell centre, making this the inverse of PixelToAreaNo in client
        ' coordinates.
        Dim RateX As Double = (IndexH + 0.5) / Data.CountX
        Dim DX As Integer = CInt(DisplayedNoisMapRect.Left + DisplayedNoisMapRect.Width * RateX)

        Dim RateY As Double = (IndexV + 0.5) / Data.CountZ
        Dim DY As Integer = CInt(DisplayedNoisMapRect.Top + DisplayedNoisMapRect.Height * (1 - RateY))

        Return New Point(DX, DY)

    End Function

    Private Sub DrawMarkerXZ(ByRef g As Graphics, ByVal IndexX As Integer, ByVal IndexZ As Integer)

        Dim p As Point = AreaNoToPixel(IndexX, IndexZ)
        Using Pen As New Pen(Color.Green, 1)
            g.DrawLine(Pen, p.X - 10, p.Y, p.X + 10, p.Y)
            g.DrawLine(Pen, p.X, p.Y - 10, p.X, p.Y + 10)
        End Using

    End Sub

    Private Sub PictureBoxXZ_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBoxXZ.MouseClick
    End Sub

    Private Sub PictureBoxXZ_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBoxXZ.MouseUp

        Dim NewIndex As Point = PixelToAreaNo(e.Location)
        ' A release outside the map leaves the selection unchanged.
        If (NewIndex.X < 0 OrElse NewIndex.X >= Data.CountX OrElse NewIndex.Y < 0 OrElse NewIndex.Y >= Data.CountZ) Then Exit Sub
        IndexX = NewIndex.X
        IndexZ = NewIndex.Y
        ' In summary mode, Y follows the layer with the highest peak at the chosen cell, which may
        ' be -1.
        If (RadioResDispSummary.Checked) Then IndexY = PeakIndexY(IndexX, IndexZ)
        ' Only Refresh is needed: the map image does not depend on X or Z, and in summary mode it
        ' does not depend on Y either.
        PictureBoxXZ.Refresh()

        RaiseEvent AreaChanged(IndexX, IndexY, IndexZ)

    End Sub

    Private Sub PictureBoxXZ_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBoxXZ.MouseMove

        'マウスボタンを押していない時は何もしない
        If (e.Button <> Windows.Forms.MouseButtons.Left) Then Exit Sub

        Dim NewIndex As Point = PixelToAreaNo(e.Location)

        If (NewIndex.X < 0 OrElse NewIndex.X >= Data.CountX OrElse NewIndex.Y < 0 OrElse NewIndex.Y >= Data.CountZ) Then Exit Sub

        ' Moving within the same cell during a drag raises no event.
        If (NewIndex.X = IndexX And NewIndex.Y = IndexZ) Then Exit Sub

        IndexX = NewIndex.X
        IndexZ = NewIndex.Y
        If (RadioResDispSummary.Checked) Then IndexY = PeakIndexY(IndexX, IndexZ)
        PictureBoxXZ.Refresh()

        RaiseEvent AreaChanged(IndexX, IndexY, IndexZ)

    End Sub

    Private Sub PictureBoxXZ_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBoxXZ.Paint

        DrawMarkerXZ(e.Graphics, IndexX, IndexZ)

    End Sub

    Private Sub RadioResDispEach_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioResDispEach.CheckedChanged
        Call DrawXZ()
    End Sub

    Private Sub RadioResDispSummary_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioResDispSummary.CheckedChanged
        Call DrawXZ()
    End Sub

    Private Function PeakIndexY(ByVal NX As Integer, ByVal NZ As Integer) As Integer

        Dim IndexY As Integer = -1
        ' If no layer exceeds InvalidLevel, or CountY is zero, the result is -1.
        Dim PeakLevel As Double = AreaData.InvalidLevel
        For i As Integer = 0 To Data.CountY - 1
            Dim tmp = Data.PeakLevel(NX, i, NZ, TraceIndex1, TraceIndex2)
            ' The strict comparison keeps the lowest layer when layers tie.
            If (tmp > PeakLevel) Then
                PeakLevel = tmp
                IndexY = i
            End If
        Next

        Return IndexY

    End Function

End Class
