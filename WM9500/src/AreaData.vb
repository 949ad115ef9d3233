Option Compare Text

Imports System.IO
Imports System.Text
Imports Plugin.Common
Imports Plugin.Driver
Imports System.Security.Cryptography
Imports WM9500.RejectTraceInfo

''' <summary>
''' EMF XYZ data for each point inside of measurement area.
''' </summary>
Public Class AreaData

#Region "Member"
    ''' <summary>
    ''' Holds one grid scan indexed (X, Y, Z). Item is the default property, so data(x, y, z)
    ''' reads or writes a point's TraceData (ArrayTraceData).
    ''' </summary>
    Public Const FileNameResult As String = "Result.csv"
    ''' <summary>
    ''' Sentinel returned for points that are out of range or have no data. MaxMin skips values
    ''' equal to it.
    ''' </summary>
    Public Const InvalidLevel As Double = -999.0

    Private _IsTrace As Boolean
    Private _CountX As Integer
    Private _CountY As Integer
    Private _CountZ As Integer
    Private _CondInfo As ConditionInfo
    Private _CalInfo As CalibrationInfo
    Private ArrayTraceDataValue(,,) As TraceData  ' waveform data for each point inside of measurement area.
    Private MeasPosValue(,,) As Position          ' list of measurement locations inside of measurement area.
    Private CurrentIndexXValue As Integer         ' current position at X axis.
    Private CurrentIndexYValue As Integer         ' current position at Y axis.
    Private CurrentIndexZValue As Integer         ' current position at Z axis.
    Private xStart As Double
    Private xStop As Double
    Private xUnit As String
    Private xStartTitle As String
    Private xStopTitle As String
    Private _DevType As DeviceInfo.DeviceTypeIndex
    Private EltDataValue(,,) As NrdData
    Private _DispTrace As Boolean()
    Private _MapDataExps As Boolean
    Private DirectiveValue(,,) As Direction       ' list of measurement direction inside of measurement area.
    Public Const cALLTRACE = "AllTrace.csv"
    Private _ModelName As String
    Public RTI As RejectTraceInfo
    Public isTHM1176 As Boolean
    Public Axis As String
    Public Method As String
    Public TraceMaster As ITraceWindow
#End Region

#Region "Property"

    Public Property IsTrace() As Boolean
        Get
            Return _IsTrace
        End Get
        Set(ByVal value As Boolean)
            _IsTrace = value
        End Set
    End Property

    Public Property CountX() As Integer
        Get
            Return _CountX
        End Get
        Set(ByVal value As Integer)
            _CountX = value
        End Set
    End Property

    Public Property CountY() As Integer
        Get
            Return _CountY
        End Get
        Set(ByVal value As Integer)
            _CountY = value
        End Set
    End Property

    Public Property CountZ() As Integer
        Get
            Return _CountZ
        End Get
        Set(ByVal value As Integer)
            _CountZ = value
        End Set
    End Property

    Public Property CondInfo() As ConditionInfo
        Get
            Return _CondInfo
        End Get
        Set(ByVal value As ConditionInfo)
            _CondInfo = value
        End Set
    End Property

    Public Property CalInfo() As CalibrationInfo
        Get
            Return _CalInfo
        End Get
        Set(ByVal value As CalibrationInfo)
            _CalInfo = value
        End Set
    End Property

    Public Property DevType() As DeviceInfo.DeviceTypeIndex
        Get
            Return _DevType
        End Get
        Set(ByVal value As DeviceInfo.DeviceTypeIndex)
            _DevType = value
        End Set
    End Property

    Public Property DispTrace() As Boolean()
        Get
            Return _DispTrace
        End Get
        Set(ByVal value As Boolean())
            _DispTrace = value
        End Set
    End Property

    Public Property MapDataExps() As Boolean
        Get
            Return _MapDataExps
        End Get
        Set(ByVal value As Boolean)
            _MapDataExps = value
        End Set
    End Property

    Public Property ModelName() As String
        Get
            Return _ModelName
        End Get
        Set(ByVal value As String)
            _ModelName = value
        End Set
    End Property

    Public Property ArrayTraceData() As TraceData(,,)
        Get
            Return ArrayTraceDataValue
        End Get
        Set(ByVal value As TraceData(,,))
            ArrayTraceDataValue = value
        End Set
    End Property

    Public Property MeasPos() As Position(,,)
        Get
            Return MeasPosValue
        End Get
        Set(ByVal value As Position(,,))
            MeasPosValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the measurement position of the specified index point.
    ''' </summary>
    Public Function GetMeasPos(ByVal NX As Integer, ByVal NY As Integer, ByVal NZ As Integer) As Position
        ' Returns Nothing for indexes outside the grid and for points whose position was never
        ' set.
        Dim ret As Position = Nothing
        If CheckDataIndex(NX, NY, NZ) Then
            ret = MeasPosValue(NX, NY, NZ)
        End If
        Return ret
    End Function

    Public Property ArrayTraceData(ByVal X As Integer, ByVal Y As Integer, ByVal Z As Integer) As TraceData
        Get
            Return ArrayTraceDataValue(X, Y, Z)
        End Get
        Set(ByVal value As TraceData)
            ArrayTraceDataValue(X, Y, Z) = value
        End Set
    End Property
    Default Public Property Item(ByVal X As Integer, ByVal Y As Integer, ByVal Z As Integer) As TraceData
        Get
            Return ArrayTraceData(X, Y, Z)
        End Get
        Set(ByVal value As TraceData)
            ArrayTraceData(X, Y, Z) = value
        End Set
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return CountZ * CountX * CountY
        End Get
    End Property

    ''' <summary>
    ''' Gets the peak level of the specified index point.
    ''' </summary>
    Public ReadOnly Property PeakLevel(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer, ByVal TraceIndex1 As Integer, ByVal TraceIndex2 As Integer) As Double
        Get
            ' Returns InvalidLevel for out-of-range indexes, missing data, or an SA
            ' TraceMaster of an unhandled type.
            Dim dblVal As Double = InvalidLevel
            If Not CheckDataIndex(IndexX, IndexY, IndexZ) Then
                Return dblVal
            ElseIf isTHM1176 Then
                If ArrayTraceDataValue(IndexX, IndexY, IndexZ) Is Nothing Then
                    Return InvalidLevel
                Else
                    ' For the THM1176 path the level depends on the current Axis and Method
                    ' strings.
                    Return ArrayTraceDataValue(IndexX, IndexY, IndexZ).THMValue(Axis, Method)
                End If
            Else
                If DevType = DeviceInfo.DeviceTypeIndex.Sa Then
                    Dim TraceD As TraceData = GetTrace(IndexX, IndexY, IndexZ)
                    ' Both type checks run independently. A TraceMaster that matches neither
                    ' leaves dblVal as InvalidLevel.
                    If Not IsNothing(TraceD) AndAlso TraceMaster IsNot Nothing Then
                        If TypeOf TraceMaster Is TraceWindowNardaEHP50F Then
                            dblVal = DirectCast(TraceMaster, TraceWindowNardaEHP50F).GetPeakValue(TraceD.ListTrace.ToArray)
                        End If
                        If TypeOf TraceMaster Is TraceWindowSa Then
                            dblVal = DirectCast(TraceMaster, TraceWindowSa).GetPeakValue(TraceD.ListTrace.ToArray)
                        End If
                    End If
                Else
                    Dim NrdD As NrdData = GetTraceNrd(IndexX, IndexY, IndexZ)
                    If Not IsNothing(NrdD) Then
                        ' MapDataExps selects the stored exposure instead of the trace maximum
                        ' over the given trace range and DispTrace flags.
                        If MapDataExps Then
                            dblVal = NrdD.Exposure
                        Else
                            dblVal = NrdD.Max(TraceIndex1, TraceIndex2, DispTrace)
                        End If
                    End If
                End If
                Return dblVal
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets maximum and minimum peak levels inside of measurement area.
    ''' </summary>
    ''' <returns>Array of {maximum, minimum}.</returns>
    Public ReadOnly Property MaxMin(ByVal TraceIndex1 As Integer, ByVal TraceIndex2 As Integer) As Double()
        Get
            ' The limits start at -999 and 999. When no point has a valid level, the result is
            ' {-999, 999}.
            Dim dbMax As Double = InvalidLevel
            Dim dbMin As Double = 999.0
            For idxZ As Integer = 0 To CountZ - 1
                For idxY As Integer = 0 To CountY - 1
                    For idxX As Integer = 0 To CountX - 1
                        Dim val As Double = PeakLevel(idxX, idxY, idxZ, TraceIndex1, TraceIndex2)
                        If val <> InvalidLevel Then
                            If val > dbMax Then
                                dbMax = val
                            End If
                            If val < dbMin Then
                                dbMin = val
                            End If
                        End If
                    Next
                Next
            Next
            Return New Double() {dbMax, dbMin}
        End Get
    End Property

    Public Property CurrentIndexX() As Integer
        Get
            Return CurrentIndexXValue
        End Get
        Set(ByVal value As Integer)
            CurrentIndexXValue = value
        End Set
    End Property

    Public Property CurrentIndexY() As Integer
        Get
            Return CurrentIndexYValue
        End Get
        Set(ByVal value As Integer)
            CurrentIndexYValue = value
        End Set
    End Property

    Public Property CurrentIndexZ() As Integer
        Get
            Return CurrentIndexZValue
        End Get
        Set(ByVal value As Integer)
            CurrentIndexZValue = value
        End Set
    End Property

    Public Property CurrentIndex(ByVal Axis3 As AreaInfo.AxisType) As Integer
        Get
            Dim nIndex As Integer = 0
            ' An axis outside X, Y and Z reads as 0. Setting it is ignored.
            Select Case Axis3
                Case AreaInfo.AxisType.X
                    nIndex = CurrentIndexXValue
                Case AreaInfo.AxisType.Y
                    nIndex = CurrentIndexYValue
                Case AreaInfo.AxisType.Z
                    nIndex = CurrentIndexZValue
            End Select
            Return nIndex
        End Get
        Set(ByVal value As Integer)
            Select Case Axis3
                Case AreaInfo.AxisType.X
                    CurrentIndexXValue = value
                Case AreaInfo.AxisType.Y
                    CurrentIndexYValue = value
                Case AreaInfo.AxisType.Z
                    CurrentIndexZValue = value
            End Select
        End Set
    End Property
#End Region

#Region "Create instance"

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New()
        IsTrace = True
        CondInfo = New ConditionInfo
        CalInfo = New CalibrationInfo
        DevType = DeviceInfo.DeviceTypeIndex.None
        DispTrace = New Boolean() {False, False, False, True}
        RTI = New RejectTraceInfo
        isTHM1176 = False
        Axis = "B"
        Method = "Raw"
        TraceMaster = Nothing
        ' Clear must run after CalInfo and RTI are created, since it clears both.
        Clear()
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="Xnum">Number of points on X axis.</param>
    ''' <param name="Ynum">Number of points on Y axis.</param>
    ''' <param name="Znum">Number of points on Z axis.</param>
    Public Sub New(ByVal Xnum As Integer, ByVal Ynum As Integer, ByVal Znum As Integer)
        IsTrace = True
        CondInfo = New ConditionInfo
        CalInfo = New CalibrationInfo
        DevType = DeviceInfo.DeviceTypeIndex.None
        DispTrace = New Boolean() {False, False, False, True}
        RTI = New RejectTraceInfo
        isTHM1176 = False
        Axis = "B"
        Method = "Raw"
        TraceMaster = Nothing
        Allocate(Xnum, Ynum, Znum)
    End Sub

    ''' <summary>
    ''' Creates a new instance equals with specified object.
    ''' </summary>
    ''' <param name="Data">Original object.</param>
    Public Sub New(ByVal Data As AreaData)
        IsTrace = True
        CondInfo = New ConditionInfo
        CalInfo = New CalibrationInfo
        DevType = DeviceInfo.DeviceTypeIndex.None
        DispTrace = New Boolean() {False, False, False, True}
        RTI = New RejectTraceInfo
        isTHM1176 = False
        Axis = "B"
        Method = "Raw"
        TraceMaster = Nothing
        ' The copy starts with a fresh grid of the source's size. DispTrace, IsTrace,
        ' MapDataExps, ModelName and TraceMaster are not copied and keep the defaults set
        ' above.
        Me.Clear()
        Me.Allocate(Data.CountX, Data.CountY, Data.CountZ)
        ' TraceMaster is still Nothing here, so SetCondInfo never takes the EHP-50F branch
        ' during a copy.
        SetCondInfo(Data.CondInfo)
        SetCalInfo(Data.CalInfo)
        DevType = Data.DevType
        For idxX As Integer = 0 To CountX - 1
            For idxY As Integer = 0 To CountY - 1
                For idxZ As Integer = 0 To CountZ - 1
                    Dim MesPos = Data.MeasPos(idxX, idxY, idxZ)
                    If DevType = DeviceInfo.DeviceTypeIndex.Sa Then
                        Dim dblVal = Data.GetTrace(idxX, idxY, idxZ)
                        ' This overload stores the TraceData object as given, so the copy and
                        ' the source share trace objects. Each call also moves the current
                        ' index to this point.
                        SetData(idxX, idxY, idxZ, MesPos, dblVal)
                        SetDirect(idxX, idxY, idxZ, Data.GetMeasDirect(idxX, idxY, idxZ))
                    Else
                        If Data.MeasPos(idxX, idxY, idxZ) IsNot Nothing Then
                            MeasPosValue(idxX, idxY, idxZ) = New Position(Data.MeasPos(idxX, idxY, idxZ))
                        End If
                        If Data.EltDataValue(idxX, idxY, idxZ) IsNot Nothing Then
                            EltDataValue(idxX, idxY, idxZ) = New NrdData
                            EltDataValue(idxX, idxY, idxZ).CopyFrom(Data.EltDataValue(idxX, idxY, idxZ))
                        End If
                    End If
                Next
            Next
        Next
        ' RTI is rebuilt from the source after the loops, replacing the empty instance created
        ' above.
        RTI = New RejectTraceInfo(Data.RTI)
        isTHM1176 = Data.isTHM1176
        Axis = Data.Axis
        Method = Data.Method
    End Sub
#End Region

#Region "Instance Management"


    ''' <summary>
    ''' Clears all of variables in this object.
    ''' </summary>
    Public Sub Clear()
        ' Upper bounds of -1 create empty arrays rather than Nothing, so loops and bound
        ' checks still work after Clear.
        MeasPosValue = New Position(-1, -1, -1) {}  ' allocate array variable.
        xStart = 0.0
        xStop = 0.0
        ArrayTraceDataValue = New TraceData(-1, -1, -1) {}   ' allocate array variable.
        EltDataValue = New NrdData(-1, -1, -1) {}   ' allocate array variable.
        CountX = 0
        ' CountY stays 1 after Clear, but CountX and CountZ are 0, so Count is 0 and
        ' CheckDataIndex rejects every index.
        CountY = 1
        CountZ = 0
        CurrentIndexXValue = 0
        CurrentIndexYValue = 0
        CurrentIndexZValue = 0
        ' CalInfo and RTI must already exist because Clear calls into them. The constructors
        ' create both before calling Clear.
        CalInfo.Clear()
        DirectiveValue = New Direction(-1, -1, -1) {} ' allocate array variable.
        RTI.Clear()
        isTHM1176 = False
        Axis = "B"
        Method = "Raw"
    End Sub

    Public Sub ClearIndex()
        CurrentIndexXValue = 0
        CurrentIndexYValue = 0
        CurrentIndexZValue = 0
    End Sub

    ''' <summary>
    ''' Allocate variables in this class. They should be called before using class variables.
    ''' </summary>
    ''' <param name="Xnum">Number of points on X axis.</param>
    ''' <param name="Ynum">Number of points on Y axis.</param>
    ''' <param name="Znum">Number of points on Z axis.</param>
    Public Sub Allocate(ByVal Xnum As Integer, ByVal Ynum As Integer, ByVal Znum As Integer)
        ' Reallocating discards all stored positions, traces, exposure data and directions. A
        ' count of 0 on any axis gives an empty grid.
        MeasPosValue = New Position(Xnum - 1, Ynum - 1, Znum - 1) {}  ' allocate array variable.
        ArrayTraceDataValue = New TraceData(Xnum - 1, Ynum - 1, Znum - 1) {}  ' allocate array variable.
        EltDataValue = New NrdData(Xnum - 1, Ynum - 1, Znum - 1) {}    ' allocate array variable.
        CountX = Xnum
        CountY = Ynum
        CountZ = Znum
        CurrentIndexXValue = 0
        CurrentIndexYValue = 0
        CurrentIndexZValue = 0
        DirectiveValue = New Direction(Xnum - 1, Ynum - 1, Znum - 1) {} ' allocate array variable.
    End Sub
