''' <summary>
''' Gathers independent helpers: fixed option lists and a voltage threshold, conversion of a raw
''' three-axis sweep into scaled X, Y, Z and total traces, drawing of target and marker icons, and a
''' logarithmic axis whose CalcScales must run before XPos or XLin. It also holds a one-shot file
''' recording an instrument change, control screenshots, beeps played on a background thread, and a
''' mapping of rejected frequency ranges onto trace points, filled by MakeIndexData from RjRngArray.
''' No class here calls another.
''' </summary>
Public Class ClassNardaEHP50F
    ''' <summary>
    ''' Each read builds a new array, so a caller may change the returned copy without affecting
    ''' later reads.
    ''' </summary>
    Public Shared ReadOnly Property SpanArray As String()
        Get
            Return New String() {"100Hz", "200Hz", "500Hz", "1kHz", "2kHz", "10kHz", "100kHz", "400kHz"}
        End Get
    End Property

    Public Shared ReadOnly Property InputRangeArray As String()
        Get
            Return New String() {"Electric Field 1kV/m", "Electric Field 100kV/m", "Magnetic Field 100uT", "Magnetic Field 10mT"}
        End Get
    End Property

    Public Shared ReadOnly Property WarningLowVoltage As Double
        Get
            Return 3.6
        End Get
    End Property

    ''' <summary>
    ''' DataArray holds three consecutive blocks of Span = 417 values, one per axis: value 0 selects
    ''' the Vmax entry, value 1 is a power-of-two exponent FL, value 3 is a power-of-ten exponent
    ''' IP, and the next 413 are raw samples. The result holds 4 × 413 = 1652 values: the X, Y and Z
    ''' blocks followed by their per-point total. DataArray needs at least 1251 elements and ES must
    ''' be 0 to 3, or indexing throws.
    ''' </summary>
    Public Shared Function MakeXYZTotalTrace(DataArray As Double()) As Double()
        Dim Tps As Integer = 413 '(2kHz-100Hz)*(4096/1024)+1
        Dim Span As Integer = 4 + Tps
        Dim Vmax() As Double = New Double() {0.00021, 1.687E-05, 2.703E-05, 2.79E-06} 'Maxレベル (400kHz, 100kHz, 10kHz 2kHz)
        Dim EXP() As Integer = New Integer() {0, 3, -6, 0} '指数 (u,m,'',M)
        EXP(3) = -3
        Dim Vtot(Tps * 4 - 1) As Double

        'XYZ
        Dim AX(2)() As Double
        Dim k As Integer
        For k = 0 To AX.Length - 1
            ReDim AX(k)(Tps - 1)
        Next
        For i As Integer = 0 To 2
            k = Span * i + 0
            Dim ES As Integer = CType(DataArray(k), Integer) '電界センサー (c:400kHz, 1:100kHz, 2:10kHz, 3:2kHz)
            k = Span * i + 1
            Dim FL As Double = DataArray(k) '係数 (255, 2048, 4096)
            k = Span * i + 2
            Dim FH As Double = DataArray(k) '<0
            k = Span * i + 3
            Dim IP As Integer = CType(DataArray(k), Integer) '指数 (u,m,'',M)

            For j As Integer = 0 To Tps - 1
                k = Span * i + j + 4
                ' The raw sample is first converted to Integer, which rounds it to the nearest
                ' whole number with ties to even; e.g. raw 100, FL = -8, ES = 3 and IP = 0 give
                ' 100 × 2^-8 × 2.79E-06 ≈ 1.09E-06.
                Dim V As Double = CType(DataArray(k), Integer) * 2.0 ^ FL * Vmax(ES)
                V *= 10.0 ^ IP
                AX(i)(j) = V
            Next
            Array.Copy(AX(i), 0, Vtot, Tps * i, Tps)
        Next
        Dim Vrms_TK(Tps - 1) As Double
        For j As Integer = 0 To Tps - 1
            ' Root-sum-square of the three axes per point; e.g. 3, 4 and 12 give 13.
            Vrms_TK(j) = Math.Sqrt(AX(0)(j) ^ 2 + AX(1)(j) ^ 2 + AX(2)(j) ^ 2)
        Next
        Array.Copy(Vrms_TK, 0, Vtot, Tps * 3, Tps)

        Return Vtot
    End Function
End Class

Public Class BitmapMaker
    ''' <summary>
    ''' Draws a crosshair through the centre and two concentric circles inset 5 and 10 pixels, in
    ''' ColorTargetOn when stat is True and ColorTargetOff otherwise. For sz = 40 the lines cross at
    ''' 20 and the circles fill (5,5,30,30) and (10,10,20,20). The caller owns and must dispose the
    ''' returned bitmap.
    ''' </summary>
    Public Shared Function CreateTarget(SysInfo As SystemInfo, sz As Integer, stat As Boolean, LineWidth As Integer) As Bitmap
        Dim charmap As New Bitmap(sz, sz)
        Dim graphics As Graphics = Graphics.FromImage(charmap)

        Dim cw As Integer = 5
        ' CType rounds the halved value to even, so an odd sz such as 41 gives 20 while 43 gives
        ' 22.
        Dim m As Integer = CType(sz / 2, Integer)

        Dim rect As New Rectangle(cw, cw, sz - cw * 2, sz - cw * 2)
        Dim rect2 As New Rectangle(cw * 2, cw * 2, sz - cw * 4, sz - cw * 4)

        Dim w As Integer = LineWidth

        Dim az As New Pen(SysInfo.ColorTargetOn, w)
        Dim ce As New Pen(SysInfo.ColorTargetOff, w)
        Dim pen As Pen = CType(IIf(stat, az, ce), Pen)

        graphics.DrawLine(pen, 0, m, sz, m)
        graphics.DrawLine(pen, m, 0, m, sz)
        graphics.DrawEllipse(pen, rect)
        graphics.DrawEllipse(pen, rect2)

        graphics.Dispose()
        az.Dispose()
        ce.Dispose()
        Return charmap
    End Function

    ''' <summary>
    ''' Draws in two passes. First comes a white-filled circle inset 3 pixels with a 6-pixel thistle
    ''' X and outline. A 4-pixel X and outline in ColorMarker then go over it, with the X pulled in
    ''' 3 more pixels at each end so the thistle shows around it. For sz = 30 the circle is
    ''' (3,3,24,24), the thistle X spans 6 to 24 and the coloured X 9 to 21.
    ''' </summary>
    Public Shared Function CreateMarkerCal(SysInfo As SystemInfo, sz As Integer) As Bitmap
        Dim charmap As New Bitmap(sz, sz)
        Dim graphics As Graphics = Graphics.FromImage(charmap)
        Dim cw As Integer = 3
        Dim rect As New Rectangle(cw, cw, sz - cw * 2, sz - cw * 2)
        Dim l As Integer = rect.Left + cw
        Dim r As Integer = rect.Right - cw
        Dim t As Integer = rect.Top + cw 'L,R,T,Bの４辺,と中央に十字を描く
        Dim b As Integer = rect.Bottom - cw
        Dim zkb As New SolidBrush(SysInfo.ColorMarker)

        Dim zki As New Pen(Brushes.Thistle)
        Dim kbo As New Pen(zkb)
        zki.Width = 6
        kbo.Width = 4

        graphics.FillEllipse(Brushes.White, rect)
        graphics.DrawLine(zki, New Point(l, t), New Point(r, b))
        graphics.DrawLine(zki, New Point(r, t), New Point(l, b))
        graphics.DrawEllipse(zki, rect)

        graphics.DrawLine(kbo, New Point(l + cw, t + cw), New Point(r - cw, b - cw))
        graphics.DrawLine(kbo, New Point(r - cw, t + cw), New Point(l + cw, b - cw))
        graphics.DrawEllipse(kbo, rect)

        graphics.Dispose()
        zki.Dispose()
        kbo.Dispose()
        zkb.Dispose()
        Return charmap
    End Function

    ''' <summary>
    ''' Lighter form of CreateMarkerCal: no fill, just a 2-pixel ColorMarker X and circle inset 1
    ''' pixel, so whatever the bitmap is drawn over shows through.
    ''' </summary>
    Public Shared Function CreateMarkerMain(SysInfo As SystemInfo, sz As Integer) As Bitmap
        Dim charmap As New Bitmap(sz, sz)
        Dim graphics As Graphics = Graphics.FromImage(charmap)
        Dim cw As Integer = 1
        Dim rect As New Rectangle(cw, cw, sz - cw * 2, sz - cw * 2)
        Dim l As Integer = rect.Left + cw
        Dim r As Integer = rect.Right - cw
        Dim t As Integer = rect.Top + cw 'L,R,T,Bの４辺,と中央に十字を描く
        Dim b As Integer = rect.Bottom - cw

        Dim kbo As New Pen(SysInfo.ColorMarker) With {
            .Width = 2
        }

        graphics.DrawLine(kbo, New Point(l + cw, t + cw), New Point(r - cw, b - cw))
        graphics.DrawLine(kbo, New Point(r - cw, t + cw), New Point(l + cw, b - cw))
        graphics.DrawEllipse(kbo, rect)

        graphics.Dispose()
        kbo.Dispose()
        Return charmap
    End Function
End Class

''' <summary>
''' Maps values onto a 0-to-1 logarithmic axis between a start and end value; XPos and XLin read the
''' state CalcScales sets, so it must run first.
''' </summary>
Public Class LogScaleX
    Private _LinS As LogData
    Private _LinE As LogData
    Private dmin As Double
    Private dmax As Double

    Public Function CalcScales(LinS As Double, LinE As Double, Optional ByRef memori() As Double = Nothing) As Double()
        _LinS = New LogData(LinS)
        _LinE = New LogData(LinE)

        Dim ket As Integer = _LinE.Keta - _LinS.Keta 'eg. 3-0

        ' dmin is the fractional part of log10(LinS), and dmax works out to log10(LinE) −
        ' log10(LinS), the span in decades.
        dmin = _LinS.dLog - _LinS.Keta
        dmax = _LinE.dLog - _LinS.Keta - dmin

        Dim mem() As Double = New Double() {}
        Dim str() As Double = New Double() {}
        Dim First, Keta, StrTmp As Integer
        First = _LinS.First
        Keta = 0
        StrTmp = 0

        ' When LinS differs from its value rebuilt as 10^dmin × 10^Keta, LinS itself is emitted at
        ' position 0 and counting resumes at the next leading digit, rolling into the next decade
        ' after 9.
        If LinS <> 10.0 ^ dmin * 10.0 ^ _LinS.Keta Then
            ReDim Preserve mem(StrTmp)
            ReDim Preserve str(StrTmp)
            mem(StrTmp) = 0
            str(StrTmp) = LinS
            First += 1
            StrTmp += 1
            If First = 10 Then
                First = 1
                Keta += 1
            End If
        End If
        ' Stops after the line whose decade and leading digit match those of LinE; e.g. LinE = 400
        ' ends the walk at 400.
        Do Until (Keta = ket AndAlso First > _LinE.First) OrElse Keta > ket
            ReDim Preserve mem(StrTmp)
            ReDim Preserve str(StrTmp)
            mem(StrTmp) = (Math.Log10(First) + Keta - dmin) / dmax
            str(StrTmp) = First * (10.0 ^ (_LinS.Keta + Keta))
            If First = 1 Then
                mem(StrTmp) *= -1.0
            End If
            First += 1
            StrTmp += 1
            If First = 10 Then
                First = 1
                Keta += 1
            End If
        Loop
        ' When the last line falls short of the end (|position| < 1), LinE is appended at position
        ' 1.
        If Math.Abs(mem(StrTmp - 1)) < 1.0 Then
            ReDim Preserve mem(StrTmp)
            ReDim Preserve str(StrTmp)
            mem(StrTmp) = 1.0
            str(StrTmp) = LinE
        End If
        ' memori is ByRef, so a non-Nothing argument is replaced by a new array as long as the
        ' returned one.
        If memori IsNot Nothing Then
            ReDim memori(str.Length - 1)
            str.CopyTo(memori, 0)
        End If
        Return mem
    End Function

    ''' <summary>
    ''' Default property, so an instance can be indexed directly. After CalcScales(10, 1000), 100
    ''' maps to (2 − 1) / 2 = 0.5, and values outside the range give positions below 0 or above 1.
    ''' </summary>
    Default Public ReadOnly Property XPos(Lin As Double) As Double
        Get
            Return (Math.Log10(Lin) - _LinS.dLog) / dmax
        End Get
    End Property

    Public ReadOnly Property XLog(Lin As Double) As Double
        Get
            Return XPos(Lin)
        End Get
    End Property

    ''' <summary>
    ''' Inverse of XPos: in the same example 0.5 maps back to 10^(0.5 × 2 + 1) = 100.
    ''' </summary>
    Public ReadOnly Property XLin(Pos As Double) As Double
        Get
            Return 10.0 ^ (Pos * dmax + _LinS.dLog)
        End Get
    End Property

    Private Structure LogData
        Public dLin As Double
        Public dLog As Double
        Public Keta As Integer
        Public First As Integer

        ''' <summary>
        ''' Keta is the digit count minus one and First the leading digit of Dat rounded by "F0";
        ''' e.g. 2345.6 gives "2346", so Keta is 3 and First is 2.
        ''' </summary>
        Public Sub New(Dat As Double)
            dLin = Dat
            dLog = Math.Log10(Dat)
            Dim s As String = Dat.ToString("F0")
            Keta = s.Length - 1
            First = CInt(s.Substring(0, 1))
        End Sub

        Public Overrides Function ToString() As String
            Return "(" & dLin.ToString & "," & dLog.ToString & "," & Keta.ToString & "," & First.ToString & ")"
        End Function
    End Structure
