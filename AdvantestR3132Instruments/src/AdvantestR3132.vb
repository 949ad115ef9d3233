' Implements the plugin spectrum-analyzer interface for an Advantest R3132 by sending text
' commands through the inherited Write and Read methods. Each public operation is a chain of
' private setter or getter helpers, and the setter chains stop at the first nonzero return code.
' Setup and ReadParams keep the private InstParams cache in step with the instrument, and later
' calls depend on it: Sweep re-sends its detector, CheckSweepComplete compares against its sweep
' count, and GetTrace uses its trace points and reference level. The expected order is Open,
' Initialize, then Setup or ReadParams, then Sweep, repeated CheckSweepComplete polling until
' Complete is True, and finally GetTrace. In simulated mode the status polls report completion at
' once, so a sweep finishes on the first poll.
Option Explicit On

Imports Plugin.Driver

Public Class AdvantestR3132
    Inherits Plugin.Driver.InstDriver
    Implements Plugin.Driver.ISpectrumAnalyzer

    ''' <summary>
    ''' Cached copy of the last parameters sent by Setup or read back by ReadParams. Sweep,
    ''' CheckSweepComplete and GetTrace take their settings from here rather than querying the
    ''' instrument, so the cache must match the instrument's actual state.
    ''' </summary>
    Private InstParams As New SaParameter

    ''' <summary>
    ''' Multipliers that give values in Hz; ms converts milliseconds to seconds (1.0 / 1000).
    ''' </summary>
    Public Const KHz As Double = 1000
    Public Const MHz As Double = 1000 * 1000
    Public Const GHz As Double = 1000 * 1000 * 1000
    Public Const ms As Double = 1.0 / 1000.0
    ''' <summary>
    ''' Resolution bandwidths offered to callers, from 1 kHz to 3 MHz in 1-3 steps. The Double
    ''' products of KHz are converted to Long in the initializer.
    ''' </summary>
    Private ReadOnly RbwItemsHzValue() As Long = {KHz * 1,
                                                  KHz * 3,
                                                  KHz * 10,
                                                  KHz * 30,
                                                  KHz * 100,
                                                  KHz * 300,
                                                  KHz * 1000,
                                                  KHz * 3000}
    ''' <summary>
    ''' Video bandwidths offered to callers, from 10 Hz to 3 MHz in the same 1-3 steps.
    ''' </summary>
    Private ReadOnly VbwItemsHzValue() As Long = {10,
                                                  30,
                                                  100,
                                                  300,
                                                  KHz * 1,
                                                  KHz * 3,
                                                  KHz * 10,
                                                  KHz * 30,
                                                  KHz * 100,
                                                  KHz * 300,
                                                  KHz * 1000,
                                                  KHz * 3000}
    ''' <summary>
    ''' Detectors offered to callers. Each one has a command in SetDetector and a numeric reply code
    ''' in GetDetector, listed in the same order.
    ''' </summary>
    Private ReadOnly DetectorItemsValue() As SaParameter.DetectorType = {SaParameter.DetectorType.AUTO_PEAK,
                                                                         SaParameter.DetectorType.POSITIVE,
                                                                         SaParameter.DetectorType.NEGATIVE,
                                                                         SaParameter.DetectorType.SAMPLE}
    ''' <summary>
    ''' The exact strings that SetInternalPreAmp acts on and GetInternalPreAmp returns. The
    ''' comparison is case-sensitive, so "off" would not match.
    ''' </summary>
    Private ReadOnly PreampItemsValue() As String = {"Off", "On"}

    Private ReadOnly ModelNameArray As String() = {"Advantest R3132"}

    ''' <summary>
    ''' Number of sweeps finished since the last call to Sweep. CheckSweepComplete increments it and
    ''' compares it with InstParams.SweepCount.
    ''' </summary>
    Private SweepCount As Integer

    ' Spectrum Analyzer Capability for Advantest 3132
    Public ReadOnly Property DcCoupl As Boolean Implements Plugin.Driver.ISpectrumAnalyzer.DcCoupl
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property DefParam As String() Implements Plugin.Driver.ISpectrumAnalyzer.DefParam
        Get
            Return Nothing
        End Get
    End Property

    Public Property IsAbort As Boolean Implements Plugin.Driver.ISpectrumAnalyzer.IsAbort

    Public ReadOnly Property LiveMode As Boolean Implements Plugin.Driver.ISpectrumAnalyzer.LiveMode
        Get
            ' Reflects the Live flag that Open stores on the base. CheckOpc and GetUncalState
            ' branch on it.
            Return MyBase.LiveMode
        End Get
    End Property

    Public ReadOnly Property ModelName As String Implements Plugin.Driver.ISpectrumAnalyzer.ModelName
        Get
            Return MyBase.ModelName
        End Get
    End Property
    Public ReadOnly Property VisaResource As String Implements Plugin.Driver.ISpectrumAnalyzer.VisaResource
        Get
            Return VisaResourceStr
        End Get
    End Property

    Public ReadOnly Property ModelCount As Integer Implements Plugin.Driver.ISpectrumAnalyzer.ModelCount
        Get
            ' This driver lists a single model, so ModelNameList returns a name only for index 0.
            Return ModelNameArray.Length
        End Get
    End Property

    Public ReadOnly Property ModelNameList(ByVal index As Integer) As String Implements Plugin.Driver.ISpectrumAnalyzer.ModelNameList
        Get
            ' An index outside 0 to ModelCount - 1 returns an empty string instead of raising an
            ' exception.
            Dim value As String = ""
            If ((index >= 0) And (index < ModelNameArray.Length)) Then
                value = ModelNameArray(index)
            End If
            Return value
        End Get
    End Property
    ReadOnly Property RbwItemsHz As Long() Implements Plugin.Driver.ISpectrumAnalyzer.RbwItemsHz
        Get
            Return RbwItemsHzValue
        End Get
    End Property

    ReadOnly Property VbwItemsHz As Long() Implements Plugin.Driver.ISpectrumAnalyzer.VbwItemsHz
        Get
            Return VbwItemsHzValue
        End Get
    End Property
    ReadOnly Property DetectorItems As Plugin.Driver.SaParameter.DetectorType() Implements Plugin.Driver.ISpectrumAnalyzer.DetectorItems
        Get
            Return DetectorItemsValue
        End Get
    End Property

    ReadOnly Property PreampItems As String() Implements Plugin.Driver.ISpectrumAnalyzer.PreampItems
        Get
            Return PreampItemsValue
        End Get
    End Property

    ''' <summary>Open connection to the spectrum analyzer. Additional options (driver specific).</summary>
    ''' <param name="Model">Instrument model.</param>
    ''' <param name="VisaResource">Instrument VISA resource.</param>
    ''' <param name="Live">Instrument is live or simulated.</param>
    ''' <param name="Log">Log level.</param>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function Open(ByVal Model As String, ByVal VisaResource As String, ByVal Live As Boolean, ByVal Log As Plugin.Logging.Level) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Open
        ' Model, live mode and log level are stored before the VISA resource is opened. The return
        ' code comes from the base Open.
        MyBase.ModelName = Model
        MyBase.LiveMode = Live
        LogLevel = Log
        Return MyBase.Open(VisaResource)
    End Function

    ''' <summary>Close connection to the spectrum analyzer.</summary>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function Close() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Close
        Return MyBase.Close()
    End Function

    ''' <summary>Setting device to LOCAL mode</summary>
    ''' <returns>zero for success or error code otherwise.</returns>
    Public Function GoToLocal() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.GoToLocal
        Return MyBase.GoToLocal()
    End Function

    ''' <summary>Initialize the analyzer.</summary>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function Initialize() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Initialize
        Dim retCode As Integer = 0
        Dim Resp As String = ""

        ' *RST resets the instrument, *CLS clears the status registers, and *OPC? returns a reply
        ' once pending operations have finished. Reading that reply means Initialize returns only
        ' after the reset has completed. If the write fails, the read is skipped and the write's
        ' code is returned.
        If (retCode = 0) Then retCode = Write("*RST;*CLS;*OPC?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)

        Return retCode
    End Function

    ''' <summary>Set default parameters for spectrum analyzer.</summary>
    ''' <param name="Param">Spectrum analyzer parameter structure [in/out].</param>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function SetDefaults(ByRef Param As SaParameter) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SetDefaults
        Return 0
    End Function

    ''' <summary>Set default parameters for spectrum analyzer.</summary>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function SetDefaults() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SetDefaults
        ' Passes the cached parameters to the overload above. The inner call's result is not
        ' checked, and 0 is returned.
        SetDefaults(InstParams)
        Return 0
    End Function

    ''' <summary>Setup the spectrum analyzer.</summary>
    ''' <param name="Param">Spectrum analyzer parameters [in].</param>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function Setup(ByVal Param As SaParameter) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Setup
        Dim retCode As Integer = 0

        ' The cache is filled before any command is sent, so InstParams holds the request even if
        ' a later step fails. TracePoints and SweepCount are written to the cache again further
        ' down, after they have been adjusted.
        InstParams.CopyFrom(Param)

        ' Every step below runs only while retCode is still 0. The failing command's code is
        ' returned, and the remaining settings are not sent.
        If (retCode = 0) Then
            retCode = Write("*CLS")
        End If

        If (retCode = 0) Then
            ' Sends DD 10, which is the value GetDibScaleY reports for reply code 0.
            retCode = SetDibScaleY(10)
        End If

        If retCode = 0 Then retCode = SetLevelUnit(Param.YaxisUnit)

        If retCode = 0 Then retCode = SetStartFrequency(Param.FreqStartHz)
        If retCode = 0 Then retCode = SetStopFrequency(Param.FreqStopHz)

        ' The current preamp state is read first, and that read's return code is ignored. The HS
        ' command is skipped only when both the instrument and the request are "Off". Every other
        ' case sends the requested setting, including an unreadable state that leaves preAmp
        ' empty.
        Dim preAmp As String = ""
        GetInternalPreAmp(preAmp)
        If (preAmp = "Off") And (Param.PreAmp = "Off") Then
            ' do nothing
        Else
            If retCode = 0 Then retCode = SetInternalPreAmp(Param.PreAmp)
        End If

        ' The code handles only 501 and 1001 points, so the request is snapped to one of them, and
        ' values in between go toward the current setting. For example, a request of 700 becomes
        ' 1001 when the instrument is at 501, but becomes 501 when it is at 1001. If the read
        ' fails or returns an unknown code, currentNumOfPoints stays 0 and the request passes
        ' through unchanged. SetSweepPoints then picks TPS for values below 1001 and TPL
        ' otherwise.
        Dim currentNumOfPoints As Integer
        If retCode = 0 Then retCode = GetSweepPoints(currentNumOfPoints)
        If currentNumOfPoints = 501 Then
            If (Param.TracePoints > 501) Then Param.TracePoints = 1001 Else Param.TracePoints = 501
        End If
        If currentNumOfPoints = 1001 Then
            If (Param.TracePoints < 1001) Then Param.TracePoints = 501 Else Param.TracePoints = 1001
        End If
        ' Written back to the cache because GetTrace sizes its byte buffer and output array from
        ' InstParams.TracePoints.
        InstParams.TracePoints = Param.TracePoints
        If retCode = 0 Then retCode = SetSweepPoints(Param.TracePoints)

        ' Attenuation is switched to auto before the reference-level offset and reference level
        ' are sent. Only afterwards is it set to the requested value or mode.
        If retCode = 0 Then retCode = SetAttenuator(0, True)
        If retCode = 0 Then retCode = SetReferenceLevelOffset(Param.ReferenceLevelOffset)
        If retCode = 0 Then retCode = SetReferenceLevel(Param.ReferenceLevel)
        If retCode = 0 Then retCode = SetAttenuator(Param.AttDb, Param.AttAuto)
        If retCode = 0 Then retCode = SetRbw(Param.RbwHz, Param.RbwAuto)
        If retCode = 0 Then retCode = SetVbw(Param.VbwHz, Param.VbwAuto)
        If retCode = 0 Then retCode = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
        If retCode = 0 Then retCode = Write("AB")  ' Clear all traces

        ' Converts the trace mode into the matching trace type for trace 1. NORMAL becomes WRITE,
        ' which SetTraceType sends as AW.
        Dim TraceType As SaParameter.TraceType = 0
        Select Case Param.TraceMode
            Case SaParameter.TraceModeType.NORMAL
                TraceType = SaParameter.TraceType.WRITE
            Case SaParameter.TraceModeType.MAX_HOLD
                TraceType = SaParameter.TraceType.MAX_HOLD
            Case SaParameter.TraceModeType.MIN_HOLD
                TraceType = SaParameter.TraceType.MIN_HOLD
            Case SaParameter.TraceModeType.AVERAGE
                TraceType = SaParameter.TraceType.AVERAGE
            Case Else
        End Select
        If retCode = 0 Then retCode = SetTraceType(TraceType, 1)

        If retCode = 0 Then retCode = SetDetector(Param.Detector)

        ' Hold and average modes are given at least two sweeps, so a requested count of 1 becomes
        ' 2. The adjusted count is cached for CheckSweepComplete and sent with SWPCNT. In NORMAL
        ' mode the count copied in by CopyFrom stays in the cache.
        If (Param.TraceMode <> SaParameter.TraceModeType.NORMAL) Then
            If (Param.SweepCount = 1) Then Param.SweepCount = 2
            InstParams.SweepCount = Param.SweepCount
            If retCode = 0 Then retCode = SetAverageCount(Param.SweepCount)
        End If

        Return retCode
    End Function

    ''' <summary>Read setup parameters from the spectrum analyzer.</summary>
    ''' <param name="Param">Spectrum analyzer parameters [in/out].</param>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function ReadParams(ByRef Param As SaParameter) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.ReadParams
        ' Each getter's return code is discarded, so one failed query does not stop the others,
        ' and the function returns 0. A failed query leaves its field unchanged, or sets it to 0
        ' for the getters that clear the field first.
        Dim retCode As Integer = 0

        ' Read Parameters
        GetLevelUnit(Param.YaxisUnit)
        GetStartFrequency(Param.FreqStartHz)
        GetStopFrequency(Param.FreqStopHz)
        GetReferenceLevelOffset(Param.ReferenceLevelOffset)
        GetReferenceLevel(Param.ReferenceLevel)
        GetAttenuator(Param.AttDb, Param.AttAuto)
        GetRbw(Param.RbwHz, Param.RbwAuto)
        GetVbw(Param.VbwHz, Param.VbwAuto)
        GetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
        GetDetector(Param.Detector)

        ' Only the four trace types that Setup can produce are converted back. VIEW and BLANK
        ' leave Param.TraceMode as the caller passed it.
        Dim TraceType As SaParameter.TraceType = 0
        GetTraceType(TraceType, 1)
        Select Case TraceType
            Case SaParameter.TraceType.MAX_HOLD
                Param.TraceMode = SaParameter.TraceModeType.MAX_HOLD
            Case SaParameter.TraceType.AVERAGE
                Param.TraceMode = SaParameter.TraceModeType.AVERAGE
            Case SaParameter.TraceType.MIN_HOLD
                Param.TraceMode = SaParameter.TraceModeType.MIN_HOLD
            Case SaParameter.TraceType.WRITE
                Param.TraceMode = SaParameter.TraceModeType.NORMAL
            Case Else
        End Select
        ' Matches Setup: NORMAL mode is one sweep, and the other modes read the count that the
        ' instrument holds.
        If Param.TraceMode = SaParameter.TraceModeType.NORMAL Then
            Param.SweepCount = 1
        Else
            GetAverageCount(Param.SweepCount)
        End If

        GetInternalPreAmp(Param.PreAmp)

        GetSweepPoints(Param.TracePoints)

        ' The cache is replaced with the values read, so that Sweep, CheckSweepComplete and
        ' GetTrace work from the instrument's actual state.
        InstParams.CopyFrom(Param)

        Return retCode
    End Function

    ''' <summary>Start sweeping a trace.</summary>
    ''' <param name="Mode">Trace mode.</param>
    ''' <param name="SweepCount">Number of sweeps to average on.</param>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function Sweep(Optional ByVal Mode As SaParameter.TraceModeType = SaParameter.TraceModeType.NORMAL, Optional ByVal SweepCount As Integer = 1) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Sweep
        Dim retCode As Integer = 0
        ' Resets the completed-sweep counter. The number of sweeps to run comes from
        ' InstParams.SweepCount, as set by Setup or ReadParams.
        Me.SweepCount = 0

        ' For hold and average modes, the traces are cleared and both trace 1's type and the
        ' cached detector are sent again before sweeping. NORMAL mode goes straight to the single
        ' sweep.
        If (Mode <> SaParameter.TraceModeType.NORMAL) Then
            If (retCode = 0) Then retCode = Write("AB")  ' Clear all traces

            ' Set Trace mode (Mode: "AB" and Trace-Type: "AMAX,AMIN,AAVG")
            Select Case Mode
                Case SaParameter.TraceModeType.MAX_HOLD
                    If (retCode = 0) Then retCode = SetTraceType(SaParameter.TraceType.MAX_HOLD, 1)
                Case SaParameter.TraceModeType.MIN_HOLD
                    If (retCode = 0) Then retCode = SetTraceType(SaParameter.TraceType.MIN_HOLD, 1)
                Case SaParameter.TraceModeType.AVERAGE
                    If (retCode = 0) Then retCode = SetTraceType(SaParameter.TraceType.AVERAGE, 1)
                Case Else
            End Select

            ' Set Detector Mode
            If (retCode = 0) Then retCode = SetDetector(InstParams.Detector)
        End If

        ' Measure 
        If (retCode = 0) Then retCode = StartSingleSweep()

        Return retCode
    End Function

    ''' <summary>Check if spectrum analyzer sweep is complete.</summary>
    ''' <param name="Complete">Complete state [out].</param>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.CheckSweepComplete
        Dim isComplete As Boolean = False
        ' CheckOpc is declared without a return type, so it returns Object, which CInt converts
        ' here.
        Dim retCode As Integer = CInt(CheckOpc(isComplete))

        ' Each finished sweep is counted once. Below the target, another single sweep is started
        ' and Complete is not set to True. With InstParams.SweepCount = 3, the first two
        ' completions restart the sweep and the third sets Complete. In NORMAL mode the count is
        ' 1, so the first completion finishes.
        If isComplete Then
            SweepCount += 1
            If (SweepCount >= InstParams.SweepCount) Then
                Complete = True
            Else
                If retCode = 0 Then retCode = StartSingleSweep()
            End If
        Else
            Complete = False
        End If

        Return retCode
    End Function

    ''' <summary>Gets trace data in dBm.</summary>
    ''' <param name="Trace">Trace data [out].</param>
    ''' <param name="Offset">Ref-level offset [in].</param>
    ''' <param name="traceNum">trace number.</param>
    ''' <returns></returns>
    Public Function GetTrace(ByRef Trace() As Double, Optional ByVal Offset As Double = 0, Optional ByVal traceNum As Integer = 1) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.GetTrace
        Dim retCode As Integer = 0

        ' The reply is read as raw bytes, two per point, giving 2 * TracePoints bytes in total
        ' (1002 bytes for 501 points).
        If (retCode = 0) Then retCode = Write("TBA?")

        ' The buffer size comes from the cached point count, which Setup and ReadParams keep equal
        ' to the instrument's setting.
        Dim arr(InstParams.TracePoints * 2 - 1) As Byte

        If (retCode = 0) Then retCode = MyBase.Read(arr, 0)

        ' Verrechnen von hi und low byte und umwandeln in dBm.
        Dim dataCount As Integer = InstParams.TracePoints - 1
        ReDim Trace(dataCount)
        For i As Integer = 0 To dataCount
            ' Each point is a 16-bit value with the high byte first; for example, bytes 57 and 0
            ' give 57 * 256 = 14592.
            Dim value As Integer = arr(i * 2) * 256 + arr((i * 2) + 1)
            ' The level is linear in the raw value at 128 counts per unit (12800 / 100). A raw
            ' value of 14592 gives exactly ReferenceLevel + Offset, and 1792 gives 100 below that.
            ' The reference level comes from the cache, not from the instrument.
            Trace(i) = Offset + InstParams.ReferenceLevel - (14592 - value) / 12800 * 100
        Next

        Return retCode
    End Function

    ''' <summary>Do an alignment on the spectrum analyzer (optional).</summary>
    ''' <param name="State">On or Off.</param>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Function Alignment(ByVal State As Boolean) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Alignment
        Return 0
    End Function

    ''' <summary>Continuous sweep.</summary>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function SetContinuousSweep() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SetContinuousSweep
        Return ContinuousSweep()
    End Function

    ''' <summary>Single sweep.</summary>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function SetSingleSweep() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SetSingleSweep
        ' Sends SI on its own, without the OPR8 and *CLS that StartSingleSweep sends before it.
        Return SingleSweep()
    End Function

    ''' <summary>Send command to perform some special operation.</summary>
    ''' <param name="Sd">Send string.</param>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function Send(Sd As String) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Send
        Return 0
    End Function

    ''' <summary>Send command and read response.</summary>
    ''' <param name="Sd">Send string [in].</param>
    ''' <param name="Rd">Receive string [out].</param>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function SendRecive(Sd As String, ByRef Rd As String) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SendRecive
        Return 0
    End Function

    ''' <summary>Query error from remote device.</summary>
    ''' <param name="ErrMsg">Error message string.</param>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function QueryError(ByVal ErrMsg As String) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.QueryError
        Dim retCode As Integer = 0, errNumber As Integer

        ' Returns the parsed error number, not the I/O code. If the write or read fails, errNumber
        ' keeps its default of 0.
        If (retCode = 0) Then retCode = Write("ERRNO?")
        If (retCode = 0) Then retCode = MyBase.Read(ErrMsg, 256)
        If (retCode = 0) Then errNumber = CInt(ErrMsg)

        Return errNumber
    End Function

    ''' <summary>Multi function interface.</summary>
    ''' <param name="func">Multi-function, driver dependent.</param>
    ''' <returns>Zero for success or error code otherwise.</returns>
    Public Function MultiFunction(ByVal func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.MultiFunction
        Return 0
    End Function
    ''' <summary>
    ''' Used by Sweep for the first sweep and by CheckSweepComplete for each further one. *CLS comes
    ''' before SI so that the status byte polled by CheckOpc is cleared before the new sweep starts.
    ''' </summary>
    Private Function StartSingleSweep() As Integer
        Dim retCode As Integer = 0
        If (retCode = 0) Then retCode = Write("OPR8")
        If (retCode = 0) Then retCode = Write("*CLS")
        If (retCode = 0) Then retCode = Write("SI")
        Return retCode
    End Function

    ''' <summary>
    ''' Completion is bit 7 (value 128) of the *STB? status byte. A failed write or read leaves
    ''' OpcStatus at 0 and so reports not complete. In simulated mode every poll reports complete at
    ''' once.
    ''' </summary>
    Private Function CheckOpc(ByRef Complete As Boolean)
        Dim retCode As Integer = 0, Resp As String = "", OpcStatus As Integer = 0

        Complete = False

        If Me.LiveMode Then
            If (retCode = 0) Then retCode = Write("*STB?")
            If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
            If (retCode = 0) Then OpcStatus = CInt(Resp)

            If ((OpcStatus And 128) <> 0) Then
                Complete = True
            End If
        Else
            Complete = True
        End If

        Return retCode
    End Function

    Private Function SetStartFrequency(ByVal freqHz As Double) As Integer
        Dim retCode As Integer = 0, cmd As String

        ' The frequency is written in Hz using the default String.Format conversion.
        ' GetStartFrequency reads it back with FA?.
        cmd = String.Format("FA {0}", freqHz)

        If (retCode = 0) Then retCode = Write(cmd)

        Return retCode
    End Function

    Private Function GetStartFrequency(ByRef freqHz As Double) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        If (retCode = 0) Then retCode = Write("FA?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        ' Val takes the leading number of the reply, giving 0 if there is none. On a failed read,
        ' freqHz is left unchanged.
        If (retCode = 0) Then freqHz = Val(Resp)

        Return retCode
    End Function

    Private Function SetStopFrequency(ByVal freqHz As Double) As Integer
        Dim retCode As Integer = 0, cmd As String

        cmd = String.Format("FB {0}", freqHz)

        If (retCode = 0) Then retCode = Write(cmd)

        Return retCode
    End Function

    Private Function GetStopFrequency(ByRef freqHz As Double) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        If (retCode = 0) Then retCode = Write("FB?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        ' Same parsing as GetStartFrequency, applied to the FB? reply.
        If (retCode = 0) Then freqHz = Val(Resp)

        Return retCode
    End Function

    Private Function SetRbw(ByVal rbwHz As Double, ByVal auto As Boolean) As Integer
        Dim retCode As Integer = 0, cmd As String

        ' In auto mode only BA 1 is sent and rbwHz is ignored. In manual mode BA 0 is sent first,
        ' followed by the value with RB.
        If auto Then
            If (retCode = 0) Then retCode = Write("BA 1")
        Else
            If (retCode = 0) Then retCode = Write("BA 0")
            cmd = String.Format("RB {0}", rbwHz)
            If (retCode = 0) Then retCode = Write(cmd)
        End If

        Return retCode
    End Function

    Private Function GetRbw(ByRef rbwHz As Double, ByRef auto As Boolean) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        If (retCode = 0) Then retCode = Write("BA?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        ' The auto flag is parsed even after a failed read. In that case Resp is empty, matches no
        ' case, and auto keeps its incoming value.
        Select Case Resp.Trim.ToUpper
            Case "1" : auto = True
            Case "0" : auto = False
        End Select
        ' Cleared first so that a failed RB? query returns 0 Hz rather than the caller's value.
        rbwHz = 0
        If (retCode = 0) Then retCode = Write("RB?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        If (retCode = 0) Then rbwHz = Val(Resp)

        Return retCode
    End Function

    Private Function SetVbw(ByVal vbwHz As Double, ByVal auto As Boolean) As Integer
        Dim retCode As Integer = 0, cmd As String

        ' Same pattern as SetRbw, using VA for the auto flag and VB for the value.
        If auto Then
            If (retCode = 0) Then retCode = Write("VA 1")
        Else
            If (retCode = 0) Then retCode = Write("VA 0")
            cmd = String.Format("VB {0}", vbwHz)
            If (retCode = 0) Then retCode = Write(cmd)
        End If

        Return retCode
    End Function

    Private Function GetVbw(ByRef vbwHz As Double, ByRef auto As Boolean) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        If (retCode = 0) Then retCode = Write("VA?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        Select Case Resp.Trim.ToUpper
            Case "1" : auto = True
            Case "0" : auto = False
        End Select

        ' Cleared first for the same reason as in GetRbw.
        vbwHz = 0
        If (retCode = 0) Then retCode = Write("VB?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        If (retCode = 0) Then vbwHz = Val(Resp)

        Return retCode
    End Function

    Private Function SetSweepPoints(ByVal points As Integer) As Integer
        Dim retCode As Integer = 0, cmd As String

        ' Any count below 1001 selects TPS, and 1001 or more selects TPL. These are the two states
        ' that GetSweepPoints decodes as 501 and 1001.
        If points < 1001 Then
            cmd = "TPS"
        Else
            cmd = "TPL"
        End If
        If (retCode = 0) Then retCode = Write(cmd)

        Return retCode
    End Function

    Private Function GetSweepPoints(ByRef points As Integer) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        If (retCode = 0) Then retCode = Write("TP?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        ' Reply 0 means 501 points and reply 1 means 1001. Any other reply, including an empty one
        ' after a failure, leaves points unchanged.
        Select Case Resp.Trim.ToUpper
            Case "0" : points = 501
            Case "1" : points = 1001
        End Select
        Return retCode
    End Function
    Private Function SetSweepTime(ByVal timeSec As Double, ByVal auto As Boolean) As Integer
        Dim retCode As Integer = 0, cmd As String

        If auto Then
            If (retCode = 0) Then retCode = Write("AS 1")
        Else
            If (retCode = 0) Then retCode = Write("AS 0")
            ' The invariant culture keeps the decimal point a period whatever the host locale, so
            ' 0.05 is sent as SW 0.05.
            cmd = String.Format(Globalization.CultureInfo.InvariantCulture, "SW {0}", timeSec)
            If (retCode = 0) Then retCode = Write(cmd)
        End If

        Return retCode
    End Function

    Private Function GetSweepTime(ByRef timeSec As Double, ByRef auto As Boolean) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        If (retCode = 0) Then retCode = Write("AS?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        Select Case Resp.Trim.ToUpper
            Case "1" : auto = True
            Case "0" : auto = False
        End Select

        ' Cleared first so that a failed SW? query returns 0.
        timeSec = 0
        If (retCode = 0) Then retCode = Write("SW?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        If (retCode = 0) Then timeSec = Val(Resp)

        Return retCode
    End Function

    Private Function SetDetector(ByVal detector As SaParameter.DetectorType) As Integer
        Dim retCode As Integer = 0, detStr As String = ""

        ' Mnemonics are written here, but GetDetector decodes numeric replies 0 to 3 in the same
        ' order.
        Select Case detector
            Case SaParameter.DetectorType.AUTO_PEAK : detStr = "NRM"
            Case SaParameter.DetectorType.POSITIVE : detStr = "POS"
            Case SaParameter.DetectorType.NEGATIVE : detStr = "NEG"
            Case SaParameter.DetectorType.SAMPLE : detStr = "SMP"
        End Select

        Dim cmd As String = String.Format("DET {0}", detStr)
        If (retCode = 0) Then retCode = Write(cmd)

        Return retCode
    End Function

    Private Function GetDetector(ByRef detector As SaParameter.DetectorType) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        If (retCode = 0) Then retCode = Write("DET?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)

        ' Decoding happens only after a successful read, and any unrecognised code is reported as
        ' POSITIVE.
        If (retCode = 0) Then
            Select Case Resp.Trim.ToUpper
                Case "0" : detector = SaParameter.DetectorType.AUTO_PEAK
                Case "1" : detector = SaParameter.DetectorType.POSITIVE
                Case "2" : detector = SaParameter.DetectorType.NEGATIVE
                Case "3" : detector = SaParameter.DetectorType.SAMPLE
                Case Else : detector = SaParameter.DetectorType.POSITIVE
            End Select
        End If

        Return retCode
    End Function

    Private Function SetAttenuator(ByVal attDb As Double, ByVal auto As Boolean) As Integer
        Dim retCode As Integer = 0, cmd As String

        ' Same auto/manual pattern as SetRbw, using AA for the auto flag and AT for the value.
        If auto Then
            If (retCode = 0) Then retCode = Write("AA 1")
        Else
            If (retCode = 0) Then retCode = Write("AA 0")
            cmd = String.Format("AT {0}", attDb)
            If (retCode = 0) Then retCode = Write(cmd)
        End If

        Return retCode
    End Function

    Private Function GetAttenuator(ByRef attDb As Double, ByRef auto As Boolean) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        If (retCode = 0) Then retCode = Write("AA?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        Select Case Resp.Trim.ToUpper
            Case "1" : auto = True
            Case "0" : auto = False
        End Select

        ' Cleared first so that a failed AT? query returns 0.
        attDb = 0
        If (retCode = 0) Then retCode = Write("AT?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        If (retCode = 0) Then attDb = Val(Resp)

        Return retCode
    End Function

    Private Function SetReferenceLevel(ByVal level As Double) As Integer
        Dim retCode As Integer = 0, cmd As String

        ' Invariant culture formatting means -10.5 is sent as RL -10.5 on any locale.
        cmd = String.Format(Globalization.CultureInfo.InvariantCulture, "RL {0}", level)
        If (retCode = 0) Then retCode = Write(cmd)

        Return retCode
    End Function

    Private Function GetReferenceLevel(ByRef level As Double) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        If (retCode = 0) Then retCode = Write("RL?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        If (retCode = 0) Then level = Val(Resp)

        Return retCode
    End Function

    Private Function SetReferenceLevelOffset(ByVal level As Double) As Integer
        Dim retCode As Integer = 0, cmd As String

        ' The offset is always switched on together with its value, so an offset of 0 still sends
        ' RO ON 0.
        cmd = String.Format(Globalization.CultureInfo.InvariantCulture, "RO ON {0}", level)
        If (retCode = 0) Then retCode = Write(cmd)

        Return retCode
    End Function

    Private Function GetReferenceLevelOffset(ByRef level As Double) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        If (retCode = 0) Then retCode = Write("RO?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        If (retCode = 0) Then level = Val(Resp)

        Return retCode
    End Function

    Private Function SetAverageCount(ByVal count As Integer) As Integer
        Dim retCode As Integer = 0, cmd As String

        ' Setup sends this count only for hold and average modes, and ReadParams reads it only for
        ' those modes.
        cmd = String.Format("SWPCNT {0}", count)
        If (retCode = 0) Then retCode = Write(cmd)

        Return retCode
    End Function

    Private Function GetAverageCount(ByRef count As Integer) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        count = 0
        If (retCode = 0) Then retCode = Write("SWPCNT?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        ' Val followed by CInt rounds a fractional reply to an integer. Count stays 0 if the write
        ' or read fails.
        If (retCode = 0) Then count = CInt(Val(Resp))

        Return retCode
    End Function

    Private Function SetTraceType(ByVal type As SaParameter.TraceType, Optional ByVal traceNum As Integer = 1) As Integer
        Dim retCode As Integer = 0, cmd As String = ""

        ' Converts the four types that Setup and Sweep use into their commands. The traceNum
        ' argument does not change the command.
        Select Case type
            Case SaParameter.TraceType.WRITE : cmd = "AW"
            Case SaParameter.TraceType.MAX_HOLD : cmd = "AMAX ON"
            Case SaParameter.TraceType.MIN_HOLD : cmd = "AMIN ON"
            Case SaParameter.TraceType.AVERAGE : cmd = "AAVG ON"
            Case Else
        End Select
        If (retCode = 0) Then retCode = Write(cmd)

        Return retCode
    End Function

    Private Function GetTraceType(ByRef type As SaParameter.TraceType, Optional ByVal traceNum As Integer = 1) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        If (retCode = 0) Then retCode = Write("TA?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        If (retCode = 0) Then
            ' Only the last character of the trimmed reply is examined, so any reply ending in 3
            ' becomes MAX_HOLD. An unknown code is treated as WRITE, which ReadParams turns into
            ' NORMAL.
            Select Case Right(Resp.Trim, 1)
                Case "0" : type = SaParameter.TraceType.WRITE
                Case "1" : type = SaParameter.TraceType.VIEW
                Case "2" : type = SaParameter.TraceType.BLANK
                Case "3" : type = SaParameter.TraceType.MAX_HOLD
                Case "4" : type = SaParameter.TraceType.MIN_HOLD
                Case "5" : type = SaParameter.TraceType.AVERAGE
                Case Else : type = SaParameter.TraceType.WRITE
            End Select
        End If

        Return retCode
    End Function
    Private Function SetLevelUnit(ByVal unit As String) As Integer
        Dim retCode As Integer = 0, str As String = "", cmd As String

        ' Unit names are matched case-sensitively in the plugin's spelling. GetLevelUnit converts
        ' the numeric replies back to these same spellings.
        Select Case unit
            Case "dBm" : str = "DBM"
            Case "dBmV" : str = "DBMV"
            Case "dBuV" : str = "DBUV"
            Case "V" : str = "V"
            Case "W" : str = "W"
        End Select

        cmd = String.Format("AUNITS {0}", str)
        If (retCode = 0) Then retCode = Write(cmd)

        Return retCode
    End Function

    Private Function GetLevelUnit(ByRef unit As String) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        If (retCode = 0) Then retCode = Write("AUNITS?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
        If (retCode = 0) Then
            ' Codes 0, 1, 2, 5 and 6 are decoded, and any other reply becomes dBm.
            Select Case Resp.Trim.ToUpper
                Case "0" : unit = "dBm"
                Case "1" : unit = "dBmV"
                Case "2" : unit = "dBuV"
                Case "5" : unit = "V"
                Case "6" : unit = "W"
                Case Else : unit = "dBm"
            End Select
        End If

        Return retCode
    End Function

    Private Function ContinuousSweep() As Integer
        Return Write("CONTS")
    End Function

    Private Function SingleSweep() As Integer
        Return Write("SI")
    End Function
    Private Function SetInternalPreAmp(ByVal setting As String) As Integer
        Dim retCode As Integer = 0

        ' Only the exact strings Off and On send a command. Any other string sends nothing and
        ' returns 0.
        Select Case setting
            Case "Off"
                If retCode = 0 Then retCode = Write("HS OFF")
            Case "On"
                If (retCode = 0) Then retCode = Write("HS ON")
        End Select

        Return retCode
    End Function

    Private Function GetInternalPreAmp(ByRef setting As String) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        ' Cleared first, so a failed read or an unknown reply gives an empty string, which Setup
        ' treats as not Off.
        setting = ""
        If (retCode = 0) Then retCode = Write("HS?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)

        Select Case Resp.Trim.ToUpper
            Case "0" : setting = "Off"
            Case "1" : setting = "On"
        End Select

        Return retCode
    End Function
    Private Function SetDibScaleY(ByVal ratio As Double) As Integer
        Dim cmd As String
        Dim retcode As Integer = 0

        ' Setup calls this with 10, and the value is formatted with the default String.Format
        ' conversion.
        cmd = String.Format("DD {0}", ratio)
        If retcode = 0 Then retcode = Write(cmd)

        Return retcode
    End Function
    Private Function GetDibScaleY(ByRef ratio As Double) As Integer
        Dim retCode As Integer = 0, Resp As String = ""

        If (retCode = 0) Then retCode = Write("DD?")
        If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)

        If (retCode = 0) Then
            ' Replies 0 to 3 are decoded as 10, 5, 2 and 1. Any other reply leaves ratio as it was
            ' passed in.
            Select Case Resp.Trim
                Case "0" : ratio = 10.0
                Case "1" : ratio = 5.0
                Case "2" : ratio = 2.0
                Case "3" : ratio = 1.0
            End Select
        End If

        Return retCode
    End Function

    ''' <summary>
    ''' Reads the *STB? status byte the same way as CheckOpc, but tests bit 0 (value 1). In
    ''' simulated mode uncal stays False. Like CheckOpc, it has no declared return type and returns
    ''' Object.
    ''' </summary>
    Private Function GetUncalState(ByRef uncal As Boolean)
        Dim retCode As Integer = 0, Resp As String = "", SbrStatus As Integer = 0

        uncal = False

        If Me.LiveMode Then
            If (retCode = 0) Then retCode = Write("*STB?")
            If (retCode = 0) Then retCode = MyBase.Read(Resp, 0)
            If (retCode = 0) Then SbrStatus = CInt(Resp)

            If (SbrStatus And 1) <> 0 Then uncal = True
        End If

        Return retCode
    End Function
End Class