#End Region

#Region "Set/Get Data"


    ''' <summary>
    ''' Sets data for the specified index point.
    ''' </summary>
    ''' <param name="IndexX">Index point of x axis axis.</param>
    ''' <param name="IndexY">Index point of y axis.</param>
    ''' <param name="IndexZ">Index point of z axis.</param>
    ''' <param name="MeasPos">Measurement position (X,Y,Z).</param>
    ''' <param name="Value">Data for the index point.</param>
    Public Sub SetData(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer, ByVal MeasPos As Position, ByVal Value As List(Of Double))
        MeasPosValue(IndexX, IndexY, IndexZ) = New Position(MeasPos)       ' copy object.
        ArrayTraceDataValue(IndexX, IndexY, IndexZ) = New TraceData(Value) ' copy value array.
        ' Storing a point makes it the current index, so the current index follows the last
        ' point written.
        CurrentIndexXValue = IndexX                      ' set current index X position.
        CurrentIndexYValue = IndexY                      ' set current index Y position.
        CurrentIndexZValue = IndexZ                      ' set current index Z position.
    End Sub

    Public Sub SetData(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer, ByVal MeasPos As Position, ByVal Trace As TraceData)
        MeasPosValue(IndexX, IndexY, IndexZ) = New Position(MeasPos)       ' copy object.
        ArrayTraceDataValue(IndexX, IndexY, IndexZ) = Trace ' copy value array.
        CurrentIndexXValue = IndexX                      ' set current index X position.
        CurrentIndexYValue = IndexY                      ' set current index Y position.
        CurrentIndexZValue = IndexZ                      ' set current index Z position.
    End Sub

    Public Sub SetDataNrd(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer, ByVal MeasPos As Position, ByVal Exposure As Double)
        ' A Nothing position stores nothing and leaves the current index unchanged.
        If MeasPos Is Nothing Then Exit Sub
        MeasPosValue(IndexX, IndexY, IndexZ) = New Position(MeasPos)       ' copy object.
        ' This replaces any existing NrdData with a new object that holds only the exposure
        ' level.
        EltDataValue(IndexX, IndexY, IndexZ) = New NrdData With {.Exposure = Exposure} ' copy value array.
        CurrentIndexXValue = IndexX                      ' set current index X position.
        CurrentIndexYValue = IndexY                      ' set current index Y position.
        CurrentIndexZValue = IndexZ                      ' set current index Z position.
    End Sub

    Public Sub SetTraceNrd(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer, ByVal MeasPos As Position, ByVal RcvData As NrdData)
        If MeasPos IsNot Nothing Then MeasPosValue(IndexX, IndexY, IndexZ) = New Position(MeasPos)  ' copy object if not nothing.
        ' Without received data only the position is updated. The current index and IsTrace
        ' change only when data is stored.
        If RcvData IsNot Nothing Then
            If EltDataValue(IndexX, IndexY, IndexZ) Is Nothing Then EltDataValue(IndexX, IndexY, IndexZ) = New NrdData
            EltDataValue(IndexX, IndexY, IndexZ).CopyFrom(RcvData)
            CurrentIndexXValue = IndexX                      ' set current index X position.
            CurrentIndexYValue = IndexY                      ' set current index Y position.
            CurrentIndexZValue = IndexZ                      ' set current index Z position.
            IsTrace = True
        End If
    End Sub

    ''' <summary>
    ''' Gets a list of waveform data for specified index point.
    ''' </summary>
    ''' <param name="IndexX">Index point of X axis.</param>
    ''' <param name="IndexY">Index point of y axis.</param>
    ''' <param name="IndexZ">Index point of z axis.</param>
    ''' <returns></returns>
    ''' <remarks>If there is no value, it returns Nothing.</remarks>
    Public Function GetTraceNrd(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer) As NrdData
        ' An out-of-range index raises inside the Try and returns Nothing instead of throwing.
        Try
            Return EltDataValue(IndexX, IndexY, IndexZ)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets condition parameters.
    ''' </summary>
    ''' <param name="info">Condition parameters.</param>
    ''' <remarks>Waveform data and EMF XYZ data may be cleared inside of this object.</remarks>
    Public Sub SetCondInfo(ByVal info As ConditionInfo)
        CondInfo.CopyFrom(info)
        ' Equal start and stop frequencies mean a zero-span sweep, so the x axis becomes time
        ' from 0 to SweepTimeS seconds.
        If CondInfo.SaParam.FreqStartHz = CondInfo.SaParam.FreqStopHz Then
            xStart = 0.0
            xStop = CondInfo.SaParam.SweepTimeS
            xUnit = "s"
            xStartTitle = "Start"
            xStopTitle = "Stop"
        Else
            xStart = CondInfo.SaParam.FreqStartHz
            xStop = CondInfo.SaParam.FreqStopHz
            xUnit = "Hz"
            xStartTitle = "FreqStart"
            xStopTitle = "FreqStop"
        End If
        If CondInfo.SaParam.SaModelName = "Narda EHP-50F" AndAlso TraceMaster IsNot Nothing Then
            ' DirectCast throws InvalidCastException if TraceMaster is set but is not a
            ' TraceWindowNardaEHP50F.
            Dim TraceWin = DirectCast(TraceMaster, TraceWindowNardaEHP50F)
            xStart = TraceWin.MultiObjFunc("xStart", Nothing)
            xStop = TraceWin.MultiObjFunc("xStop", Nothing)
            xUnit = TraceWin.MultiObjFunc("xUnit", Nothing)
            xStartTitle = TraceWin.MultiObjFunc("xStartTitle", Nothing)
            xStopTitle = TraceWin.MultiObjFunc("xStopTitle", Nothing)
        End If
    End Sub

    Public Sub SetCalInfo(ByVal info As CalibrationInfo)
        CalInfo.CopyFrom(info)
    End Sub

    Public Sub SetData(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer, ByVal MeasPos As Position, ByVal Value As Double())
        SetData(IndexX, IndexY, IndexZ, MeasPos, Value.ToList)
    End Sub

    Public Function CreateFileName(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer) As String
        ' Each index is zero-padded to four digits. For example, (3, 12, 0) gives
        ' "X0003Y0012Z0000.csv".
        CreateFileName = $"X{IndexX:0000}Y{IndexY:0000}Z{IndexZ:0000}.csv"
    End Function
#End Region

#Region "Read/Write Files"


    ''' <summary>
    ''' Reads all of waveform data in the specified folder.
    ''' </summary>
    ''' <param name="Path">Folder path.</param>
    ''' <param name="Cond">Condition parameters.</param>
    ''' <param name="ProgBar">Progress bar object. If specified, reading progress will be displayed.</param>
    ''' <param name="ClearFlag">Waveform data will be cleared before reading if its value is True.</param>
    ''' <returns>Number of errors.</returns>
    ''' <remarks>Waveform data for each point will be read from the file specified with a name "XXXXYYYYZZZZ.csv".<br/>
    ''' Each file will has waveform data for one point. No other file will be added.</remarks>
    Public Function ReadTraces(ByVal Path As String, ByVal Cond As ConditionInfo, Optional ByVal ProgBar As ProgressBar = Nothing, Optional ByVal ClearFlag As Boolean = True) As Integer
        Dim NewTrace As TraceData
        ' ReadAllTracesData returns 0 on success and -1 on failure. Here 0 converts to False,
        ' so the per-point files are read only when AllTrace.csv is missing or cannot be read.
        ' On success the block is skipped and the function returns its default of 0, keeping
        ' the data loaded from AllTrace.csv. An empty AllTrace.csv also returns 0 and takes
        ' this path. AllTrace.csv holds no field tester traces: those come from the per-point files.
        Dim ret = ReadAllTracesData(Path, ProgBar)
        If ret OrElse DevType <> DeviceInfo.DeviceTypeIndex.Sa Then
            Dim cnt As Integer = 0
            If ProgBar IsNot Nothing Then ProgBar.Value = 0

            ' determine number of total files in the folder.
            Dim NumTotal As Integer = Cond.Area.CountTotal
            If NumTotal = 0 Then Return 0

            ' read all of files in the folder; field tester data keeps the Result.csv positions.
            ClearFlag = ClearFlag OrElse DevType = DeviceInfo.DeviceTypeIndex.Sa
            If ClearFlag Then
                Clear()    ' clear current data.
                Dim nRecvCountX As Integer = Cond.Area.CountX
                Dim nRecvCountY As Integer = Cond.Area.CountY
                Dim nRecvCountZ As Integer = Cond.Area.CountZ
                Allocate(nRecvCountX, nRecvCountY, nRecvCountZ)      ' allocate variables.
            End If
            Dim nCount As Integer = 0
            For idxZ As Integer = 0 To CountZ - 1
                For idxY As Integer = 0 To CountY - 1
                    For idxX As Integer = 0 To CountX - 1
                        If CheckDataIndex(idxX, idxY, idxZ) Then
                            nCount += 1
                            ' Progress is the share of visited points, capped at 100. For
                            ' example, point 5 of 20 shows 25. NumTotal comes from Cond.Area
                            ' and can differ from the allocated grid size, hence the cap.
                            If ProgBar IsNot Nothing Then ProgBar.Value = CInt(Math.Min(nCount / NumTotal * 100.0, 100.0))
                            Dim FileName As String = CreateFileName(idxX, idxY, idxZ)

                            Dim strFile As String = $"{Path}\{FileName}"  ' create full path file name.

                            ' A missing per-point file is skipped and not counted as an error.
                            If IO.File.Exists(strFile) Then
                                If DevType = DeviceInfo.DeviceTypeIndex.Sa Then
                                    NewTrace = New TraceData  ' create a new object.
                                    ' TraceData.Read returns 0 on success. Any other result
                                    ' counts one error, and the point keeps Nothing.
                                    If NewTrace.Read(strFile, False) = 0 Then
                                        ArrayTraceDataValue(idxX, idxY, idxZ) = NewTrace        ' copy object.
                                    Else
                                        cnt += 1    ' error with reading the file.
                                    End If
                                Else
                                    Try
                                        Dim strbText As New StringBuilder
                                        ' The whole file is parsed into a new NrdData first,
                                        ' then copied into the grid slot. A parse failure is
                                        ' logged and counted without changing the slot.
                                        strbText.Append(IO.File.ReadAllText(strFile, Encoding.Default))
                                        Dim actData = New NrdData(strbText)
                                        If EltDataValue(idxX, idxY, idxZ) Is Nothing Then EltDataValue(idxX, idxY, idxZ) = New NrdData
                                        EltDataValue(idxX, idxY, idxZ).CopyFrom(actData)
                                    Catch ex As Exception
                                        ' Can't open the file
                                        Logging.LogError(ex)
                                        cnt += 1
                                    End Try
                                End If
                            End If
                        End If
                    Next

                    ' DoEvents runs once per Y row so the form keeps repainting during long
                    ' reads. UI events can run between rows.
                    System.Windows.Forms.Application.DoEvents()
                Next
            Next
            ReadTraces = cnt
        End If
    End Function

    Public Function ExportAllTracesCsv(Path As String, strUnit As String, Optional ByVal ProgBar As ProgressBar = Nothing) As Integer
        Dim cnt As Integer = 0
        If ProgBar IsNot Nothing Then ProgBar.Value = 0
        Dim NumTotal As Integer = CondInfo.Area.CountTotal
        If NumTotal = 0 Then Return 0

        Dim TypeOfAwrite As Integer = 0
        ' The writer is chosen by model name. NBM models write one combined file and return at
        ' once.
        If CondInfo.SaParam.SaModelName.Contains("7904") Then
            TypeOfAwrite = 1
        ElseIf CondInfo.SaParam.SaModelName.Contains("NRA-") Then
            TypeOfAwrite = 2
        ElseIf CondInfo.SaParam.SaModelName.Contains("NBM-") Then
            Return ExportTraceCsvNBM(Path, strUnit)
        ElseIf Me.CondInfo.SaParam.SaModelName = "Narda EHP-50F" Then
            TypeOfAwrite = 3
        End If
        ' The instrument kind overrides any name match and forces the 7904 layout.
        If InstUnit.Kind = InstUnit.iKind.ELTw7904 Then TypeOfAwrite = 1

        Dim strPrevStatus As String = FormMain.StatusLabelMsg.Text
        Dim nCount As Integer = 0
        For idxX As Integer = 0 To CountX - 1
            For idxY As Integer = 0 To CountY - 1
                For idxZ = 0 To CountZ - 1
                    nCount += 1
                    If ProgBar IsNot Nothing Then ProgBar.Value = CInt(Math.Min(nCount / NumTotal * 100.0, 100.0))
                    If ProgBar Is Nothing Then
                        ' Without a progress bar, progress is shown in the main form's status
                        ' label. The previous text is restored after the loop.
                        FormMain.StatusLabelMsg.Text = "OutPut CSV [" + nCount.ToString + " / " + NumTotal.ToString + "]"
                        FormMain.StatusStrip.Refresh()
                    End If
                    Dim FileName As String = CreateFileName(idxX, idxY, idxZ)

                    Dim strFile As String = IO.Path.Combine(Path, FileName)

                    Dim ret As Integer = 0
                    Select Case TypeOfAwrite
                        Case 0
                            ret = ExportTraceCsv(strFile, idxX, idxY, idxZ, strUnit)
                        Case 1
                            ret = ExportTraceCsvNrd(strFile, idxX, idxY, idxZ)
                        Case 2
                            ret = ExportTraceCsvNRA(strFile, idxX, idxY, idxZ, strUnit)
                        Case 3
                            If TraceMaster IsNot Nothing Then
                                Dim NewTrace = ArrayTraceDataValue(idxX, idxY, idxZ)
                                If IsNothing(NewTrace) = False Then
                                    DirectCast(TraceMaster, TraceWindowNardaEHP50F).ExportTraceCsv(strFile, NewTrace.ListTrace.ToArray)
                                End If
                            End If
                    End Select
                    ' Any nonzero error number from a point's writer makes the overall result
                    ' -1. Failures in the EHP-50F branch are not reflected in ret.
                    If ret Then cnt = -1    ' error with writing the file.
                Next idxZ
                System.Windows.Forms.Application.DoEvents()
            Next
        Next
        FormMain.StatusLabelMsg.Text = strPrevStatus

        Return cnt
    End Function

    Public Function ExportTraceCsv(filepath As String, x As Integer, y As Integer, z As Integer, unit As String)
        Dim actRet As Integer = 0
        Dim sw As IO.StreamWriter = Nothing

        Dim NewTrace = ArrayTraceDataValue(x, y, z)
        ' A point without a trace returns 0 and writes no file.
        If IsNothing(NewTrace) Then Return actRet

        Try

            sw = New IO.StreamWriter(filepath, False, System.Text.Encoding.Default)
            ' Numbers are formatted with the current culture, the same culture Double.Parse
            ' uses when these files are read back.
            sw.WriteLine("{0},{1},{2}", xStartTitle, xStart, xUnit)
            sw.WriteLine("{0},{1},{2}", xStopTitle, xStop, xUnit)
            sw.WriteLine()
            sw.WriteLine("[{0}],[{1}]", xUnit, unit)
            Dim strUnit As String = CondInfo.SaParam.YaxisUnit
            For i As Integer = 0 To NewTrace.Count - 1
                ' In VB, / is floating-point division, so i / (Count - 1) is not truncated. For
                ' example, with 5 samples over 0 to 100 Hz the x values are 0, 25, 50, 75 and 100.
                Dim x_New As Double = xStart + ((xStop - xStart) * (i / Math.Max(NewTrace.Count - 1, 1)))
                ' Samples are stored in the SA's y-axis unit and converted to the requested
                ' unit on output.
                Dim y_New As Double = NoiseUnit.ConvertPowerUnit(NewTrace.ListTrace(i), strUnit, unit)
                sw.WriteLine("{0},{1}", x_New, y_New)
            Next
            sw.Close()
            sw = Nothing
        Catch ex As Exception
            actRet = Err.Number ' retrieves return value.
        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try
        Return actRet

    End Function

    Public Function ExportTraceCsvNrd(filepath As String, x As Integer, y As Integer, z As Integer)
        Dim actRet As Integer = 0
        Dim sw As IO.StreamWriter = Nothing

        Dim NewTrace = GetTraceNrd(x, y, z)
        If IsNothing(NewTrace) Then Return actRet

        Try

            sw = New IO.StreamWriter(filepath, False, System.Text.Encoding.Default)
            Dim ExpUnit As String = "%"
            ' An exposure unit of "%" is kept. Any other unit is written as T.
            If NewTrace.ExposureUnit <> "%" Then ExpUnit = "T"
            sw.WriteLine("Value,{0},[{1}]", NewTrace.Exposure, ExpUnit)
            sw.WriteLine()
            sw.WriteLine("[Hz],X[T],Y[T],Z[T],Composed[T]")

            For i As Integer = 0 To NewTrace.Points - 1
                ' Frequencies come from FreqList by sample index, not from the sweep range
                ' fields.
                Dim FreqHz As Double = FreqList.Idx2FreqHz(i)
                Dim TraceX As Double = NewTrace.TraceX(i)
                Dim TraceY As Double = NewTrace.TraceY(i)
                Dim TraceZ As Double = NewTrace.TraceZ(i)
                Dim TraceS As Double = NewTrace.TraceS(i)
                sw.WriteLine("{0},{1},{2},{3},{4}", FreqHz, TraceX, TraceY, TraceZ, TraceS)
            Next
            sw.Close()
            sw = Nothing
        Catch ex As Exception
            actRet = Err.Number ' retrieves return value.
        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try
        Return actRet

    End Function

    Public Function ExportTraceCsvNRA(filepath As String, x As Integer, y As Integer, z As Integer, unit As String)
        Dim actRet As Integer = 0
        Dim sw As IO.StreamWriter = Nothing
        Dim NewTrace = ArrayTraceDataValue(x, y, z)
        If IsNothing(NewTrace) Then Return actRet
        Try

            sw = New IO.StreamWriter(filepath, False, System.Text.Encoding.Default)
            sw.WriteLine("{0},{1},{2}", xStartTitle, xStart, xUnit)
            sw.WriteLine("{0},{1},{2}", xStopTitle, xStop, xUnit)
            sw.WriteLine()
            sw.WriteLine("[{0}],[{1}]", xUnit, unit)
            For i As Integer = 0 To NewTrace.Count - 1
                Dim x_New As Double = xStart + ((xStop - xStart) * (i / Math.Max(NewTrace.Count - 1, 1)))
                ' Unlike ExportTraceCsv, values are written without unit conversion, while the
                ' header still shows the requested unit.
                sw.WriteLine("{0},{1}", x_New, NewTrace.ListTrace(i))
            Next
            sw.Close()
            sw = Nothing
        Catch ex As Exception
            actRet = Err.Number ' retrieves return value.
        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try
        Return actRet
    End Function

    Public Function ExportTraceCsvNBM(path As String, strUnit As String)
        Dim actRet As Integer = 0
        Dim strUnitSa As String = CondInfo.SaParam.DefParamValue("Unit")
        Dim filepath As String = IO.Path.Combine(path, "AllData.csv")
        Try
            Dim sw As New IO.StreamWriter(filepath, False, System.Text.Encoding.Default)
            ' The format uses only argument {1}, so the header shows strUnit and xUnit does
            ' not appear. The columns are ordered Y, X, Z.
            sw.WriteLine("Y,X,Z,Data[{1}]", xUnit, strUnit)
            For idxY As Integer = 0 To CountY - 1
                For idxX As Integer = 0 To CountX - 1
                    For idxZ As Integer = 0 To CountZ - 1
                        Dim NewTrace = ArrayTraceDataValue(idxX, idxY, idxZ)
                        If IsNothing(NewTrace) = False Then
                            ' Only the first sample of each trace is exported and converted
                            ' from the instrument's unit.
                            Dim x_New As Double = NoiseUnit.ConvertUnitNBM(NewTrace.ListTrace(0), strUnitSa, strUnit)
                            sw.WriteLine("{0},{1},{2},{3}", idxY, idxX, idxZ, x_New)
                        End If
                    Next
                    System.Windows.Forms.Application.DoEvents()
                Next
            Next
            sw.Close()
            sw = Nothing
        Catch ex As Exception
            actRet = Err.Number ' retrieves return value.
        End Try
        Return actRet
    End Function


    ''' <summary>
    ''' Writes result file.
    ''' </summary>
    ''' <param name="PathData">Folder path to write.</param>
    ''' <returns></returns>
    ''' <remarks>Results information will be written to a file with a name "Result.csv". It also has EMF XYZ data for each point.
    ''' And waveform data for each point will be written to a file with a name of "XXXXYYYYZZZZ.csv".</remarks>
    Public Function WriteResult(ByVal PathData As String) As Integer
        Dim actStrm As StreamWriter = Nothing ' stream object for file.
        Dim nRet = 0                        ' default value of return value = 0.
        Try
            ' Result.csv layout is a [Tag] header and a blank line, then the condition
            ' section, then the [Data] section from WriteData.
            Dim FullPath As String = Path.Combine(PathData, FileNameResult)  ' create full path of file name.
            actStrm = New StreamWriter(FullPath, False, System.Text.Encoding.Default)
            actStrm.WriteLine("[Tag]")
            actStrm.WriteLine("")
            CondInfo.WriteExceptTag(actStrm)  ' write condition parameters except SA parameters.
            WriteData(actStrm)                ' write EMF XYZ data.
        Catch ex As Exception
            nRet = Err.Number   ' retrieves return value.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If actStrm IsNot Nothing Then
                actStrm.Close()
            End If
        End Try
        ' Calibration data is written even if Result.csv failed, and its errors are ignored.
        ' The return value reflects only Result.csv.
        Try
            WriteCalInfo(PathData)   ' write correction parameters.
        Catch
        End Try

        Return nRet
    End Function