End Class

''' <summary>
''' Carries an old and new instrument name from Rec to a later Check through a file in the system
''' folder; the file lasts only until Check finds it.
''' </summary>
Public Class ChangeInstInfo
    Public Const FileName As String = "ChangeInstInfo.cnf"

    Public Shared Sub Rec(OldInstr As String, NewInstr As String)
        Try
            ' Overwrites any earlier record as "old,new" in the system default encoding; I/O
            ' errors are only logged.
            IO.File.WriteAllText(IO.Path.Combine(ApplicationInfo.SystemFolder, FileName), OldInstr & "," & NewInstr, System.Text.Encoding.Default)
        Catch ex As Exception
            Logging.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when a record exists and deletes it, so a second Check returns False. The names
    ''' are read only when both ByRef arguments are non-Nothing, so callers wanting them must pass
    ''' existing string variables.
    ''' </summary>
    Public Shared Function Check(Optional ByRef OldInstr As String = Nothing, Optional ByRef NewInstr As String = Nothing) As Boolean
        Dim Path As String = IO.Path.Combine(ApplicationInfo.SystemFolder, FileName)
        Dim rv As Boolean = False
        Try
            If IO.File.Exists(Path) Then
                rv = True
                If Not (OldInstr Is Nothing Or NewInstr Is Nothing) Then
                    Dim str As String = IO.File.ReadAllText(Path, System.Text.Encoding.Default)
                    ' Text without a comma makes index 1 throw; the catch logs it, True is still
                    ' returned and the file stays in place.
                    OldInstr = str.Split(","c)(0)
                    NewInstr = str.Split(","c)(1)
                End If
                System.IO.File.Delete(Path)
            Else
                rv = False
            End If
        Catch ex As Exception
            Logging.LogError(ex)
        End Try
        Return rv
    End Function
End Class

Public Class ControlCapture
    Private Declare Function PrintWindow Lib "User32.dll" (hwnd As IntPtr, hDC As IntPtr, nFlags As Integer) As Boolean

    ''' <summary>
    ''' Renders from the control's own painting rather than from the screen; the caller disposes the
    ''' bitmap.
    ''' </summary>
    Public Shared Function Capture0(ctrl As Control) As Bitmap
        Dim bmp As New Bitmap(ctrl.Width, ctrl.Height)
        ctrl.DrawToBitmap(bmp, New Rectangle(0, 0, ctrl.Width, ctrl.Height))
        Return bmp
    End Function

    Public Shared Function Capture1(ctrl As Control) As Bitmap
        Dim bmp As New Bitmap(ctrl.Width, ctrl.Height)
        Dim g As Graphics = Graphics.FromImage(bmp)

        Dim hDC As IntPtr = g.GetHdc()
        ' Flag 0 makes the window print itself, frame included, into the bitmap's device context;
        ' the HDC must be released before the Graphics is disposed.
        PrintWindow(ctrl.Handle, hDC, 0)
        g.ReleaseHdc(hDC)

        g.Dispose()
        Return bmp
    End Function

    ''' <summary>
    ''' Copies the control's client area as the screen shows it once repainted, so overlapping
    ''' windows appear in the image; a part off the screen stays blank.
    ''' </summary>
    Public Shared Function Capture2(ctrl As Control) As Bitmap
        ' Lets pending paint messages run so the screen is current before it is copied.
        Application.DoEvents()
        Dim r As Rectangle = ctrl.RectangleToScreen(ctrl.ClientRectangle)
        Dim s As Rectangle = Rectangle.Intersect(r, Screen.FromControl(ctrl).Bounds)
        Dim bmp As New Bitmap(r.Width, r.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            ' Copies only the on-screen part, at its offset in the bitmap. For example, a 200 × 50
            ' client area at screen x = −20 on a screen starting at 0 copies 180 × 50 pixels to
            ' bitmap x = 20.
            If Not s.IsEmpty Then g.CopyFromScreen(s.Location, New Point(s.X - r.X, s.Y - r.Y), s.Size)
        End Using
        Return bmp
    End Function
End Class

''' <summary>
''' Plays a beep pattern on its own thread, so the caller does not wait for Console.Beep, which
''' blocks for each tone.
''' </summary>
Public Class BeepEx
    Private ReadOnly BeepThred As System.Threading.Thread

    Private Class Beep_
        Private ReadOnly FreqHz_ As Integer
        Private ReadOnly LenMs_ As Integer
        Private ReadOnly FreqHz2_ As Integer
        Private ReadOnly LenMs2_ As Integer
        Private ReadOnly Repeat_ As Integer
        Public Sub New(FreqHz As Integer, LenMs As Integer, FreqHz2 As Integer, LenMs2 As Integer, Repeat As Integer)
            FreqHz_ = FreqHz
            LenMs_ = LenMs
            FreqHz2_ = FreqHz2
            LenMs2_ = LenMs2
            Repeat_ = Repeat
        End Sub

        Public Sub ch()
            For i As Integer = 1 To Repeat_
                Console.Beep(FreqHz_, LenMs_)
                If FreqHz2_ > 0 Then
                    Console.Beep(FreqHz2_, LenMs2_)
                End If
            Next
        End Sub
    End Class

#Region "friend"
    ''' <summary>
    ''' Playback starts here: Repeat times, tone 1 then tone 2 when FreqHz2 &gt; 0, and nothing when
    ''' Repeat ≤ 0. The defaults give one 500 ms tone at 1000 Hz. Console.Beep accepts only 37 to
    ''' 32767 Hz, and the background thread does not keep the process alive.
    ''' </summary>
    Public Sub New(Optional FreqHz As Integer = 1000, Optional LenMs As Integer = 500, Optional FreqHz2 As Integer = 0, Optional LenMs2 As Integer = 0, Optional Repeat As Integer = 1)
        Dim p As New Beep_(FreqHz, LenMs, FreqHz2, LenMs2, Repeat)
        BeepThred = New System.Threading.Thread(AddressOf p.ch) With {
            .IsBackground = True,
            .Name = "ClassBeep"
        }
        BeepThred.Start()
    End Sub

