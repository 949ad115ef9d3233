' Drives a spectrum analyzer through the ISpectrumAnalyzer contract. Each private helper sends one
' text command or query over the Write and Read link inherited from InstDriver and parses the
' reply. Setup pushes a SaParameter to the instrument in a fixed order and keeps a copy in
' InstParams; ReadParams refreshes that copy from the instrument. Sweep, CheckSweepComplete and
' GetTrace later read the copy for frequencies, detector, sweep count, reference level and trace
' points. The usual order is Open, Initialize, Setup or ReadParams, then Sweep, then
' CheckSweepComplete polled until Complete is set, then GetTrace. ZeroSpanMode and SweepCount
' carry state from Setup and Sweep into the later calls.
Imports Plugin
Imports Plugin.Logging.Level
Imports Plugin.Driver
Imports Plugin.Driver.SaParameter
Imports Plugin.Common
Imports System.Math

''' <summary>
''' Status codes follow one pattern throughout: 0 means success, and each chained step runs only
''' while the status is still 0. The first failing Write or Read therefore skips the remaining
''' commands, and its code is the one returned.
''' </summary>
Public Class BradaTec
    Inherits InstDriver
    Implements ISpectrumAnalyzer

    ''' <summary>
    ''' Multipliers that turn kHz, MHz and GHz into Hz: MHz is 1000 * 1000 = 1e6 and GHz is 1e9.
    ''' SetSweepTime multiplies seconds by KHz to get milliseconds, so 0.05 s becomes 50.
    ''' </summary>
    Public Const KHz As Double = 1000
    Public Const MHz As Double = KHz * KHz
    Public Const GHz As Double = MHz * KHz
    Public Const ms As Double = 0.001

#Region "Local Value - Do not assign property or through"
    ''' <summary>
    ''' Driver-side copy of the last parameters applied by Setup or read by ReadParams. Sweep
    ''' re-sends its frequencies and detector, CheckSweepComplete compares against its SweepCount,
    ''' and GetTrace sizes and scales data with its TracePoints and ReferenceLevel.
    ''' </summary>
    Private InstParams As Driver.SaParameter = New Driver.SaParameter
    ' Add more or modify these value by each instrument. Correspond to instrument
    ' Please see the help of Common.SaParameter for each properties informations.
    Private ReadOnly RbwItemsHzValue As Long() = New Long() {1 * KHz, 3 * KHz, 10 * KHz, 30 * KHz, 100 * KHz, _
                             300 * KHz, 1 * MHz, 3 * MHz}
    ''' <summary>
    ''' VBW choices run from 10 Hz to 3 MHz in 1-3 steps; the RBW list above runs from 1 kHz to 3
    ''' MHz. The Double products are stored as Long, so 3 * KHz becomes 3000.
    ''' </summary>
    Private ReadOnly VbwItemsHzValue As Long() = New Long() {10, 30, 100, 300, 1 * KHz, 3 * KHz, _
                            10 * KHz, 30 * KHz, 100 * KHz, 300 * KHz, 1 * MHz, 3 * MHz}
    ''' <summary>
    ''' Holds exactly the five detector types that SetDetector and GetDetector map to instrument
    ''' mnemonics.
    ''' </summary>
    Private ReadOnly DetectorItemsValue As DetectorType() = New DetectorType() {DetectorType.Normal, _
                          DetectorType.Positive, DetectorType.Negative, DetectorType.Sample, _
                          DetectorType.Average}
    ''' <summary>
    ''' These exact strings are the only ones SetInternalPreAmp acts on and the only ones
    ''' GetInternalPreAmp returns; Setup compares against "Off" literally.
    ''' </summary>
    Private ReadOnly PreampItemsValue As String() = New String() {"Off", "On"}

    ''' <summary>
    ''' ModelCount and ModelNameList both read this array, which holds one entry.
    ''' </summary>
    Private ReadOnly ModelNameArray As String() = New String() {"BradaTec NS-30A"}
    ''' <summary>
    ''' Counts the single sweeps finished since the last Sweep call. Sweep resets it to 0 and
    ''' CheckSweepComplete increments it until it reaches InstParams.SweepCount.
    ''' </summary>
    Private SweepCount As Integer
    ' Indicate mode of zero span. In this mode it is not need to set stop frequency.
    Private ZeroSpanMode As Boolean = False

#End Region

#Region "ISpectrumAnalyzer Property"

    ''' <summary>
    ''' Always reports AC coupling (False); no command is sent.
    ''' </summary>
    Public ReadOnly Property DcCoupl As Boolean Implements Driver.ISpectrumAnalyzer.DcCoupl
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property DefParam As String() Implements Driver.ISpectrumAnalyzer.DefParam
        Get
            Return Nothing
        End Get
    End Property

    Public Property IsAbort As Boolean = False Implements Driver.ISpectrumAnalyzer.IsAbort

    ''' <summary>
    ''' When this is False, CheckOpc reports every sweep as finished without querying, and
    ''' CheckErrorForDebug skips its error query.
    ''' </summary>
    Public ReadOnly Property LiveMode As Boolean Implements Driver.ISpectrumAnalyzer.LiveMode
        Get
            Return MyBase.LiveMode
        End Get
    End Property

    Public ReadOnly Property ModelName As String Implements Driver.ISpectrumAnalyzer.ModelName
        Get
            Return MyBase.ModelName
        End Get
    End Property

    Public ReadOnly Property VisaResource As String Implements Driver.ISpectrumAnalyzer.VisaResource
        Get
            Return MyBase.VisaResourceStr
        End Get
    End Property

    Public ReadOnly Property ModelCount As Integer Implements Driver.ISpectrumAnalyzer.ModelCount
        Get
            Return ModelNameArray.Length
        End Get
    End Property

    ''' <summary>
    ''' An out-of-range index, negative or too large, yields an empty string instead of throwing.
    ''' And evaluates both sides, which is harmless here because both are plain comparisons.
    ''' </summary>
    Public ReadOnly Property ModelNameList(ByVal index As Integer) As String Implements Driver.ISpectrumAnalyzer.ModelNameList
        Get
            Dim sName As String = ""
            If index >= 0 And index < ModelNameArray.Length Then sName = ModelNameArray(index)
            Return sName
        End Get
    End Property

    ''' <summary>
    ''' Returns the ReadOnly array itself; ReadOnly stops the field from being reassigned, but a
    ''' caller can still change its elements.
    ''' </summary>
    Public ReadOnly Property RbwItemsHz As Long() Implements Driver.ISpectrumAnalyzer.RbwItemsHz
        Get
            Return RbwItemsHzValue
        End Get
    End Property

    Public ReadOnly Property VbwItemsHz As Long() Implements Driver.ISpectrumAnalyzer.VbwItemsHz
        Get
            Return VbwItemsHzValue
        End Get
    End Property

    Public ReadOnly Property DetectorItems As Driver.SaParameter.DetectorType() Implements Driver.ISpectrumAnalyzer.DetectorItems
        Get
            Return DetectorItemsValue
        End Get
    End Property

    Public ReadOnly Property PreampItems As String() Implements Driver.ISpectrumAnalyzer.PreampItems
        Get
            Return PreampItemsValue
        End Get
    End Property