#End Region

#Region "Write file"


    ''' <summary>
    ''' Writes EMF XYZ data to the file.
    ''' </summary>
    ''' <param name="Strm">Stream object for file.</param>
    Public Sub WriteData(ByVal Strm As StreamWriter)
        Strm.WriteLine("[Data]")
        If DevType = DeviceInfo.DeviceTypeIndex.Sa Then
            Dim strUnit = CondInfo.SaParam.YaxisUnit
            If CondInfo.SaParam.SaModelName.Contains("NBM-520") Then
                ' This assignment changes the xUnit field, not a local. Later CSV exports from
                ' this object also label their x column "--".
                xUnit = "--"
                strUnit = CondInfo.SaParam.DefParamValue("Unit")
            End If
            If CondInfo.SaParam.SaModelName = "Narda EHP-50F" Then
                ' This requires TraceMaster to be set. Otherwise reading StrUnit throws and
                ' the Catch in WriteResult reports it.
                strUnit = TraceMaster.StrUnit
            End If
            Strm.WriteLine("# Number,X,Y,Z,xValue[{0}],Peak[{1}]", xUnit, strUnit)
        Else
            Dim strExpoUnit As String = CondInfo.TesterParam.ExposureUnit
            Strm.WriteLine("# Number,X,Y,Z,ExposureLevel[{0}]", strExpoUnit)
        End If
        For nIndexX As Integer = 0 To CountX - 1
            For nIndexY As Integer = 0 To CountY - 1
                For nIndexZ As Integer = 0 To CountZ - 1
                    Dim TraceD = ArrayTraceDataValue(nIndexX, nIndexY, nIndexZ)
                    Dim NrdD = EltDataValue(nIndexX, nIndexY, nIndexZ)
                    ' Points with neither a trace nor exposure data produce no row, so
                    ' Result.csv can hold fewer rows than the grid has points.
                    If IsNothing(TraceD) And IsNothing(NrdD) Then
                        Continue For
                    End If
                    ' Every data row starts with a 0 field. The field layout read back by
                    ' ReadData relies on this leading column.
                    Strm.Write("0,")     ' write only 0 because dummy data is not used in this system.
                    Dim pos = MeasPosValue(nIndexX, nIndexY, nIndexZ)
                    ' A point with data but no stored position is written with its grid
                    ' indexes as coordinates.
                    If IsNothing(pos) Then pos = New Position(nIndexX, nIndexY, nIndexZ)
                    Strm.Write("{0:0.000},{1:0.000},{2:0.000},", pos.Xmm, pos.Ymm, pos.Zmm)
                    If DevType = DeviceInfo.DeviceTypeIndex.Sa Then
                        If IsNothing(TraceD) = False Then
                            Dim list = ArrayTraceDataValue(nIndexX, nIndexY, nIndexZ).ListTrace.ToArray
                            Dim PeakValue As Double = AreaData.InvalidLevel
                            Dim xPeak As Double = 0.0
                            If TraceMaster IsNot Nothing Then
                                If TypeOf TraceMaster Is TraceWindowNardaEHP50F Then
                                    DirectCast(TraceMaster, TraceWindowNardaEHP50F).GetPeakForResult(list, PeakValue, xPeak)
                                End If
                                If TypeOf TraceMaster Is TraceWindowSa Then
                                    DirectCast(TraceMaster, TraceWindowSa).GetPeakForResult(list, PeakValue, xPeak)
                                End If
                            End If
                            ' xPeak and PeakValue keep 0 and InvalidLevel when TraceMaster is
                            ' Nothing or of another type. vbCrLf passed as an argument ends
                            ' the row.
                            Strm.Write("{0},{1},{2}", xPeak, PeakValue, vbCrLf)
                        End If
                    Else
                        Strm.Write("{0},{1}", EltDataValue(nIndexX, nIndexY, nIndexZ).Exposure, vbCrLf)
                    End If
                Next
            Next
        Next
        Strm.WriteLine()
    End Sub

    ''' <summary>
    ''' Returns 0 on success or the error number. A message box is shown only when DisplayMsg is
    ''' True.
    ''' </summary>
    Public Function WriteCond(ByVal FileName As String, ByVal Cond As ConditionInfo, Optional ByVal DisplayMsg As Boolean = False) As Integer
        Dim actStrm As StreamWriter = Nothing

        Dim nRetError As Integer = 0
        Try
            actStrm = New StreamWriter(FileName, False, System.Text.Encoding.Default)
            Cond.Write(actStrm)   ' write condition parameters to the file.
        Catch ex As Exception
            nRetError = Err.Number
            If DisplayMsg Then
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End If
        Finally
            If actStrm IsNot Nothing Then
                actStrm.Close()   ' close stream object
            End If
        End Try
        Return nRetError

    End Function

    Private Sub WriteCalInfo(ByVal PathName As String)
        Dim FolderName As String
        ' In simple-folder mode the calibration files go next to Result.csv. Otherwise they go
        ' into a System subfolder, which is created first.
        If DestinationSetting.SimpleDataFolderMode Then
            FolderName = PathName
        Else
            FolderName = $"{PathName}\System"
            FileEx.CreateFolder(FolderName, False)
        End If
        CalInfo.Write(FolderName)
    End Sub

    Private Sub ReadCalInfo(ByVal PathName As String)
        Dim FolderName As String = $"{PathName}\System"
        ' The System subfolder is preferred and the data folder itself is the fallback. This
        ' matches both layouts written by WriteCalInfo.
        If IO.Directory.Exists(FolderName) = False Then FolderName = PathName
        CalInfo.Read(FolderName, "")
    End Sub


    ''' <summary>
    ''' Reads result file.
    ''' </summary>
    ''' <param name="PathData">Folder to be read.</param>
    ''' <param name="DevType">Device type if spectrum analyzer connected.</param>
    ''' <param name="ProgBar">Progress bar object. If specified, reading progress will be displayed.</param>
    ''' <returns></returns>
    Public Function ReadResult(ByVal PathData As String, ByVal DevType As DeviceInfo.DeviceTypeIndex, Optional ByVal ProgBar As ProgressBar = Nothing) As Integer

        Dim actStrm As StreamReader = Nothing ' streaming object for file.
        Dim nRet = 0
        ' DevType is set before Clear because Clear does not reset it. ReadTraces and the
        ' later writers branch on it.
        Me.DevType = DevType
        Try
            Dim strFull As String = Path.Combine(PathData, FileNameResult)   ' create full path of the file name.
            actStrm = New StreamReader(strFull, System.Text.Encoding.Default)
            ' The file is opened before Clear. If Result.csv is missing, the exception is
            ' raised before any current data is discarded.
            Clear()                                                         ' delete current information.
            Dim NewCond = New ConditionInfo
            NewCond.Read(actStrm, True)                    ' reading condition parameters but SA parameter.
            ' Option Compare Text makes = and <> on strings in this file case-insensitive.
            ' String methods such as Contains and StartsWith keep their own case rules.
            If ModelName = "RFNet RF001" Then NewCond.SaParam.GetSetRF001()
            If ModelName.Contains("MXR") Then
                With NewCond.SaParam
                    .FreqStartHz = CLng(UnitEx.RemoveSubUnit(.DefParamValue("Freq Start")))
                    .FreqStopHz = CLng(UnitEx.RemoveSubUnit(.DefParamValue("Freq Stop")))
                    .ReferenceLevel = UnitEx.RemoveSubUnit(.DefParamValue("Reference"))
                    .RbwHz = CInt(UnitEx.RemoveSubUnit(.DefParamValue("RBW")))
                    .TracePoints = CInt(CDbl(.DefParamValue("TracePoints")))
                    .SweepTimeS = .DefParamValue("SweepTime")
                    Dim txtDetector = .DefParamValue("Detector")
                    ' Detector text that matches none of these codes leaves Detector as it was
                    ' read from the file.
                    If txtDetector = "OFF" Then .Detector = SaParameter.DetectorType.Off
                    If txtDetector = "SAMP" Then .Detector = SaParameter.DetectorType.Sample
                    If txtDetector = "PPOS" Then .Detector = SaParameter.DetectorType.PPos
                    If txtDetector = "PNEG" Then .Detector = SaParameter.DetectorType.PNeg
                    If txtDetector = "NORM" Then .Detector = SaParameter.DetectorType.Normal
                    If txtDetector = "AVER" Then .Detector = SaParameter.DetectorType.RMS
                End With
            End If
            ' SetCondInfo derives the x-axis range and titles used by the CSV exports. With
            ' TraceMaster set, an EHP-50F model takes those values from the trace window
            ' instead.
            SetCondInfo(NewCond)
            ' allocation arraies.
            Dim nRecvCountX As Integer = NewCond.Area.CountX
            Dim nRecvCountY As Integer = NewCond.Area.CountY
            Dim nRecvCountZ As Integer = NewCond.Area.CountZ
            Allocate(nRecvCountX, nRecvCountY, nRecvCountZ)

            '  read EMF XYZ data.
            ReadData(actStrm, NewCond)
            ' Clear does not reset IsTrace, so trace files are read unless a caller set it to
            ' False. A seven-field row in ReadData also sets it.
            If IsTrace Then
                ReadTraces(PathData, NewCond, ProgBar, False)         ' read waveform data.
            End If
        Catch ex As Exception
            nRet = Err.Number ' retrieves return value.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If actStrm IsNot Nothing Then
                actStrm.Close()
            End If
        End Try
        ' Calibration and tag data are read even when reading Result.csv failed. Their
        ' exceptions are not caught here.
        ReadCalInfo(PathData)


        Dim FileName = Path.Combine(PathData, "TagInfo.csv")
        CondInfo.Tag.Read(FileName, False)

        Return nRet
    End Function

    ''' <summary>
    ''' Reads EMF XYZ data.
    ''' </summary>
    ''' <param name="Strm">Stream object for file.</param>
    ''' <param name="Cond">Current condition parameters.</param>
    Public Sub ReadData(ByVal Strm As StreamReader, ByVal Cond As ConditionInfo)
        Dim strTagTitle As String = ""
        Dim NewIndexX As Integer = 0
        Dim NewIndexY As Integer = 0
        Dim NewIndexZ As Integer = 0
        Do
            Dim strLine As String = Strm.ReadLine ' reads one line
            If strLine Is Nothing Then Exit Do   ' exit loop if it concludes.
            If strLine.Length = 0 Then Continue Do
            ' The empty check runs before Trim, so a whitespace-only line becomes an empty
            ' string here. It then splits into one field and is ignored by the field-count
            ' rule.
            strLine = strLine.Trim
            If strLine.StartsWith("#") Then Continue Do    ' no data reads for comment lines.
            If strLine.StartsWith("[") And strLine.EndsWith("]") Then    ' header line to notify tag title.
                strTagTitle = strLine.Substring(1, strLine.Length - 2)    ' remove "[" and "]" characters.
            Else
                Dim SaisError As Boolean = True
                Dim strData As String() = strLine.Split(","c)
                ' Only rows with at least six comma-separated fields are used. Six fields
                ' (upper bound 5) store field 4 as an exposure level. Seven fields (upper
                ' bound 6) mark a trace point. Rows with more than seven fields fall through
                ' the Select and are ignored.
                If strData.GetUpperBound(0) < 5 Then SaisError = False

                If SaisError Then
                    ' Data rows are taken only while the most recent bracketed header is
                    ' [Data]. Rows under any other header are skipped.
                    If (strTagTitle.CompareTo("Data") = 0) Then
                        Select Case strData.GetUpperBound(0)
                            Case 5
                                Dim DbX As Double = Double.Parse(strData(1).Trim)
                                Dim DbY As Double = Double.Parse(strData(2).Trim)
                                Dim DbZ As Double = Double.Parse(strData(3).Trim)
                                Dim Dblxp As Double = Double.Parse(strData(4).Trim)
                                Dim MeasPos As New Position(DbX, DbY, DbZ)
                                ' SearchDataIndex maps the position back to grid indexes. Rows
                                ' whose position is not found in the area are dropped without
                                ' an error.
                                If Cond.Area.SearchDataIndex(MeasPos, NewIndexX, NewIndexY, NewIndexZ) Then
                                    SetDataNrd(NewIndexX, NewIndexY, NewIndexZ, MeasPos, Dblxp)
                                End If
                            Case 6
                                Dim DbX As Double = Double.Parse(strData(1).Trim)
                                Dim DbY As Double = Double.Parse(strData(2).Trim)
                                Dim DbZ As Double = Double.Parse(strData(3).Trim)
                                Dim xpeak As Double = Double.Parse(strData(4).Trim)
                                Dim ypeak As Double = Double.Parse(strData(5).Trim)
                                Dim MeasPos As New Position(DbX, DbY, DbZ)
                                If Cond.Area.SearchDataIndex(MeasPos, NewIndexX, NewIndexY, NewIndexZ) Then
                                    ' The parsed peak values are not stored. A one-element
                                    ' array of 0 marks the point as holding trace data until
                                    ' the real trace is loaded over it.
                                    Dim valArr(0) As Double
                                    SetData(NewIndexX, NewIndexY, NewIndexZ, MeasPos, valArr)
                                    IsTrace = True
                                End If
                        End Select
                    End If
                End If
            End If
        Loop
    End Sub
