' Drives a spectrum analyzer of the models in ModelNameArray through the ISpectrumAnalyzer
' interface, sending SCPI text commands with the Write and Read methods inherited from InstDriver.
' Callers open the connection and may initialize the instrument. Setup then sends a parameter set,
' keeps a copy in InstParams and times one trial sweep into the shared timeval. Sweep starts a
' single sweep, CheckSweepComplete is polled until InstParams.SweepCount sweeps have finished,
' restarting each one, and GetTrace fetches a binary trace sized by InstParams.TracePoints. When
' LiveMode is off, completion checks report done at once.
Imports Plugin.Driver
Imports Plugin.Logging

Namespace Instruments
Public Class TK_RSAxxx
    Inherits InstDriver
    Implements ISpectrumAnalyzer

    ''' <summary>
    ''' Copy of the last settings applied by Setup or read back by ReadParams; Sweep,
    ''' CheckSweepComplete and GetTrace take Detector, SweepCount and TracePoints from here rather
    ''' than from the caller.
    ''' </summary>
    Private InstParams As New SaParameter

    ''' <summary>
    ''' Frequency multipliers in hertz, so 300 * KHz is 300000 and 6200 * MHz is 6.2e9.
    ''' </summary>
    Public Const KHz As Double = 1000
    Public Const MHz As Double = KHz * 1000
    Public Const GHz As Double = MHz * 1000

    ''' <summary>
    ''' Seconds per millisecond.
    ''' </summary>
    Public Const ms As Double = 0.001

    ''' <summary>
    ''' Duration in milliseconds of the trial sweep timed by MeasSweepTime; CheckOpc sends no query
    ''' until this much time has passed since starttime. Being Shared, the value is common to every
    ''' instance of this class.
    ''' </summary>
    Private Shared timeval As Integer
    ''' <summary>
    ''' Moment the latest single sweep was started by StartSingleSweep, also Shared across
    ''' instances.
    ''' </summary>
    Private Shared starttime As Date

    ''' <summary>
    ''' Selectable bandwidths in whole hertz handed out to callers, filled in the constructor.
    ''' </summary>
    Private ReadOnly RbwItemsHzValue As Long()
    Private ReadOnly VbwItemsHzValue As Long()

    ''' <summary>
    ''' Detector and preamp choices offered through DetectorItems and PreampItems; the preamp
    ''' strings match the "Off" and "On" cases that SetInternalPreAmp acts on.
    ''' </summary>
    Private ReadOnly DetectorItemsValue As SaParameter.DetectorType()
    Private ReadOnly PreampItemsValue As String()

    ''' <summary>
    ''' Supported models; the same strings select the frequency range in SetDefaults.
    ''' </summary>
    Private ReadOnly ModelNameArray As String()

    ''' <summary>
    ''' Fills the lists above with the models that SetDefaults names.
    ''' </summary>
    Public Sub New()
        ' Steps run from 10 Hz to 3 MHz in a 1-3 sequence and end at 5 MHz; each element holds
        ' whole hertz, so 300 * KHz stores 300000.
        RbwItemsHzValue = New Long() {10, 30, 100, 300, 1 * KHz, 3 * KHz, 10 * KHz, 30 * KHz, 100 * KHz, 300 * KHz, 1 * MHz, 3 * MHz, 5 * MHz}
        VbwItemsHzValue = New Long() {10, 30, 100, 300, 1 * KHz, 3 * KHz, 10 * KHz, 30 * KHz, 100 * KHz, 300 * KHz, 1 * MHz, 3 * MHz, 5 * MHz}
        DetectorItemsValue = New SaParameter.DetectorType() {SaParameter.DetectorType.Sample, SaParameter.DetectorType.Positive,
            SaParameter.DetectorType.Negative, SaParameter.DetectorType.Average, SaParameter.DetectorType.NormalOrVideo}
        PreampItemsValue = New String() {"Off", "On"}
        ModelNameArray = New String() {"Tektronix RSA306B", "Tektronix RSA603A", "Tektronix RSA607A"}
    End Sub

    ''' <summary>
    ''' Count of finished sweeps in the current run, raised by CheckSweepComplete each time the
    ''' instrument reports operation complete and compared with InstParams.SweepCount.
    ''' </summary>
    Private SweepCount As Integer

#Region "Plugin  Property  ==========================================="

    ''' <summary>
    ''' Reports that DC coupling is not offered; GetRfCupling likewise yields False and SetRfCupling
    ''' sends nothing.
    ''' </summary>
    Public ReadOnly Property DcCoupl As Boolean Implements ISpectrumAnalyzer.DcCoupl
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' No default parameter strings are supplied.
    ''' </summary>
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
    ''' Returns the model at index, or an empty string for any index outside 0 to ModelCount - 1, so
    ''' callers can loop without their own range check.
    ''' </summary>
    Public ReadOnly Property ModelNameList(index As Integer) As String Implements ISpectrumAnalyzer.ModelNameList
        Get
            Dim result As String = ""
            If (index >= 0) And (index < ModelNameArray.Length) Then
                result = ModelNameArray(index)
            End If
            Return result
        End Get
    End Property

    Public ReadOnly Property RbwItemsHz As Long() Implements ISpectrumAnalyzer.RbwItemsHz
        Get
            Return RbwItemsHzValue
        End Get
    End Property

    Public ReadOnly Property VbwItemsHz As Long() Implements ISpectrumAnalyzer.VbwItemsHz
        Get
            Return RbwItemsHzValue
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


#End Region

    ''' <summary>
    ''' Stores model, live flag and log level on the base driver before the base Open runs with the
    ''' VISA resource, so the model switch in SetDefaults and every LiveMode check see these values;
    ''' the base result code is returned unchanged.
    ''' </summary>
    Public Function Open(Model As String, VisaResource As String, Live As Boolean,
                         Log As Level) As Integer Implements ISpectrumAnalyzer.Open
        MyBase.ModelName = Model
        MyBase.LiveMode = Live
        MyBase.LogLevel = Log
        Return MyBase.Open(VisaResource)
    End Function

    Public Function Close() As Integer Implements ISpectrumAnalyzer.Close
        Return MyBase.Close
    End Function

    ''' <summary>
    ''' Returns success without sending anything; Alignment, Send, SendRecive and MultiFunction
    ''' below behave the same way.
    ''' </summary>
    Public Function GoToLocal() As Integer Implements ISpectrumAnalyzer.GoToLocal
        Return RETURN_SUCCESS
    End Function

    ''' <summary>
    ''' Resets the instrument and clears its status, then reads the reply to *OPC?, which per IEEE
    ''' 488.2 comes only after pending operations have finished, so the call does not return before
    ''' the reset is done. Each step runs only if the previous one succeeded, the pattern the
    ''' methods here follow.
    ''' </summary>
    Public Function Initialize() As Integer Implements ISpectrumAnalyzer.Initialize
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        If res = RETURN_SUCCESS Then
            res = Write("*RST;*CLS;*OPC?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If

        Return res
    End Function

    ''' <summary>
    ''' Fills Param with this driver's defaults: -20 reference level, automatic attenuation, RBW and
    ''' VBW at 300 kHz in auto, sample detector, clear-write trace, one sweep, 801 points and preamp
    ''' off. The span depends on ModelName as set by Open; for a model not in the list FreqStartHz
    ''' and FreqStopHz keep their previous values.
    ''' </summary>
    Public Function SetDefaults(ByRef Param As SaParameter) As Integer _
        Implements ISpectrumAnalyzer.SetDefaults
        With Param
            .ReferenceLevel = -20
            .AttDb = 0

            .AttAuto = True
            .RbwHz = 300 * KHz
            .RbwAuto = True

            .VbwHz = 300 * KHz
            .VbwAuto = True

            .SweepTimeAuto = False

            .Detector = SaParameter.DetectorType.Sample
            .TraceMode = SaParameter.TraceModeType.ClearWrite

            .SweepCount = 1

            .TracePoints = 801

            .PreAmp = "Off"

            ' Every listed model starts at 9 kHz and only the stop frequency differs, e.g. the
            ' second model stops at 3000 * MHz, which is 3 GHz.
            Select Case ModelName
                Case "Tektronix RSA306B"
                    .FreqStartHz = 9 * KHz
                    .FreqStopHz = 6200 * MHz
                Case "Tektronix RSA603A"
                    .FreqStartHz = 9 * KHz
                    .FreqStopHz = 3000 * MHz
                Case "Tektronix RSA607A"
                    .FreqStartHz = 9 * KHz
                    .FreqStopHz = 7500 * MHz
            End Select
        End With

        Return RETURN_SUCCESS
    End Function

    ''' <summary>
    ''' Writes the defaults into InstParams only; nothing reaches the instrument until Setup runs.
    ''' </summary>
    Public Function SetDefaults() As Integer Implements ISpectrumAnalyzer.SetDefaults
        SetDefaults(InstParams)
        Return RETURN_SUCCESS
    End Function

    ''' <summary>
    ''' Sends each setting in Param in a fixed order, skipping further commands after the first
    ''' failed one, and finally times a real sweep. InstParams is copied first, so later sweep and
    ''' trace calls use these values even when a command fails part way.
    ''' </summary>
    Public Function Setup(Param As SaParameter) As Integer _
        Implements ISpectrumAnalyzer.Setup
        Dim res As Integer = RETURN_SUCCESS
        InstParams.CopyFrom(Param)

        If res = RETURN_SUCCESS Then
            res = SetLevelUnit(Param.YaxisUnit)
        End If

        'Wenn start und stop frequenz gleich -> zerospan
        If Param.FreqStartHz = Param.FreqStopHz Then
            If res = RETURN_SUCCESS Then
                res = Write("System:PRESet:DPX ZERospan")
            End If
            ' Equal start and stop load the DPX zero-span preset, and the single frequency is sent
            ' as the center of marker 1 instead of a start and stop pair.
            Dim cmd = String.Format("CALCulate:BOBW:MARKer1:SET:CENTer {0}HZ", Param.FreqStartHz)
            If res = RETURN_SUCCESS Then
                res = Write(cmd)
            End If
        Else
            If res = RETURN_SUCCESS Then
                res = SetStartFrequency(Param.FreqStartHz)
            End If
            If res = RETURN_SUCCESS Then
                res = SetStopFrequency(Param.FreqStopHz)
            End If
        End If

        'Reset Attenuation to 0dB, sinnloll wenn Msst kein Attenuator eingebaut hat
        If res = RETURN_SUCCESS Then
            ' Attenuation is first switched to auto, where the value 0 is not sent, and the
            ' requested attenuation follows only after the reference level, so the caller's
            ' setting is the last attenuation command the instrument receives.
            res = SetAttenuator(0, True)
        End If

        If res = RETURN_SUCCESS Then
            ' SetReferenceLevelOffset sends nothing, so ReferenceLevelOffset has no effect on the
            ' instrument.
            res = SetReferenceLevelOffset(Param.ReferenceLevelOffset)
        End If
        If res = RETURN_SUCCESS Then
            res = SetReferenceLevel(Param.ReferenceLevel)
        End If

        If res = RETURN_SUCCESS Then
            res = SetAttenuator(Param.AttDb, Param.AttAuto)
        End If

        If res = RETURN_SUCCESS Then
            res = SetRbw(Param.RbwHz, Param.RbwAuto)
        End If

        If res = RETURN_SUCCESS Then
            res = SetVbw(Param.VbwHz, Param.VbwAuto)
        End If

        If res = RETURN_SUCCESS Then
            ' SetSweepTime sends nothing; the sweep duration is instead measured by MeasSweepTime
            ' at the end.
            res = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
        End If

        If res = RETURN_SUCCESS Then
            res = SetTraceType(Param.TraceMode)
        End If

        If res = RETURN_SUCCESS Then
            res = SetDetector(Param.Detector)
        End If

        ' In Clear mode only one sweep is taken, so the count is forced to 1 in both Param and
        ' InstParams; CheckSweepComplete then reports completion after the first finished sweep.
        If Param.TraceMode = SaParameter.TraceModeType.Clear Then
            Param.SweepCount = 1
            InstParams.SweepCount = 1
        End If

        If res = RETURN_SUCCESS Then
            ' SetAverageCount caps the value sent at 1000, while InstParams keeps the uncapped
            ' count that CheckSweepComplete compares against.
            res = SetAverageCount(Param.SweepCount)
        End If

        If res = RETURN_SUCCESS Then
            res = SetInternalPreAmp(Param.PreAmp)
        End If

        If res = RETURN_SUCCESS Then
            res = SetSweepPoints(Param.TracePoints)
        End If

        If res = RETURN_SUCCESS Then
            res = SetRfCupling(Param.DcCoupling)
        End If
        'end paramters set
        MeasSweepTime()
        ' MeasSweepTime runs even when an earlier command failed; the measured time in
        ' milliseconds goes back to the caller in SweepTimeMs and stays in timeval for CheckOpc.
        Param.SweepTimeMs = timeval

        Return res
    End Function

    ''' <summary>
    ''' Reads each setting from the instrument into Param, then mirrors Param into InstParams so
    ''' later sweeps and trace reads follow the instrument's actual state. Getters that send nothing
    ''' leave SweepTimeS unchanged, and DcCoupling comes back False.
    ''' </summary>
    Public Function ReadParams(ByRef Param As SaParameter) As Integer _
        Implements ISpectrumAnalyzer.ReadParams
        Dim res As Integer = RETURN_SUCCESS
        With Param
            GetLevelUnit(.YaxisUnit)
            GetStartFrequency(.FreqStartHz)
            GetStopFrequency(.FreqStopHz)
            GetReferenceLevel(.ReferenceLevel)
            GetAttenuator(.AttDb, .AttAuto)
            GetRbw(.RbwHz, .RbwAuto)
            GetVbw(.VbwHz, .VbwAuto)
            GetSweepTime(.SweepTimeS, .SweepTimeAuto)
            GetDetector(.Detector)
            GetTraceType(.TraceMode)
            GetAverageCount(.SweepCount)
            GetInternalPreAmp(.PreAmp)
            GetSweepPoints(.TracePoints)
            GetRfCupling(.DcCoupling)
        End With
        InstParams.CopyFrom(Param)
        Return res
    End Function

    ''' <summary>
    ''' Starts one single sweep; for any mode other than Clear it first changes the trace function
    ''' and resends the detector stored in InstParams. Completion must then be polled with
    ''' CheckSweepComplete, which starts further sweeps as needed. In Clear mode the trace function
    ''' stays as Setup left it.
    ''' </summary>
    Public Function Sweep(Optional Mode As SaParameter.TraceModeType = SaParameter.TraceModeType.Clear,
                          Optional SweepCount As Integer = 1) As Integer _
        Implements ISpectrumAnalyzer.Sweep
        Dim res As Integer = RETURN_SUCCESS

        ' Standard sweep mode is overwrite, but is disabled when max hold or averaging are enabled.  To put instrument in overwrite mode, 
        ' you can slect other trace function and then overwrite mode or issue the trace clear write function.
        ' Note that some instruments may have other function mode called "None" that allows for overwrite mode
        ' without having to send this command

        If Not Mode = SaParameter.TraceModeType.Clear Then
            If res = RETURN_SUCCESS Then
                ' Switching to NONE first, as described above, puts the trace back into overwrite
                ' before the requested function is applied.
                Write(":TRAC1:SPEC:FUNC NONE")
            End If
            SetTraceType(Mode)
            res = SetDetector(InstParams.Detector)
        End If

        SweepCount = 0
        StartSingleSweep()

        Return res
    End Function

    ''' <summary>
    ''' Offline, every call reports completion at once. Live, each call asks CheckOpc whether the
    ''' running sweep has finished; each finish raises SweepCount, and until it reaches
    ''' InstParams.SweepCount the next single sweep is started at once. For example, with
    ''' InstParams.SweepCount 3 and SweepCount at 0, the third reported finish sets Complete.
    ''' </summary>
    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer _
        Implements ISpectrumAnalyzer.CheckSweepComplete
        Dim res As Integer = RETURN_SUCCESS
        Dim sweepcountmax As Integer
        sweepcountmax = InstParams.SweepCount

        If LiveMode Then
            Dim opcOK = False
            ' CheckOpc returns early with opcOK False while fewer than timeval milliseconds have
            ' passed since starttime, so frequent polling sends no query before the measured sweep
            ' time is over.
            res = CheckOpc(opcOK)
            Complete = False
            If opcOK Then
                SweepCount += 1
                If SweepCount >= sweepcountmax Then
                    Complete = True
                Else
                    If res = 0 Then
                        res = StartSingleSweep()
                    End If
                End If
            End If
        Else
            Complete = True
        End If

        Return res
    End Function

    ''' <summary>
    ''' Fetches trace 1 as an IEEE 488.2 definite-length binary block and turns each 4-byte group
    ''' into one value, giving TracePoints elements. The elapsed fetch time is written to the log at
    ''' message level.
    ''' </summary>
    Public Function GetTrace(ByRef Trace() As Double, Optional Offset As Double = 0,
                             Optional traceNum As Integer = 1) As Integer Implements ISpectrumAnalyzer.GetTrace
        Dim res As Integer = RETURN_SUCCESS
        Dim SW As New Stopwatch
        SW.Start()

        If res = RETURN_SUCCESS Then
            res = Write(":FETC:SPEC:TRAC1?")
        End If

        If res = RETURN_SUCCESS Then
            'Binary Data lesen
            Dim recvBuf(99 + 4 * InstParams.TracePoints + 1) As Byte
            res = Read(recvBuf, 0)

            If res = RETURN_SUCCESS Then
                ReDim Trace(InstParams.TracePoints - 1)

                ' The header is "#", one digit n, then n digits of byte count, so data starts at n
                ' + 2. For 801 points the 3204 data bytes give the header "#43204", n is 4 and the
                ' first value starts at byte 6.
                Dim byteoffset As Integer = Integer.Parse(Chr(recvBuf(1))) + 2
                For i As Integer = 0 To Trace.Length - 1
                    Dim byteindex As Integer = i * 4 + byteoffset
                    Dim byt() As Byte = {recvBuf(byteindex + 0), recvBuf(byteindex + 1), recvBuf(byteindex + 2),
                                         recvBuf(byteindex + 3)}
                    ' BitConverter reads the four bytes in the machine's byte order, little-endian
                    ' on common PCs, and the single value is widened to Double.
                    Trace(i) = BitConverter.ToSingle(byt, 0)
                Next
            End If
        End If

        SW.Stop()
        WriteLog("<== ", SW.Elapsed.TotalMilliseconds.ToString("0.00") & " ms", Level.Msg)

        Return res
    End Function

    Public Function Alignment(State As Boolean) As Integer Implements ISpectrumAnalyzer.Alignment
        Return RETURN_SUCCESS
    End Function

    Public Function SetContinuousSweep() As Integer Implements ISpectrumAnalyzer.SetContinuousSweep
        Return ContinuousSweep()
    End Function

    Public Function SetSingleSweep() As Integer Implements ISpectrumAnalyzer.SetSingleSweep
        Return SingleSweep()
    End Function

    Public Function Send(Sd As String) As Integer Implements ISpectrumAnalyzer.Send
        Return RETURN_SUCCESS
    End Function

    Public Function SendRecive(Sd As String, ByRef Rd As String) As Integer Implements ISpectrumAnalyzer.SendRecive
        Return RETURN_SUCCESS
    End Function

    ''' <summary>
    ''' Sends the error query and returns the number before the first comma of the reply, e.g. 0,"No
    ''' error" yields 0; after a failed write or read it returns 0.
    ''' </summary>
    Public Function QueryError(ErrMsg As String) As Integer Implements ISpectrumAnalyzer.QueryError
        Dim nError As Integer = 0
        Dim result As Integer = Write("SYST:ERR?")
        If result = RETURN_SUCCESS Then
            result = Read(ErrMsg, 256)
        End If
        If result = RETURN_SUCCESS Then
            Dim splits As String() = ErrMsg.Split(","c)
            nError = CInt(splits(0))
        End If
        Return nError
    End Function

    Public Function MultiFunction(func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer _
        Implements ISpectrumAnalyzer.MultiFunction
        Return RETURN_SUCCESS
    End Function

    ''' <summary>
    ''' Records starttime for CheckOpc's wait and issues an immediate initiate, armed so that the
    ''' instrument marks operation complete when the sweep ends. The point count is queried into a
    ''' local value before the start.
    ''' </summary>
    Private Function StartSingleSweep() As Integer
        Dim anzahl As Integer = 801
        GetSweepPoints(anzahl)
        starttime = Now
        Return CmdOpcStart("INIT:IMM")
    End Function

    ''' <summary>
    ''' Clears status, enables only bit 0 (Operation Complete) in the Standard Event Status Enable
    ''' register and reads *ESR?, which also clears that register, so no earlier completion is left
    ''' over; then sends the command followed by *OPC so the bit is set once it finishes. For
    ''' "INIT:IMM" the line sent is "INIT:IMM;*OPC".
    ''' </summary>
    Private Function CmdOpcStart(command As String)
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        If res = RETURN_SUCCESS Then
            res = Write("*CLS;*ESE 1;*ESR?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If

        Dim cmd As String = String.Format("{0};*OPC", command)
        If res = RETURN_SUCCESS Then
            res = Write(cmd)
        End If
        Return res
    End Function

    ''' <summary>
    ''' Live, returns at once with Complete False while fewer than timeval milliseconds have passed
    ''' since starttime; after that it sends *OPC?, answered with 1 once pending operations have
    ''' finished, and sets Complete only for that reply. Offline, Complete is always True.
    ''' </summary>
    Private Function CheckOpc(ByRef Complete As Boolean)
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        Complete = False
        If LiveMode Then
            If (Now - starttime).TotalMilliseconds < timeval Then
                Return 0
            End If


            If res = RETURN_SUCCESS Then
                res = Write("*OPC?")
            End If
            If res = RETURN_SUCCESS Then
                res = Read(s, 0)
            End If


            If res = RETURN_SUCCESS Then
                ' CInt throws on a reply that is not numeric, such as an empty string.
                If CInt(s) = 1 Then
                    Complete = True
                End If
            End If
        Else
            Complete = True
        End If
        Return res
    End Function

    Private Function SetStartFrequency(freqHz As Double) As Integer
        Dim res As Integer = RETURN_SUCCESS
        ' The frequency is sent in hertz, e.g. 9 kHz gives ":SENS:SPEC:FREQ:STAR 9000HZ".
        Dim cmd As String = String.Format(":SENS:SPEC:FREQ:STAR {0}HZ", freqHz)
        If res = RETURN_SUCCESS Then
            res = Write(cmd)
        End If
        Return res
    End Function

    Private Function GetStartFrequency(ByRef freqHz As Double) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        If res = RETURN_SUCCESS Then
            res = Write(":SENS:SPEC:FREQ:STAR?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If
        If res = RETURN_SUCCESS Then
            ' Val reads the leading number of the reply, e.g. "9.000E+3" gives 9000, and yields 0
            ' for text that does not start with a number.
            freqHz = Val(s)
        End If
        Return res
    End Function

    Private Function SetStopFrequency(freqHz As Double) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim cmd As String = String.Format(":SENS:SPEC:FREQ:STOP {0}HZ", freqHz)
        If res = RETURN_SUCCESS Then
            res = Write(cmd)
        End If
        Return res
    End Function

    Private Function GetStopFrequency(ByRef freqHz As Double) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        If res = RETURN_SUCCESS Then
            res = Write(":SENS:SPEC:FREQ:STOP?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If
        If res = RETURN_SUCCESS Then
            freqHz = Val(s)
        End If
        Return res
    End Function


    ''' <summary>
    ''' Auto mode sends only the AUTO ON switch and ignores rbwHz; manual mode switches auto off
    ''' before sending the bandwidth, e.g. 300 kHz gives ":SENS:SPEC:BAND:RES 300000HZ".
    ''' </summary>
    Private Function SetRbw(rbwHz As Double, auto As Boolean) As Integer
        Dim res As Integer = RETURN_SUCCESS
        If auto Then
            If res = RETURN_SUCCESS Then
                res = Write(":SENS:SPEC:BAND:RES:AUTO ON")
            End If
        Else
            If res = RETURN_SUCCESS Then
                res = Write(":SENS:SPEC:BAND:RES:AUTO OFF")
            End If
            Dim cmd As String = String.Format(":SENS:SPEC:BAND:RES {0}HZ", rbwHz)
            If res = RETURN_SUCCESS Then
                res = Write(cmd)
            End If
        End If
        Return res
    End Function

    Private Function GetRbw(ByRef rbwHz As Double, ByRef auto As Boolean) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        If res = RETURN_SUCCESS Then
            res = Write(":SENS:SPEC:BAND:RES:AUTO?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If
        ' The auto flag is parsed even after a failed read; an empty or unknown reply leaves auto
        ' as the caller passed it. GetVbw and GetAttenuator do the same.
        Select Case s.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        ' Zeroed first so that a failed query leaves 0 rather than the caller's value.
        rbwHz = 0
        If res = RETURN_SUCCESS Then
            res = Write(":SENS:SPEC:BAND:RES?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If
        If res = RETURN_SUCCESS Then
            rbwHz = Val(s)
        End If
        Return res
    End Function

    ''' <summary>
    ''' VBW auto maps to the VID:STAT switch: ON for auto, OFF before a manual bandwidth is sent.
    ''' </summary>
    Private Function SetVbw(vbwHz As Double, auto As Boolean) As Integer
        Dim res As Integer = RETURN_SUCCESS
        If auto Then
            If res = RETURN_SUCCESS Then
                res = Write(":SENS:SPEC:BAND:VID:STAT ON")
            End If
        Else
            If res = RETURN_SUCCESS Then
                res = Write(":SENS:SPEC:BAND:VID:STAT OFF")
            End If
            Dim cmd As String = String.Format(":SENS:SPEC:BAND:VID {0}HZ", vbwHz)
            If res = RETURN_SUCCESS Then
                res = Write(cmd)
            End If
        End If
        Return res
    End Function

    Private Function GetVbw(ByRef vbwHz As Double, ByRef auto As Boolean) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        If res = RETURN_SUCCESS Then
            res = Write(":SENS:SPEC:BAND:VID:STAT?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If
        Select Case s.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        vbwHz = 0
        If res = RETURN_SUCCESS Then
            res = Write(":SENS:SPEC:BAND:VID?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If
        If res = RETURN_SUCCESS Then
            vbwHz = Val(s)
        End If
        Return res
    End Function

    ''' <summary>
    ''' The count is prefixed with P, e.g. 801 sends ":SPEC:POIN:COUN P801"; GetSweepPoints strips
    ''' that letter from the reply.
    ''' </summary>
    Private Function SetSweepPoints(points As Integer) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim cmd As String = String.Format(":SPEC:POIN:COUN P{0}", points)
        If res = RETURN_SUCCESS Then
            res = Write(cmd)
        End If
        Return res
    End Function

    Private Function GetSweepPoints(ByRef points As Integer) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        If res = RETURN_SUCCESS Then
            res = Write(":SPEC:POIN:COUN?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If
        ' Offline the reply is empty and points keeps the caller's value.
        If res = RETURN_SUCCESS AndAlso LiveMode Then
            Dim Result As String
            ' The reply length chooses how many trailing characters hold the digits: "P801"
            ' (length 4) falls to the default and keeps "801", "P1601" keeps 4 characters and a
            ' six-character reply keeps 5. Any other length is cut to its last 3 characters.
            Select Case s.Length
                Case 5
                    Result = Right(s, 4)
                Case 6
                    Result = Right(s, 5)
                Case Else
                    Result = Right(s, 3)
            End Select
            points = CInt(Result)
        End If
        Return res
    End Function

    ''' <summary>
    ''' Sends nothing, so the sweep time passed in has no effect; GetSweepTime leaves its arguments
    ''' unchanged.
    ''' </summary>
    Private Function SetSweepTime(timeSec As Double, auto As Boolean) As Integer
        Return RETURN_SUCCESS
    End Function

    Private Function GetSweepTime(ByRef timeSec As Double, ByRef auto As Boolean) As Integer
        Return RETURN_SUCCESS
    End Function

    ''' <summary>
    ''' Maps each detector type to its mnemonic, with NormalOrVideo sent as "CPE". A value outside
    ''' the five cases leaves det empty, so ":TRAC1:SPEC:DET " goes out with no argument.
    ''' </summary>
    Private Function SetDetector(detector As SaParameter.DetectorType) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim det As String = ""
        Select Case detector
            Case SaParameter.DetectorType.Sample
                det = "SAMP"
            Case SaParameter.DetectorType.Positive
                det = "POS"
            Case SaParameter.DetectorType.Negative
                det = "NEG"
            Case SaParameter.DetectorType.Average
                det = "AVER"
            Case SaParameter.DetectorType.NormalOrVideo
                det = "CPE"
        End Select

        Dim cmd As String

        cmd = String.Format(":TRAC1:SPEC:DET {0}", det)
        If res = RETURN_SUCCESS Then
            res = Write(cmd)
        End If


        Return res
    End Function

    ''' <summary>
    ''' Reverses the mapping of SetDetector; any unrecognised reply reads as Sample, and a failed
    ''' query leaves detector unchanged.
    ''' </summary>
    Private Function GetDetector(ByRef detector As SaParameter.DetectorType) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        If res = RETURN_SUCCESS Then
            res = Write(":TRAC1:SPEC:DET?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If
        If res = RETURN_SUCCESS Then
            Select Case s.Trim.ToUpper
                Case "SAMP"
                    detector = SaParameter.DetectorType.Sample
                Case "POS"
                    detector = SaParameter.DetectorType.Positive
                Case "NEG"
                    detector = SaParameter.DetectorType.Negative
                Case "AVER"
                    detector = SaParameter.DetectorType.Average
                Case "CPE"
                    detector = SaParameter.DetectorType.NormalOrVideo
                Case Else
                    detector = SaParameter.DetectorType.Sample
            End Select
        End If

        Return res
    End Function

    ''' <summary>
    ''' Manual mode disables auto attenuation before sending the value in dB, e.g. 10 gives
    ''' ":INP:RF:ATT 10"; auto mode sends no value.
    ''' </summary>
    Private Function SetAttenuator(attDb As Double, auto As Boolean) As Integer
        Dim res As Integer = RETURN_SUCCESS
        If auto Then
            If res = RETURN_SUCCESS Then
                res = Write(":INP:RF:ATT:AUTO ON")
            End If
        Else
            If res = RETURN_SUCCESS Then
                res = Write(":INP:RF:ATT:AUTO OFF")
            End If
            Dim cmd As String = String.Format(":INP:RF:ATT {0}", attDb)
            If res = RETURN_SUCCESS Then
                res = Write(cmd)
            End If
        End If
        Return res
    End Function

    Private Function GetAttenuator(ByRef attDb As Double, ByRef auto As Boolean) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        If res = RETURN_SUCCESS Then
            res = Write(":INPut:RF:ATT:AUTO?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If
        Select Case s.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        attDb = 0
        If res = RETURN_SUCCESS Then
            res = Write(":INPut:RF:ATT?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If
        If res = RETURN_SUCCESS Then
            attDb = Val(s)
        End If
        Return res
    End Function

    Private Function SetReferenceLevel(level As Double, Optional traceNum As Integer = 1) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim cmd As String

        ' InvariantCulture keeps a decimal point whatever the PC's locale, e.g. -20.5 gives
        ' ":INPut:RLEVel -20.5".
        cmd = String.Format(Globalization.CultureInfo.InvariantCulture, ":INPut:RLEVel {0}", level)
        If res = RETURN_SUCCESS Then
            res = Write(cmd)
        End If
        Return res
    End Function

    Private Function GetReferenceLevel(ByRef level As Double, Optional traceNum As Integer = 1) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        Dim cmd As String = String.Format(":INPut:RLEVel?")
        If res = RETURN_SUCCESS Then
            res = Write(cmd)
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If
        If res = RETURN_SUCCESS Then
            level = Val(s)
        End If
        Return res
    End Function

    ''' <summary>
    ''' Sends nothing; GetReferenceLevelOffset below also leaves level unchanged.
    ''' </summary>
    Private Function SetReferenceLevelOffset(level As Double, Optional traceNum As Integer = 1) As Integer
        Return RETURN_SUCCESS
    End Function

    Private Function GetReferenceLevelOffset(ByRef level As Double, Optional traceNum As Integer = 1) As Integer
        Return RETURN_SUCCESS
    End Function

    ''' <summary>
    ''' Values above 1000 are sent as 1000, e.g. 5000 gives ":TRAC1:SPEC:COUN 1000"; smaller values,
    ''' zero and negatives included, pass unchanged.
    ''' </summary>
    Private Function SetAverageCount(count As Integer) As Integer
        Dim res As Integer = RETURN_SUCCESS
        If count > 1000 Then
            count = 1000
        End If
        Dim cmd As String = String.Format(":TRAC1:SPEC:COUN {0}", count)
        If res = RETURN_SUCCESS Then
            res = Write(cmd)
        End If
        Return res
    End Function

    Private Function GetAverageCount(ByRef count As Integer) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        count = 0
        If res = RETURN_SUCCESS Then
            res = Write(":TRAC1:SPEC:COUN?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If
        If res = RETURN_SUCCESS Then
            ' Val returns a Double that the assignment rounds to Integer.
            count = Val(s)
        End If
        Return res
    End Function

    ''' <summary>
    ''' Maps the trace mode to a function mnemonic for trace traceNum. Clear and any other unlisted
    ''' mode fall to NONE, the same as ClearWrite, which is why GetTraceType reads NONE back as
    ''' ClearWrite.
    ''' </summary>
    Private Function SetTraceType(type As SaParameter.TraceModeType, Optional traceNum As Integer = 1) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim mode As String = ""

        Select Case type
            Case SaParameter.TraceModeType.ClearWrite
                mode = "NONE"
            Case SaParameter.TraceModeType.Average
                mode = "AVER"
            Case SaParameter.TraceModeType.MaxHold
                mode = "MAXH"
            Case SaParameter.TraceModeType.MinHold
                mode = "MINH"
            Case SaParameter.TraceModeType.VideoAverage
                mode = "AVGL"
            Case Else
                mode = "NONE"
        End Select

        Dim cmd As String = String.Format(":TRAC{0}:SPEC:FUNC {1}", traceNum, mode)
        If res = RETURN_SUCCESS Then
            res = Write(cmd)
        End If
        Return res
    End Function

    Private Function GetTraceType(ByRef type As SaParameter.TraceModeType, Optional traceNum As Integer = 1) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        Dim cmd As String = String.Format(":TRAC{0}:SPEC:FUNC?", traceNum)
        If res = RETURN_SUCCESS Then
            res = Write(cmd)
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If

        If res = RETURN_SUCCESS Then
            Select Case s.Trim.ToUpper
                Case "NONE"
                    type = SaParameter.TraceModeType.ClearWrite
                Case "AVER"
                    type = SaParameter.TraceModeType.Average
                Case "MAXH"
                    type = SaParameter.TraceModeType.MaxHold
                Case "MINH"
                    type = SaParameter.TraceModeType.MinHold
                Case "AVGL"
                    type = SaParameter.TraceModeType.VideoAverage
                Case Else
                    type = SaParameter.TraceModeType.ClearWrite
            End Select
        End If

        Return res
    End Function

    ''' <summary>
    ''' The unit is upper-cased before sending, e.g. "dBm" gives ":UNIT:POW DBM"; a unit of Nothing
    ''' throws at ToUpper.
    ''' </summary>
    Private Function SetLevelUnit(unit As String) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim ut As String = unit.ToUpper()
        Dim cmd As String = String.Format(":UNIT:POW {0}", ut)
        If res = RETURN_SUCCESS Then
            res = Write(cmd)
        End If
        Return res
    End Function

    Private Function GetLevelUnit(ByRef unit As String) As Integer
        Dim res As Integer = RETURN_SUCCESS
        Dim s As String = ""

        If res = RETURN_SUCCESS Then
            res = Write(":UNIT:POW?")
        End If
        If res = RETURN_SUCCESS Then
            res = Read(s, 0)
        End If
        If res = RETURN_SUCCESS Then
            ' Restores the mixed-case spelling callers use, so "DBUV" comes back as "dBuV";
            ' anything unknown reads as dBm.
            Select Case s.Trim.ToUpper
                Case "DBM"
                    unit = "dBm"
                Case "DBMV"
                    unit = "dBmV"
                Case "DBUV"
                    unit = "dBuV"
                Case "DBMA"
                    unit = "dBmA"
                Case "V"
                    unit = "V"
                Case "W"
                    unit = "W"
                Case Else
                    unit = "dBm"
            End Select
        End If
        Return res
    End Function


    ''' <summary>
    ''' With continuous mode on, the instrument sweeps repeatedly; SingleSweep below turns that off
    ''' so that each INIT:IMM yields one sweep.
    ''' </summary>
    Private Function ContinuousSweep() As Integer
        Return Write(":INIT:CONT ON")
    End Function

    Private Function SingleSweep() As Integer
        Return Write(":INIT:CONT OFF")
    End Function

    ''' <summary>
    ''' Reads the current preamp state first and sends a change only when it differs from setting.
    ''' Only "Off" and "On" are acted on, so any other string sends nothing. If the state query
    ''' failed, no change is sent and its error code is returned.
    ''' </summary>
    Private Function SetInternalPreAmp(setting As String) As Integer
        Dim lastsetting As String = ""
        Dim result As Integer = GetInternalPreAmp(lastsetting)
        If Not lastsetting = setting Then
            Select Case setting
                Case "Off"
                    If result = RETURN_SUCCESS Then
                        result = Write(":INP:RF:GAIN:STAT OFF")
                    End If
                Case "On"
                    If result = RETURN_SUCCESS Then
                        result = Write(":INP:RF:GAIN:STAT ON")
                    End If
            End Select
        End If
        Return result
    End Function

    Private Function GetInternalPreAmp(ByRef setting As String) As Integer
        Dim nResult As Integer = RETURN_SUCCESS
        Dim str As String = ""
        Dim cmd = String.Format(":INP:RF:GAIN:STAT?")
        If nResult = RETURN_SUCCESS Then
            nResult = Write(cmd)
        End If
        If nResult = RETURN_SUCCESS Then
            nResult = Read(str, 0)
        End If
        ' Evaluated even after a failed read, so the empty reply then maps to "Off".
        Select Case str.Trim.ToUpper
            Case "ON", "1"
                setting = "On"
            Case "OFF", "0"
                setting = "Off"
            Case Else
                setting = "Off"
        End Select
        Return nResult
    End Function

    Private Function SetRfCupling(DcCoupl As Boolean) As Integer
        Return RETURN_SUCCESS
    End Function

    Private Function GetRfCupling(ByRef DcCoupl As Boolean) As Integer
        Dim nResult As Integer = RETURN_SUCCESS
        DcCoupl = False
        Return nResult
    End Function


    ''' <summary>
    ''' Times one full sweep. The I/O timeout is raised to 30000 so the blocking *OPC? can wait out
    ''' a long sweep, a single sweep is started, and the stopwatch started just before it is read
    ''' once *OPC? answers. The result goes into the shared timeval, and the old timeout is
    ''' restored, raised to 1000 if it was lower.
    ''' </summary>
    Private Sub MeasSweepTime()
        Dim OldTimeOut = TimeOut
        TimeOut = 30000
        If OldTimeOut < 1000 Then
            OldTimeOut = 1000
        End If
        Dim SW As New Stopwatch
        SW.Start()

        StartSingleSweep()

        Dim res As Integer = 0
        Dim s As String = ""

        If res = RETURN_SUCCESS Then
            res = Write("*OPC?")
        End If
        If res = RETURN_SUCCESS Then
            Read(s, 0)
        End If

        If res = RETURN_SUCCESS Then
            ' The elapsed time covers the queries and commands sent by StartSingleSweep as well as
            ' the sweep itself.
            timeval = SW.ElapsedMilliseconds
        End If
        TimeOut = OldTimeOut
    End Sub

End Class
End Namespace