#End Region

#Region "ISpectrumAnalyzer Function"

    ''' <summary>
    ''' Model name, live flag and log level are stored before the base Open runs, so they are in
    ''' place when the connection is made; the base Open status is returned unchanged.
    ''' </summary>
    Public Overloads Function Open(ByVal Model As String, ByVal VisaResource As String, ByVal Live As Boolean, ByVal Log As Plugin.Logging.Level) As Integer Implements Driver.ISpectrumAnalyzer.Open
        MyBase.ModelName = Model
        MyBase.LiveMode = Live
        Me.LogLevel = Log
        Return MyBase.Open(VisaResource)
    End Function

    Public Overloads Function Close() As Integer Implements Driver.ISpectrumAnalyzer.Close
        Return MyBase.Close()
    End Function

    ''' <summary>
    ''' The debug error check runs whether or not the base call succeeded, but only the base status
    ''' is returned.
    ''' </summary>
    Public Overloads Function GoToLocal() As Integer Implements Driver.ISpectrumAnalyzer.GoToLocal
        Dim Status As Integer = MyBase.GoToLocal
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' Resets the instrument and clears status, then issues *OPC? and reads the reply so the call
    ''' does not return before the reset has finished.
    ''' </summary>
    Public Function Initialize() As Integer Implements Driver.ISpectrumAnalyzer.Initialize
        Dim Status As Integer = 0
        Dim response As String = ""
        If Status = 0 Then Status = Write("*RST ")
        If Status = 0 Then Status = Write("*CLS ")
        'need to check Opc before jump 
        If Status = 0 Then Status = Write("*OPC? ")
        ' The reply text is read only to wait for completion; its content is not inspected.
        If Status = 0 Then Status = Read(response, 0)
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' Returns 0 and leaves Param and the instrument untouched.
    ''' </summary>
    Public Function SetDefaults(ByRef Param As Driver.SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.SetDefaults
        ' This function is not necessory
        Return 0
    End Function

    ''' <summary>
    ''' Passes the internal InstParams to the overload above and returns 0 regardless of its result.
    ''' </summary>
    Public Function SetDefaults() As Integer Implements Driver.ISpectrumAnalyzer.SetDefaults
        SetDefaults(InstParams)
        Return 0
    End Function