#End Region

#Region "Search"


    ''' <summary>
    ''' Calculates a point index whose magnitude was maximum values.
    ''' </summary>
    ''' <param name="IndexX">Index point of X axis.</param>
    ''' <param name="IndexY">Index point of y axis.</param>
    ''' <param name="IndexZ">Index point of z axis.</param>
    ''' <param name="ZoneIndex1">Index value of 1st calculation zone.</param>
    ''' <param name="ZoneIndex2">Index value of 2nd calculation zone.</param>
    ''' <remarks>1st or 2nd index is included in this calculation range. It is -1 if it doesn't find any specified index point.</remarks>
    Public Sub GetMaxIndex(ByRef IndexX As Integer, ByRef IndexY As Integer, ByRef IndexZ As Integer, ByVal ZoneIndex1 As Integer, ByVal ZoneIndex2 As Integer)
        IndexX = -1           ' set default position.
        IndexY = -1           ' set default position.
        IndexZ = -1           ' set default position.

        Try
            ' Starting at Double.MinValue lets even InvalidLevel points win. A non-empty grid
            ' with no data returns (0, 0, 0), and only an empty grid leaves -1.
            Dim dbMax As Double = Double.MinValue    ' minimum value.
            For idxX As Integer = 0 To CountX - 1    ' all index position on X-axis.
                For idxY As Integer = 0 To CountY - 1  ' all index position on y-axis.
                    For idxZ As Integer = 0 To CountZ - 1   ' all index position on z-axis.
                        Dim val As Double = PeakLevel(idxX, idxY, idxZ, ZoneIndex1, ZoneIndex2)  ' gets a value for the point
                        ' The comparison is strict, so ties keep the first point in X, then Y,
                        ' then Z order. An exception stops the scan and keeps the best point
                        ' found so far.
                        If dbMax < val Then      ' set new value if the new value is greater than current value.
                            dbMax = val                      ' set value.
                            IndexX = idxX                ' set position.
                            IndexY = idxY                ' set position.
                            IndexZ = idxZ                ' set position.
                        End If
                    Next
                Next
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Calculates a point index whose magnitude was maximum values on X axis.
    ''' </summary>
    ''' <param name="GetIndexX">Result of index position on X axis.</param>
    ''' <param name="SetIndexY">Value of index position.</param>
    ''' <param name="GetIndexZ">Result of index position on Z axis.</param>
    ''' <param name="ZoneIndex1">Index value of 1st calculation zone.</param>
    ''' <param name="ZoneIndex2">Index value of 2nd calculation zone.</param>
    ''' <remarks>1st or 2nd index is included in this calculation range. It is -1 if it doesn't find any specified index point.</remarks>
    Public Sub GetMaxIndexXZ(ByRef GetIndexX As Integer, ByVal SetIndexY As Integer, ByRef GetIndexZ As Integer, ByVal ZoneIndex1 As Integer, ByVal ZoneIndex2 As Integer)
        GetIndexX = -1           ' set default position.
        GetIndexZ = -1           ' set default position.
        Try
            Dim dbMax As Double = Double.MinValue    ' minimum value.
            For idxX As Integer = 0 To CountX - 1    ' all index position on X-axis.
                For idxZ As Integer = 0 To CountZ - 1   ' all index position on z-axis.
                    ' If SetIndexY is out of range, every level is InvalidLevel and a
                    ' non-empty grid returns X = 0, Z = 0.
                    Dim val As Double = PeakLevel(idxX, SetIndexY, idxZ, ZoneIndex1, ZoneIndex2)  ' gets a value for the point
                    If val > dbMax Then      ' set new value if the new value is greater than current value.
                        dbMax = val                      ' set value.
                        GetIndexX = idxX                ' set position.
                        GetIndexZ = idxZ                ' set position.
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Getter"

    Private Function GetTrace() As TraceData(,,)
        Return ArrayTraceDataValue
    End Function
    Public Function GetTrace(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer) As TraceData
        Dim TraceV As TraceData = Nothing
        If CheckDataIndex(IndexX, IndexY, IndexZ) Then
            TraceV = ArrayTraceDataValue(IndexX, IndexY, IndexZ)
        End If
        Return TraceV
    End Function

    ''' <summary>
    ''' True : Check data index is valid
    ''' False : Check data index is Invalid
    ''' </summary>
    Public Function CheckDataIndex(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer) As Boolean
        ' A count of 0 on any axis makes every index invalid.
        If (IndexX < 0 Or IndexX > CountX - 1) Then
            Return False
        End If
        If (IndexY < 0 Or IndexY > CountY - 1) Then
            Return False
        End If
        If (IndexZ < 0 Or IndexZ > CountZ - 1) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' There is no bounds check here, so indexes must be inside the grid. Exists means a trace
    ''' for SA devices and exposure data otherwise.
    ''' </summary>
    Public Function CheckDataExists(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer) As Boolean
        CheckDataExists = True
        If IsTrace Then
            If DevType = DeviceInfo.DeviceTypeIndex.Sa Then
                If IsNothing(GetTrace()(IndexX, IndexY, IndexZ)) Then
                    Return False
                End If
            Else
                If IsNothing(EltDataValue(IndexX, IndexY, IndexZ)) Then
                    Return False
                End If
            End If
        Else
            ' With IsTrace False every point reports no data.
            Return False
        End If
    End Function

    ''' <summary>
    ''' return type is boolean
    ''' Check Surface Scan is done or not
    ''' </summary>
    ''' <returns></returns>
    Public Function CheckSurfaceDone(ax3 As AreaInfo.AxisType, index As Integer)
        ' One axis is fixed to index and the other two are scanned fully. An axis value
        ' outside X, Y and Z scans the whole grid, and an empty grid returns True. index must
        ' be within that axis's count.
        Dim IndexX = 0
        Dim IndexY = 0
        Dim IndexZ = 0
        Dim MaxX = CountX - 1
        Dim MaxY = CountY - 1
        Dim MaxZ = CountZ - 1
        Select Case ax3
            Case AreaInfo.AxisType.X
                IndexX = index
                MaxX = index
            Case AreaInfo.AxisType.Y
                IndexY = index
                MaxY = index
            Case AreaInfo.AxisType.Z
                IndexZ = index
                MaxZ = index
        End Select

        For tempz As Integer = IndexZ To MaxZ
            For tempy As Integer = IndexY To MaxY
                For tempx As Integer = IndexX To MaxX
                    If CheckDataExists(tempx, tempy, tempz) = False Then
                        Return False
                    End If
                Next tempx
            Next tempy
        Next tempz
        Return True
    End Function
#End Region

#Region "Setter"

    Public Property MeasDirect() As Direction(,,)
        Get
            Return DirectiveValue
        End Get
        Set(ByVal value As Direction(,,))
            DirectiveValue = value
        End Set
    End Property

    Public Function GetMeasDirect(ByVal NX As Integer, ByVal NY As Integer, ByVal NZ As Integer) As Direction
        ' Out-of-range indexes return a new empty Direction. An in-range point that was never
        ' set returns Nothing.
        Dim ret As New Direction()
        If CheckDataIndex(NX, NY, NZ) Then
            ret = DirectiveValue(NX, NY, NZ)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' set the all values from index point.
    ''' </summary>
    ''' <param name="IndexX">Index point of X axis axis.</param>
    ''' <param name="IndexY">Index point of y axis.</param>
    ''' <param name="IndexZ">Index point of z axis.</param>
    ''' <param name="Direct">Measurement direction.</param>
    Public Sub SetDirect(ByVal IndexX As Integer, ByVal IndexY As Integer, ByVal IndexZ As Integer, ByVal Direct As Direction)
        ' The direction is copied, so later changes to the caller's object do not affect the
        ' stored one.
        DirectiveValue(IndexX, IndexY, IndexZ) = New Direction()       ' copy object.
        DirectiveValue(IndexX, IndexY, IndexZ).CopyFrom(Direct)
    End Sub
