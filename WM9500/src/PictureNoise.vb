' Shows a noise map in a PictureBox by painting generated images over a held background bitmap,
' optionally under a transparent child PictureBox that carries a direction mark. DrawCondNoise2
' paints an image from CreateGridLineImage and DrawTestNoise2 a chart from CreateChart. Each fills
' a bitmap from the background, paints its image into NoiseMapRect, hands the result to the map
' box and disposes its temporaries. BackgroundImage and NoiseMapRect should therefore be set
' before either draw call. DrawOverlay rebuilds the overlay at the map box's client size and runs
' on every size change while the overlay exists.
Imports WM9500.MapCreater
Imports SpectrumAnalyzerInterfaces

''' <summary>
''' ノイズマップピクチャーを扱うクラス
''' </summary>
''' <remarks>ChartDirectorのライセンス情報も持つ</remarks>
Public Class PictureNoise
    ''' <summary>ノイズマップピクチャーボックス</summary>
    Private WithEvents PictureNoiseValue As PictureBox

    ''' <summary>ノイズマップ上に表示するカーソル</summary>
    ''' <remarks></remarks>
    Private WithEvents PictureCursorValue As PictureBox = New PictureBox


#Region "変数"

    ''' <summary>
    ''' Owned by this instance: readers get it through BitmapEx.Copy, and the public setter disposes
    ''' it before replacing it.
    ''' </summary>
    Private _BackgroundImageValue As Bitmap

    ''' <summary>ノイズマップイメージの描画領域</summary>
    Private _NoiseMapRectValue As Rectangle

    ''' <summary>すべて表示</summary>
    Private _DisplayAll As Boolean = False

    ''' <summary>グリッド線色</summary>
    Private _GridColor As Color = Color.DarkGray

    ''' <summary>グリッド線幅</summary>
    Private _GridWidth As Integer = 1


#End Region

#Region "プロパティ"
    Private Property BackgroundImageValue As Bitmap
        Get
            Return _BackgroundImageValue
        End Get
        Set(value As Bitmap)
            _BackgroundImageValue = value
        End Set
    End Property


    ''' <summary>ノイズマップイメージの描画領域</summary>
    Private Property NoiseMapRectValue As Rectangle
        Get
            Return _NoiseMapRectValue
        End Get
        Set(ByVal value As Rectangle)
            _NoiseMapRectValue = value
        End Set
    End Property


    Public Property DisplayAll As Boolean
        Get
            Return _DisplayAll
        End Get
        Set(ByVal value As Boolean)
            _DisplayAll = value
        End Set
    End Property


    ''' <summary>
    ''' GridColor and GridWidth are read at each draw call, so changes apply from the next draw.
    ''' </summary>
    Public Property GridColor As Color
        Get
            Return _GridColor
        End Get
        Set(ByVal value As Color)
            _GridColor = value
        End Set
    End Property


    Public Property GridWidth As Integer
        Get
            Return _GridWidth
        End Get
        Set(ByVal value As Integer)
            _GridWidth = value
        End Set
    End Property
#End Region

#Region "外部プロパティ"
    ''' <summary>ノイズマップピクチャーボックス</summary>
    Public Property dy As PictureBox
        Get
            Return PictureNoiseValue
        End Get
        Set(ByVal value As PictureBox)
            ' The field is declared WithEvents, so assigning another box here moves the
            ' SizeChanged handler to that box.
            PictureNoiseValue = value
        End Set
    End Property

    ''' <summary>マウスでスライドするカーソルを表示するValue</summary>
    ''' <remarks></remarks>
    Public Property PictureCursor As PictureBox
        Get
            Return PictureCursorValue
        End Get
        Set(ByVal value As PictureBox)
            PictureCursorValue = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns what BitmapEx.Copy produces into a new local rather than the field
    ''' itself. The setter disposes the held bitmap before filling the field from value through
    ''' BitmapEx.Copy.
    ''' </summary>
    Public Property BackgroundImage As Bitmap
        Get
            Dim BackgroundImageTmp As Bitmap = Nothing

            BitmapEx.Copy(BackgroundImageValue, BackgroundImageTmp)

            Return BackgroundImageTmp
        End Get
        Set(value As Bitmap)
            BitmapEx.DisposeBitmap(BackgroundImageValue)
            BitmapEx.Copy(value, BackgroundImageValue)
        End Set
    End Property

    ''' <summary>ノイズマップイメージの描画領域</summary>
    Public Property NoiseMapRect As Rectangle
        Get
            Return NoiseMapRectValue
        End Get
        Set(ByVal value As Rectangle)
            NoiseMapRectValue = value
        End Set
    End Property
