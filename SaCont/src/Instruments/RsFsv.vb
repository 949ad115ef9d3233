' Drives a spectrum analyzer by sending SCPI text through the InstDriver base class, whose Write,
' Read and Spoll calls carry every command and reply. A caller opens the session, may run
' Initialize, then passes an SaParameter to Setup, which sends each setting in a fixed order and
' keeps a copy in InstParams; ReadParams queries the same settings back and refreshes that copy. A
' measurement is Sweep, then repeated CheckSweepComplete until it reports done, then GetTrace,
' whose buffer size comes from InstParams.TracePoints. Most methods chain their steps so that the
' first code other than InstError.NONE skips the remaining steps and is returned.
Imports Plugin
Imports Plugin.Driver

Namespace Instruments
    Public Class RsFsv
        Inherits Plugin.Driver.InstDriver
        Implements Plugin.Driver.ISpectrumAnalyzer

        ''' <summary>
        ''' Last settings applied by Setup or read by ReadParams. GetTrace sizes its receive buffer
        ''' from its TracePoints, so Setup or ReadParams has to run before a trace is fetched.
        ''' </summary>
        Private InstParams As New SaParameter

        ''' <summary>
        ''' Frequency and time scale factors. The lists below and SetDefaults use them to write
        ''' values in Hz and seconds, e.g. 3 * MHz = 3000000.
        ''' </summary>
        Public Const KHz As Double = 1000
        Public Const MHz As Double = 1000000
        Public Const GHz As Double = 1000000000
        Public Const ms As Double = 0.001

        ''' <summary>
        ''' Ten decade steps from 1 Hz to 1 GHz, exposed through RbwItemsHz. The Double products
        ''' such as 1 * kHz are converted to Long when the array is built, so 1 * kHz becomes 1000.
        ''' </summary>
        Private ReadOnly RbwItemsHzValue() As Long =
            New Long() {1, 10, 100, 1 * kHz, 10 * kHz, 100 * kHz, 1 * MHz, 10 * MHz, 100 * MHz, 1 * GHz}
        ''' <summary>
        ''' Same ten decade steps as the RBW list, exposed through VbwItemsHz.
        ''' </summary>
        Private ReadOnly VbwItemsHzValue() As Long =
            New Long() {1, 10, 100, 1 * kHz, 10 * kHz, 100 * kHz, 1 * MHz, 10 * MHz, 100 * MHz, 1 * GHz}
        ''' <summary>
        ''' The four detector kinds that SetDetector can turn into a DET mnemonic and GetDetector
        ''' can parse back.
        ''' </summary>
        Private ReadOnly DetectorItemsValue() As SaParameter.DetectorType = New SaParameter.DetectorType() _
            {SaParameter.DetectorType.Positive, SaParameter.DetectorType.Sample, SaParameter.DetectorType.Negative,
             SaParameter.DetectorType.Rms}
        ''' <summary>
        ''' Preamp choices in the exact case that SetInternalPreAmp matches and that
        ''' GetInternalPreAmp returns.
        ''' </summary>
        Private ReadOnly PreampItemsValue() As String = New String() {"Off", "On"}
        ''' <summary>
        ''' Same point count that SetDefaults and ReadParams write into TracePoints.
        ''' </summary>
        Private ReadOnly TracePointsMax As Integer = 1183
        ''' <summary>
        ''' Model names offered through ModelCount and ModelNameList, in index order.
        ''' </summary>
        Private ReadOnly ModelNameArray() As String = New String() {"FSV", "FSVR", "FSV30"}
        ''' <summary>
        ''' Set to False by GetInternalPreAmp when the preamp query gets a reply it does not
        ''' recognize.
        ''' </summary>
        Private OptionPreamp As Boolean

        Public ReadOnly Property DcCoupl As Boolean Implements ISpectrumAnalyzer.DcCoupl
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property DefParam As String() Implements ISpectrumAnalyzer.DefParam
            Get
                Return Nothing
            End Get
        End Property

        Public Property IsAbort As Boolean Implements ISpectrumAnalyzer.IsAbort

        Public ReadOnly Property LiveMode As Boolean Implements ISpectrumAnalyzer.LiveMode
            Get
                Return MyBase.LiveMode
            End Get
        End Property

        Public ReadOnly Property ModelName As String Implements ISpectrumAnalyzer.ModelName
            Get
                Return MyBase.ModelName
            End Get
        End Property

        Public ReadOnly Property VisaResource As String Implements ISpectrumAnalyzer.VisaResource
            Get
                Return MyBase.VisaResourceStr
            End Get
        End Property

        Public ReadOnly Property ModelCount As Integer Implements ISpectrumAnalyzer.ModelCount
            Get
                Return ModelNameArray.Length
            End Get
        End Property

        ''' <summary>
        ''' Out-of-range indexes, negative or at least ModelCount, return an empty string and do not
        ''' raise an error. With three names, index 3 gives "".
        ''' </summary>
        Public ReadOnly Property ModelNameList(index As Integer) As String Implements ISpectrumAnalyzer.ModelNameList
            Get
                Dim ret As String = ""
                If index >= 0 And index < ModelNameArray.Length Then
                    ret = ModelNameArray(index)
                End If
                Return ret
            End Get
        End Property

        Public ReadOnly Property RbwItemsHz As Long() Implements ISpectrumAnalyzer.RbwItemsHz
            Get
                Return RbwItemsHzValue
            End Get
        End Property

        Public ReadOnly Property VbwItemsHz As Long() Implements ISpectrumAnalyzer.VbwItemsHz
            Get
                Return VbwItemsHzValue
            End Get
        End Property

        Public ReadOnly Property DetectorItems As SaParameter.DetectorType() Implements ISpectrumAnalyzer.DetectorItems
            Get
                Return DetectorItemsValue
            End Get
        End Property

        Public ReadOnly Property PreampItems As String() Implements ISpectrumAnalyzer.PreampItems
            Get
                Return PreampItemsValue
            End Get
        End Property

        ''' <summary>
        ''' The model, live flag and log level are stored on the base class before MyBase.Open runs,
        ''' so they are already in effect while the session opens. The result is whatever code the
        ''' base Open returns.
        ''' </summary>
        Public Function Open(Model As String, VisaResource As String, Live As Boolean, Log As Plugin.Logging.Level) As Integer _
            Implements ISpectrumAnalyzer.Open
            MyBase.ModelName = Model
            MyBase.LiveMode = Live
            MyBase.LogLevel = Log
            Return MyBase.Open(VisaResource)
        End Function

        Public Function Close() As Integer Implements ISpectrumAnalyzer.Close
            Return MyBase.Close()
        End Function

        Public Function GoToLocal() As Integer Implements ISpectrumAnalyzer.GoToLocal
            Return InstError.NONE
        End Function

        ''' <summary>
        ''' *OPC? makes the instrument reply once the reset and status clear have finished. Reading
        ''' that reply holds the method until the reset completes, and only then is display updating
        ''' switched on.
        ''' </summary>
        Public Function Initialize() As Integer Implements ISpectrumAnalyzer.Initialize
            Dim e As Integer = InstError.NONE
            Dim res As String = ""
            If e = InstError.NONE Then
                e = Write("*RST;*CLS;*OPC?")
            End If
            If e = InstError.NONE Then
                e = Read(res)
            End If
            If e = InstError.NONE Then
                e = Write("SYST:DISP:UPD ON")
            End If
            Return e
        End Function

        ''' <summary>
        ''' Fills the caller's object with a 1 MHz to 10 GHz span, auto attenuation, RBW, VBW and
        ''' sweep time, a positive-peak detector, one clear-write sweep, 1183 points and preamp off.
        ''' Nothing is sent to the instrument.
        ''' </summary>
        Public Function SetDefaults(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.SetDefaults
            Param.FreqStartHz = 1 * MHz
            Param.FreqStopHz = 10 * GHz
            Param.ReferenceLevel = 0.0
            Param.AttDb = 10
            Param.AttAuto = True
            Param.RbwHz = 3 * MHz
            Param.RbwAuto = True
            Param.VbwHz = 3 * MHz
            Param.VbwAuto = True
            Param.SweepTimeS = 0.125
            Param.SweepTimeAuto = True
            Param.Detector = Driver.SaParameter.DetectorType.Positive
            Param.TraceMode = Driver.SaParameter.TraceModeType.Clear_write
            Param.SweepCount = 1
            Param.TracePoints = 1183
            Param.PreAmp = "Off"
            Return InstError.NONE
        End Function

        ''' <summary>
        ''' Resets only the stored InstParams copy. The instrument keeps its settings until Setup is
        ''' called.
        ''' </summary>
        Public Function SetDefaults() As Integer Implements ISpectrumAnalyzer.SetDefaults
            SetDefaults(InstParams)
            Return InstError.NONE
        End Function

        ''' <summary>
        ''' The stored copy is taken before any command goes out, so GetTrace sizes its buffer from
        ''' this Param even when a later command fails. The first failing write stops the remaining
        ''' steps, and its code is returned.
        ''' </summary>
        Public Function Setup(Param As SaParameter) As Integer Implements ISpectrumAnalyzer.Setup
            InstParams.CopyFrom(Param)

            Dim e As Integer = InstError.NONE
            Dim cmd As String

            ' spectrum analizer
            e = Write("INST:SEL SAN")

            ' y axis unit
            If e = InstError.NONE Then e = SetLevelUnit(Param.YaxisUnit)

            ' frequency
            If (Param.FreqStartHz = Param.FreqStopHz) Then
                ' zero span
                If e = InstError.NONE Then e = Write("FREQ:SPAN 0HZ")
                ' Equal start and stop frequencies select zero span centred on that frequency.
                ' Start = stop = 100 MHz sends "FREQ:SPAN 0HZ" and then "FREQ:CENT 100000000HZ".
                cmd = String.Format("FREQ:CENT {0}HZ", Param.FreqStartHz)
                If e = InstError.NONE Then e = Write(cmd)
            Else
                ' start, stop freq
                cmd = String.Format("FREQ:STAR {0}HZ", Param.FreqStartHz)
                ' A normal span is sent as start then stop, e.g. "FREQ:STAR 1000000HZ" and
                ' "FREQ:STOP 10000000000HZ" for the defaults.
                If e = InstError.NONE Then e = Write(cmd)
                cmd = String.Format("FREQ:STOP {0}HZ", Param.FreqStopHz)
                If e = InstError.NONE Then e = Write(cmd)
            End If

            ' set 0db for receive level correction
            If e = InstError.NONE Then e = SetAttenuator(0.0, True)
            ' Auto attenuation is switched on before the offset and reference level are sent. The
            ' requested attenuator setting follows them, so with AttAuto False the manual dB value
            ' is the last attenuator command.
            If e = InstError.NONE Then e = SetReferenceLevelOffset(Param.ReferenceLevelOffset)
            If e = InstError.NONE Then e = SetReferenceLevel(Param.ReferenceLevel) ' >0 ok
            If e = InstError.NONE Then e = SetAttenuator(Param.AttDb, Param.AttAuto)

            ' rbw
            If e = InstError.NONE Then e = SetRbw(Param.RbwHz, Param.RbwAuto)

            ' vbw
            If e = InstError.NONE Then e = SetVbw(Param.VbwHz, Param.VbwAuto)

            ' sweep time
            If e = InstError.NONE Then e = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)

            ' detector type
            If e = InstError.NONE Then e = SetDetector(Param.Detector)

            ' Converts the caller's trace mode to the trace type that SetTraceType understands.
            ' Clear_write maps to Write, and Max_hold maps to MaxHold.
            Dim trval As SaParameter.TraceType = 0
            Select Case Param.TraceMode
                Case SaParameter.TraceModeType.Clear_write
                    trval = SaParameter.TraceType.Write
                Case SaParameter.TraceModeType.Average
                    trval = SaParameter.TraceType.Average
                Case SaParameter.TraceModeType.Max_hold
                    trval = SaParameter.TraceType.MaxHold
                Case SaParameter.TraceModeType.Min_hold
                    trval = SaParameter.TraceType.MinHold
            End Select
            ' trace type
            If e = InstError.NONE Then e = SetTraceType(trval)
            ' In clear-write mode the count sent with SWE:COUN is 1 whatever count was requested.
            ' SweepCount 10 with Clear_write sends "SWE:COUN 1".
            If Param.TraceMode = SaParameter.TraceModeType.Clear_write Then
                Param.SweepCount = 1
            End If
            If e = InstError.NONE Then e = SetAverageCount(Param.SweepCount)

            ' preamp
            If e = InstError.NONE Then e = SetInternalPreAmp(Param.PreAmp)

            Return e
        End Function

        ''' <summary>
        ''' Queries each setting in the same order Setup sends them and writes the answers into
        ''' Param. The per-setting codes are not chained, so every query is attempted even after an
        ''' earlier one fails.
        ''' </summary>
        Public Function ReadParams(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.ReadParams
            Dim e As Integer = InstError.NONE

            ' y axis unit
            GetLevelUnit(Param.YaxisUnit)

            ' frequency
            GetStartFrequency(Param.FreqStartHz)
            GetStopFrequency(Param.FreqStopHz)

            ' reference level offset
            GetReferenceLevelOffset(Param.ReferenceLevelOffset)
            ' reference level
            GetReferenceLevel(Param.ReferenceLevel)
            ' attenuator
            GetAttenuator(Param.AttDb, Param.AttAuto)

            ' rbw
            GetRbw(Param.RbwHz, Param.RbwAuto)

            ' vbw
            GetVbw(Param.VbwHz, Param.VbwAuto)

            ' sweep time
            GetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)

            ' detector
            GetDetector(Param.Detector)

            ' trace mode
            Dim trt As SaParameter.TraceType = SaParameter.TraceType.Write
            ' trt starts as Write, so when the query fails the trace mode reported is Clear_write.
            GetTraceType(trt)
            Select Case (trt)
                Case SaParameter.TraceType.Write
                    Param.TraceMode = SaParameter.TraceModeType.Clear_write
                Case SaParameter.TraceType.Average
                    Param.TraceMode = SaParameter.TraceModeType.Average
                Case SaParameter.TraceType.MaxHold
                    Param.TraceMode = SaParameter.TraceModeType.Max_hold
                Case SaParameter.TraceType.MinHold
                    Param.TraceMode = SaParameter.TraceModeType.Min_hold
            End Select

            ' sweep count
            GetAverageCount(Param.SweepCount)

            ' preamp
            GetInternalPreAmp(Param.PreAmp)

            ' The point count is not queried. It is set to the fixed 1183 so that the InstParams
            ' copy made next gives GetTrace the buffer size it uses.
            Param.TracePoints = 1183

            InstParams.CopyFrom(Param)
            Return e
        End Function

        ''' <summary>
        ''' Any running sweep is aborted first, and its write result does not gate the start.
        ''' StartSweep then arms the operation-complete status that CheckSweepComplete polls.
        ''' </summary>
        Public Function Sweep(Optional Mode As SaParameter.TraceModeType = 0, Optional SweepCount As Integer = 1) _
            As Integer Implements ISpectrumAnalyzer.Sweep
            Dim e As Integer = InstError.NONE
            Write("ABOR")
            If e = InstError.NONE Then e = StartSweep()
            Return e
        End Function

        Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements _
            ISpectrumAnalyzer.CheckSweepComplete
            ' Called repeatedly after Sweep. Complete turns True once the sweep's *OPC has set the
            ' event status summary bit.
            Return CheckOpc(Complete)
        End Function

        Public Function GetTrace(ByRef Trace() As Double, Optional Offset As Double = 0.0, Optional traceNum As Integer = 1) _
            As Integer Implements ISpectrumAnalyzer.GetTrace
            Dim e As Integer = InstError.NONE

            ' FORM REAL,32 makes the instrument send trace data as 32-bit binary floats, which
            ' matches the Single buffer below.
            If e = InstError.NONE Then e = Write("FORM REAL,32")

            ' One Single per trace point, e.g. 1183 elements for indexes 0 to 1182, taken from the
            ' last Setup or ReadParams.
            Dim buf(InstParams.TracePoints - 1) As Single
            If e = InstError.NONE Then e = Write("TRAC? TRACE1")
            If e = InstError.NONE Then e = Read(buf, 1)
            If e = InstError.NONE Then
                ' The caller's array is replaced only after a successful read. Each Single is
                ' widened to Double, so on failure the caller's Trace is left as it was.
                Trace = Array.ConvertAll(Of Single, Double)(buf, Function(sd) sd)
            End If
            Return e
        End Function

        Public Function Alignment(State As Boolean) As Integer Implements ISpectrumAnalyzer.Alignment
            Return InstError.NONE
        End Function

        Public Function SetContinuousSweep() As Integer Implements ISpectrumAnalyzer.SetContinuousSweep
            ' Makes the instrument sweep continuously instead of once per INIT.
            Return Write("INIT:CONT ON")
        End Function

        Public Function SetSingleSweep() As Integer Implements ISpectrumAnalyzer.SetSingleSweep
            ' Makes the instrument stop after one sweep, so each Sweep call produces a single new
            ' trace.
            Return Write("INIT:CONT OFF")
        End Function

        Public Function Send(Sd As String) As Integer Implements ISpectrumAnalyzer.Send
            Return InstError.NONE
        End Function

        Public Function SendRecive(Sd As String, ByRef Rd As String) As Integer Implements ISpectrumAnalyzer.SendRecive
            Return InstError.NONE
        End Function

        ''' <summary>
        ''' Returns the instrument's error number, not an InstError code. A reply such as
        ''' "-113,\"Undefined header\"" is split at the first comma and gives -113, and "0,\"No
        ''' error\"" gives 0. The result also stays 0 when the write or read fails.
        ''' </summary>
        Public Function QueryError(ErrMsg As String) As Integer Implements ISpectrumAnalyzer.QueryError
            Dim res As Integer = 0
            Dim e As Integer = Write("SYST:ERR?")
            If e = InstError.NONE Then e = Read(ErrMsg, 256)
            If e = InstError.NONE Then
                res = CInt(ErrMsg.Split(New Char() {","c})(0))
            End If
            Return res
        End Function

        Public Function MultiFunction(func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements _
            ISpectrumAnalyzer.MultiFunction
            Return InstError.NONE
        End Function

        ''' <summary>
        ''' INIT:IMM starts one sweep, and CmdOpcStart adds *OPC so its completion can be polled.
        ''' </summary>
        Private Function StartSweep() As Integer
            Return CmdOpcStart("INIT:IMM")
        End Function

        ''' <summary>
        ''' *CLS clears status, *ESE 1 enables only the operation-complete bit into the summary bit,
        ''' and reading *ESR? clears the event register. A fresh *OPC after the command is then the
        ''' only thing that can set bit 5 of the status byte.
        ''' </summary>
        Private Function CmdOpcStart(command As String)
            Dim e As Integer = InstError.NONE
            Dim resp As String = ""
            If e = InstError.NONE Then e = Write("*CLS;*ESE 1;*ESR?")
            If e = InstError.NONE Then e = Read(resp)
            ' Command and *OPC go in one message, e.g. "INIT:IMM;*OPC", so the completion flag
            ' belongs to that command.
            Dim formatted As String = String.Format("{0};*OPC", command)
            If (e = InstError.NONE) Then
                e = Write(formatted)
            End If
            Return e
        End Function

        ''' <summary>
        ''' Bit 5 (value 32) of the status byte is the event status summary bit. CmdOpcStart's *ESE
        ''' 1 sets it once *OPC marks the command done. Example: stb = 96 sets Complete, stb = 64
        ''' does not. Outside live mode stb is forced to 32, so every check reports complete at once.
        ''' The returned value is the Spoll result, not stb.
        ''' </summary>
        Private Function CheckOpc(ByRef Complete As Boolean)
            Dim stb As Integer = 0
            Complete = False
            Dim e As Integer
            e = Spoll(stb)
            If LiveMode = False Then
                stb = 32
            End If
            ' The masked value converts to Boolean, so any non-zero result of stb And 32 counts as
            ' complete.
            If (stb And 32) Then
                Complete = True
            End If
            Return e
        End Function

        ''' <summary>
        ''' freqHz is changed only when both the query and the read succeed. Val parses the numeric
        ''' reply, so "1.0E+06" gives 1000000.
        ''' </summary>
        Private Function GetStartFrequency(ByRef freqHz As Double) As Integer
            Dim e As Integer = InstError.NONE
            Dim res As String = ""
            If e = InstError.NONE Then e = Write("FREQ:STAR?")
            If e = InstError.NONE Then e = Read(res)
            If e = InstError.NONE Then freqHz = Val(res)
            Return e
        End Function

        Private Function GetStopFrequency(ByRef freqHz As Double) As Integer
            Dim e As Integer = InstError.NONE
            Dim res As String = ""
            If e = InstError.NONE Then e = Write("FREQ:STOP?")
            If e = InstError.NONE Then e = Read(res)
            If e = InstError.NONE Then freqHz = Val(res)
            Return e
        End Function

        ''' <summary>
        ''' In auto mode only the auto switch is sent and rbwHz is ignored. In manual mode auto is
        ''' switched off before the value, e.g. 30 kHz sends "BAND:AUTO OFF" then "BAND 30000HZ".
        ''' </summary>
        Private Function SetRbw(rbwHz As Double, auto As Boolean) As Integer
            Dim e As Integer = 0

            Dim cmd As String
            If (auto) Then
                If e = InstError.NONE Then e = Write("BAND:AUTO ON")
            Else
                If e = InstError.NONE Then e = Write("BAND:AUTO OFF")
                cmd = String.Format("BAND {0}HZ", rbwHz)
                If e = InstError.NONE Then e = Write(cmd)
            End If
            Return e
        End Function

        Private Function GetRbw(ByRef rbwHz As Double, ByRef auto As Boolean) As Integer
            Dim e As Integer = 0
            Dim res As String = ""

            ' Both the short and the numeric reply forms are accepted. Any other reply, including
            ' the empty string left by a failed read, leaves auto unchanged.
            If e = InstError.NONE Then e = Write("BAND:AUTO?")
            If e = InstError.NONE Then e = Read(res)
            Select Case res.Trim.ToUpper
                Case "ON", "1"
                    auto = True
                Case "OFF", "0"
                    auto = False
            End Select

            ' The bandwidth is cleared before its query, so a failure from here on reports 0 Hz.
            rbwHz = 0.0
            If e = InstError.NONE Then e = Write("BAND?")
            If e = InstError.NONE Then e = Read(res)
            If e = InstError.NONE Then rbwHz = Val(res)
            Return e
        End Function

        ''' <summary>
        ''' Same auto-then-value sequence as SetRbw, using the video-bandwidth commands.
        ''' </summary>
        Private Function SetVbw(vbwHz As Double, auto As Boolean) As Integer
            Dim e As Integer = 0

            Dim cmd As String
            If (auto) Then
                If e = InstError.NONE Then e = Write("BAND:VID:AUTO ON")
            Else
                If e = InstError.NONE Then e = Write("BAND:VID:AUTO OFF")
                cmd = String.Format("BAND:VID {0}HZ", vbwHz)
                If e = InstError.NONE Then e = Write(cmd)
            End If
            Return e
        End Function

        ''' <summary>
        ''' Same parsing as GetRbw: auto keeps its value on an unrecognized reply, and vbwHz is 0 if
        ''' its query fails.
        ''' </summary>
        Private Function GetVbw(ByRef vbwHz As Double, ByRef auto As Boolean) As Integer
            Dim e As Integer = 0
            Dim res As String = ""
            If e = InstError.NONE Then e = Write("BAND:VID:AUTO?")
            If e = InstError.NONE Then e = Read(res)
            Select Case res.Trim.ToUpper
                Case "ON", "1"
                    auto = True
                Case "OFF", "0"
                    auto = False
            End Select

            vbwHz = 0.0
            If e = InstError.NONE Then e = Write("BAND:VID?")
            If e = InstError.NONE Then e = Read(res)
            If e = InstError.NONE Then vbwHz = Val(res)
            Return e
        End Function

        ''' <summary>
        ''' The value is formatted with the invariant culture and sent in seconds without a unit, so
        ''' 0.125 goes out as "SWE:TIME 0.125" with a dot separator on any system locale.
        ''' </summary>
        Private Function SetSweepTime(timeSec As Double, auto As Boolean) As Integer
            Dim e As Integer = 0

            Dim cmd As String
            If (auto) Then
                If e = InstError.NONE Then e = Write("SWE:TIME:AUTO ON")
            Else
                If e = InstError.NONE Then e = Write("SWE:TIME:AUTO OFF")
                cmd = String.Format(Globalization.CultureInfo.InvariantCulture, "SWE:TIME {0}", timeSec)
                If e = InstError.NONE Then e = Write(cmd)
            End If
            Return e
        End Function

        ''' <summary>
        ''' Same parsing as GetRbw: auto keeps its value on an unrecognized reply, and timeSec is 0
        ''' if its query fails.
        ''' </summary>
        Private Function GetSweepTime(ByRef timeSec As Double, ByRef auto As Boolean) As Integer
            Dim e As Integer = 0
            Dim res As String = ""
            If e = InstError.NONE Then e = Write("SWE:TIME:AUTO?")
            If e = InstError.NONE Then e = Read(res)
            Select Case res.Trim.ToUpper
                Case "ON", "1"
                    auto = True
                Case "OFF", "0"
                    auto = False
            End Select

            timeSec = 0.0
            If e = InstError.NONE Then e = Write("SWE:TIME?")
            If e = InstError.NONE Then e = Read(res)
            If e = InstError.NONE Then timeSec = Val(res)
            Return e
        End Function

        ''' <summary>
        ''' Maps the four listed detector kinds to their SCPI mnemonics, e.g. Rms sends "DET RMS".
        ''' </summary>
        Private Function SetDetector(detector As SaParameter.DetectorType) As Integer
            Dim e As Integer = 0
            Dim det As String = ""
            Select Case detector
                Case SaParameter.DetectorType.Positive
                    det = "POS"
                Case SaParameter.DetectorType.Sample
                    det = "SAMP"
                Case SaParameter.DetectorType.Negative
                    det = "NEG"
                Case SaParameter.DetectorType.Rms
                    det = "RMS"
            End Select
            Dim cmd As String = String.Format("DET {0}", det)
            If e = InstError.NONE Then e = Write(cmd)
            Return e
        End Function

        ''' <summary>
        ''' Both short and long reply forms are accepted, and any other reply gives Positive. When
        ''' the query or read fails, detector keeps its previous value.
        ''' </summary>
        Private Function GetDetector(ByRef detector As SaParameter.DetectorType) As Integer
            Dim e As Integer = 0
            Dim res As String = ""
            If e = InstError.NONE Then e = Write("DET?")
            If e = InstError.NONE Then e = Read(res)
            If e = InstError.NONE Then
                Select Case (res.Trim.ToUpper)
                    Case "POS", "POSITIVE"
                        detector = SaParameter.DetectorType.Positive
                    Case "SAMP", "SAMPLE"
                        detector = SaParameter.DetectorType.Sample
                    Case "NEG", "NEGATIVE"
                        detector = SaParameter.DetectorType.Negative
                    Case "RMS"
                        detector = SaParameter.DetectorType.Rms
                    Case Else
                        detector = SaParameter.DetectorType.Positive
                End Select
            End If
            Return e
        End Function

        ''' <summary>
        ''' In auto mode attDb is ignored. In manual mode 10 dB sends "INP:ATT:AUTO OFF" then
        ''' "INP:ATT 10".
        ''' </summary>
        Private Function SetAttenuator(attDb As Double, auto As Boolean) As Integer
            Dim e As Integer = 0
            If (auto) Then
                If e = InstError.NONE Then e = Write("INP:ATT:AUTO ON")
            Else
                If e = InstError.NONE Then e = Write("INP:ATT:AUTO OFF")
                Dim cmd As String = String.Format("INP:ATT {0}", attDb)
                If e = InstError.NONE Then e = Write(cmd)
            End If
            Return e
        End Function

        ''' <summary>
        ''' Same parsing as GetRbw: auto keeps its value on an unrecognized reply, and attDb is 0 if
        ''' its query fails.
        ''' </summary>
        Private Function GetAttenuator(ByRef attDb As Double, ByRef auto As Boolean) As Integer
            Dim e As Integer = 0
            Dim res As String = ""
            If e = InstError.NONE Then e = Write("INP:ATT:AUTO?")
            If e = InstError.NONE Then e = Read(res)
            Select Case res.Trim.ToUpper
                Case "ON", "1"
                    auto = True
                Case "OFF", "0"
                    auto = False
            End Select

            attDb = 0.0
            If e = InstError.NONE Then e = Write("INP:ATT?")
            If e = InstError.NONE Then e = Read(res)
            If e = InstError.NONE Then attDb = Val(res)
            Return e
        End Function

        ''' <summary>
        ''' Invariant formatting keeps a dot separator, so -10.5 goes out as "DISP:WIND:TRAC:Y:RLEV
        ''' -10.5".
        ''' </summary>
        Private Function SetReferenceLevel(level As Double) As Integer
            Dim e As Integer = 0
            Dim str As String = String.Format(Globalization.CultureInfo.InvariantCulture, "DISP:WIND:TRAC:Y:RLEV {0}", level)
            If e = InstError.NONE Then e = Write(str)
            Return e
        End Function

        ''' <summary>
        ''' level is changed only on a successful read, and Val parses the numeric reply.
        ''' </summary>
        Private Function GetReferenceLevel(ByRef level As Double) As Integer
            Dim e As Integer = 0
            Dim res As String = ""
            If e = InstError.NONE Then e = Write("DISP:WIND:TRAC:Y:RLEV?")
            If e = InstError.NONE Then e = Read(res)
            If e = InstError.NONE Then level = Val(res)
            Return e
        End Function

        ''' <summary>
        ''' The offset is formatted like the reference level, with the invariant culture, e.g. 20
        ''' sends "DISP:WIND:TRAC:Y:RLEV:OFFS 20".
        ''' </summary>
        Private Function SetReferenceLevelOffset(level As Double) As Integer
            Dim e As Integer = 0
            Dim str As String = String.Format(Globalization.CultureInfo.InvariantCulture, "DISP:WIND:TRAC:Y:RLEV:OFFS {0}", level)
            If e = InstError.NONE Then e = Write(str)
            Return e
        End Function

        Private Function GetReferenceLevelOffset(ByRef level As Double) As Integer
            Dim e As Integer = 0
            Dim res As String = ""
            If e = InstError.NONE Then e = Write("DISP:WIND:TRAC:Y:RLEV:OFFS?")
            If e = InstError.NONE Then e = Read(res)
            If e = InstError.NONE Then level = Val(res)
            Return e
        End Function

        ''' <summary>
        ''' The count is sent through SWE:COUN for every trace mode. Setup forces it to 1 for clear
        ''' write.
        ''' </summary>
        Private Function SetAverageCount(count As Integer) As Integer
            Dim e As Integer = 0
            Dim str As String = String.Format("SWE:COUN {0}", count)
            If e = InstError.NONE Then e = Write(str)
            Return e
        End Function

        ''' <summary>
        ''' count is cleared first, so a failed query reports 0. A reply of "10" parses with Val and
        ''' becomes the integer 10.
        ''' </summary>
        Private Function GetAverageCount(ByRef count As Integer) As Integer
            Dim e As Integer = 0
            Dim res As String = ""
            count = 0
            If e = InstError.NONE Then e = Write("SWE:COUN?")
            If e = InstError.NONE Then e = Read(res)
            If e = InstError.NONE Then count = Val(res)
            Return e
        End Function

        ''' <summary>
        ''' Maps each trace type to a DISP:TRAC1:MODE command. Average sends "DISP:TRAC1:MODE AVER".
        ''' </summary>
        Private Function SetTraceType(type As SaParameter.TraceType) As Integer
            Dim e As Integer = 0
            Dim tt As String = ""
            Select Case (type)
                Case SaParameter.TraceType.Write
                    tt = "DISP:TRAC1:MODE WRIT"
                Case SaParameter.TraceType.Average
                    tt = "DISP:TRAC1:MODE AVER"
                Case SaParameter.TraceType.MaxHold
                    tt = "DISP:TRAC1:MODE MAXH"
                Case SaParameter.TraceType.MinHold
                    tt = "DISP:TRAC1:MODE MINH"
            End Select
            If e = InstError.NONE Then e = Write(tt)
            Return e
        End Function

        ''' <summary>
        ''' Short and long reply forms are accepted, and anything else reads as Write. The value is
        ''' left untouched when the query or read fails.
        ''' </summary>
        Private Function GetTraceType(ByRef type As SaParameter.TraceType) As Integer
            Dim e As Integer = 0
            Dim res As String = ""
            Dim query As String = String.Format("DISP:TRAC1:MODE?")
            If e = InstError.NONE Then e = Write(query)
            If e = InstError.NONE Then e = Read(res)
            If e = InstError.NONE Then
                Select Case (res.Trim.ToUpper)
                    Case "WRIT", "WRITE"
                        type = SaParameter.TraceType.Write
                    Case "AVER", "AVERAGE"
                        type = SaParameter.TraceType.Average
                    Case "MAXH", "MAXHOLD"
                        type = SaParameter.TraceType.MaxHold
                    Case "MINH", "MINHOLD"
                        type = SaParameter.TraceType.MinHold
                    Case Else
                        type = SaParameter.TraceType.Write
                End Select
            End If
            Return e
        End Function

        ''' <summary>
        ''' level starts as the upper-cased input, so a unit outside the three matched constants is
        ''' still sent, upper-cased, e.g. "dBuV" gives "UNIT:POW DBUV".
        ''' </summary>
        Private Function SetLevelUnit(unit As String) As Integer
            Dim e As Integer = 0
            Dim level As String = unit.ToUpper

            Select Case unit
                Case SaParameter.LevelUnit.dBm
                    level = "DBM"
                Case SaParameter.LevelUnit.dBmV
                    level = "DBMV"
                Case SaParameter.LevelUnit.dBmA
                    level = "DBMA"
            End Select

            Dim str As String = String.Format("UNIT:POW {0}", level)
            If e = InstError.NONE Then e = Write(str)
            Return e
        End Function

        ''' <summary>
        ''' Converts the instrument's upper-case unit reply to display spelling, e.g. "DBUVM"
        ''' becomes "dBuV/m". An unrecognized reply becomes "dBm", and a failed query leaves unit
        ''' unchanged.
        ''' </summary>
        Private Function GetLevelUnit(ByRef unit As String) As Integer
            Dim e As Integer = 0
            Dim res As String = ""
            If e = InstError.NONE Then e = Write("UNIT:POW?")
            If e = InstError.NONE Then e = Read(res)
            If e = InstError.NONE Then
                Select Case (res.Trim.ToUpper)
                    Case "DBM"
                        unit = "dBm"
                    Case "DBMV"
                        unit = "dBmV"
                    Case "DBMA"
                        unit = "dBmA"
                    Case "V"
                        unit = "V"
                    Case "W"
                        unit = "W"
                    Case "A"
                        unit = "A"
                    Case "DBUV"
                        unit = "dBuV"
                    Case "DBUA"
                        unit = "dBuA"
                    Case "DBUVM"
                        unit = "dBuV/m"
                    Case "DBUAM"
                        unit = "dBuA/m"
                    Case "DBPT"
                        unit = "dBpT"
                    Case "DBG"
                        unit = "dBG"
                    Case Else
                        unit = "dBm"
                End Select
            End If
            Return e
        End Function

        ''' <summary>
        ''' Matching is case-sensitive against "Off" and "On", the PreampItems spellings. Any other
        ''' string sends nothing and returns 0.
        ''' </summary>
        Private Function SetInternalPreAmp(setting As String) As Integer
            Dim e As Integer = 0
            Select Case setting
                Case "Off"
                    If e = InstError.NONE Then e = Write("INP:GAIN:STAT OFF")
                Case "On"
                    If e = InstError.NONE Then e = Write("INP:GAIN:STAT ON")
            End Select
            Return e
        End Function

        ''' <summary>
        ''' "ON"/"1" and "OFF"/"0" map to the PreampItems spellings. Any other reply, including the
        ''' empty string left by a failed read, reports "Off" and clears OptionPreamp.
        ''' </summary>
        Private Function GetInternalPreAmp(ByRef setting As String) As Integer
            Dim e As Integer = 0
            Dim res As String = ""
            Dim cmd As String = String.Format("INP:GAIN:STAT?")
            If e = InstError.NONE Then e = Write(cmd)
            If e = InstError.NONE Then e = Read(res)
            Select Case (res.Trim.ToUpper)
                Case "ON", "1"
                    setting = "On"
                Case "OFF", "0"
                    setting = "Off"
                Case Else
                    setting = "Off"
                    OptionPreamp = False
            End Select
            Return e
        End Function

    End Class
End Namespace