#End Region

    Public Function WriteAllTracesData(ByVal Path As String) As Integer
        Dim iRet As Integer = 0
        Dim AllTraceList = New List(Of String)
        Try
            For X As Integer = 0 To CountX - 1
                For Y As Integer = 0 To CountY - 1
                    For Z As Integer = 0 To CountZ - 1
                        Dim Pos = GetMeasPos(X, Y, Z)
                        Dim TraceData = GetTrace(X, Y, Z)
                        ' A missing position falls back to the grid indexes, so Pos is never
                        ' Nothing below.
                        If IsNothing(Pos) Then Pos = New Position(X, Y, Z)
                        If Pos IsNot Nothing AndAlso TraceData IsNot Nothing Then
                            Dim Direct = GetMeasDirect(X, Y, Z)
                            ' Points without a stored direction are written with 0, 0, 0.
                            If Direct Is Nothing Then Direct = New Direction(0, 0, 0)
                            Dim list = TraceData.ListTrace
                            If list IsNot Nothing Then
                                Dim value = New List(Of Double)
                                ' Line layout is X, Y, Z indexes, then Xmm, Ymm, Zmm, then
                                ' Pitch, Roll, Yaw, then the trace samples. ReadAllTracesData
                                ' reads the same nine-field prefix.
                                value.AddRange({X, Y, Z})
                                value.AddRange({Pos.Xmm, Pos.Ymm, Pos.Zmm})
                                value.AddRange({Direct.Pitch, Direct.Roll, Direct.Yaw})
                                value.AddRange(list)
                                Dim strarr As String() = Array.ConvertAll(Of Double, String)(
                                    value.ToArray, Function(dblVal) dblVal.ToString())
                                AllTraceList.Add(String.Join(",", strarr))
                            End If
                        End If
                    Next Z
                    Application.DoEvents()
                Next Y
            Next X
            IO.File.WriteAllLines(IO.Path.Combine(Path, cALLTRACE), AllTraceList.ToArray, System.Text.Encoding.Default)
            iRet = 0
        Catch ex As Exception
            Logging.LogError(ex)
            iRet = -1
        End Try
        Return iRet
    End Function

    Public Function ReadAllTracesData(ByVal Path As String, Optional ByVal ProgBar As ProgressBar = Nothing) As Integer
        Dim iRet As Integer = 0
        Try
            Dim FullPath As String = IO.Path.Combine(Path, cALLTRACE)   ' create full path of the file name.
            ' -1 for a missing file makes ReadTraces fall back to the per-point files.
            If Not IO.File.Exists(FullPath) Then Return -1
            Dim AllTraceList = IO.File.ReadAllLines(FullPath, System.Text.Encoding.Default)
            If ProgBar IsNot Nothing Then ProgBar.Value = 0

            ' determine number of lines in the file.
            Dim iAlltracescount As Integer = AllTraceList.Length
            If iAlltracescount = 0 Then Return 0

            Dim count As Integer = 0
            For Each strval In AllTraceList
                count += 1
                If ProgBar IsNot Nothing Then ProgBar.Value = CInt(Math.Min(count / iAlltracescount * 100.0, 100.0))
                Dim arrstr = strval.Split(","c)
                ' The conversion runs outside the inner Try. One non-numeric field aborts the
                ' whole read with -1, leaving lines already stored in place.
                Dim dblrvar = Array.ConvertAll(Of String, Double)(arrstr, Function(str) CDbl(str))
                Try
                    Dim X As Integer = CInt(dblrvar(0))
                    Dim Y As Integer = CInt(dblrvar(1))
                    Dim Z As Integer = CInt(dblrvar(2))
                    Dim Pos = New Position(dblrvar(3), dblrvar(4), dblrvar(5))
                    Dim Direct = New Direction(dblrvar(6), dblrvar(7), dblrvar(8))
                    ' The trace gets Length - 9 samples. For example, a 12-field line gives 3
                    ' samples, and exactly 9 fields give an empty trace.
                    Dim tracedata(dblrvar.Length - 10) As Double
                    Array.Copy(dblrvar, 9, tracedata, 0, dblrvar.Length - 9)
                    ' The Double() overload copies the samples into a new TraceData. Bad
                    ' indexes on one line are logged and that line is skipped.
                    SetData(X, Y, Z, Pos, tracedata)
                    SetDirect(X, Y, Z, Direct)
                Catch ex As Exception
                    Logging.LogError(ex)
                End Try
            Next
            iRet = 0
        Catch ex As Exception
            Logging.LogError(ex)
            iRet = -1
        End Try
        Return iRet
    End Function

End Class