#End Region

    ''' <summary>コンストラクタ マウスカーソル利用可否に応じて画像をセットする
    ''' </summary>
    ''' <param name="Parent">親ピクチャーボックス</param>
    ''' <param name="UsePictCursor">マウスカーソル利用可否</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Parent As PictureBox, Optional ByVal UsePictCursor As Boolean = False)
        PictureNoiseValue = Parent
        ' With the cursor enabled, the overlay becomes a transparent child that fills Parent.
        ' Otherwise the field is set to Nothing, and Clear, DrawOverlay and the SizeChanged
        ' handler all skip it.
        If UsePictCursor Then
            PictureCursorValue.Parent = Parent
            PictureCursorValue.Dock = DockStyle.Fill
            PictureCursorValue.BackColor = Color.Transparent
        Else
            PictureCursorValue = Nothing
        End If

        ' Disposes any image already shown in Parent, so the map starts blank.
        Clear()

        ChartDirector.Chart.setLicenseCode("YOUR-CHARTDIRECTOR-LICENSE-CODE")
    End Sub

    ''' <summary>クリア処理
    ''' ノイズマップとオーバレイピクチャーボックスに表示している画像を破棄する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        ClearPictureBox(PictureNoiseValue)
        ClearPictureBox(PictureCursorValue)
    End Sub

    ''' <summary>
    ''' Disposes the image before dropping the reference; a Nothing box is ignored.
    ''' </summary>
    Private Sub ClearPictureBox(ByRef picture As PictureBox)
        If IsNothing(picture) = False Then
            If IsNothing(picture.Image) = False Then
                picture.Image.Dispose()
            End If
            picture.Image = Nothing
        End If
    End Sub

    ''' <summary>対象条件のノイズマップを描画する</summary>
    Public Sub DrawCondNoise2(ByVal Area As AreaInfo, ByVal MapSize As Size)
        Dim CondNoise As Bitmap = Nothing
        GetBackgroundImage(CondNoise)


        ' Takes the larger per-cell size in pixels across X and Z, times 1.3: a 400 × 300 rect
        ' with CountX 20 and CountZ 10 gives max(20, 30) × 1.3 = 39. A zero count with a non-empty
        ' rect makes the quotient infinite, and CInt throws an OverflowException.
        Dim CellSize As Integer = CInt(Math.Max(Me.NoiseMapRectValue.Width / Area.CountX, Me.NoiseMapRectValue.Height / Area.CountZ) * 1.3)

        Dim bmp As Bitmap = CType(CreateGridLineImage(Area, "XZ", CellSize, Me.GridColor, Me.GridWidth), Bitmap)

        Dim r As Rectangle = NoiseMapRectValue
        BitmapEx.OverPaint(CondNoise, bmp, r, False)

        ' CondNoise is disposed only after it has been passed to the map box's Image.
        BitmapEx.Copy(CondNoise, PictureNoiseValue.Image)
        BitmapEx.DisposeBitmap(CondNoise)
        BitmapEx.DisposeBitmap(bmp)
    End Sub

    ''' <summary>試験状態のノイズマップを描画する</summary>
    Public Sub DrawTestNoise2(ByVal Data As AreaData, ByVal Info As AreaInfo, ByVal TraceIndex1 As Integer, ByVal TraceIndex2 As Integer, ByVal Grad As GradientBar, ByVal MapSize As Size)
        Dim TestNoise As Bitmap = Nothing
        GetBackgroundImage(TestNoise)

        ' 全階表示/１階表示の設定により表示階indexを確定
        Dim IndexY1 As Integer
        Dim IndexY2 As Integer
        ' With CountY 3, DisplayAll spans indices 0 to 2; otherwise both bounds are CurrentIndexY,
        ' such as 1 to 1.
        If Me.DisplayAll Then
            IndexY1 = 0
            IndexY2 = Data.CountY - 1
        Else
            IndexY1 = Data.CurrentIndexY
            IndexY2 = Data.CurrentIndexY
        End If

        ' セル数に合わせたセルサイズを求める
        Dim CellSize As Integer
        ' Same sizing rule as DrawCondNoise2, using Data's counts.
        CellSize = CInt(Math.Max(Me.NoiseMapRectValue.Width / Data.CountX, Me.NoiseMapRectValue.Height / Data.CountZ) * 1.3)

        Dim bmp As Bitmap
        bmp = CType(CreateChart(Data, 0, "XZ", IndexY1, IndexY2, TraceIndex1, TraceIndex2, Grad, CellSize, Me.GridColor, Me.GridWidth, Nothing), Bitmap)

        Dim r As Rectangle = Me.NoiseMapRectValue

        ' Transparent runs on the chart before OverPaint; reversing the two calls would paint the
        ' unadjusted chart onto the background.
        BitmapEx.Transparent(bmp, 0.7F, False)
        BitmapEx.OverPaint(TestNoise, bmp, r, False)

        BitmapEx.DisposeBitmap(bmp)

        BitmapEx.Copy(TestNoise, PictureNoiseValue.Image)
        BitmapEx.DisposeBitmap(TestNoise)
    End Sub

    ''' <summary>
    ''' Keeps the overlay sized to the new client area; with no overlay box, nothing is redrawn.
    ''' </summary>
    Private Sub PictureNoiseValue_SizeChanged(sender As Object, e As EventArgs) Handles PictureNoiseValue.SizeChanged
        If IsNothing(PictureCursorValue) = False Then
            DrawOverlay()
        End If
    End Sub

    ''' <summary>
    ''' A new bitmap is built at the current client size on each call. A zero width or height
    ''' returns early, because a Bitmap cannot have a zero dimension.
    ''' </summary>
    Public Sub DrawOverlay()
        If IsNothing(PictureCursorValue) = False Then
            Dim Width As Integer = PictureNoiseValue.ClientSize.Width
            Dim Height As Integer = PictureNoiseValue.ClientSize.Height
            If Width <= 0 OrElse Height <= 0 Then Exit Sub

            Dim bmp As New Bitmap(Width, Height)
            Tools.DrawDirectionMark(bmp)

            BitmapEx.SetImage(PictureCursorValue, bmp)
        End If
    End Sub

    Private Sub GetBackgroundImage(ByRef bmp As Bitmap)
        BitmapEx.Copy(BackgroundImageValue, bmp)
    End Sub

End Class