#Region "Setup"

    ''' <summary>
    ''' The function name serves as the running status, so the first non-zero helper result stops
    ''' later steps and is returned. Commands are sent while the instrument is in single-sweep mode,
    ''' and continuous sweep is restored only if every step succeeded.
    ''' </summary>
    Public Function Setup(ByVal Param As Driver.SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.Setup
        '------------------------------------------------------------------
        'Description    : 
        '   For start/stop enable, please set start freqeuncy first and then stop
        '   If Start = Stop Then
        '      Set to Zero Span mode
        '   Else
        '      Set to Span mode, Set Start frequency, Set Stop frequency.
        '   End If
        '
        '   Set Reference level value in Y-axis.
        '   Set Rbw and Vbw 
        '   Set sweep count in average mode.
        '
        '   Set Trace configuration
        '   Set Detector/Trace mode
        '   Set Average trace use case Average mode.
        '------------------------------------------------------------------

        Setup = 0
        ' The copy is taken before any command is sent, so InstParams holds the requested values
        ' even if a later write fails; Sweep re-sends frequencies from this copy.
        InstParams.CopyFrom(Param)
        If Setup = 0 Then Setup = Write("*CLS ")
        ' Switches to single-sweep triggering while settings change; ContinuousSweep at the end
        ' switches back.
        If Setup = 0 Then SingleSweep()
        'Set Frequency range
        If Param.FreqStartHz = Param.FreqStopHz Then
            ' Equal start and stop select zero span. For example, 100 MHz for both sends "ZS " and
            ' then a CF command with 100000000. The flag tells Sweep to re-send the center
            ' frequency instead of the stop frequency.
            ZeroSpanMode = True
            If Setup = 0 Then Setup = Write("ZS ")
            Dim sendStr As String = String.Format("CF {0} ", Param.FreqStartHz)
            If Setup = 0 Then Setup = Write(sendStr)
        Else
            ' Set span
            ZeroSpanMode = False
            ' Start is sent before stop, as the description above requires.
            If Setup = 0 Then Setup = SetStartFrequency(Param.FreqStartHz)
            If Setup = 0 Then Setup = SetStopFrequency(Param.FreqStopHz)
        End If

        If Setup = 0 Then Setup = Write("LG 10 ")
        If Setup = 0 Then Setup = SetLevelUnit(Param.YaxisUnit)

        ' The current preamp state is read first, and its status does not feed into Setup. The
        ' command is skipped only when the instrument reports "Off" and "Off" is requested. Any
        ' other combination, including an unreadable state that leaves an empty string, sends the
        ' requested setting.
        Dim pareampState As String = ""
        GetInternalPreAmp(pareampState)
        If pareampState = "Off" And Param.PreAmp = "Off" Then
            ' Doing nothing
        Else
            If Setup = 0 Then Setup = SetInternalPreAmp(Param.PreAmp)
        End If

        ' With auto True, SetAttenuator sends "AT AUTO " and the 0 is not transmitted. The offset
        ' and the reference level are then set, and the requested attenuation is applied only
        ' after them.
        If Setup = 0 Then Setup = SetAttenuator(0, True)        ' temply set 0 db (max) to allow Rlevel set (NS-50C)
        If Setup = 0 Then Setup = SetReferenceLevelOffset(Param.ReferenceLevelOffset)
        If Setup = 0 Then Setup = SetReferenceLevel(Param.ReferenceLevel, Param.YaxisUnit)
        If Setup = 0 Then Setup = SetAttenuator(Param.AttDb, Param.AttAuto)

        ' RBW and VBW are clamped inside their setters; each auto flag makes its setter ignore the
        ' value.
        If Setup = 0 Then Setup = SetRbw(Param.RbwHz, Param.RbwAuto)
        If Setup = 0 Then Setup = SetVbw(Param.VbwHz, Param.VbwAuto)
        If Setup = 0 Then Setup = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
        ' These two trace commands are written without updating the status, so their results do
        ' not stop Setup.
        If Setup = 0 Then Write("TRS TRA ")
        If Setup = 0 Then Write("TRF BLANK ")

        ' Maps the user trace mode to the instrument trace type; a mode with no case here keeps
        ' WriteRead.
        Dim type As SaParameter.TraceType = TraceType.WriteRead
        Select Case Param.TraceMode
            Case SaParameter.TraceModeType.Normal
                type = TraceType.WriteRead
            Case SaParameter.TraceModeType.MaxHold
                type = TraceType.MaxHold
            Case SaParameter.TraceModeType.MinHold
                type = TraceType.MinHold
            Case SaParameter.TraceModeType.Average
                type = TraceType.Average
        End Select
        If Setup = 0 Then Setup = SetTraceType(type)

        If Setup = 0 Then Setup = SetDetector(Param.Detector)
        If Setup = 0 Then Setup = SetLevelUnit(Param.YaxisUnit)
        ' Any non-Normal mode raises a count of 1 to 2. For example, MaxHold with SweepCount 1
        ' stores 2 in InstParams and sends "AVGC 2 ", so CheckSweepComplete then waits for two
        ' sweeps. In Normal mode InstParams keeps the count copied earlier.
        If Param.TraceMode <> SaParameter.TraceModeType.Normal Then
            If Param.SweepCount = 1 Then Param.SweepCount = 2
            InstParams.SweepCount = Param.SweepCount
            If Setup = 0 Then Setup = SetAverageCount(Param.SweepCount)
        End If
        ' Continuous sweep is restored only when every earlier step succeeded.
        If Setup = 0 Then ContinuousSweep()
        Return Setup
    End Function

    ''' <summary>
    ''' Each value is read into a local seeded with the field's current value, so a failed query
    ''' leaves the field as it was. Individual query statuses are not collected, and the function
    ''' returns 0.
    ''' </summary>
    Public Function ReadParams(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.ReadParams

        ReadParams = 0

        With Param
            Dim ylevelunit As String = .YaxisUnit
            GetLevelUnit(ylevelunit) : .YaxisUnit = ylevelunit
            'Get Start/stop/center/span frequency
            Dim var As Double = .FreqStartHz
            ' Start and stop are read back even in zero span, where the instrument may report a
            ' span other than the one Setup sent.
            GetStartFrequency(var) : .FreqStartHz = var
            var = .FreqStopHz
            GetStopFrequency(var) : .FreqStopHz = var

            'Get Y axis true reference offset
            var = .ReferenceLevelOffset
            GetReferenceLevelOffset(var) : .ReferenceLevelOffset = var
            'Get Y axis trace value
            var = .ReferenceLevel
            GetReferenceLevel(var) : .ReferenceLevel = var
            'Get Attenuator
            var = .AttDb : GetAttenuator(var, .AttAuto) : .AttDb = var
            'Get RBW filter
            var = .RbwHz : GetRbw(var, .RbwAuto) : .RbwHz = var
            'Get VBW filter
            var = .VbwHz : GetVbw(var, .VbwAuto) : .VbwHz = var
            'Get Sweep time
            var = .SweepTimeS : GetSweepTime(var, .SweepTimeAuto) : .SweepTimeS = var

            'Get Detector/Trace mode
            Dim detector As DetectorType = .Detector
            GetDetector(detector) : .Detector = detector

            'Get Trace Operate/display format
            Dim type As TraceType = TraceType.WriteRead
            ' GetTraceType yields only WriteRead, MaxHold, MinHold, View or Blank. For View or
            ' Blank no case below matches, and TraceMode keeps its incoming value.
            GetTraceType(type)
            Select Case type
                Case TraceType.WriteRead
                    Param.TraceMode = SaParameter.TraceModeType.Normal
                Case TraceType.MaxHold
                    Param.TraceMode = SaParameter.TraceModeType.MaxHold
                Case TraceType.MinHold
                    Param.TraceMode = SaParameter.TraceModeType.MinHold
                Case TraceType.Average
                    Param.TraceMode = SaParameter.TraceModeType.Average
            End Select

            Dim temp As Integer
            ' Normal mode forces a count of 1; the hold and average modes read the instrument's
            ' AVGC value.
            If Param.TraceMode = SaParameter.TraceModeType.Normal Then
                Param.SweepCount = 1
            Else
                temp = .SweepCount : GetAverageCount(temp) : .SweepCount = temp
            End If
            'Get Preamp
            Dim preamp As String = .PreAmp : GetInternalPreAmp(preamp) : .PreAmp = preamp
            'Get Sweep point
            temp = .TracePoints : GetSweepPoints(temp) : .TracePoints = temp
        End With
        ' Storing the read-back values means later Sweep and GetTrace calls use the instrument's
        ' actual state, including the 500 trace points from GetSweepPoints.
        InstParams.CopyFrom(Param)
        Return ReadParams
    End Function

#End Region

#Region "Sweep"
    ''' <summary>
    ''' The SweepCount parameter hides the field of the same name, which is why the reset below is
    ''' written as Me.SweepCount.
    ''' </summary>
    Public Function Sweep(Optional ByVal Mode As Driver.SaParameter.TraceModeType = Driver.SaParameter.TraceModeType.Normal, _
                          Optional ByVal SweepCount As Integer = 1) As Integer Implements Driver.ISpectrumAnalyzer.Sweep
        '------------------------------------------------------------------
        'Description    : 
        '
        '   ReSet sweep count by zero
        '
        '   According to trace mode:
        '       Average: Set Average trace use case Average mode.
        '       MaxHold: ClearMaxhold trace
        '       MinHold: ClearMinhold trace
        '       
        '   Start sweep.
        '------------------------------------------------------------------

        Dim Status As Integer = 0
        ' If start sweep with not set stop frequency, it has broadband peak show in
        ' zero span mode. Then you need set center frequency again before start sweep.
        If ZeroSpanMode = True Then
            ' In zero span the center frequency is re-sent from the stored start frequency before
            ' the sweep starts, as the comment above explains.
            Dim sendStr As String = String.Format("CF {0} ", InstParams.FreqStartHz)
            If Status = 0 Then Status = Write(sendStr)
        Else
            ' In span mode the stored stop frequency is re-sent instead.
            If Status = 0 Then Status = SetStopFrequency(InstParams.FreqStopHz)
        End If


        ' Restarts the sweep counter so CheckSweepComplete counts from zero for this run.
        Me.SweepCount = 0
        ' Normal sends nothing extra. The hold modes blank the trace and then set the hold type so
        ' earlier data is discarded. Average blanks the trace, switches to clear-write and enables
        ' averaging directly, without calling SetTraceType. Every mode except Normal re-sends the
        ' stored detector.
        Select Case Mode
            Case SaParameter.TraceModeType.Normal
            Case SaParameter.TraceModeType.MaxHold
                If Status = 0 Then Status = Write("TRF BLANK ")
                If Status = 0 Then Status = SetTraceType(TraceType.MaxHold)
                If Status = 0 Then Status = SetDetector(InstParams.Detector)
            Case SaParameter.TraceModeType.MinHold
                If Status = 0 Then Status = Write("TRF BLANK ")
                If Status = 0 Then Status = SetTraceType(TraceType.MinHold)
                If Status = 0 Then Status = SetDetector(InstParams.Detector)
            Case SaParameter.TraceModeType.Average
                If Status = 0 Then Status = Write("TRF BLANK ")
                If Status = 0 Then Status = Write("TRF CLEW ")
                If Status = 0 Then Status = Write("AVG ON ")
                If Status = 0 Then Status = SetDetector(InstParams.Detector)
        End Select
        ' Only the first sweep is started here; CheckSweepComplete starts each later one.
        If Status = 0 Then Status = StartSingleSweep()
        Return Status
    End Function

    ''' <summary>
    ''' Polled by the caller. Each call that sees a finished sweep increments SweepCount and either
    ''' reports Complete or starts the next single sweep. With InstParams.SweepCount 3, the first
    ''' and second finished polls restart the sweep and the third sets Complete. When LiveMode is
    ''' False every poll counts as finished, so three calls are enough.
    ''' </summary>
    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements Driver.ISpectrumAnalyzer.CheckSweepComplete
        '------------------------------------------------------------------
        'Description    : Check if sweeping process is completed
        '------------------------------------------------------------------

        Dim Done As Boolean = False
        CheckSweepComplete = CheckOpc(Done)
        If Done Then
            SweepCount += 1
            ' In the restart branch Complete is not assigned, so the caller's variable keeps its
            ' previous value.
            If (SweepCount >= InstParams.SweepCount) Then
                Complete = True
            ElseIf CheckSweepComplete = 0 Then
                CheckSweepComplete = StartSingleSweep()
            End If
        Else
            Complete = False
        End If
    End Function

#End Region

#Region "Read Data"
    ''' <summary>
    ''' The output array is resized to TracePoints, and the receive buffer holds two bytes per point
    ''' plus 30 header bytes. For 500 points that is 1030 bytes, indices 0 to 1029.
    ''' </summary>
    Public Function GetTrace(ByRef Trace() As Double, Optional ByVal Offset As Double = 0, _
                                Optional ByVal traceNum As Integer = 1) As Integer Implements Driver.ISpectrumAnalyzer.GetTrace
        '------------------------------------------------------------------
        'Description    : 
        '
        '   If Can't find [ (SOH), return error
        '   1. Ask instrument to transfer all data in trace A buffer to PC.
        '   2. Receive data from instrument.
        '   3. Check header of received data and find start point.
        '   4. Convert raw data to float and offset by reference level.
        '------------------------------------------------------------------

        Dim Status As Integer = 0

        ReDim Trace(InstParams.TracePoints - 1)

        Dim HdrCount As Integer = 30
        Dim rawData(InstParams.TracePoints * 2 - 1 + HdrCount) As Byte
        Dim Start As Integer = 0

        If Status = 0 Then Status = Write("TDF BIN ")
        If Status = 0 Then Status = Write("TRAALL? ")
        If Status = 0 Then Status = Read(rawData, 0)

        ' find data start
        For i As Integer = 0 To HdrCount - 5
            ' Only bytes 0 to 25 are searched for the '[' marker. Start is the index just after
            ' it, so any hit makes Start at least 1, and Start = 0 means the marker was not found.
            If rawData(i) = Convert.ToByte("["c) Then
                Start = i + 1
                Exit For
            End If
        Next

        If Start > 0 Then
            For i As Integer = 0 To InstParams.TracePoints - 1
                ' Each point is a big-endian 16-bit count: high byte * 256 + low byte. The count
                ' is scaled so that 3600 equals the reference level and 0 lies 100 units below it.
                ' With a reference level of -10 and no offset, 1800 becomes -10 - 50 = -60.
                Dim var As Integer = rawData(Start + i * 2) * 2 ^ 8 + rawData(Start + i * 2 + 1)
                Trace(i) = Offset + InstParams.ReferenceLevel - (3600 - var) / 3600 * 100
            Next
        Else
            ' Without the marker the status becomes -1, and Trace keeps the zeros left by ReDim.
            Status = -1
        End If
        CheckErrorForDebug()
        Return Status
    End Function

#End Region

#Region "Miscellaneous"
    ''' <summary>
    ''' True sends "PCAL ON " and False sends "PCAL OFF ".
    ''' </summary>
    Public Function Alignment(ByVal State As Boolean) As Integer Implements Driver.ISpectrumAnalyzer.Alignment
        Dim Status As Integer = 0
        If Status = 0 Then Status = SetAutoAlignment(State)
        Return Status
    End Function

    Public Function SetContinuousSweep() As Integer Implements Driver.ISpectrumAnalyzer.SetContinuousSweep
        Return ContinuousSweep()
    End Function

    Public Function SetSingleSweep() As Integer Implements Driver.ISpectrumAnalyzer.SetSingleSweep
        Return SingleSweep()
    End Function

    Public Function Send(ByVal Sd As String) As Integer Implements Driver.ISpectrumAnalyzer.Send
        Send = 0
    End Function

    Public Function SendRecive(ByVal Sd As String, ByRef Rd As String) As Integer Implements Driver.ISpectrumAnalyzer.SendRecive
        SendRecive = 0
    End Function

    ''' <summary>
    ''' ErrMsg is passed ByVal, so the text read here only feeds the numeric result. Val takes the
    ''' leading number of the reply, so text beginning "-113," yields -113.
    ''' </summary>
    Public Function QueryError(ByVal ErrMsg As String) As Integer Implements Driver.ISpectrumAnalyzer.QueryError
        '------------------------------------------------------------------
        'Description    : 
        '   read error message.
        '------------------------------------------------------------------

        Dim Status As Integer = 0

        Const ErrorReadFormat As String = "ERR?"

        QueryError = 0

        Status = Write(ErrorReadFormat)
        If Status = 0 Then Status = Read(ErrMsg, 256)
        If Status = 0 Then QueryError = Val(ErrMsg)

    End Function

    ''' <summary>
    ''' For "UpdateDuringSweepMode" a Boolean obj1 is set to False. "SweepInterruptable" and unknown
    ''' names leave both objects unchanged. The result is always 0.
    ''' </summary>
    Public Function MultiFunction(ByVal func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements Driver.ISpectrumAnalyzer.MultiFunction
        Const Success As Integer = 0
        Dim Status As Integer = Success
        Select Case func
            Case "UpdateDuringSweepMode"
                If obj1.GetType() Is GetType(Boolean) Then
                    obj1 = False
                End If
            Case "SweepInterruptable"
            Case Else

        End Select

        Return Status
    End Function
#End Region

#End Region

#Region "Local Function - Not must be use IEEE488.2 Format - Follow instrument command format"

#Region "Sweep Control"
    ''' <summary>
    ''' *CLS (the IEEE 488.2 clear-status command) is sent before every trigger, so each CheckOpc
    ''' poll starts from cleared status.
    ''' </summary>
    Private Function StartSingleSweep() As Integer
        Dim Status As Integer = 0
        If Status = 0 Then Status = Write("*CLS ")
        If Status = 0 Then Status = Write("TRGSWP SNG ")
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' Tests bit 0 of the ESR2? reply after an implicit conversion of the reply text to Integer.
    ''' Replies of 1 or 3 mean finished, 2 means not finished, and a failed read leaves varInt at 0.
    ''' When LiveMode is False, completion is reported without any query.
    ''' </summary>
    Private Function CheckOpc(ByRef Complete As Boolean)
        Dim Status As Integer = 0
        Dim response As String = ""
        Dim varInt As Integer = 0
        Complete = False

        If LiveMode Then
            If Status = 0 Then Status = Write("ESR2? ")
            If Status = 0 Then Status = Read(response, 0)
            If Status = 0 Then varInt = response
            If (varInt And 1) Then
                Complete = True
            End If
        Else
            Complete = True
        End If
        CheckErrorForDebug()
        Return Status
    End Function
#End Region

#Region "Frequency Function"
    ''' <summary>
    ''' The frequency is written in Hz; for example, 1.5e9 Hz is sent as "FA 1500000000 ".
    ''' </summary>
    Private Function SetStartFrequency(ByVal freqHz As Double) As Integer
        Dim Status As Integer = Write(String.Format("FA {0} ", freqHz))
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' A reply such as "2.6GHz" is split on "Hz", leaving "2.6G". GetNumericValue then reads the
    ''' number and scales it by the trailing prefix letter. When the query fails, freqHz is not
    ''' changed.
    ''' </summary>
    Private Function GetStartFrequency(ByRef freqHz As Double) As Integer
        Dim Status As Integer = 0
        Dim response As String = ""

        If Status = 0 Then Status = Write("FA? ")
        If Status = 0 Then Status = Read(response, 0)
        If Status = 0 Then
            ' Ex. "XXXHz"
            ' One can't use val(value) to translate. It will show 0
            Dim sArray() As String = Split(response, "Hz")
            Status = GetNumericValue(sArray(0), freqHz)
        End If
        CheckErrorForDebug()
        Return Status
    End Function

    Private Function SetStopFrequency(ByVal freqHz As Double) As Integer
        Dim Status As Integer = Write(String.Format("FB {0} ", freqHz))
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' Parses the stop-frequency reply the same way as GetStartFrequency.
    ''' </summary>
    Private Function GetStopFrequency(ByRef freqHz As Double) As Integer
        Dim Status As Integer = 0
        Dim response As String = ""

        If Status = 0 Then Status = Write("FB? ")
        If Status = 0 Then Status = Read(response, 0)
        If Status = 0 Then
            ' Ex. "XXXHz"
            Dim sArray() As String = Split(response, "Hz")
            Status = GetNumericValue(sArray(0), freqHz)
        End If
        CheckErrorForDebug()
        Return Status
    End Function

#End Region

#Region "Rbw Function"
    ''' <summary>
    ''' The value is clamped to 300 Hz through 3 MHz, so 5 MHz becomes 3 MHz and 100 Hz becomes 300
    ''' Hz. The clamp matters only in manual mode, because auto sends "RB AUTO " without a value.
    ''' </summary>
    Private Function SetRbw(ByVal rbwHz As Double, ByVal auto As Boolean) As Integer
        Dim Status As Integer = 0
        If rbwHz > 3 * MHz Then
            rbwHz = 3 * MHz
        End If

        If rbwHz < 300 Then
            rbwHz = 300
        End If

        If auto = True Then
            If Status = 0 Then Status = Write("RB AUTO ")
        Else
            If Status = 0 Then Status = Write(String.Format("RB {0} ", rbwHz))
        End If
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' A reply such as "1MHz (AUTO)" splits on "Hz" into "1M" and " (AUTO)". The first part gives
    ''' the value and the trimmed second part sets the flag. A suffix other than (AUTO) or (MAN)
    ''' leaves auto unchanged.
    ''' </summary>
    Private Function GetRbw(ByRef rbwHz As Double, ByRef auto As Boolean) As Integer
        Dim Status As Integer = 0
        Dim response As String = ""

        If Status = 0 Then Status = Write("RB? ")
        If Status = 0 Then Status = Read(response, 0)
        If Status = 0 Then
            ' Ex. "XXXHz (OOO)""
            ' One can't use val(value) to translate. It will show 0
            Dim sArray() As String = Split(response, "Hz")

            Status = GetNumericValue(sArray(0), rbwHz)

            Select Case sArray(1).Trim()

                Case "(AUTO)"
                    auto = True
                Case "(MAN)"
                    auto = False
            End Select
        End If
        CheckErrorForDebug()
        Return Status
    End Function

#End Region

#Region "Vbw Function"
    Private Function SetVbw(ByVal vbwHz As Double, ByVal auto As Boolean) As Integer
        Dim Status As Integer = 0
        ' A manual VBW is kept within 1 Hz to 3 MHz. Example: 5 MHz is sent as 3 MHz.
        If vbwHz > 3 * MHz Then
            vbwHz = 3 * MHz
        End If

        If vbwHz < 1 Then
            vbwHz = 1
        End If

        ' In auto mode the clamped value is not sent.
        If auto = True Then
            If Status = 0 Then Status = Write("VB AUTO ")
        Else
            If Status = 0 Then Status = Write(String.Format("VB {0} ", vbwHz))
        End If
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' Parses the VBW reply the same way as GetRbw: value before "Hz", then (AUTO) or (MAN) after
    ''' it.
    ''' </summary>
    Private Function GetVbw(ByRef vbwHz As Double, ByRef auto As Boolean) As Integer
        Dim Status As Integer = 0
        Dim response As String = ""

        If Status = 0 Then Status = Write("VB? ")
        If Status = 0 Then Status = Read(response, 0)
        If Status = 0 Then
            ' Ex. "XXXHz (OOO)""
            ' One can't use val(value) to translate. It will show 0
            Dim sArray() As String = Split(response, "Hz")
            Status = GetNumericValue(sArray(0), vbwHz)
            Select Case sArray(1).Trim()
                Case "(AUTO)"
                    auto = True
                Case "(MAN)"
                    auto = False
            End Select
        End If
        CheckErrorForDebug()
        Return Status

    End Function
#End Region

#Region "Sweep Point/Time Function"
    ''' <summary>
    ''' Returns 0 without sending a command.
    ''' </summary>
    Private Function SetSweepPoints(ByVal points As Integer) As Integer
        Const Status As Integer = 0
        Return Status
    End Function

    ''' <summary>
    ''' ReadParams copies this fixed 500 into InstParams.TracePoints, which GetTrace uses to size
    ''' its buffers. Setup instead keeps the caller's TracePoints.
    ''' </summary>
    Private Function GetSweepPoints(ByRef points As Integer) As Integer
        Dim Status As Integer = 0
        ' this machine has fixed at 500 points
        points = 500
        Return Status
    End Function

    ''' <summary>
    ''' Manual time goes from seconds to milliseconds, so 0.25 s is sent as "ST 250 MS ".
    ''' InvariantCulture keeps a dot as the decimal separator.
    ''' </summary>
    Private Function SetSweepTime(ByVal timeSec As Double, ByVal auto As Boolean) As Integer
        Dim Status As Integer = 0

        If auto Then
            If Status = 0 Then Status = Write("ST AUTO ")
        Else
            Dim stMs As Double = timeSec * KHz

            Dim sendStr As String = String.Format(Globalization.CultureInfo.InvariantCulture, "ST {0} MS ", stMs)
            If Status = 0 Then Status = Write(sendStr)
        End If
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' The reply is split on every lowercase "s". The part before the first one is read as a number
    ''' plus prefix, and the trimmed part after it gives (AUTO) or (MAN).
    ''' </summary>
    Private Function GetSweepTime(ByRef timeSec As Double, ByRef auto As Boolean) As Integer
        Dim Status As Integer = 0
        Dim response As String = ""

        If Status = 0 Then Status = Write("ST? ")
        If Status = 0 Then Status = Read(response, 0)
        If Status = 0 Then
            ' Ex. "XXXs (AUTO)"
            ' One can't use val(value) to translate. It will show 0
            Dim sArray() As String = Split(response, "s")
            Status = GetNumericValue(sArray(0), timeSec)
            Select Case sArray(1).Trim()
                Case "(AUTO)"
                    auto = True
                Case "(MAN)"
                    auto = False
            End Select
        End If
        CheckErrorForDebug()
        Return Status
    End Function
#End Region

#Region "Detector Function"
    ''' <summary>
    ''' Builds "DET " plus a mnemonic; Positive, for example, sends "DET POS ".
    ''' </summary>
    Private Function SetDetector(ByVal detector As Driver.SaParameter.DetectorType) As Integer
        Dim Status As Integer = 0
        Dim response As String = ""
        Select Case detector
            Case Driver.SaParameter.DetectorType.Normal
                response = "NRM"
            Case Driver.SaParameter.DetectorType.Positive
                response = "POS"
            Case Driver.SaParameter.DetectorType.Negative
                response = "NEG"
            Case Driver.SaParameter.DetectorType.Sample
                response = "SAM"
            Case Driver.SaParameter.DetectorType.Average
                response = "AVG"
        End Select
        Dim sendStr As String = String.Format("DET {0} ", response)

        If Status = 0 Then Status = Write(sendStr)
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' The trimmed, upper-cased reply is matched against the five mnemonics, and any other text is
    ''' reported as Positive.
    ''' </summary>
    Private Function GetDetector(ByRef detector As Driver.SaParameter.DetectorType) As Integer
        Dim Status As Integer = 0
        Dim response As String = ""

        If Status = 0 Then Status = Write("DET? ")
        If Status = 0 Then Status = Read(response, 0)
        If Status = 0 Then
            ' Ex. "XXX"
            Select Case response.Trim().ToUpper()
                Case "NRM"
                    detector = DetectorType.Normal
                Case "POS"
                    detector = DetectorType.Positive
                Case "NEG"
                    detector = DetectorType.Negative
                Case "SAM"
                    detector = DetectorType.Sample
                Case "AVG"
                    detector = DetectorType.Average
                Case Else
                    detector = DetectorType.Positive
            End Select
        End If
        CheckErrorForDebug()
        Return Status
    End Function

#End Region

#Region "Attenuator Function"
    ''' <summary>
    ''' Auto sends "AT AUTO " and ignores attDb; manual sends the value, so 10 becomes "AT 10 ".
    ''' </summary>
    Private Function SetAttenuator(ByVal attDb As Double, ByVal auto As Boolean) As Integer
        Dim Status As Integer = 0

        If auto = True Then
            If Status = 0 Then Status = Write("AT AUTO ")
        Else
            If Status = 0 Then Status = Write(String.Format("AT {0} ", attDb))
        End If

        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' A reply is split on "dB". The value comes from the first part and the auto flag from the
    ''' (AUTO) or (MAN) text after it.
    ''' </summary>
    Private Function GetAttenuator(ByRef attDb As Double, ByRef auto As Boolean) As Integer
        Dim Status As Integer = 0
        Dim response As String = ""

        If Status = 0 Then Status = Write("AT? ")
        If Status = 0 Then Status = Read(response, 0)
        If Status = 0 Then
            ' Ex. "XXXdB (OOO)""
            ' One can't use val(value) to translate. It will show 0
            Dim sArray() As String = Split(response, "dB")
            Status = GetNumericValue(sArray(0), attDb)
            Select Case sArray(1).Trim()
                Case "(AUTO)"
                    auto = True
                Case "(MAN)"
                    auto = False
            End Select
        End If

        CheckErrorForDebug()
        Return Status
    End Function
#End Region

#Region "Reference Level Function"
    ' Calculate value in y-axis.
    Private Function SetReferenceLevel(ByVal level As Double, ByVal unit As String) As Integer
        Dim Status As Integer = 0
        Dim unitStr As String = unit.ToUpper()
        ' The unit is upper-cased and the level formatted with InvariantCulture, so -10 and "dBm"
        ' give "RL -10 DBM ".
        Dim sendStr As String = String.Format(Globalization.CultureInfo.InvariantCulture, "RL {0} {1} ", level, unitStr)
        If Status = 0 Then Status = Write(sendStr)
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' Every lowercase "d" is replaced before Val runs. Val stops at the first character it cannot
    ''' read as part of a number, so "-10dBm" becomes "-10'Bm" and yields -10.
    ''' </summary>
    Private Function GetReferenceLevel(ByRef level As Double) As Integer
        Dim Status As Integer = 0
        Dim response As String = ""
        If Status = 0 Then Status = Write("RL? ")
        If Status = 0 Then Status = Read(response, 0)

        ' Ex. "XXdBmV"
        If Status = 0 Then
            ' replace d to '
            ' Replace d form Delta char 
            Dim str As String = response.Replace("d", "'")
            level = Val(str)
        End If

        CheckErrorForDebug()
        Return Status
    End Function

#End Region

#Region "Reference level offset Function"
    ' Apply offset for Y-axis trace data. Not real convert.
    Private Function SetReferenceLevelOffset(ByVal level As Double) As Integer
        Dim Status As Integer = 0
        Dim sendStr As String
        ' Zero switches the offset off and any other value switches it on; the value is sent
        ' afterwards in both cases. For example, 0 gives "RLO OFF " then "RLO 0 ", and 3.5 gives
        ' "RLO ON " then "RLO 3.5 ".
        If (level = 0) Then
            ' Turn off when value is zero; other value turn on 
            sendStr = String.Format("RLO OFF ")
            If Status = 0 Then Status = Write(sendStr)
        Else
            sendStr = String.Format("RLO ON ")
            If Status = 0 Then Status = Write(sendStr)
        End If

        sendStr = String.Format(Globalization.CultureInfo.InvariantCulture, "RLO {0} ", level)

        If Status = 0 Then Status = Write(sendStr)
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' The number before "dB" is read with Val. When the text after it is "(OFF)", the result is
    ''' forced to 0, so "3.5dB (OFF)" yields 0.
    ''' </summary>
    Private Function GetReferenceLevelOffset(ByRef level As Double) As Integer
        Dim Status As Integer = 0
        Dim response As String = ""

        If Status = 0 Then Status = Write("RLO? ")
        If Status = 0 Then Status = Read(response, 0)
        If Status = 0 Then
            ' Ex. "xxxdB (on/off))"
            ' One can't use val(value) to translate.
            Dim sArray() As String = Split(response, "dB")
            level = Val(sArray(0).Trim())
            If sArray(1).Trim() = "(OFF)" Then
                level = 0
            End If
        End If
        CheckErrorForDebug()
        Return Status
    End Function

#End Region

#Region "Average trace Function"
    ''' <summary>
    ''' Sends the count as is, so 4 becomes "AVGC 4 ".
    ''' </summary>
    Private Function SetAverageCount(ByVal count As Integer) As Integer
        Dim Status As Integer = 0
        Dim sendStr As String = String.Format("AVGC {0} ", count)
        If Status = 0 Then Status = Write(sendStr)
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' count is zeroed before the query, so a failed query hands 0 back to ReadParams. Val returns
    ''' a Double that is converted to Integer on assignment.
    ''' </summary>
    Private Function GetAverageCount(ByRef count As Integer) As Integer
        Dim Status As Integer = 0
        Dim response As String = ""
        count = 0
        If Status = 0 Then Status = Write("AVGC? ")
        If Status = 0 Then Status = Read(response, 0)
        If Status = 0 Then
            ' Ex. "xxx"
            ' One can't use val(value) to translate.
            Dim value As Integer = Val(response)
            count = value
        End If
        CheckErrorForDebug()
        Return Status
    End Function
#End Region

#Region "Trace Function"
    ' Write all trace data to see command
    Private Function SetTraceType(ByVal type As Driver.SaParameter.TraceType) As Integer
        Dim Status As Integer = 0
        ' WriteRead and Average both send clear-write, and Average also enables averaging and
        ' sends the AVGCYL setting. View and Blank have no case, so nothing is sent for them.
        Select Case type
            Case Driver.SaParameter.TraceType.WriteRead
                If Status = 0 Then Status = Write("TRF CLEW ")
            Case Driver.SaParameter.TraceType.MaxHold
                If Status = 0 Then Status = Write("TRF MXMH ")
            Case Driver.SaParameter.TraceType.MinHold
                If Status = 0 Then Status = Write("TRF MINH ")
            Case Driver.SaParameter.TraceType.Average
                If Status = 0 Then Status = Write("TRF CLEW ")
                If Status = 0 Then Status = Write("AVG ON ")
                If Status = 0 Then Status = Write("AVGCYL OF ")
        End Select
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' Takes the first space-separated token of the reply and reads only its last character, so a
    ''' token ending in "2" gives MinHold. Any digit other than 0 to 4, or any other character,
    ''' falls back to WriteRead.
    ''' </summary>
    Private Function GetTraceType(ByRef type As Driver.SaParameter.TraceType) As Integer
        Dim Status As Integer = 0
        Dim response As String = ""
        If Status = 0 Then Status = Write("TRF? ")
        If Status = 0 Then Status = Read(response, 0)
        If Status = 0 Then
            Dim sTemp As String = Split(response, " ")(0).Trim()
            Dim sArray As String = Right(sTemp, 1)
            Select Case sArray
                Case "0"
                    type = Driver.SaParameter.TraceType.WriteRead
                Case "1"
                    type = Driver.SaParameter.TraceType.MaxHold
                Case "2"
                    type = Driver.SaParameter.TraceType.MinHold
                Case "3"
                    type = Driver.SaParameter.TraceType.View
                Case "4"
                    type = Driver.SaParameter.TraceType.Blank
                Case Else
                    type = Driver.SaParameter.TraceType.WriteRead
            End Select
        End If
        CheckErrorForDebug()
        Return Status
    End Function
#End Region

#Region "Unit Function"
    ' can change unit directly.
    Private Function SetLevelUnit(ByVal unit As String) As Integer
        ' Matching is case-sensitive, so "dbm" is rejected. An unknown unit sets -1 and nothing is
        ' sent, which also stops Setup at its first unit call.
        Const SUCCESS As Integer = 0
        Dim Status As Integer
        Dim unitStr As String = ""
        Select Case unit
            Case "dBm"
                unitStr = "DBM"
            Case "dBmV"
                unitStr = "DBMV"
            Case "dBuV"
                unitStr = "DBUV"
            Case "V"
                unitStr = "V"
            Case "W"
                unitStr = "W"
            Case Else
                Status = -1
        End Select

        If Status = SUCCESS Then
            Dim sendStr As String = String.Format("AUNITS {0} ", unitStr)
            Status = Write(sendStr)
        End If
        CheckErrorForDebug()
        Return Status

    End Function

    ' Value type is string. Thus unit substances is "WATT", "VOLT" instead W/V.
    'From manual:
    'STRING ........... The following are "STRING" 
    'DBM .............. Y-axis units in dBm. 
    'DBMV ............. Y-axis units in dBmV. 
    'DBUV ............. Y-axis units in dBuV. 
    'VOLT ............. Y-axis units in Volt. 
    'WATT ............. Y-axis units in Watts

    Private Function GetLevelUnit(ByRef unit As String) As Integer
        ' An unrecognised reply falls back to "dBm".
        Dim Status As Integer = 0
        Dim response As String = ""

        If Status = 0 Then Status = Write("AUNITS? ")
        If Status = 0 Then Status = Read(response, 0)
        If Status = 0 Then
            Select Case response.Trim()
                Case "DBM"
                    unit = "dBm"
                Case "DBMV"
                    unit = "dBmV"
                Case "DBUV"
                    unit = "dBuV"
                Case "VOLT"
                    unit = "V"
                Case "WATT"
                    unit = "W"
                Case Else
                    unit = "dBm"
            End Select
        End If
        CheckErrorForDebug()
        Return Status
    End Function
#End Region

#Region "Trigger Function"

    ''' <summary>
    ''' Sends "TRGSWP CNT "; Setup calls it last to resume free-running sweeps.
    ''' </summary>
    Private Function ContinuousSweep() As Integer
        Dim Status As Integer = Write("TRGSWP CNT ")
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' Sends "TRGSWP SNG " so the instrument waits for a trigger.
    ''' </summary>
    Private Function SingleSweep() As Integer
        Dim Status As Integer = Write("TRGSWP SNG ")
        CheckErrorForDebug()
        Return Status
    End Function

#End Region

#Region "Alignment and Internanl preamp Function"
    ''' <summary>
    ''' Called only from Alignment, which passes its State through unchanged.
    ''' </summary>
    Private Function SetAutoAlignment(ByVal auto As Boolean) As Integer
        Dim Status As Integer = 0
        If auto Then
            If Status = 0 Then Status = Write("PCAL ON ")
        Else
            If Status = 0 Then Status = Write("PCAL OFF ")
        End If
        CheckErrorForDebug()
        Return Status

    End Function

    ''' <summary>
    ''' Only the exact strings "Off" and "On" send a command; anything else sends nothing and
    ''' returns 0.
    ''' </summary>
    Private Function SetInternalPreAmp(ByVal setting As String) As Integer
        Dim Status As Integer = 0
        Select Case setting
            Case "Off"
                If Status = 0 Then Status = Write("INTAMP OFF ")
            Case "On"
                If Status = 0 Then Status = Write("INTAMP ON ")
        End Select
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' setting is cleared first, and only replies of "0" or "1" set it. Because the Select runs
    ''' even after a failed read, a failure leaves an empty string, which makes Setup send the
    ''' requested preamp state.
    ''' </summary>
    Private Function GetInternalPreAmp(ByRef setting As String) As Integer
        Dim Status As Integer = 0
        Dim response As String = ""
        setting = ""
        If Status = 0 Then Status = Write("INTAMP? ")
        If Status = 0 Then Status = Read(response, 0)
        'Watch out--there is spaces before and after string
        'We add "Trim" to delete space
        Select Case response.Trim().ToUpper()
            Case "0"
                setting = "Off"
            Case "1"
                setting = "On"
        End Select
        CheckErrorForDebug()
        Return Status
    End Function

    ''' <summary>
    ''' Returns 0 and does not assign uncal.
    ''' </summary>
    Private Function GetUncalState(ByRef uncal As Boolean)
        Const LastCalEventTick As Integer = 0
        Return LastCalEventTick
    End Function
#End Region

#Region "Common"
    ''' <summary>
    ''' Val reads the leading number, and the last character of the trimmed text is passed to
    ''' UnitEx.CoefPrefix as the power-of-ten exponent. For "26 M", Val gives 26 and "M" selects the
    ''' scale. Any exception returns -1.
    ''' </summary>
    Private Function GetNumericValue(ByVal strValue As String, ByRef nValue As Double) As Integer
        Const Success As Integer = 0
        Dim Status As Integer = Success
        Try
            ' "26 MHz" -> 26 MHz; "2.6GHz" -> 2.6 GHz
            Dim refStrValue As String = strValue.Trim()

            Dim rawValue As Double = Val(refStrValue)

            ' Check prefix is k/M/G?
            Dim prefixStr As String = Right(refStrValue, 1)

            nValue = rawValue * 10 ^ (UnitEx.CoefPrefix(prefixStr))

        Catch ex As Exception
            Status = -1
        End Try
        Return Status
    End Function

    ''' <summary>
    ''' Compiled only in DEBUG builds, and in those only when LiveMode is True. It sends ERR?, reads
    ''' a numeric code, and on a non-zero code reads and prints the message. Nothing here changes
    ''' the caller's status.
    ''' </summary>
    Private Sub CheckErrorForDebug()
#If DEBUG Then
        If LiveMode = True Then
            Dim Cmd As String = "ERR?"
            Dim ErrCode As Integer = 0
            Dim ErrMsg As String = ""

            Write(Cmd)
            Read(ErrCode, "0")
            If ErrCode Then
                Read(ErrMsg)
                Console.WriteLine("Error detect {0}: {1}", ErrCode, ErrMsg)
            End If
        End If
#End If
    End Sub

#End Region

#End Region

End Class
