' Provides two drawing helpers and a container for a four-axis field trace with summary statistics
' and text-file persistence. Option Compare Text makes string comparisons here case-insensitive,
' so "bx" or "rms" match their cases. In TraceData, setting Axis slices one quarter of ListTrace
' into AxisTrace and marks THMValue_ stale with Double.MinValue. Setting Method then computes
' THMValue_ from that slice, and Read resets the axis so the next selection slices the new data.
Option Compare Text

Imports System.Drawing.Drawing2D

Public Class Tools

    ''' <summary>
    ''' 方向マークを書き込みます。
    ''' </summary>
    ''' <param name="bmp">書き込み対象</param>
    Public Shared Sub DrawDirectionMark(bmp As Bitmap)

        ' Draws an X arrow pointing right and a Z arrow pointing up from a shared origin near the
        ' bottom-left corner: for a 500x400 bitmap planeSpace is 5, the origin is (5,395) and
        ' arrowWidth is 40, so X ends at (45,395) and Z at (5,355).
        Dim gr As Graphics = Graphics.FromImage(bmp)
        Dim p As Pen = New Pen(Brushes.Black)
        Dim fs As Integer = 10
        Dim fo As Font = New Font("MS UI Gothic", fs)
        Dim br As Brush = Brushes.Black
        Dim bmpSize = bmp.Size
        Dim planeSpace As Integer = CInt(bmpSize.Width * 0.01)
        ' leftX holds the Y coordinate of the origin, one margin above the bottom edge.
        Dim leftX As Integer = bmpSize.Height - planeSpace
        Dim arrowWidth As Integer = CInt(bmpSize.Height * 0.1)
        Dim arrowPointX As Integer = planeSpace + arrowWidth
        Dim arrowPointY2 As Integer = leftX - arrowWidth
        Dim arrowLeg As Integer = 2
        gr.DrawLine(p, planeSpace, leftX, arrowPointX, leftX)
        gr.DrawLine(p, arrowPointX, leftX, arrowPointX - arrowLeg, leftX - arrowLeg)
        gr.DrawLine(p, arrowPointX, leftX, arrowPointX - arrowLeg, leftX + arrowLeg)
        gr.DrawString("X", fo, br, New Point(arrowPointX, leftX - fs / 2))
        gr.DrawLine(p, planeSpace, leftX, planeSpace, arrowPointY2)
        gr.DrawLine(p, planeSpace, arrowPointY2, planeSpace - arrowLeg, arrowPointY2 + arrowLeg)
        gr.DrawLine(p, planeSpace, arrowPointY2, planeSpace + arrowLeg, arrowPointY2 + arrowLeg)
        gr.DrawString("Z", fo, br, New Point(CInt(planeSpace - fs / 2), arrowPointY2 - fs - 2))

        ' Only the objects created here are disposed; the brush is the shared Brushes.Black
        ' instance.
        fo.Dispose()
        p.Dispose()
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' 画像を中央に収まるように縮小します
    ''' </summary>
    ''' <param name="source">縮小したい画像のサイズ</param>
    ''' <param name="dest">収めたい領域</param>
    ''' <param name="Ratio">縮小率</param>
    ''' <param name="rect">領域</param>
    Public Shared Sub CalculateCenterFitImageInfo(source As Size, dest As Size, ByRef Ratio As Double, ByRef rect As Rectangle)
        ' The smaller scale factor makes the whole image fit: for source 800x600 and dest 400x400,
        ' Ratio is 0.5, the size is 400x300 and rect starts at (0,50). When dest is larger in both
        ' directions, Ratio exceeds 1 and the image is enlarged.
        Dim sW As Double = dest.Width / CDbl(source.Width)
        Dim sH As Double = dest.Height / CDbl(source.Height)
        Ratio = Math.Min(sW, sH)
        Dim sWW As Integer = CInt(source.Width * Ratio)
        Dim sHH As Integer = CInt(source.Height * Ratio)
        Dim XX As Integer = CInt((dest.Width - sWW) / 2)
        Dim YY As Integer = CInt((dest.Height - sHH) / 2)
        rect = New Rectangle(XX, YY, sWW, sHH)
    End Sub

End Class

''' <summary>
''' トレースデータクラス
''' </summary>
Public Class TraceData
    ''' <summary>
    ''' ListTrace returns this list itself, not a copy, so edits through it change the data that
    ''' Axis, Write and the statistics use.
    ''' </summary>
    Private ListTraceValue As List(Of Double) = New List(Of Double)
    ''' <summary>
    ''' トレースデータを設定
    ''' ※通常の　List(Of Double)とまったく一緒の動きをします。
    ''' </summary>
    Public Property ListTrace() As List(Of Double)
        Get
            Return ListTraceValue
        End Get
        Set(ByVal value As List(Of Double))
            ListTraceValue = value
        End Set
    End Property

    ''' <summary>
    ''' トレース数
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Dim val As Integer = 0
            If ListTraceValue IsNot Nothing Then
                val = ListTraceValue.Count
            End If
            Return val
        End Get
    End Property

    Private Axis_ As String = ""
    Private AxisTrace As List(Of Double)
    ''' <summary>
    ''' データの軸
    ''' "B":磁場 "Bx":X軸 "By":Y軸 "Bz":Z軸
    ''' </summary>
    Public Property Axis As String
        Get
            Return Axis_
        End Get
        Set(AxisValue As String)
            ' Assigning the same axis again keeps the existing slice, so changed data is not
            ' re-sliced until the axis changes or Read resets it.
            If Axis_ = AxisValue Then Exit Property
            Axis_ = AxisValue
            Dim axisno As Integer = 0
            ' Each axis block is a quarter of the list: with 400 values alen is 100, and "By"
            ' takes GetRange(200, 100). A name that matches no case leaves axisno at 0, the "B"
            ' block.
            Dim alen As Integer = CInt(ListTraceValue.Count / 4)
            Select Case Axis_
                Case "B"
                    axisno = 0
                Case "Bx"
                    axisno = 1
                Case "By"
                    axisno = 2
                Case "Bz"
                    axisno = 3
            End Select
            ' GetRange returns a new list, so AxisTrace is a snapshot of the block at this moment.
            AxisTrace = ListTraceValue.GetRange(alen * axisno, alen)
            '一度軸を設定すると、THMValueの再計算をしないので
            '軸切替を実施したときにあわせてTHMValueも更新されるようにする為に
            '下の1行を追加
            THMValue_ = Double.MinValue
        End Set
    End Property

    Private Method_ As String = ""
    Private THMValue_ As Double
    ''' <summary>
    ''' 平均化方法
    ''' "Raw":無し(生データ)
    ''' "sDev":標準偏差
    ''' "P-P":Pk-Pk
    ''' "AbsPk":絶対値Peek)
    ''' "RMS":実効値
    ''' </summary>
    Public WriteOnly Property Method As String
        Set(MethodValue As String)
            ' The value is recomputed when the method name changes or when THMValue_ holds the
            ' stale marker that Axis sets after re-slicing.
            If Method_ = MethodValue AndAlso
                    THMValue_ <> Double.MinValue Then
                Exit Property
            End If
            Method_ = MethodValue
            Select Case Method_
                Case "Raw"
                    THMValue_ = AxisTrace(AxisTrace.Count - 1)
                Case "sDev"
                    THMValue_ = StDev(AxisTrace.ToArray)
                Case "P-P"
                    Dim maxval As Double = AxisTrace.Max
                    Dim minval As Double = AxisTrace.Min
                    THMValue_ = maxval - minval
                ' AbsPk is the larger of the maximum and the magnitude of the minimum: for {-5, 3}
                ' it is 5, while P-P for the same data is 8.
                Case "AbsPk"
                    Dim maxval As Double = AxisTrace.Max
                    Dim minval As Double = Math.Abs(AxisTrace.Min)
                    THMValue_ = Math.Max(maxval, minval)
                Case "RMS"
                    THMValue_ = RMS(AxisTrace.ToArray)

            End Select
        End Set
    End Property

    ''' <summary>
    ''' 計算した値を取得する
    ''' </summary>
    ''' <param name="Axis">取得したい値の軸</param>
    ''' <param name="Method">取得したい値の計算方法</param>
    ''' <returns>計算値</returns>
    Public Function THMValue(Axis As String, Method As String) As Double
        ' Axis is set first because a new axis marks the value stale, which forces Method to
        ' recompute even when the method name is unchanged.
        Me.Axis = Axis
        Me.Method = Method
        Return THMValue_
    End Function

    ''' <summary>
    ''' 計算した値を取得する
    ''' </summary>
    ''' <returns>計算値</returns>
    Public Function THMValue() As Double
        ' Recomputes with the last method if the axis changed in the meantime; if no method was
        ' ever set, no case matches and Double.MinValue is returned.
        If THMValue_ = Double.MinValue Then
            Me.Method = Method_
        End If
        Return THMValue_
    End Function

    ''' <summary>
    ''' 標準偏差
    ''' </summary>
    ''' <param name="d">対象データ</param>
    ''' <returns>標準偏差</returns>
    Private Function StDev(d As Double()) As Double
        If d.Length <= 0 Then Return 0
        Dim avg As Double = Average(d)
        Dim sum As Double = 0
        For Each dd As Double In d
            sum += (dd - avg) ^ 2
        Next
        ' Dividing by the sample count gives the population standard deviation: {1, 3} has mean 2,
        ' its squared deviations sum to 2, and the result is 1.
        Return Math.Sqrt(sum / d.Length)
    End Function

    ''' <summary>
    ''' 実効値
    ''' </summary>
    ''' <param name="d">対象データ</param>
    ''' <returns>実効値</returns>
    Private Function RMS(d As Double()) As Double
        If d.Length <= 0 Then Return 0
        Dim sum As Double = 0
        For Each dd As Double In d
            sum += dd * dd
        Next
        ' For {3, 4} the mean square is 12.5 and the RMS is about 3.54.
        Return Math.Sqrt(sum / d.Length)
    End Function

    ''' <summary>
    ''' 平均
    ''' </summary>
    ''' <param name="d">対象データ</param>
    ''' <returns>平均</returns>
    Private Function Average(d As Double()) As Double
        If d.Length <= 0 Then Return 0
        Dim sum As Double = 0
        For Each dd As Double In d
            sum += dd
        Next
        Return sum / d.Length
    End Function

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="DbmValue">データ</param>
    Public Sub New(DbmValue As List(Of Double))
        ListTrace = DbmValue
    End Sub

    ''' <summary>
    ''' 初期化
    ''' </summary>
    Public Sub Clear()
        ListTraceValue = New List(Of Double)
    End Sub

    ''' <summary>
    ''' データをファイルに書き出す
    ''' </summary>
    ''' <param name="FileName">書き込むファイル名</param>
    ''' <param name="DispError">エラーメッセージを表示するか否か</param>
    ''' <returns>0=正常終了 以外はエラーコード</returns>
    Public Function Write(FileName As String, Optional DispError As Boolean = True) As Integer
        Dim ret As Integer = 0
        Dim w As IO.StreamWriter = Nothing
        Try
            ' Writes one value per line in the system default encoding, overwriting any existing
            ' file.
            w = New IO.StreamWriter(FileName, False, System.Text.Encoding.Default)
            For i As Integer = 0 To ListTraceValue.Count - 1
                w.WriteLine(ListTraceValue.Item(i))
            Next
            w.Close()
            ' Clearing w after a successful close stops the Finally block from closing it again;
            ' Finally closes it only when an exception left it open.
            w = Nothing
        Catch ex As Exception
            ' Visual Basic fills Err.Number for the caught exception, and that number becomes the
            ' nonzero return code.
            ret = Err.Number
            If DispError Then
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End If
        Finally
            If w IsNot Nothing Then
                w.Close()
            End If
        End Try
        Return ret
    End Function
    Public Function Write1(FileName As String, Optional DispError As Boolean = True) As Integer
        Dim ret As Integer = 0
        Try
            Dim ss As String() = Array.ConvertAll(ListTraceValue.ToArray,
                Function(dblVal As Double)
                    Return dblVal.ToString
                End Function
                )

            ' All values go on one comma-separated line, the form Read detects when a file has
            ' exactly one line.
            Dim s As String = String.Join(",", ss)
            IO.File.WriteAllText(FileName, s, System.Text.Encoding.Default)
        Catch ex As Exception
            Logging.LogError(ex)
            ret = Err.Number
            If DispError Then
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End If
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' ファイルからデータを読み込む
    ''' </summary>
    ''' <param name="FileName">読み込むファイル名</param>
    ''' <param name="DispError">エラーメッセージを表示するか否か</param>
    ''' <returns>0=正常終了 以外はエラーコード</returns>
    Public Function Read(FileName As String, Optional DispError As Boolean = True) As Integer
        Dim ret As Integer = 0
        Dim lines() As String
        Try
            lines = IO.File.ReadAllLines(FileName, System.Text.Encoding.Default)
            ' A one-line file is split on commas as Write1 output; a file with several lines is
            ' read as Write output, one value per line.
            If lines.Length = 1 Then
                lines = lines(0).Split(","c)
            End If
            ListTraceValue.Clear()
            ' Resetting Axis_ makes the next Axis assignment re-slice the loaded data and mark
            ' THMValue_ stale, even when the axis name is unchanged.
            Axis_ = ""
            ' ConvertAll finishes before AddRange runs, so if any line fails CDbl, the list stays
            ' empty after the Clear above.
            ListTraceValue.AddRange(Array.ConvertAll(lines, Function(str) CDbl(str)))
        Catch ex As Exception
            Logging.LogError(ex)
            ret = Err.Number
            If DispError Then
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End If
        End Try
        Return ret
    End Function

End Class
