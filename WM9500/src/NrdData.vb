' Parses one comma-separated measurement record into an exposure value and four traces of
' FreqList.Points values each, then answers trace, peak and maximum queries over them. The
' constructor, the StringBuilder overload and Read all feed text to SetData, and every trace query
' reads the list it builds, so nothing returns data until a record has been accepted. Field 0 is
' the exposure, field 1 a unit code and field 2 a flag, followed by the X, Y, Z and S blocks.
' RDtoArray parses a different layout and touches no object state.
Option Compare Text

Imports System.Text
Imports System.IO
Public Class NrdData
    Public Points As Integer = FreqList.Points
    Private TraceStrValue As StringBuilder
    ''' <summary>
    ''' Cached peak index. -1 means not yet computed, and SetData resets it after each accepted
    ''' record.
    ''' </summary>
    Private IndexPeakValue As Integer = -1
    ''' <summary>
    ''' Holds the parsed fields in record order, header fields included. It is Nothing until the
    ''' first accepted record.
    ''' </summary>
    Private AllTraceValue As List(Of Double)
    Public Sub New()
        TraceStrValue = Nothing
        AllTraceValue = Nothing
    End Sub
    Public Sub New(RcvData As System.Text.StringBuilder)
        SetData(RcvData)
    End Sub

    Public Sub SetData(RcvData As System.Text.StringBuilder)
        TraceStrValue = New StringBuilder
        ' Keeps a reference to the caller's builder rather than a copy, so later changes by the
        ' caller show in TraceStr.
        TraceStrValue = RcvData
        SetData()
    End Sub

    Public Sub SetData()
        If IsNothing(TraceStrValue) Then Return
        ' Text under 270000 characters, or with fewer than Points*4+3 fields (30367 for 7591
        ' points), returns without touching the parsed values.
        If TraceStrValue.Length < 270000 Then Return
        Dim StrAryTrace As String() = TraceStrValue.ToString.Split(",")
        If StrAryTrace.Length < Points * 4 + 3 Then Return
        Dim co As Integer = 1000000
        Dim dDiv As Integer = 1000

        dDiv = 1000000
        Dim Unit As String = StrAryTrace(1)
        ' Unit is a string compared with numbers, so it is converted to a number. A code of 0
        ' gives divisor 1 and %, 1 gives 1000000 and uT, and 2 gives 1000 and mT. Other numbers
        ' keep 1000000 and the previous unit text, and non-numeric text throws.
        Select Case Unit
            Case 0
                dDiv = 1
                ExposureUnit_ = "%"
            Case 1
                dDiv = 1000000
                ExposureUnit_ = "uT"
            Case 2
                dDiv = 1000
                ExposureUnit_ = "mT"
        End Select

        ' A "dB" flag, matched without case, switches off all scaling and is then treated as flag
        ' 0 so the record is stored.
        If StrAryTrace(2) = "dB" Then
            StrAryTrace(2) = "0"
            co = 1
            dDiv = 1
        End If
        ExposureUnitCode = StrAryTrace(1)
        ' Only a zero flag stores the record. Any other value leaves the earlier trace, exposure
        ' and peak in place, though the unit text and code are already updated.
        If CInt(StrAryTrace(2)) = 0 Then
            ExposureRawStr = StrAryTrace(0)
            Exposure = CDbl(ExposureRawStr) / dDiv
            ' Every field is divided by co, which is 1000000 or 1 for dB. Example: field 0 "1500"
            ' with unit code 2 gives Exposure 1.5. The three header slots are then overwritten
            ' with the exposure and the unscaled code and flag.
            Dim Ary As Double() = Array.ConvertAll(StrAryTrace, Function(str As String) CDbl(str) / co)
            Ary(0) = Exposure
            Ary(1) = CDbl(StrAryTrace(1))
            Ary(2) = CDbl(StrAryTrace(2))
            AllTraceValue = New List(Of Double)()
            AllTraceValue.AddRange(Ary)
            IndexPeakValue = -1
        End If

    End Sub

    ''' <summary>
    ''' Copies into a fresh builder and list, so the two objects share no data afterwards. A Nothing
    ''' source trace leaves this object's own trace in place, and ExposureRawStr and
    ''' ExposureUnitCode are not copied.
    ''' </summary>
    Public Sub CopyFrom(Source As NrdData)
        If Source Is Nothing Then Exit Sub
        IndexPeakValue = Source.IndexPeakValue
        Exposure = Source.Exposure
        ExposureUnit = Source.ExposureUnit
        If IsNothing(Source.TraceStrValue) = False Then
            TraceStrValue = New StringBuilder
            TraceStrValue.Append(Source.TraceStrValue)
        End If
        If IsNothing(Source.AllTraceValue) = False Then
            AllTraceValue = New List(Of Double)()
            AllTraceValue.AddRange(Source.AllTraceValue)
        End If

    End Sub

    Private _Exposure As Double
    Private _ExposureRawStr As String
    Private ExposureUnit_ As String

    Public ExposureUnitCode As String

    Public Property Exposure() As Double
        Get
            Return _Exposure
        End Get
        Set(ByVal Value As Double)
            _Exposure = Value
        End Set
    End Property

    Public Property ExposureRawStr() As String
        Get
            Return _ExposureRawStr
        End Get
        Set(ByVal Value As String)
            _ExposureRawStr = Value
        End Set
    End Property

    Public Property ExposureUnit() As String
        Get
            Return ExposureUnit_
        End Get
        Set(ByVal Value As String)
            ExposureUnit_ = Value
        End Set
    End Property

    Public Property TraceStr As StringBuilder
        Get
            Return TraceStrValue
        End Get
        Set(value As StringBuilder)
            TraceStrValue = value
        End Set
    End Property

    Public ReadOnly Property AllTrace() As List(Of Double)
        Get
            Return AllTraceValue
        End Get
    End Property

    ''' <summary>
    ''' Axis 0, 1 and 2 pick X (field 3 on), Y (7594 on) and Z (15185 on). Any other value,
    ''' including the default 3, picks S (22776 on). GetRange returns a new list, so edits to the
    ''' result do not reach the stored data. This throws when nothing is parsed; the TraceX to
    ''' TraceS wrappers return an empty array instead.
    ''' </summary>
    Public ReadOnly Property TraceAxis(Optional Axis As Integer = 3) As List(Of Double)
        Get
            Dim AxisAry As List(Of Double)
            AxisAry = AllTraceValue.GetRange(3 + Points * 3, Points)    'S 讀值

            Select Case Axis
                Case 0
                    AxisAry = AllTraceValue.GetRange(3, Points)
                Case 1
                    AxisAry = AllTraceValue.GetRange(3 + Points * 1, Points)
                Case 2
                    AxisAry = AllTraceValue.GetRange(3 + Points * 2, Points)
            End Select
            Return AxisAry
        End Get
    End Property


    Public ReadOnly Property TraceX() As Double()
        Get
            Dim TraceA() As Double = New Double() {}
            If AllTraceValue Is Nothing = False Then
                TraceA = Me.TraceAxis(0).ToArray
            End If
            Return TraceA
        End Get

    End Property


    Public ReadOnly Property TraceY() As Double()
        Get
            Dim TraceA() As Double = New Double() {}
            If AllTraceValue Is Nothing = False Then
                TraceA = Me.TraceAxis(1).ToArray
            End If
            Return TraceA
        End Get
    End Property

    Public ReadOnly Property TraceZ() As Double()
        Get
            Dim TraceA() As Double = New Double() {}
            If AllTraceValue Is Nothing = False Then
                TraceA = Me.TraceAxis(2).ToArray
            End If
            Return TraceA
        End Get
    End Property

    Public ReadOnly Property TraceS() As Double()
        Get
            Dim TraceA() As Double = New Double() {}
            If AllTraceValue Is Nothing = False Then
                TraceA = Me.TraceAxis(3).ToArray
            End If
            Return TraceA
        End Get
    End Property

    ''' <summary>
    ''' The first result is cached and returned on later calls for any Axis; a new parse by SetData
    ''' clears it. Axis(i) selects trace i as in TraceAxis. Equal maxima keep the earlier axis and the
    ''' first index.
    ''' </summary>
    Public ReadOnly Property IndexPeak(Optional Axis() As Boolean = Nothing) As Integer
        Get
            ' Each selected axis's maximum must exceed a running value that starts at -999. If no
            ' axis is selected, the result stays -1 and is recomputed on the next call. The index
            ' is a position within one trace, 0 to Points-1.
            If IndexPeakValue = -1 AndAlso AllTraceValue IsNot Nothing Then
                Dim TrtceAxis As List(Of Double)
                Dim MaxV As Double = -999
                Dim Max As Double = -999
                If Axis Is Nothing Then
                    TrtceAxis = Me.TraceAxis(3)
                    If TrtceAxis IsNot Nothing Then
                        MaxV = TrtceAxis.Max()
                        IndexPeakValue = TrtceAxis.IndexOf(MaxV)
                    End If
                Else
                    Max = -999
                    For Pos As Integer = 0 To Axis.Length - 1
                        If Axis(Pos) Then
                            TrtceAxis = Me.TraceAxis(Pos)
                            If TrtceAxis IsNot Nothing Then
                                Max = TrtceAxis.Max()
                                If MaxV < Max Then
                                    MaxV = Max
                                    IndexPeakValue = TrtceAxis.IndexOf(MaxV)
                                End If
                            End If
                        End If
                    Next
                End If

            End If
            Return IndexPeakValue
        End Get

    End Property
    ''' <summary>
    ''' Not cached, unlike IndexPeak. Uses S by default, otherwise the largest maximum among the
    ''' selected axes. Returns -999 when nothing is parsed or no axis is selected.
    ''' </summary>
    Public ReadOnly Property Max(Optional Axis() As Boolean = Nothing) As Double
        Get
            Dim Mx As Double = -999
            If AllTraceValue Is Nothing Then Return Mx
            If Axis Is Nothing Then
                Dim TrtceAxis As List(Of Double) = Me.TraceAxis(3)
                If TrtceAxis Is Nothing Then
                    Return Mx
                End If
                Mx = TrtceAxis.Max()
            Else
                Dim TrtceAxis As List(Of Double)
                Dim AxisMax As Double = -999
                Mx = -999
                For Idx As Integer = 0 To Axis.Length - 1
                    If Axis(Idx) Then
                        TrtceAxis = Me.TraceAxis(Idx)
                        If TrtceAxis IsNot Nothing Then
                            AxisMax = TrtceAxis.Max()
                            If Mx < AxisMax Then
                                Mx = AxisMax
                            End If
                        End If
                    End If
                Next
            End If
            Return Mx
        End Get
    End Property

    Public ReadOnly Property Max(StartIndex As Integer, StopIndex As Integer, Optional Axis() As Boolean = Nothing) As Double
        Get
            Dim Mx As Double = -999
            If AllTraceValue IsNot Nothing Then
                ' The order check runs before clamping, so Stop below Start returns -999. Both
                ' ends are then clamped to 0..Points-1, and the range is inclusive. Example: Start
                ' -5 and Stop 10 scan indices 0 to 10, 11 values. Start 8000 and Stop 9000 both
                ' clamp to 7590, giving one value.
                If StopIndex >= StartIndex Then
                    If StartIndex < 0 Then StartIndex = 0
                    If StartIndex > Points - 1 Then StartIndex = Points - 1
                    If StopIndex < 0 Then StopIndex = 0
                    If StopIndex > Points - 1 Then StopIndex = Points - 1
                    Dim count As Integer = StopIndex - StartIndex + 1
                    If Axis Is Nothing Then
                        Mx = TraceAxis(3).GetRange(StartIndex, count).Max()
                    Else
                        Dim TrtceAxis As List(Of Double)
                        Dim AxisMax As Double = -999
                        Mx = -999
                        For Idx As Integer = 0 To Axis.Length - 1
                            If Axis(Idx) Then
                                TrtceAxis = Me.TraceAxis(Idx)
                                If TrtceAxis IsNot Nothing Then
                                    AxisMax = TrtceAxis.GetRange(StartIndex, count).Max()
                                    If Mx < AxisMax Then
                                        Mx = AxisMax
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
            Return Mx
        End Get
    End Property

    ''' <summary>
    ''' Takes the minimum over the whole parsed list, so the exposure, unit code and flag slots
    ''' count along with all four traces. Returns 999 when nothing is parsed.
    ''' </summary>
    Public ReadOnly Property Min() As Double
        Get
            Dim Mi As Double = 999
            If AllTraceValue Is Nothing = False Then Mi = AllTraceValue.Min
            Return Mi
        End Get
    End Property

    ''' <summary>
    ''' Saves the raw record text, not the parsed values, in the system default encoding. Returns 0
    ''' or the Err number; a Nothing trace also ends in the Catch.
    ''' </summary>
    Public Function Write(FileName As String, Optional DispError As Boolean = True) As Integer
        Write = 0           '0: Successful
        Try
            File.WriteAllText(FileName, TraceStrValue.ToString, System.Text.Encoding.Default)
        Catch ex As Exception
            Write = Err.Number
            If DispError Then MsgBox(ex.Message, vbCritical)
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 whenever the file is read, even if SetData rejected the record as too short.
    ''' Conversion exceptions from SetData, such as non-numeric fields, are caught here and returned
    ''' as the Err number.
    ''' </summary>
    Public Function Read(FileName As String, Optional DispError As Boolean = True) As Integer
        Dim Rst As Integer = 0
        Try

            Dim SB As New StringBuilder With {.Length = 0}
            SB.Append(File.ReadAllText(FileName, System.Text.Encoding.Default))
            Me.SetData(SB)

        Catch ex As Exception
            Rst = Err.Number
            If DispError Then MsgBox(ex.Message, vbCritical)
        End Try
        Return Rst
    End Function

    ''' <summary>
    ''' Parses a record laid out differently from SetData: field 1 is an alarm code and the X block
    ''' starts at field 2, so S starts at 22775. Alarm stays True when the text is missing or short,
    ''' or becomes True for a non-zero code, and the arrays are then left as they were. Exposure is
    ''' the raw field 0, while every trace value is divided by 1000000.
    ''' </summary>
    Public Sub RDtoArray(Trace As StringBuilder, ByRef Alarm As Boolean, ByRef Exposure As Double,
                             ByRef TraceX() As Double, ByRef TraceY() As Double, ByRef TraceZ() As Double, ByRef TraceS() As Double)
        Alarm = True
        If IsNothing(Trace) Then Return
        If Trace.Length < 270000 Then Return
        Dim StrAryTrace As String() = Trace.ToString.Split(",")
        Alarm = CInt(StrAryTrace(1)) <> 0

        If Alarm = True Then Return
        Exposure = CDbl(StrAryTrace(0))
        Dim Ary() As Double = Array.ConvertAll(StrAryTrace, Function(str As String) CDbl(str) / 1000000.0)
        Dim arr As ArrayList = New ArrayList(Ary)
        Dim P As Integer = FreqList.Points
        Dim StartX As Integer = 2
        Dim StartY As Integer = StartX + P
        Dim StartZ As Integer = StartX + P * 2
        Dim StartS As Integer = StartX + P * 3

        TraceX = arr.GetRange(StartX, P).ToArray(GetType(Double))
        TraceY = arr.GetRange(StartY, P).ToArray(GetType(Double))
        TraceZ = arr.GetRange(StartZ, P).ToArray(GetType(Double))
        TraceS = arr.GetRange(StartS, P).ToArray(GetType(Double))
    End Sub
End Class
