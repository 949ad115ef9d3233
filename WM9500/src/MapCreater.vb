' Renders a 3D grid of level readings as 2D images: each cell of the chosen plane gets the peak
' reading over a range of layers and traces, and the GradientBar turns that peak into a colour.
' CreateChart either paints cells directly or, for contour kinds, builds a padded value array,
' fills its holes with anaume and anaumeAve, draws it with a ChartDirector contour layer, crops
' it, and may call itself with kind -1 to clear cells that have no data. DrawGridLine puts the
' cell grid over each finished image, and CreateDepthChart draws one column of peak levels per Y
' layer. Option Compare Text makes the Plane matches case-insensitive.
Option Compare Text

Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Public Class MapCreater
    ''' <summary>
    ''' グリッドライン画像データを作成する
    ''' </summary>
    ''' <param name="Area">AreaFormのエリア定義データ</param>
    ''' <param name="Plane">表示面指定 XZ or XY or YZ</param>
    ''' <param name="DotPixel">表示ピクセル</param>
    ''' <param name="GridColor">グリッドの色</param>
    ''' <param name="GridWidth">グリッドの幅</param>
    ''' <returns></returns>
    Public Shared Function CreateGridLineImage(ByVal Area As AreaInfo, ByVal Plane As String, ByVal DotPixel As Integer, ByVal GridColor As Color, ByVal GridWidth As Integer) As Image
        Dim Cnt1 As Integer
        Dim Cnt2 As Integer

        ' An unmatched Plane leaves both counts at zero, and the Bitmap constructor then throws on
        ' the zero size.
        Select Case Plane
            Case "XZ"
                Cnt1 = Area.CountX
                Cnt2 = Area.CountZ
            Case "XY"
                Cnt1 = Area.CountX()
                Cnt2 = Area.CountY
            Case "YZ"
                Cnt1 = Area.CountY()
                Cnt2 = Area.CountZ
        End Select

        ' One DotPixel square per cell; e.g. 20 by 10 cells at 8 pixels give a 160 by 80 image.
        Dim bmp As New Bitmap(Cnt1 * DotPixel, Cnt2 * DotPixel)
        Dim grp As Graphics = Graphics.FromImage(bmp)

        DrawGridLine(grp, Cnt1, Cnt2, DotPixel, GridColor, GridWidth)

        grp.Dispose()

        Return bmp
    End Function

    ''' <summary>
    ''' 高周波レベル表示
    ''' </summary>
    ''' <param name="Data">表示するデータ</param>
    ''' <param name="MapKind">表示タイプ　-1:Map　0:Chart　1:Contour　2:Color Contour</param>
    ''' <param name="Plane">表示面指定 XZ or XY or YZ</param>
    ''' <param name="LayerIndex1">テクノロジート表示範囲1</param>
    ''' <param name="LayerIndex2">テクノロジート表示範囲2</param>
    ''' <param name="TraceIndex1">表示範囲1</param>
    ''' <param name="TraceIndex2">表示範囲2</param>
    ''' <param name="Grad">レベル値とカラーの変換に使用するデータ</param>
    ''' <param name="DotPixel">表示ピクセル</param>
    ''' <param name="GridWidth">グリッドの幅</param>
    ''' <returns></returns>
    Public Shared Function CreateChart(ByVal Data As AreaData, ByVal MapKind As Integer, _
                                       ByVal Plane As String, ByVal LayerIndex1 As Integer, ByVal LayerIndex2 As Integer, _
                                       ByVal TraceIndex1 As Integer, ByVal TraceIndex2 As Integer, _
                                       ByVal Grad As GradientBar, ByVal DotPixel As Integer, ByVal GridColor As Color, ByVal GridWidth As Integer, _
                                       Optional ByVal Img0 As Image = Nothing) As Image
        Dim bmp As Bitmap = Nothing
        Dim grp As Graphics = Nothing

        Dim Cnt1 As Integer
        Dim Cnt2 As Integer

        Select Case Plane
            Case "XZ"
                Cnt1 = Data.CountX
                Cnt2 = Data.CountZ
            Case "XY"
                Cnt1 = Data.CountX
                Cnt2 = Data.CountY
            Case "YZ"
                Cnt1 = Data.CountY
                Cnt2 = Data.CountZ
        End Select

        ' Kind 0 paints onto a new bitmap and kind -1 onto the caller's Img0; for contour kinds
        ' grp stays Nothing until the grid is drawn at the end.
        If MapKind = 0 Then
            bmp = New Bitmap(Cnt1 * DotPixel, Cnt2 * DotPixel)
            grp = Graphics.FromImage(bmp)
        End If
        If MapKind = -1 Then
            bmp = (Img0)
            grp = Graphics.FromImage(bmp)
            ' SourceCopy makes the fully transparent fill below replace pixels instead of blending
            ' with them, so kind -1 cuts see-through holes in Img0.
            grp.CompositingMode = CompositingMode.SourceCopy
        End If

        Dim StartLevel As Double = Grad.StartValue
        Dim StopLevel As Double = Grad.StopValue

        ' The value array has a one-cell border on every side and is stored row by row from zCnt
        ' -1 upward, so cell (x, z) sits at (z+1)*(Cnt1+2)+(x+1); 3 by 2 cells give 20 entries.
        Dim Data2(((Cnt1 + 2) * (Cnt2 + 2)) - 1) As Double
        Dim Data2cnt As Integer = 0

        ' The loops also visit the border indices -1 and Cnt; those positions skip the lookup and
        ' keep InvalidLevel.
        For zCnt As Integer = -1 To Cnt2
            For xCnt As Integer = -1 To Cnt1
                Dim PeakVal As Double = AreaData.InvalidLevel

                If xCnt >= 0 And xCnt < Cnt1 And zCnt >= 0 And zCnt < Cnt2 Then
                    ' Takes the peak over the inclusive layer range. InvalidLevel means no data and
                    ' remains if the range is empty.
                    For layer As Integer = LayerIndex1 To LayerIndex2
                        Dim Level As Double = AreaData.InvalidLevel
                        Select Case Plane
                            Case "XZ"
                                Level = Data.PeakLevel(xCnt, layer, zCnt, TraceIndex1, TraceIndex2)
                            Case "XY"
                                ' In the XY plane the second source index is flipped, so row zCnt
                                ' reads Y = Cnt2-1-zCnt.
                                Level = Data.PeakLevel(xCnt, Cnt2 - 1 - zCnt, layer, TraceIndex1, TraceIndex2)
                            Case "YZ"
                                Level = Data.PeakLevel(layer, xCnt, zCnt, TraceIndex1, TraceIndex2)
                        End Select

                        If Level > PeakVal Then PeakVal = Level
                    Next

                    If MapKind = 0 AndAlso PeakVal <> AreaData.InvalidLevel Then
                        Dim Col As Color = Grad.GetColor(PeakVal)
                        Dim mybrush As New SolidBrush(Col)
                        ' Rows are drawn bottom-up: zCnt 0 fills the lowest DotPixel strip.
                        grp.FillRectangle(mybrush, xCnt * DotPixel, (Cnt2 - 1 - zCnt) * DotPixel, DotPixel, DotPixel)
                        mybrush.Dispose()

                    End If
                    ' Kind -1 touches only cells without data and leaves the contour pixels of
                    ' every other cell as they are.
                    If MapKind = -1 AndAlso PeakVal = AreaData.InvalidLevel Then

                        Dim Col As Color = Color.FromArgb(0, 0, 0, 0)
                        Dim mybrush As New SolidBrush(Col)
                        grp.FillRectangle(mybrush, xCnt * DotPixel, (Cnt2 - 1 - zCnt) * DotPixel, DotPixel, DotPixel)
                        mybrush.Dispose()

                    End If
                End If


                ' For contour kinds each value, border included, is lifted to at least StartLevel,
                ' which is the level anaume then treats as a hole.
                If (MapKind > 0) Then
                    If PeakVal < StartLevel Then PeakVal = StartLevel
                    Data2(Data2cnt) = PeakVal
                    Data2cnt = Data2cnt + 1
                End If

            Next
        Next

        If (Not IsNothing(grp)) Then
            grp.Dispose()
        End If

        ' Returns before the grid is drawn, so when kind -1 is reached through the recursive call
        ' below, the outer call draws the grid once.
        If MapKind = -1 Then
            Return bmp
        End If

        If MapKind > 0 Then

            ' Hole filling runs unless the no-data mode asks for no fill; in Transparent mode the
            ' no-data cells are cleared again afterwards.
            If NoDataMode.DispMode <> NoDataMode.DispModeType.DispNoFill Then
                anaume(Data2, Cnt1 + 2, StartLevel)
            End If

            ' Axis coordinates run from -1 to Cnt, so each cell's index equals its axis value and
            ' the border sits at -1 and Cnt.
            Dim XAxes(Cnt1 + 2 - 1) As Double
            Dim YAxes(Cnt2 + 2 - 1) As Double

            For i As Integer = 0 To UBound(XAxes)
                XAxes(i) = -1 + i
            Next
            For i As Integer = 0 To UBound(YAxes)
                YAxes(i) = -1 + i
            Next

            ' The plot spans Cnt+1 axis units at DotPixel pixels each; with DotPixel 10, axis 0
            ' sits at pixel 10, which the 5-pixel crop below moves to the centre of the first
            ' cell.
            Dim wid As Integer = (Cnt1 + 2 - 1) * DotPixel
            Dim hig As Integer = (Cnt2 + 2 - 1) * DotPixel
            Dim chart As New ChartDirector.XYChart(wid, hig)
            chart.setPlotArea(0, 0, wid, hig, -1, -1, -1, -1, -1)
            chart.yAxis.setTickDensity(DotPixel)
            chart.xAxis.setTickDensity(DotPixel)

            Dim Layer As ChartDirector.ContourLayer
            Layer = chart.addContourLayer(XAxes, YAxes, Data2)
            ' The colour scale is fixed to the gradient's start and stop values, so images from
            ' separate calls share one scale.
            CType(Layer.colorAxis(), ChartDirector.Axis).setLinearScale(StartLevel, StopLevel)

            ' Only kind 1 sets the colour gradient and contour colour; higher kinds keep the
            ' layer's defaults.
            If MapKind = 1 Then
                'color mode
                Layer.colorAxis.setColorGradient()
                Layer.setContourColor(&HFF000000)
            End If


            bmp = chart.makeImage()

            ' With DotPixel 10 and 3 by 2 cells, the 40 by 30 chart image goes to Triming with
            ' offset 5,5 and size 30 by 20, the size of the grid image.
            Dim cntadjust As Integer = CInt(DotPixel / 2)
            wid = Cnt1 * DotPixel
            hig = Cnt2 * DotPixel
            BitmapEx.Triming(bmp, cntadjust, cntadjust, wid, hig, False)

            ' The recursive call with kind -1 takes the trimmed chart as Img0 and returns it with
            ' its no-data cells made transparent.
            If NoDataMode.DispMode = NoDataMode.DispModeType.Transparent Then
                bmp = CreateChart(Data, -1, Plane, LayerIndex1, LayerIndex2, TraceIndex1, TraceIndex2, Grad, DotPixel, GridColor, GridWidth, bmp)
            End If
        End If


        grp = Graphics.FromImage(bmp)

        DrawGridLine(grp, Cnt1, Cnt2, DotPixel, GridColor, GridWidth)

        grp.Dispose()

        Return bmp
    End Function

    ''' <summary>
    ''' グリッドをDraw
    ''' </summary>
    ''' <param name="grp">イメージデータ</param>
    ''' <param name="count1"></param>
    ''' <param name="count2"></param>
    ''' <param name="DotPixel">１カウント長さ(Pixel)</param>
    ''' <param name="GridColor">グリッド色</param>
    ''' <param name="GridWidth">グリッド線幅(X1～X4)</param>
    ''' <remarks></remarks>
    Private Shared Sub DrawGridLine(ByRef grp As Graphics, ByVal count1 As Integer, ByVal count2 As Integer, ByVal DotPixel As Integer, ByVal GridColor As Color, ByVal GridWidth As Integer)
        ' Pixel size of the whole grid; the pen width is taken from GridWidth.
        Dim stepLengthX As Integer = count1 * DotPixel
        Dim stepLengthY As Integer = count2 * DotPixel
        Dim tmp As Single = GridWidth
        Dim pen As New Pen(GridColor, tmp)

        ' With DotPixel zero nothing is drawn, and the zero steps in the loops below would never
        ' advance.
        If DotPixel <> 0 Then
            pen.DashStyle = DashStyle.Solid
            pen.Alignment = PenAlignment.Inset
            ' With an inset pen of width 1 or less, the right and bottom edges would fall on pixel
            ' stepLength, one past the bitmap, so they are pulled in by 1; wider inset pens
            ' already draw inside.
            Dim Adj As Integer = If(tmp > 1, 0, 1)
            grp.DrawRectangle(pen, 0, 0, stepLengthX - Adj, stepLengthY - Adj)

            pen.DashStyle = DashStyle.Dash
            pen.Alignment = PenAlignment.Center
            ' Dashed inner lines run at each multiple of DotPixel between the border edges; 3
            ' cells of 10 pixels get lines at 10 and 20.
            For x As Integer = DotPixel To stepLengthX - DotPixel Step DotPixel
                grp.DrawLine(pen, x, 0, x, stepLengthY)
            Next

            For y As Integer = DotPixel To stepLengthY - DotPixel Step DotPixel
                grp.DrawLine(pen, 0, y, stepLengthX, y)
            Next
            pen.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' 高周波レベル表示
    ''' </summary>
    ''' <param name="Data">表示するデータ</param>
    ''' <param name="TraceIndex1">表示範囲1</param>
    ''' <param name="TraceIndex2">表示範囲2</param>
    ''' <param name="Grad">レベル値とカラーの変換に使用するデータ</param>
    ''' <param name="DotPixel">表示ピクセル</param>
    ''' <param name="DispYdirction">Ydirction Display Top=Y:</param>
    ''' <returns></returns>
    Public Shared Function CreateDepthChart(ByVal Data As AreaData, _
                                            ByVal TraceIndex1 As Integer, ByVal TraceIndex2 As Integer, _
                                            ByVal Grad As GradientBar, ByVal DotPixel As Integer, Optional ByVal DispYdirction As Boolean = True) As Image

        ' The Cnt3 Y layers become a strip one cell wide.
        Dim Cnt1 As Integer = Data.CountX
        Dim Cnt2 As Integer = Data.CountZ
        Dim Cnt3 As Integer = Data.CountY
        Dim bmp As New Bitmap(DotPixel, Cnt3 * DotPixel)
        Dim grp As Graphics = Graphics.FromImage(bmp)

        ' Each Y layer's peak is taken over the whole X-Z plane; a layer without data is painted
        ' black.
        For y As Integer = 0 To Cnt3 - 1
            Dim PeakVal As Double = AreaData.InvalidLevel


            For z As Integer = 0 To Cnt2 - 1
                For x As Integer = 0 To Cnt1 - 1
                    Dim Level As Double = Data.PeakLevel(x, y, z, TraceIndex1, TraceIndex2)
                    If Level > PeakVal Then PeakVal = Level
                Next
            Next

            Dim Col As Color = Color.Black
            If PeakVal <> AreaData.InvalidLevel Then
                Col = Grad.GetColor(PeakVal)
            End If

            Dim mybrush As New SolidBrush(Col)
            ' A truncated tenth of a cell is left as a margin around each square; DotPixel 20
            ' gives a 16-pixel square at offset 2.
            Dim points As Integer = Int(DotPixel * 0.1)
            ' By default y 0 is drawn at the bottom; with DispYdirction False it is drawn at the
            ' top.
            Dim Yyc As Integer = (Cnt3 - 1 - y) * DotPixel
            If DispYdirction = False Then
                Yyc = y * DotPixel
            End If
            grp.FillRectangle(mybrush, 0 + points, Yyc + points, DotPixel - (points * 2), DotPixel - (points * 2))
            mybrush.Dispose()

        Next

        If (Not IsNothing(grp)) Then
            grp.Dispose()
        End If

        Return bmp
    End Function

    ''' <summary>
    ''' データ配列内にLowerLimit以下で、穴空しているデータがあれば周囲データの平均値で穴うめする。
    ''' </summary>
    ''' <param name="DataPlot">Plotデータ</param>
    ''' <param name="Xn">X軸Plot数</param>
    ''' <param name="LowerLimit">制限下限</param>
    ''' <param name="CallCount">呼び出し回数</param>
    Private Shared Sub anaume(ByRef DataPlot() As Double, ByVal Xn As Integer, ByVal LowerLimit As Double, Optional ByVal CallCount As Integer = 0)
        ' Calls with CallCount 0 to 5 each run a pass, so at most six passes are made before any
        ' remaining holes are left as they are.
        Const MaxCount As Integer = 5
        If CallCount > MaxCount Then

            Exit Sub

        End If

        Dim MaxDataIndex As Integer = DataPlot.Length - 1
        Dim retry As Integer = 0

        ' Averages are read from DataPlot while results go into the copy, so a pass fills holes
        ' only from values that existed before it started.
        Dim DataPlot2() As Double = DataPlot.Clone
        ' The first call raises the limit by 0.01 so cells clamped to exactly StartLevel count as
        ' holes; deeper calls keep the raised limit.
        If CallCount = 0 Then
            ' かさあげ
            LowerLimit += 0.01
        End If
        For i As Integer = 0 To MaxDataIndex
            ' A hole whose neighbours are all holes or out of range gets -999 from anaumeAve;
            ' while that is below the limit, the hole stays unfilled and forces another pass.
            If DataPlot2(i) <= LowerLimit Then

                Dim DataInto As Double = anaumeAve(i, DataPlot, Xn, LowerLimit)

                If DataInto >= LowerLimit Then
                    DataPlot2(i) = DataInto
                Else
                    retry += 1
                End If
            End If
        Next
        If retry > 0 Then
            ' The deeper pass works on DataPlot2 and copies its result back into it, so the copy
            ' below carries the work of every pass.
            anaume(DataPlot2, Xn, LowerLimit, CallCount + 1)
        End If

        ' Arrays are reference types, so copying into DataPlot updates the caller's array.
        DataPlot2.CopyTo(DataPlot, 0)

    End Sub


    ''' <summary>
    ''' 穴うめ時の周囲平均値計算
    ''' </summary>
    ''' <param name="n">穴空しデータ位置</param>
    ''' <param name="DataPlot">Plotデータ</param>
    ''' <param name="Xn">X軸Plot数</param>
    ''' <param name="LowerLimit">制限下限</param>
    ''' <returns>周辺のデータの平均値</returns>
    Private Shared Function anaumeAve(ByVal n As Integer, ByVal DataPlot() As Double, _
                                      ByVal Xn As Integer, ByVal LowerLimit As Double) As Double

        ''(i-Xn-1), (i-Xn), (i-Xn+1), (i-1), (i), (i+1), (i+Xn-1), (i+Xn), (i+Xn+1)
        Dim sankou() As Integer = {0 - Xn - 1, 0 - Xn, 0 - Xn + 1, -1, 0, 1, Xn - 1, Xn, Xn + 1}
        ' The offsets cover the cell and its eight neighbours on the flat row-major array; with Xn
        ' 5 and n 6 the targets are 0, 1, 2, 5, 6, 7, 10, 11 and 12. Only the array bounds are
        ' checked, so a cell at a row end takes its ±1 neighbours from the adjacent row.
        Dim SumData As Double = 0
        Dim cnt As Integer = 0

        For i As Integer = 0 To sankou.Length - 1
            Dim target As Integer = n + sankou(i)

            If target >= 0 And target < DataPlot.Length Then
                ' A neighbour counts only if it is at or above the limit, so values below it stay
                ' out of the average.
                If DataPlot(target) >= LowerLimit Then
                    SumData += DataPlot(target)
                    cnt += 1
                End If
            End If
        Next

        ' -999 marks that no neighbour qualified.
        If cnt = 0 Then
            Return -999
        End If

        Return SumData / cnt

    End Function

End Class