#End Region
End Class

''' <summary>
''' Turns frequency ranges to reject into point indices on a trace spread linearly from xStart to
''' xStop over TracePoints points. After RjRngArray is filled and MakeIndexData called, RjIdxList
''' holds inclusive start and stop index pairs and RejV one flag per point.
''' </summary>
Public Class RejectTraceInfo
    Private xStart As Double
    Private xStop As Double
    Private TracePoints As Integer
    Public RjRngArray() As RejectRng = New RejectRng() {}
    Public TraceVisible As Boolean = False
    Public RjIdxList As New List(Of Integer())

    Public RejV() As Boolean = {}

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Clone copies the RejectRng structures and flags by value; the new list holds the same inner
    ''' index arrays as src.
    ''' </summary>
    Public Sub New(src As RejectTraceInfo)
        Me.xStart = src.xStart
        Me.xStop = src.xStop
        Me.TracePoints = src.TracePoints
        Me.RjRngArray = CType(src.RjRngArray.Clone(), RejectRng())
        Me.TraceVisible = src.TraceVisible
        Me.RjIdxList = New List(Of Integer())(src.RjIdxList)
        Me.RejV = CType(src.RejV.Clone(), Boolean())
    End Sub

    Public Sub Clear()
        xStart = 0.0
        xStop = 0.0
        TracePoints = 0
        RjRngArray = {}
        RjIdxList.Clear()
        RejV = {}
    End Sub

    Public Sub MakeIndexData(xStart As Double, xStop As Double, TracePoints As Integer)
        Me.xStart = xStart
        Me.xStop = xStop
        Me.TracePoints = TracePoints

        RjIdxList.Clear()
        RejV = {}
        Try
            For i As Integer = 0 To RjRngArray.Length - 1
                If Not RjRngArray(i).Valid Then
                    Continue For
                End If

                If RjRngArray(i).StartFreq > RjRngArray(i).StopFreq Then
                    Continue For
                End If
                ' Skips ranges lying wholly outside the trace; partly overlapping ones are kept
                ' and clipped below.
                If RjRngArray(i).StopFreq < Me.xStart OrElse RjRngArray(i).StartFreq > Me.xStop Then
                    Continue For
                End If

                Dim dbStartIndex As Double = xValueToIndexValue(RjRngArray(i).StartFreq)
                Dim dbStopIndex As Double = xValueToIndexValue(RjRngArray(i).StopFreq)
                ' Ceiling for start and floor for stop keep only points inside the range: with 0
                ' to 1000 over 101 points, 155 to 342 maps to 15.5 to 34.2, so points 16 to 34.
                Dim iStartIndex As Integer = CType(Math.Ceiling(dbStartIndex), Integer)
                Dim iStopIndex As Integer = CType(Math.Floor(dbStopIndex), Integer)
                RjIdxList.Add(New Integer() {iStartIndex, iStopIndex})
            Next

            If RjIdxList.Count > 0 Then
                ' RejV stays empty when no range applies, so readers must expect a zero-length
                ' array.
                ReDim RejV(Me.TracePoints - 1)
                For i As Integer = 0 To RjIdxList.Count - 1
                    For j As Integer = RjIdxList(i)(0) To RjIdxList(i)(1)
                        ' Clips indices of ranges reaching past either end of the trace.
                        If j < 0 Or j > RejV.Length - 1 Then
                            Continue For
                        End If
                        RejV(j) = True
                    Next
                Next
            End If
        Catch ex As Exception
            ' Any exception leaves both results empty rather than half filled.
            RjIdxList.Clear()
            RejV = {}
        End Try
    End Sub

    ''' <summary>
    ''' Nearest point for xValue with halves rounded away from zero, so 155 gives 15.5 and then 16
    ''' in the example above; −1 if the conversion throws.
    ''' </summary>
    Private Function xValueToIndex(xValue As Double) As Integer
        Dim rv As Integer = -1
        Try
            rv = CType(Math.Round((xValue - xStart) / (xStop - xStart) * (TracePoints - 1), 0, MidpointRounding.AwayFromZero), Integer)
        Catch ex As Exception
        End Try
        Return rv
    End Function

    Private Function xValueToIndexValue(xValue As Double) As Double
        Dim rv As Double
        ' A zero-width trace yields NaN instead of dividing by zero.
        If xStart = xStop Then
            rv = Double.NaN
        Else
            rv = ((xValue - xStart) / (xStop - xStart) * (TracePoints - 1))
        End If
        Return rv
    End Function

    ''' <summary>
    ''' A range is used only when Valid is set and StartFreq ≤ StopFreq; note plays no part in the
    ''' index mapping.
    ''' </summary>
    Public Structure RejectRng
        Public Valid As Boolean
        Public StartFreq As Double
        Public StopFreq As Double
        Public note As String
    End Structure

End Class
