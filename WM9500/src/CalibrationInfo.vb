' Converts between pixel positions on a background image and machine axis coordinates, using four
' marker points that each pair a pixel position (PosX, PosY) with an axis position (X, Y, Z). In
' two-point mode the user sets only markers 0 and 2, and Normalize2Point derives markers 1 and 3
' to complete a rectangle. In four-point mode the inner span of the sorted values defines the
' rectangle. MarkerRect gives the pixel rectangle and AxisRect gives the matching axis rectangle
' on a chosen surface, and AxisRange and GetMapPosition are built from them. Read and Write
' persist the settings, the X-Z transform points and the markers as a sectioned CSV plus a JPEG
' image, and CheckValid falls back to defaults and rewrites the file when the markers fail its
' checks.
Option Compare Text
Public Class CalibrationInfo
    Public Const CalFileName = "Cal.csv"
    Public Const ImageFileName = "BackgroundImage.jpg"
    ''' <summary>
    ''' Resolved once, when the instance is built. Both full-name properties join it with a
    ''' backslash; Read, Write and CheckValid use a caller-supplied folder instead when one is
    ''' given.
    ''' </summary>
    ReadOnly PathValue As String = ApplicationInfo.SystemFolder
    Public ReadOnly Property CalFileFullName As String
        Get
            Return String.Format("{0}\{1}", PathValue, CalFileName)
        End Get
    End Property

    '-----------------------------------------------------------------------
    Public Enum BallNumType
        One
        Some
    End Enum

    ''' <summary>
    ''' Expected to be 2 or 4. MarkerRect, AxisRect, AxisRange and VisibleMarker test for 2 and
    ''' treat any other value as four-point. Normalize2Point tests for 4 and treats any other value
    ''' as two-point.
    ''' </summary>
    Private CalibrationPointsValue As Integer = 2 '[2]/[4]
    Public Property CalibrationPoints As Integer
        Get
            Return CalibrationPointsValue
        End Get
        Set(ByVal value As Integer)
            CalibrationPointsValue = value
        End Set
    End Property

    ''' <summary>
    ''' Persisted as the TTPFilePath key of the [Setting] section and restored verbatim by Read.
    ''' </summary>
    Private TTPFilePathValue As String = TTProject.FixFilePath
    Public Property TTPFilePath As String
        Get
            Return TTPFilePathValue
        End Get
        Set(ByVal value As String)
            TTPFilePathValue = value
        End Set
    End Property

    'Type of number of ball
    Private BallNumValue As BallNumType = BallNumType.Some
    ''' <summary>
    ''' Written by enum name; Read restores it with Enum.Parse, so only the member names One and
    ''' Some load back.
    ''' </summary>
    Public Property BallNum As BallNumType
        Get
            Return BallNumValue
        End Get
        Set(ByVal value As BallNumType)
            BallNumValue = value
        End Set
    End Property

    Public ReadOnly Property ImageFileFullName As String
        Get
            Return String.Format("{0}\{1}", PathValue, ImageFileName)
        End Get
    End Property
    '-----------------------------------------------------------------------
    Public Const MarkerNum As Integer = 4
    ''' <summary>
    ''' Four fixed slots. Clear replaces them with fresh objects, CopyFrom copies values into the
    ''' existing objects, and Read fills slot Number - 1, so marker numbers in the file must be 1 to
    ''' 4.
    ''' </summary>
    Private MarkersValue(MarkerNum - 1) As MarkerPointInfo
    ''' <summary>
    ''' Returns the array itself, so a caller that edits an element edits this instance.
    ''' </summary>
    Public Property Markers As MarkerPointInfo()
        Get
            Return MarkersValue
        End Get
        Set(ByVal value As MarkerPointInfo())
            MarkersValue = value
        End Set
    End Property
    ''' <summary>
    ''' Indexed overload over the same array; idx goes through CInt, so a fractional index is
    ''' rounded to the nearest slot.
    ''' </summary>
    Public Property Markers(ByVal idx) As MarkerPointInfo
        Get
            Return MarkersValue(CInt(idx))
        End Get
        Set(ByVal value As MarkerPointInfo)
            MarkersValue(CInt(idx)) = value
        End Set
    End Property
    Default Public ReadOnly Property Item(ByVal idx As Integer) As MarkerPointInfo
        Get
            Return MarkersValue(idx)
        End Get
    End Property
    Public ReadOnly Property AxisX(ByVal idx As Integer) As Double
        Get
            Return MarkersValue(idx).AxisX
        End Get
    End Property
    Public ReadOnly Property AxisZ(ByVal idx As Integer) As Double
        Get
            Return MarkersValue(idx).AxisZ
        End Get
    End Property
    ''' <summary>
    ''' Collects each marker's pixel X in slot order. With sort = True the values are ordered
    ''' ascending and no longer line up with slot numbers or with the other coordinate arrays. The
    ''' Pos and Axis array properties below follow the same pattern.
    ''' </summary>
    Public ReadOnly Property PosArrayX(ByVal sort As Boolean) As Double()
        Get
            Dim Num As Integer = Markers.Count
            Dim Values(Num - 1) As Double
            For i As Integer = 0 To Num - 1 Step 1
                Values(i) = Markers(i).PosX
            Next
            If sort Then
                Array.Sort(Values) '入力順がある場合はコメントアウトする
            End If
            Return Values
        End Get
    End Property

    Public ReadOnly Property PosArrayY(ByVal sort As Boolean) As Double()
        Get
            Dim Num As Integer = Markers.Count
            Dim Values(Num - 1) As Double
            For i As Integer = 0 To Num - 1 Step 1
                Values(i) = Markers(i).PosY
            Next
            If sort Then
                Array.Sort(Values) '入力順がある場合はコメントアウトする
            End If
            Return Values
        End Get
    End Property
    '
    Public ReadOnly Property AxisArrayX(ByVal sort As Boolean) As Double()
        Get
            Dim Num As Integer = Markers.Count
            Dim Values(Num - 1) As Double
            For i As Integer = 0 To Num - 1 Step 1
                Values(i) = Markers(i).AxisX
            Next
            If sort Then
                Array.Sort(Values) '入力順がある場合はコメントアウトする
            End If
            Return Values
        End Get
    End Property

    Public ReadOnly Property AxisArrayY(ByVal sort As Boolean) As Double()
        Get
            Dim Num As Integer = Markers.Count
            Dim Values(Num - 1) As Double
            For i As Integer = 0 To Num - 1 Step 1
                Values(i) = Markers(i).AxisY
            Next
            If sort Then
                Array.Sort(Values) '入力順がある場合はコメントアウトする
            End If
            Return Values
        End Get
    End Property
    Public ReadOnly Property AxisArrayZ(ByVal sort As Boolean) As Double()
        Get
            Dim Num As Integer = Markers.Count
            Dim Values(Num - 1) As Double
            For i As Integer = 0 To Num - 1 Step 1
                Values(i) = Markers(i).AxisZ
            Next
            If sort Then
                Array.Sort(Values) '入力順がある場合はコメントアウトする
            End If
            Return Values
        End Get
    End Property
    ''' <summary>
    ''' Pixel-space calibration rectangle. With the default markers, both modes give X=60, Y=50,
    ''' W=60, H=50.
    ''' </summary>
    ReadOnly Property MarkerRect As Rectangle
        Get
            Dim Num As Integer = Markers.Count
            Dim X, Y, W, H As Double
            ' Marker 0 supplies the left edge and marker 2 supplies the top edge (the smaller
            ' pixel Y). Absolute differences keep W and H positive whichever corner is larger.
            If CalibrationPoints = 2 Then
                Dim info0 As MarkerPointInfo = Markers(0)
                Dim info2 As MarkerPointInfo = Markers(2)
                X = info0.PosX
                Y = info2.PosY
                W = Math.Abs(info2.PosX - info0.PosX)
                H = Math.Abs(info2.PosY - info0.PosY)

            Else
                ' Sorting each coordinate separately and taking the second and third values yields
                ' the inner box of the four points. For example, PosX 58,60,120,122 gives X=60 and
                ' W=60.
                Dim PosValuesX() As Double = PosArrayX(True)
                Dim PosValuesY() As Double = PosArrayY(True)

                X = PosValuesX(1)
                Y = PosValuesY(1)
                W = PosValuesX(2) - PosValuesX(1)
                H = PosValuesY(2) - PosValuesY(1)
            End If
            ' Math.Round rounds halves to even, and the Double results convert implicitly to
            ' Rectangle's Integer arguments.
            Return New Rectangle(Math.Round(X), Math.Round(Y), Math.Round(W), Math.Round(H))

        End Get
    End Property


    ''' <summary>
    ''' Axis-space rectangle on the chosen surface: A is the horizontal axis and B is the vertical
    ''' axis. Because pixel Y grows downward while B grows upward, Height usually comes out
    ''' negative.
    ''' </summary>
    ReadOnly Property AxisRect(ByVal surface As AreaInfo.SurfaceType) As RectangleF

        Get
            Dim X, Y, W, H As Double
            Dim PosValuesX() As Double = PosArrayX(False)
            Dim PosValuesY() As Double = PosArrayY(False)
            Dim AxisValuesX() As Double = AxisArrayX(False)
            Dim AxisValuesY() As Double = AxisArrayY(False)
            Dim AxisValuesZ() As Double = AxisArrayZ(False)

            ' These are placeholders overwritten by the Select Case. For a surface value not
            ' listed there, the one-element arrays stay in place and the index 1 and 2 reads below
            ' throw.
            Dim AxisValuesA(0) As Double
            Dim AxisValuesB(0) As Double

            Select Case surface
                Case AreaInfo.SurfaceType.XY
                    AxisValuesA = AxisValuesX
                    AxisValuesB = AxisValuesY
                Case AreaInfo.SurfaceType.YZ
                    AxisValuesA = AxisValuesY
                    AxisValuesB = AxisValuesZ
                Case AreaInfo.SurfaceType.XZ
                    AxisValuesA = AxisValuesX
                    AxisValuesB = AxisValuesZ
            End Select

            ' Marker 0 gives the left edge and the lower B value, and marker 2 gives the upper B
            ' value. With the defaults on XZ this gives X=-100, Y=800, W=400, H=200-800=-600.
            If CalibrationPoints = 2 Then
                X = AxisValuesA(0)
                Y = AxisValuesB(2)
                W = AxisValuesA(2) - AxisValuesA(0)
                H = AxisValuesB(0) - AxisValuesB(2)

            Else
                '2点の場合でも4点にしたため、取得時は対象は左下と右上になる
                Dim Num As Integer = Markers.Count
                Dim i, j As Integer
                ' Sorts the pixel arrays ascending and applies every swap to the paired axis array
                ' as well, so each axis value stays attached to its pixel coordinate. The arrays
                ' are fresh copies, so the markers themselves are untouched.
                For i = 0 To Num - 2 Step 1
                    For j = i To Num - 2 Step 1
                        If PosValuesX(i) > PosValuesX(j + 1) Then
                            Swap(PosValuesX(i), PosValuesX(j + 1))
                            Swap(AxisValuesA(i), AxisValuesA(j + 1))
                        End If
                        If PosValuesY(i) > PosValuesY(j + 1) Then
                            Swap(PosValuesY(i), PosValuesY(j + 1))
                            Swap(AxisValuesB(i), AxisValuesB(j + 1))
                        End If
                    Next
                Next

                ' After the sort, index 1 is the inner value nearest the top-left in pixels. With
                ' the defaults, B (Z) becomes 800,800,200,200, so Y=800 and H=-600, matching the
                ' two-point result.
                X = AxisValuesA(1)
                Y = AxisValuesB(1)
                W = AxisValuesA(2) - AxisValuesA(1)
                H = AxisValuesB(2) - AxisValuesB(1)
            End If
            Return New RectangleF(X, Y, W, H)
        End Get
    End Property
    ''' <summary>
    ''' Fills the start and stop positions for a scan over the surface. The two in-plane axes come
    ''' from AxisRect, and the third axis comes from markers 0 and 2 (two-point) or from unsorted
    ''' slots 1 and 2 (four-point). Fields of the Position arguments that are not listed for a
    ''' surface are left as they were.
    ''' </summary>
    Public Sub AxisRange(ByVal Surface As AreaInfo.SurfaceType, ByRef StartPos As Position, ByRef StopPos As Position)
        Dim Num As Integer = Markers.Count

        Dim AxisValuesX() As Double = AxisArrayX(False)
        Dim AxisValuesY() As Double = AxisArrayY(False)
        Dim AxisValuesZ() As Double = AxisArrayZ(False)
        Dim rect As RectangleF = AxisRect(Surface)
        Select Case Surface
            Case AreaInfo.SurfaceType.XY
                StartPos.Xmm = rect.Left
                StopPos.Xmm = rect.Right
                StartPos.Ymm = rect.Top
                StopPos.Ymm = rect.Bottom
                ' The axis normal to the surface is read without sorting, so its start and stop
                ' follow marker slot order.
                If CalibrationPoints = 2 Then
                    StartPos.Zmm = AxisValuesZ(0)
                    StopPos.Zmm = AxisValuesZ(2)
                Else
                    StartPos.Zmm = AxisValuesZ(1)
                    StopPos.Zmm = AxisValuesZ(2)
                End If
            Case AreaInfo.SurfaceType.YZ
                StartPos.Ymm = rect.Left
                StopPos.Ymm = rect.Right
                StartPos.Zmm = rect.Top
                StopPos.Zmm = rect.Bottom
                If CalibrationPoints = 2 Then
                    StartPos.Xmm = AxisValuesX(0)
                    StopPos.Xmm = AxisValuesX(2)
                Else
                    StartPos.Xmm = AxisValuesX(1)
                    StopPos.Xmm = AxisValuesX(2)
                End If
            Case AreaInfo.SurfaceType.XZ
                StartPos.Xmm = rect.Left
                StopPos.Xmm = rect.Right
                ' RectangleF.Bottom is Y + Height, so with a negative Height it holds the lower
                ' value. With the defaults, Bottom = 800 - 600 = 200 becomes the Z start and Top =
                ' 800 becomes the Z stop.
                StartPos.Zmm = rect.Bottom
                StopPos.Zmm = rect.Top
                If CalibrationPoints = 2 Then
                    StartPos.Ymm = AxisValuesY(0)
                    StopPos.Ymm = AxisValuesY(2)
                Else
                    StartPos.Ymm = AxisValuesY(1)
                    StopPos.Ymm = AxisValuesY(2)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Enable flag and the Po/Pa/Pb points of the X-Z coordinate transform, saved in the [X-Z
    ''' Plane] section.
    ''' </summary>
    Public IsTransform As Boolean = False
    Public TransformXZ As TransformLeftHandedXZ = Nothing
    Private BackgroundImageValue As Bitmap = Nothing
    Public Property BackgroundImage As Bitmap
        Get
            Return BackgroundImageValue
        End Get
        Set(ByVal value As Bitmap)
            BackgroundImageValue = value
        End Set
    End Property


    Public Sub New()
        Clear()

    End Sub

    ''' <summary>
    ''' Resets markers, ball setting, transform and image. CalibrationPoints and TTPFilePath are
    ''' left unchanged. The old bitmap is passed to BitmapEx.DisposeBitmap before the field is
    ''' cleared.
    ''' </summary>
    Public Sub Clear()
        BallNumValue = BallNumType.Some
        For i As Integer = 0 To MarkersValue.Count - 1 Step 1
            MarkersValue(i) = New MarkerPointInfo
            MarkersValue(i).Clear()
        Next
        IsTransform = False
        TransformXZ = New TransformLeftHandedXZ
        BitmapEx.DisposeBitmap(BackgroundImageValue)
        BackgroundImageValue = Nothing
    End Sub
    Private Sub SetDefaults()
        ' Slot 0 is the lower-left point in pixels, and the slots go around clockwise. Pixel X
        ' 60/120 pairs with axis X -100/300, and pixel Y 100/50 pairs with axis Z 200/800, so
        ' these values pass CheckValid's ordering checks.
        MarkersValue(0).SetValue(1, 60, 100, -100, 0, 200)
        MarkersValue(1).SetValue(2, 60, 50, -100, 0, 800)
        MarkersValue(2).SetValue(3, 120, 50, 300, 0, 800)
        MarkersValue(3).SetValue(4, 120, 100, 300, 0, 200)
        TransformXZ.SetDefaults()

        ' An existing image is kept. Only when none is loaded is a white 640x480 placeholder with
        ' "No Image" created.
        If IsNothing(BackgroundImageValue) Then
            Dim bmp As New Bitmap(640, 480)
            Using g As Graphics = Graphics.FromImage(bmp), fnt As New Font("MS UI Gothic", 20)
                g.FillRectangle(Brushes.White, 0, 0, bmp.Width, bmp.Height)
                g.DrawString("No Image", fnt, Brushes.Red, 250, 200)
            End Using
            BackgroundImageValue = bmp
        End If

    End Sub
    ''' <summary>
    ''' Copies Info's values into this instance's existing marker objects rather than taking Info's
    ''' objects, so later edits to Info's markers do not reach this instance.
    ''' </summary>
    Public Sub CopyFrom(ByVal Info As CalibrationInfo)
        Dim GetUpper As Integer = MarkersValue.GetUpperBound(0)
        TTPFilePathValue = Info.TTPFilePathValue
        BallNumValue = Info.BallNumValue
        CalibrationPoints = Info.CalibrationPointsValue
        For idx As Integer = 0 To GetUpper Step 1
            Dim info1 As MarkerPointInfo = Info.MarkersValue(idx)
            MarkersValue(idx).CopyFrom(info1)
        Next
        IsTransform = Info.IsTransform '2019/03/08
        ' The transform is built from Info's through its constructor instead of sharing Info's
        ' instance.
        TransformXZ = New TransformLeftHandedXZ(Info.TransformXZ) '2019/03/08

        ' This instance's bitmap is passed to DisposeBitmap first, then the field is handed to
        ' BitmapEx.Copy together with Info's image.
        BitmapEx.DisposeBitmap(BackgroundImageValue)
        BitmapEx.Copy(Info.BackgroundImageValue, BackgroundImageValue)
    End Sub

    ''' <summary>
    ''' Returns True only when BallNum, all four markers and the background image match.
    ''' CalibrationPoints, TTPFilePath and the transform are not compared.
    ''' </summary>
    Public Function CompareTo(ByVal Info As CalibrationInfo) As Boolean
        Dim RC As Boolean = True
        Dim GetUpper As Integer = MarkersValue.GetUpperBound(0)
        If BallNumValue <> Info.BallNumValue Then
            RC = False
        End If
        For idx As Integer = 0 To GetUpper Step 1
            Dim info1 As MarkerPointInfo = Info.MarkersValue(idx)
            If MarkersValue(idx).CompareTo(info1) = False Then
                RC = False
            End If
        Next
        ' The bitmap is compared by reference, not by pixel content.
        If BackgroundImageValue IsNot Info.BackgroundImageValue Then
            RC = False
        End If
        Return RC
    End Function
    '=======================================================================
    Public Function CheckMarkerValuesChange(ByVal Info As CalibrationInfo) As Boolean
        ' RC tracks equality, so the function returns True when any of the four markers differs
        ' from Info's.
        Dim RC As Boolean = True
        Dim GetUpper As Integer = MarkersValue.GetUpperBound(0)
        For idx As Integer = 0 To GetUpper Step 1
            Dim info1 As MarkerPointInfo = Info.MarkersValue(idx)
            If MarkersValue(idx).CompareTo(info1) = False Then
                RC = False
            End If
        Next
        Return Not RC
    End Function
    ''' <summary>
    ''' Returns True when the enable flag or any coordinate of Po, Pa or Pb differs from Info's,
    ''' using exact Double comparison.
    ''' </summary>
    Public Function CheckTransformerChange(ByVal Info As CalibrationInfo) As Boolean
        Dim RC As Boolean = True
        If IsTransform <> Info.IsTransform Then RC = False
        If TransformXZ.Po.x <> Info.TransformXZ.Po.x Then RC = False
        If TransformXZ.Po.y <> Info.TransformXZ.Po.y Then RC = False
        If TransformXZ.Po.z <> Info.TransformXZ.Po.z Then RC = False

        If TransformXZ.Pa.x <> Info.TransformXZ.Pa.x Then RC = False
        If TransformXZ.Pa.y <> Info.TransformXZ.Pa.y Then RC = False
        If TransformXZ.Pa.z <> Info.TransformXZ.Pa.z Then RC = False
        If TransformXZ.Pb.x <> Info.TransformXZ.Pb.x Then RC = False
        If TransformXZ.Pb.y <> Info.TransformXZ.Pb.y Then RC = False
        If TransformXZ.Pb.z <> Info.TransformXZ.Pb.z Then RC = False
        Return Not RC
    End Function

    ''' <summary>
    ''' 4点の場合でも座標情報は2点のものを使い全点をセット
    ''' </summary>
    Public Sub Normalize2Point()
        ' Any value other than 4 is treated as two-point. Markers 1 and 3 become the other two
        ' corners of the rectangle spanned by markers 0 and 2. With the defaults, marker 1 gets
        ' pixel (60,50) and axis (-100,0,800).
        If CalibrationPointsValue = 4 Then Exit Sub
        MarkersValue(1).PosX = MarkersValue(0).PosX
        MarkersValue(1).PosY = MarkersValue(2).PosY
        MarkersValue(3).PosX = MarkersValue(2).PosX
        MarkersValue(3).PosY = MarkersValue(0).PosY
        '
        MarkersValue(1).AxisX = MarkersValue(0).AxisX
        MarkersValue(1).AxisY = MarkersValue(2).AxisY
        MarkersValue(1).AxisZ = MarkersValue(2).AxisZ
        MarkersValue(3).AxisX = MarkersValue(2).AxisX
        MarkersValue(3).AxisY = MarkersValue(0).AxisY
        MarkersValue(3).AxisZ = MarkersValue(0).AxisZ
    End Sub

    ''' <summary>
    ''' Returns 0 on success, or Err.Number when any step throws. The stream is closed in every
    ''' case.
    ''' </summary>
    Public Function Write(Optional ByVal Folder As String = "") As Integer
        Dim RC As Integer = 0
        Dim Strm As System.IO.StreamWriter = Nothing
        Try
            ' Runs before saving so that a two-point file always holds four consistent markers.
            Normalize2Point()
            Dim Path As String = CalFileFullName
            Dim PathI As String = ImageFileFullName
            ' A non-empty Folder replaces the system folder, using the same two file names.
            If Folder <> "" Then
                Path = Folder & "\" & "Cal.csv"
                PathI = Folder & "\" & "BackgroundImage.jpg"
            End If
            Strm = New System.IO.StreamWriter(Path, False, System.Text.Encoding.Default)
            Strm.WriteLine("[Setting]")
            ' The trailing comma gives each line at least three comma-separated fields, which Read
            ' requires before it parses a line.
            Strm.WriteLine("CalibrationPoints, {0},", CalibrationPointsValue)
            Strm.WriteLine("TTPFilePath, {0},", TTPFilePathValue)
            Strm.WriteLine("BallNum, {0},", BallNumValue)
            Strm.WriteLine("CoordinateTransformation, {0},", IsTransform)
            Strm.WriteLine()

            Strm.WriteLine("[X-Z Plane]")
            Strm.WriteLine("# SetPoint, X, Y, Z,")
            Strm.WriteLine("Po, {0}, {1}, {2},", TransformXZ.Po.x, TransformXZ.Po.y, TransformXZ.Po.z)
            Strm.WriteLine("Pa, {0}, {1}, {2},", TransformXZ.Pa.x, TransformXZ.Pa.y, TransformXZ.Pa.z)
            Strm.WriteLine("Pb, {0}, {1}, {2},", TransformXZ.Pb.x, TransformXZ.Pb.y, TransformXZ.Pb.z)
            Strm.WriteLine()

            Strm.WriteLine("[Marker]")
            Strm.WriteLine("# No, PosX, PosY, X, Y, Z,")
            Dim Num As Integer = MarkersValue.Count
            For i As Integer = 0 To Num - 1 Step 1
                With MarkersValue(i)
                    Strm.WriteLine("{0}, {1}, {2}, {3}, {4}, {5}, ", .Number, .PosX, .PosY, .AxisX, .AxisY, .AxisZ)
                End With
            Next
            Strm.WriteLine()

            ' Backslashes are swapped for the platform separator before the image is saved as
            ' JPEG. A Nothing image throws here and is reported through the return code.
            BackgroundImageValue.Save(PathI.Replace("\"c, IO.Path.DirectorySeparatorChar), System.Drawing.Imaging.ImageFormat.Jpeg)

        Catch ex As Exception

            ' The Setting and Marker text written before the failure is still closed and kept by
            ' Finally.
            RC = Err.Number
        Finally
            If Strm IsNot Nothing Then Strm.Close()
        End Try
        Return RC
    End Function
    ''' <summary>
    ''' Parses the CSV written by Write into this instance, then loads the background image. Returns
    ''' 0 on success, or Err.Number with the exception text in ErrMsg.
    ''' </summary>
    Public Function Read(Optional ByVal Folder As String = "", Optional ByRef ErrMsg As String = "") As Integer
        Dim ret As Integer = 0
        Dim Strm As IO.StreamReader = Nothing
        Dim InfoName As String = ""
        Dim PoPoint As XYZ = Nothing
        Dim PaPoint As XYZ = Nothing
        Dim PbPoint As XYZ = Nothing
        Try
            Dim Path As String = CalFileFullName
            Dim PathI As String = ImageFileFullName
            If Folder <> "" Then
                Path = Folder & "\" & "Cal.csv"
                PathI = Folder & "\" & "BackgroundImage.jpg"
            End If

            Strm = New IO.StreamReader(Path, System.Text.Encoding.Default)
            Do
                Dim strdata As String = Strm.ReadLine()
                If strdata Is Nothing Then
                    Exit Do
                End If
                ' Lines are trimmed first, so indented headers, comments and blank lines are
                ' recognised.
                strdata = strdata.Trim
                If strdata.Length = 0 Then Continue Do
                If strdata.StartsWith("#") Then Continue Do
                ' A bracketed line switches the section. Lines before the first header or under an
                ' unknown header are ignored.
                If strdata.StartsWith("[") And strdata.EndsWith("]") Then
                    InfoName = strdata.Substring(1, strdata.Length - 2)
                    Continue Do
                End If
                Dim RLen As Integer = 2
                Dim fOk As Boolean = True
                Dim buf As String() = strdata.Split(",")
                ' Needs at least three comma fields (upper bound 2). For example,
                ' "CalibrationPoints, 2," splits into three.
                If buf.GetUpperBound(0) < RLen Then fOk = False
                If fOk Then
                    If InfoName.CompareTo("Setting") = 0 Then
                        Dim VarName As String = buf(0).Trim
                        Dim VarVariable As String = buf(1).Trim
                        ' Option Compare Text makes this key match, and the Po/Pa/Pb tests below,
                        ' case-insensitive. The Japanese key names are accepted as aliases.
                        Select Case VarName
                            Case "CalibrationPoints", "キャリブレーション点数"
                                CalibrationPointsValue = Integer.Parse(VarVariable)
                            Case "TTPFilePath"
                                TTPFilePathValue = VarVariable
                            Case "BallNum", "ボール数"
                                ' Enum.Parse without ignoreCase accepts only the exact member
                                ' names, and a bad name throws into the Catch.
                                BallNumValue = [Enum].Parse(GetType(BallNumType), VarVariable)
                            Case "CoordinateTransformation", "座標変換"
                                IsTransform = Boolean.Parse(VarVariable)
                        End Select
                    ElseIf InfoName.CompareTo("X-Z Plane") = 0 Then
                        ' A transform line needs four value fields; Write's form "Po, x, y, z,"
                        ' has five.
                        Dim V1 As Double = Double.Parse(buf(1).Trim)
                        Dim V2 As Double = Double.Parse(buf(2).Trim)
                        Dim V3 As Double = Double.Parse(buf(3).Trim)
                        If buf(0).Trim = "Po" Then
                            PoPoint = New XYZ(V1, V2, V3)
                        End If
                        If buf(0).Trim = "Pa" Then
                            PaPoint = New XYZ(V1, V2, V3)
                        End If
                        If buf(0).Trim = "Pb" Then
                            PbPoint = New XYZ(V1, V2, V3)
                        End If
                    ElseIf InfoName.CompareTo("Marker") = 0 Then
                        RLen = 5
                        ' A marker line needs six fields. Pixel values are parsed as Integer, so a
                        ' decimal pixel value throws.
                        If buf.GetUpperBound(0) >= RLen Then
                            Dim Idx As Integer = 0
                            Dim VarNumber As Integer = Integer.Parse(buf(Idx).Trim) : Idx += 1
                            Dim VarPx As Integer = Integer.Parse(buf(Idx).Trim) : Idx += 1
                            Dim VarPy As Integer = Integer.Parse(buf(Idx).Trim) : Idx += 1
                            Dim VarAx As Double = Double.Parse(buf(Idx).Trim) : Idx += 1
                            Dim VarAy As Double = Double.Parse(buf(Idx).Trim) : Idx += 1
                            Dim VarAz As Double = Double.Parse(buf(Idx).Trim) : Idx += 1
                            '
                            Dim Index As Integer = VarNumber - 1
                            ' Slot is Number - 1, so a number outside 1 to 4 throws and ends the
                            ' read.
                            With MarkersValue(Index)
                                .Number = VarNumber
                                .PosX = VarPx
                                .PosY = VarPy
                                .AxisX = VarAx
                                .AxisY = VarAy
                                .AxisZ = VarAz
                            End With
                        End If
                    End If
                End If

            Loop

            ' The transform is replaced only when all three points were read. If SetPoPaPb returns
            ' False, the transform stays disabled whatever the file said.
            If PoPoint IsNot Nothing And PaPoint IsNot Nothing And PbPoint IsNot Nothing Then
                If Not TransformXZ.SetPoPaPb(PoPoint, PaPoint, PbPoint) Then
                    IsTransform = False
                End If

            End If

            '背景画像の読み込み
            Dim bmp As Bitmap = CType(System.Drawing.Bitmap.FromFile(PathI.Replace("\"c, IO.Path.DirectorySeparatorChar)), Bitmap)
            ' The loaded bitmap is disposed after copying, which releases the file that
            ' Image.FromFile keeps open.
            BitmapEx.DisposeBitmap(BackgroundImageValue)
            BitmapEx.Copy(bmp, BackgroundImageValue)
            bmp.Dispose()
            Normalize2Point()

        Catch ex As Exception
            ' Nothing is rolled back, so values parsed before the failure stay applied, and
            ' Normalize2Point is skipped.
            ErrMsg = ex.Message
            ret = Err.Number
        Finally
            If Strm IsNot Nothing Then Strm.Close()
        End Try
        Return ret

    End Function
    ''' <summary>
    ''' Resets the calibration to defaults and rewrites the file when rc is nonzero or when the
    ''' markers fail the checks for CalPoints. Any CalPoints other than 2 or 4 skips the marker
    ''' checks.
    ''' </summary>
    Public Function CheckValid(ByVal rc As Integer, ByVal CalPoints As Integer, ByVal Checkmin As Double, ByVal Checkmax As Double, Optional ByVal Folder As String = "") As Integer

        Dim fOk As Boolean = True
        If CalPoints = 2 Then
            Dim Markerinfo0 As MarkerPointInfo = MarkersValue(0)
            Dim Markerinfo2 As MarkerPointInfo = MarkersValue(2)
            ' Marker 0 must be left of and below marker 2 in pixels (a larger pixel Y is lower),
            ' and must have smaller axis X and Z.
            If Markerinfo0.PosX >= Markerinfo2.PosX Then fOk = False
            If Markerinfo0.PosY <= Markerinfo2.PosY Then fOk = False
            If Markerinfo0.AxisX >= Markerinfo2.AxisX Then fOk = False
            If Markerinfo0.AxisZ >= Markerinfo2.AxisZ Then fOk = False
            If fOk Then
                ' Axis units per pixel on each side. With the defaults, X gives 400/60 ≈ 6.67 and
                ' Z gives 600/50 = 12, and both must lie within Checkmin to Checkmax.
                Dim ValueX As Double = (Markerinfo2.AxisX - Markerinfo0.AxisX) / (Markerinfo2.PosX - Markerinfo0.PosX)
                Dim ValueY As Double = (Markerinfo2.AxisZ - Markerinfo0.AxisZ) / (Markerinfo0.PosY - Markerinfo2.PosY)
                If ValueX < Checkmin OrElse Checkmax < ValueX Then fOk = False
                If ValueY < Checkmin OrElse Checkmax < ValueY Then fOk = False
            End If

        ElseIf CalPoints = 4 Then
            Dim Markerinfo0 As MarkerPointInfo = MarkersValue(0)
            Dim Markerinfo1 As MarkerPointInfo = MarkersValue(1)
            Dim Markerinfo2 As MarkerPointInfo = MarkersValue(2)
            Dim Markerinfo3 As MarkerPointInfo = MarkersValue(3)
            ' Walks the quadrilateral 0 → 1 → 2 → 3 in pixels and in axis values, requiring the
            ' order set by SetDefaults. No scale check is made here.
            If Markerinfo0.PosY <= Markerinfo1.PosY Then fOk = False
            If Markerinfo1.PosX >= Markerinfo2.PosX Then fOk = False
            If Markerinfo2.PosY >= Markerinfo3.PosY Then fOk = False
            If Markerinfo3.PosX <= Markerinfo0.PosX Then fOk = False

            If Markerinfo0.AxisZ >= Markerinfo1.AxisZ Then fOk = False
            If Markerinfo1.AxisX >= Markerinfo2.AxisX Then fOk = False
            If Markerinfo2.AxisZ <= Markerinfo3.AxisZ Then fOk = False
            If Markerinfo3.AxisX <= Markerinfo0.AxisX Then fOk = False
        End If

        If rc <> 0 Or fOk = False Then
            MessageBox.Show(My.Resources.ResourceCommon.MsgCalibrationInfo1, My.Resources.ResourceCommon.MsgCalibrationInfo2, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Dim Path As String = CalFileFullName
            If Folder <> "" Then
                Path = Folder & "\" & "Cal.csv"
            End If
            FileEx.DeleteFile(Path, False)
            ' SetDefaults keeps CalibrationPoints, TTPFilePath and any loaded image, and Write
            ' then saves the defaults to the same folder.
            SetDefaults()
            Write(Folder)
        End If
    End Function
    ''' <summary>
    ''' In two-point mode, slots 1 and 3 are derived by Normalize2Point, so they are reported as not
    ''' user-visible.
    ''' </summary>
    Public Function VisibleMarker(ByVal i As Integer) As Boolean
        Dim Ret As Boolean = True
        If CalibrationPoints = 2 Then
            If i = 1 Then Ret = False
            If i = 3 Then Ret = False
        End If
        Return Ret
    End Function
    Private Sub Swap(ByRef val1 As Double, ByRef val2 As Double)
        Dim dbl As Double = val1
        Dim dbl2 As Double = val2
        val1 = dbl2
        val2 = dbl
    End Sub
    ''' <summary>
    ''' Maps an axis position on the surface to a pixel position by linear interpolation between
    ''' MarkerRect and AxisRect.
    ''' </summary>
    Public Function GetMapPosition(ByVal Surface As AreaInfo.SurfaceType, ByVal Axis1 As Double, ByVal Axis2 As Double, ByVal MapSize As Size) As Point
        Dim MRect As Rectangle = MarkerRect
        Dim ARect As RectangleF = AxisRect(Surface)
        Dim wndWidth As Double = MapSize.Width
        Dim wndHeight As Double = MapSize.Height

        ' Axis units per pixel. The negative AxisRect height makes rateY negative, so a higher
        ' axis value maps to a smaller (higher) pixel Y.
        Dim rateX As Double = ARect.Width / MRect.Width
        Dim rateY As Double = ARect.Height / MRect.Height
        Dim PosValuesX As Double = Markers(0).PosX
        Dim PosValuesY As Double = Markers(0).PosY
        Dim AxisValuesA As Double = ARect.X
        Dim AxisValuesB As Double = ARect.Y
        Select Case Surface
            Case AreaInfo.SurfaceType.XY
                AxisValuesA = ARect.X
                AxisValuesB = ARect.Y
            Case AreaInfo.SurfaceType.YZ
                AxisValuesA = ARect.X
                AxisValuesB = ARect.Y
            Case AreaInfo.SurfaceType.XZ
                AxisValuesA = ARect.X
                AxisValuesB = ARect.Y
        End Select
        ' With the defaults on XZ, Axis1=100 and Axis2=500 give X = 60 + 200/6.67 = 90 and Y = 100
        ' + 300/(-12) = 75. The assignment to Integer rounds the result.
        Dim X As Integer = MRect.Left + (Axis1 - ARect.Left) / rateX
        Dim Y As Integer = MRect.Bottom + (Axis2 - ARect.Bottom) / rateY

        Return New Point(X, Y)

    End Function
End Class
