' Drives a spectrum analyzer with SCPI text commands, implementing ISpectrumAnalyzer on top of
' InstDriver's Write and Read. Setup and ReadParams copy the settings into the InstParams field,
' and later calls depend on that copy: Sweep reuses its detector, CheckSweepComplete compares the
' instrument's sweep counter with its SweepCount, and GetTrace sizes its receive buffer from its
' TracePoints. Setup or ReadParams should therefore run before Sweep, CheckSweepComplete and
' GetTrace. Most methods chain steps through a Status integer and run each step only while Status
' is still 0, so the first nonzero code is returned and the later commands are skipped.
Imports Plugin
Imports Plugin.Logging
Imports Plugin.Driver

Namespace Instruments
Public Class RIGOL
    Inherits Plugin.Driver.InstDriver
    Implements Plugin.Driver.ISpectrumAnalyzer


    ''' <summary>
    ''' Driver-side copy of the last settings applied by Setup or read back by ReadParams. It holds
    ''' the detector used by Sweep, the sweep count used by CheckSweepComplete and the point count
    ''' used by GetTrace.
    ''' </summary>
    Dim InstParams As New Driver.SaParameter

    Public Const KHz As Double = 1000
    Public Const MHz As Double = 1000 * 1000
    Public Const GHz As Double = 1000 * 1000 * 1000
    ''' <summary>
    ''' Multipliers that turn a count into base units. For example, 125 * ms gives 0.125 seconds and
    ''' 3 * MHz gives 3000000 Hz.
    ''' </summary>
    Public Const ms As Double = 0.001

    ''' <summary>
    ''' Selectable bandwidths in Hz, given to callers through RbwItemsHz and VbwItemsHz.
    ''' </summary>
    Private ReadOnly RbwItemsHzValue As Long() = {30000, 1 * MHz, 3 * MHz}
    Private ReadOnly VbwItemsHzValue As Long() = {30000, 1 * MHz, 3 * MHz}

    Private ReadOnly DetectorItemsValue As SaParameter.DetectorType() = {
        SaParameter.DetectorType.Normal,
        SaParameter.DetectorType.Positive,
        SaParameter.DetectorType.Negative,
        SaParameter.DetectorType.Sample
        }

    ''' <summary>
    ''' Preamp choices use the same "On"/"Off" spelling that GetInternalPreAmp returns and that
    ''' SetInternalPreAmp compares against. The comparison is case-sensitive.
    ''' </summary>
    Private ReadOnly PreampItemsValue As String() = {"On", "Off"}

    Private ReadOnly ModelNameArray As String() = {"RSA3045"}

    ''' <summary>
    ''' Always False; it matches GetRfCupling, which also reports no DC coupling.
    ''' </summary>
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

    Public ReadOnly Property ModelNameList(index As Integer) As String Implements ISpectrumAnalyzer.ModelNameList
        Get
            Dim result = ""
            ' Any index outside the array, including a negative one, yields an empty string
            ' instead of an exception.
            If (index >= 0 And index < ModelNameArray.Length) Then result = ModelNameArray(index)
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

    ''' <summary>
    ''' Stores the model, live mode and log level on the base driver before it opens the VISA
    ''' resource, so they are already set while the connection opens. The return value is the base
    ''' Open status.
    ''' </summary>
    Public Function Open(Model As String, VisaResource As String, Live As Boolean, Log As Logging.Level) As Integer Implements ISpectrumAnalyzer.Open
        MyBase.ModelName = Model
        MyBase.LiveMode = Live
        MyBase.LogLevel = Log

        Return MyBase.Open(VisaResource)
    End Function

    Public Function Close() As Integer Implements ISpectrumAnalyzer.Close
        Return MyBase.Close()
    End Function

    ''' <summary>
    ''' Returns 0 and sends no command to the instrument.
    ''' </summary>
    Public Function GoToLocal() As Integer Implements ISpectrumAnalyzer.GoToLocal
        Return 0
    End Function

    Public Function Initialize() As Integer Implements ISpectrumAnalyzer.Initialize
        Dim Status As Integer = 0
        Dim ErrMsg As String = ""

        ' The command resets the instrument and clears its status. The trailing *OPC? makes the
        ' instrument reply only after the reset has finished, so the following Read blocks until
        ' the instrument is ready for Setup.
        If (Status = 0) Then Status = Write("*RST;*CLS;*OPC?")
        If (Status = 0) Then Status = Read(ErrMsg, 0)
        Return Status
    End Function

    ''' <summary>
    ''' Fills Param with the defaults: automatic attenuation, RBW, VBW and sweep time, a
    ''' positive-peak detector, single-sweep Write mode, 1001 trace points and the preamp off.
    ''' ReferenceLevel gets Nothing, which is its type's default value.
    ''' </summary>
    Public Function SetDefaults(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.SetDefaults
        Param.ReferenceLevel = Nothing
        Param.AttDb = 10
        Param.AttAuto = True
        Param.RbwHz = 3 * MHz
        Param.RbwAuto = True
        Param.VbwHz = 3 * MHz
        Param.VbwAuto = True
        Param.SweepTimeS = 125 * ms
        Param.SweepTimeAuto = True
        Param.Detector = SaParameter.DetectorType.Positive
        Param.TraceMode = SaParameter.TraceModeType.Write
        Param.SweepCount = 1
        Param.TracePoints = 1001
        Param.PreAmp = "Off"

        Return 0
    End Function

    ''' <summary>
    ''' Writes the defaults into InstParams only; nothing is sent to the instrument until Setup
    ''' runs.
    ''' </summary>
    Public Function SetDefaults() As Integer Implements ISpectrumAnalyzer.SetDefaults
        SetDefaults(InstParams)

        Return 0
    End Function

    Public Function Setup(Param As SaParameter) As Integer Implements ISpectrumAnalyzer.Setup
        Dim Status As Integer = 0
        ' InstParams is updated before any command is sent, so it holds the requested values even
        ' if a later write fails.
        InstParams.CopyFrom(Param)

        If (Status = 0) Then Status = SetLevelUnit(Param.YaxisUnit)
        ' Equal start and stop frequencies select zero span. For example, start = stop = 100000000
        ' sends ":FREQ:SPAN 0HZ" followed by ":FREQ:CENT 100000000HZ" instead of the start and
        ' stop commands.
        If Param.FreqStartHz = Param.FreqStopHz Then
            '' ZERO_SPAN
            If (Status = 0) Then Status = Write(":FREQ:SPAN 0HZ")
            Dim cmd As String = String.Format(":FREQ:CENT {0}HZ", Param.FreqStartHz)
            If (Status = 0) Then Status = Write(cmd)
        Else
            If (Status = 0) Then Status = SetStartFrequency(Param.FreqStartHz)
            If (Status = 0) Then Status = SetStopFrequency(Param.FreqStopHz)
        End If
        ' The attenuator is put into auto mode before the reference level offset and the reference
        ' level are written. The requested attenuation is applied only after them, at the next
        ' step.
        If (Status = 0) Then Status = SetAttenuator(0, True)
        If (Status = 0) Then Status = SetReferenceLevelOffset(Param.ReferenceLevelOffset, 1)
        If (Status = 0) Then Status = SetReferenceLevel(Param.ReferenceLevel, 1)
        If (Status = 0) Then Status = SetAttenuator(Param.AttDb, Param.AttAuto)
        If (Status = 0) Then Status = SetRbw(Param.RbwHz, Param.RbwAuto)
        If (Status = 0) Then Status = SetVbw(Param.VbwHz, Param.VbwAuto)
        If (Status = 0) Then Status = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
        If (Status = 0) Then Status = SetTraceType(Param.TraceMode, 1)
        If (Status = 0) Then Status = SetDetector(Param.Detector)
        ' Write mode always forces a sweep count of 1, both in Param and in InstParams, so
        ' CheckSweepComplete reports completion after a single sweep.
        If (Param.TraceMode = SaParameter.TraceModeType.Write) Then
            Param.SweepCount = 1
            InstParams.SweepCount = 1
        End If
        If (Status = 0) Then Status = SetAverageCount(Param.SweepCount)
        If (Status = 0) Then Status = SetInternalPreAmp(Param.PreAmp)
        If (Status = 0) Then Status = SetSweepPoints(Param.TracePoints)
        If (Status = 0) Then Status = SetRfCupling(Param.DcCoupling)

        Return Status
    End Function

    ''' <summary>
    ''' Queries every setting into Param and then saves the result in InstParams. Each getter's
    ''' status is discarded, so the method returns 0 even when a query fails. After a failed query,
    ''' a field keeps whatever that getter left in it: zero for getters that reset their value
    ''' first, or the previous value otherwise.
    ''' </summary>
    Public Function ReadParams(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.ReadParams
        Dim Status As Integer = 0

        GetLevelUnit(Param.YaxisUnit)
        GetStartFrequency(Param.FreqStartHz)
        GetStopFrequency(Param.FreqStopHz)
        GetReferenceLevelOffset(Param.ReferenceLevelOffset, 1)
        GetReferenceLevel(Param.ReferenceLevel, 1)
        GetAttenuator(Param.AttDb, Param.AttAuto)
        GetRbw(Param.RbwHz, Param.RbwAuto)
        GetVbw(Param.VbwHz, Param.VbwAuto)
        GetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
        GetDetector(Param.Detector)
        GetTraceType(Param.TraceMode, 1)
        GetAverageCount(Param.SweepCount)
        GetInternalPreAmp(Param.PreAmp)
        GetSweepPoints(Param.TracePoints)
        GetRfCupling(Param.DcCoupling)

        ' Save Params
        InstParams.CopyFrom(Param)

        Return Status
    End Function

    ''' <summary>
    ''' In Write mode only INIT:IMM is sent. In any other mode the traces are cleared and the trace
    ''' mode and the stored detector are reapplied before the sweep starts. The returned Status
    ''' reflects only the SetDetector call.
    ''' </summary>
    Public Function Sweep(Optional Mode As SaParameter.TraceModeType = SaParameter.TraceModeType.Write, Optional SweepCount As Integer = 1) As Integer Implements ISpectrumAnalyzer.Sweep
        Dim Status As Integer = 0

        If (Mode <> SaParameter.TraceModeType.Write) Then
            If (Status = 0) Then Write(":TRAC:CLE:ALL")
            SetTraceType(Mode, 1)
            Status = SetDetector(InstParams.Detector)
        End If
        Write("INIT:IMM")

        Return Status
    End Function

    ''' <summary>
    ''' In live mode, completion means the instrument's current sweep counter has reached
    ''' InstParams.SweepCount. For example, with a count of 10, a reply of "7" leaves Complete False
    ''' and "10" sets it True. In any other mode, Complete is set True at once.
    ''' </summary>
    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements ISpectrumAnalyzer.CheckSweepComplete
        Dim Status As Integer = 0
        Dim Resp As String = ""
        Complete = False

        Dim SweepCount As Integer = InstParams.SweepCount

        If (LiveMode) Then
            If (Status = 0) Then Status = Write(":SWE:COUN:CURR?")
            If (Status = 0) Then Status = Read(Resp, 0)
            If (Status = 0) Then
                If (CInt(Resp) >= SweepCount) Then
                    Complete = True
                End If
            End If
            ' This status code is treated as no error, and Complete stays False.
            If (Status = &HBFFF0015) Then Status = 0
        Else
            Complete = True
        End If

        Return Status
    End Function

    ''' <summary>
    ''' Requests trace 1 as a definite-length binary block of 32-bit floats and decodes one value
    ''' per point into Trace, which is resized to InstParams.TracePoints. The transfer time is
    ''' measured and logged.
    ''' </summary>
    Public Function GetTrace(ByRef Trace As Double(), Optional Offset As Double = 0, Optional traceNum As Integer = 1) As Integer Implements ISpectrumAnalyzer.GetTrace
        Dim Status As Integer = 0
        Dim Sw As New Stopwatch
        Sw.Start()

        If (Status = 0) Then Status = Write("FORM REAL,32")  '32-bit floating-point numbers in the block data format.
        If (Status = 0) Then Status = Write("TRAC? TRACE1")

        If (Status = 0) Then
            ' The array holds 4 bytes per point plus spare room for the block header and
            ' terminator. For 1001 points the upper bound is 100 + 4004 = 4104.
            Dim Buffer(100 + 4 * InstParams.TracePoints) As Byte '100 bytes to spare
            Status = Read(Buffer, 0)

            If (Status = 0) Then
                ReDim Trace(InstParams.TracePoints - 1)
                ' The block header is '#', then one digit giving how many length digits follow,
                ' then those digits. For a header "#44004", Buffer(1) is '4', so the data starts
                ' at index 4 + 2 = 6.
                Dim startPos As Integer = Integer.Parse(Chr(Buffer(1))) + 2

                For e As Integer = 0 To Trace.Length - 1
                    Dim factorPos As Integer = e * 4 + startPos
                    Dim val As Byte() = {Buffer(factorPos + 0), Buffer(factorPos + 1), Buffer(factorPos + 2), Buffer(factorPos + 3)}
                    ' Each group of 4 bytes is converted in the platform's byte order. Point e
                    ' starts at startPos + 4 * e, so in the example above, point 2 starts at index
                    ' 14.
                    Trace(e) = BitConverter.ToSingle(val, &H0)
                Next

            End If

        End If

        Sw.Stop()
        ' The elapsed transfer time is logged at level Msg.
        WriteLog("<== ", Sw.Elapsed.TotalMilliseconds.ToString("0.00") & " ms", Plugin.Logging.Level.Msg)
        Return Status
    End Function

    ''' <summary>
    ''' Returns 0 and sends nothing, whatever State is.
    ''' </summary>
    Public Function Alignment(State As Boolean) As Integer Implements ISpectrumAnalyzer.Alignment
        Dim Status As Integer = 0

        Return Status
    End Function

    Public Function SetContinuousSweep() As Integer Implements ISpectrumAnalyzer.SetContinuousSweep
        Dim Status As Integer = ContinuousSweep()

        Return Status
    End Function

    Public Function SetSingleSweep() As Integer Implements ISpectrumAnalyzer.SetSingleSweep
        Dim Status As Integer = SingleSweep()

        Return Status
    End Function

    ''' <summary>
    ''' Returns 0 and sends nothing, whatever Sd holds.
    ''' </summary>
    Public Function Send(Sd As String) As Integer Implements ISpectrumAnalyzer.Send
        Dim Status As Integer = 0

        Return Status
    End Function

    ''' <summary>
    ''' Returns 0 and leaves Rd unchanged.
    ''' </summary>
    Public Function SendRecive(Sd As String, ByRef Rd As String) As Integer Implements ISpectrumAnalyzer.SendRecive
        Dim Status As Integer = 0

        Return Status
    End Function

    ''' <summary>
    ''' The result is the instrument's error number, not the I/O status. It is parsed from the text
    ''' before the first comma, so a reply of "0,\"No error\"" gives 0. If Write or Read fails, the
    ''' method returns 0.
    ''' </summary>
    Public Function QueryError(ErrMsg As String) As Integer Implements ISpectrumAnalyzer.QueryError
        Dim Err As Integer = 0

        Dim Status As Integer = Write("SYST:ERR?")
        If (Status = 0) Then Status = Read(ErrMsg, 256)
        If (Status = 0) Then Err = CInt(ErrMsg.Split(","c)(0))

        Return Err
    End Function

    ''' <summary>
    ''' Returns 0 and leaves obj1 and obj2 untouched.
    ''' </summary>
    Public Function MultiFunction(func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements ISpectrumAnalyzer.MultiFunction
        Dim Status As Integer = 0

        Return Status
    End Function


#Region " My internal support functions "

    Private Function SetStartFrequency(freqHz As Double) As Integer
        Dim Status As Integer = 0
        ' The frequency is formatted with the current culture and sent in Hz. For example, 1500000
        ' becomes ":FREQ:STAR 1500000HZ".
        Dim cmd As String = String.Format(":FREQ:STAR {0}HZ", freqHz)
        If (Status = 0) Then Status = Write(cmd)

        Return Status
    End Function

    Private Function GetStartFrequency(ByRef freqHz As Double) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""

        If (Status = 0) Then Status = Write(":FREQ:STAR?")
        If (Status = 0) Then Status = Read(Resp, 0)
        ' Val reads the leading number in the reply, including exponent notation. For example,
        ' "1.5E+06" gives 1500000.
        If (Status = 0) Then freqHz = Val(Resp)

        Return Status
    End Function

    Private Function SetStopFrequency(freqHz As Double) As Integer
        Dim Status As Integer = 0
        Dim cmd As String = String.Format(":FREQ:STOP {0}HZ", freqHz)
        If (Status = 0) Then Status = Write(cmd)

        Return Status
    End Function

    Private Function GetStopFrequency(ByRef freqHz As Double) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""

        If (Status = 0) Then Status = Write(":FREQ:STOP?")
        If (Status = 0) Then Status = Read(Resp, 0)
        If (Status = 0) Then freqHz = Val(Resp)

        Return Status
    End Function

    ''' <summary>
    ''' Auto mode sends only the auto command. Manual mode first turns auto off and then sends the
    ''' bandwidth, so the instrument keeps the value instead of recalculating it.
    ''' </summary>
    Private Function SetRbw(rbwHz As Double, auto As Boolean) As Integer
        Dim Status As Integer = 0

        If auto Then
            If (Status = 0) Then Status = Write(":BAND:AUTO ON")
        Else
            If (Status = 0) Then Status = Write(":BAND:AUTO OFF")
            Dim cmd As String = String.Format(":BAND {0}HZ", rbwHz)
            If (Status = 0) Then Status = Write(cmd)
        End If

        Return Status
    End Function

    Private Function GetRbw(ByRef rbwHz As Double, ByRef auto As Boolean) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""

        If (Status = 0) Then Status = Write(":BAND:AUTO?")
        If (Status = 0) Then Status = Read(Resp, 0)
        ' Only ON/OFF or 1/0 replies change auto. Any other reply, including an empty one after a
        ' failed read, leaves the caller's previous value in place.
        Select Case Resp.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        ' Reset first, so a failed query reports 0 Hz rather than a stale value.
        rbwHz = 0
        If (Status = 0) Then Status = Write(":BAND?")
        If (Status = 0) Then Status = Read(Resp, 0)
        If (Status = 0) Then rbwHz = Val(Resp)

        Return Status
    End Function

    ''' <summary>
    ''' Works like SetRbw for the video bandwidth: auto mode sends only the auto command, and manual
    ''' mode turns auto off before sending the value.
    ''' </summary>
    Private Function SetVbw(vbwHz As Double, auto As Boolean) As Integer
        Dim Status As Integer = 0

        If auto Then
            If (Status = 0) Then Status = Write(":BAND:VID:AUTO ON")
        Else
            If (Status = 0) Then Status = Write(":BAND:VID:AUTO OFF")
            Dim cmd As String = String.Format(":BAND:VID {0}HZ", vbwHz)
            If (Status = 0) Then Status = Write(cmd)
        End If

        Return Status
    End Function

    ''' <summary>
    ''' Works like GetRbw: an unrecognised auto reply keeps the previous flag, and a failed
    ''' bandwidth query leaves 0.
    ''' </summary>
    Private Function GetVbw(ByRef vbwHz As Double, ByRef auto As Boolean) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""

        If (Status = 0) Then Status = Write(":BAND:VID:AUTO?")
        If (Status = 0) Then Status = Read(Resp, 0)
        Select Case Resp.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        vbwHz = 0
        If (Status = 0) Then Status = Write(":BAND:VID?")
        If (Status = 0) Then Status = Read(Resp, 0)
        If (Status = 0) Then vbwHz = Val(Resp)

        Return Status
    End Function

    Private Function SetSweepPoints(points As Integer) As Integer
        Dim Status As Integer = 0
        Dim cmd = String.Format(":SWE:POIN {0}", points)
        If (Status = 0) Then Status = Write(cmd)
        Return Status
    End Function

    Private Function GetSweepPoints(ByRef points As Integer) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""

        If (Status = 0) Then Status = Write(":SENSe:SWEep:POINts?")
        If (Status = 0) Then Status = Read(Resp, 0)
        ' Val accepts a reply such as "1001" or "1.001E+03". CInt then rounds the result to a
        ' whole point count.
        If (Status = 0) Then points = CInt(Val(Resp))
        Return Status
    End Function


    Private Function SetSweepTime(timeSec As Double, auto As Boolean) As Integer
        Dim Status As Integer = 0

        If auto Then
            If (Status = 0) Then Status = Write(":SWE:TIME:AUTO ON")
        Else
            If (Status = 0) Then Status = Write(":SWE:TIME:AUTO OFF")
            ' InvariantCulture keeps a decimal point in the value. For example, 0.125 s is sent as
            ' ":SWE:TIME 0.125" under any system culture.
            Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":SWE:TIME {0}", timeSec)
            If (Status = 0) Then Status = Write(cmd)
        End If

        Return Status
    End Function

    Private Function GetSweepTime(ByRef timeSec As Double, ByRef auto As Boolean) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""

        If (Status = 0) Then Status = Write(":SWE:TIME:AUTO?")
        If (Status = 0) Then Status = Read(Resp, 0)
        Select Case Resp.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        ' Reset first, so a failed query reports 0 seconds.
        timeSec = 0
        If (Status = 0) Then Status = Write(":SWE:TIME?")
        If (Status = 0) Then Status = Read(Resp, 0)
        If (Status = 0) Then timeSec = Val(Resp)

        Return Status
    End Function

    Private Function SetDetector(detector As SaParameter.DetectorType) As Integer
        Dim Status As Integer = 0

        Dim det As String = ""
        ' A detector type not listed here leaves det empty, so ":DET " is sent with no argument.
        Select Case detector
            Case SaParameter.DetectorType.Positive
                det = "POS"
            Case SaParameter.DetectorType.Negative
                det = "NEG"
            Case SaParameter.DetectorType.Sample
                det = "SAMP"
            Case SaParameter.DetectorType.Normal
                det = "NORM"
            Case SaParameter.DetectorType.RMS
                det = "RMS"
            Case SaParameter.DetectorType.VAverage
                det = "VAV"
            Case SaParameter.DetectorType.QuasiPeak
                det = "QPE"
        End Select

        Dim cmd As String = String.Format(":DET {0}", det)
        If (Status = 0) Then Status = Write(cmd)
        Return Status
    End Function

    Private Function GetDetector(ByRef detector As SaParameter.DetectorType) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""

        If (Status = 0) Then Status = Write(":DET?")
        If (Status = 0) Then Status = Read(Resp, 0)
        If (Status = 0) Then
            ' Any reply not listed here maps to Positive, the default detector in SetDefaults.
            Select Case Resp.Trim.ToUpper
                Case "POS"
                    detector = SaParameter.DetectorType.Positive
                Case "NEG"
                    detector = SaParameter.DetectorType.Negative
                Case "SAMP"
                    detector = SaParameter.DetectorType.Sample
                Case "NORM"
                    detector = SaParameter.DetectorType.Normal
                Case "RMS"
                    detector = SaParameter.DetectorType.RMS
                Case "VAV"
                    detector = SaParameter.DetectorType.VAverage
                Case "QPEAK"
                    detector = SaParameter.DetectorType.QuasiPeak
                Case Else
                    detector = SaParameter.DetectorType.Positive
            End Select
        End If

        Return Status
    End Function

    ''' <summary>
    ''' Auto mode sends only "POW:ATT:AUTO 1". Manual mode turns auto off before it sets the
    ''' attenuation in dB.
    ''' </summary>
    Private Function SetAttenuator(attDb As Double, auto As Boolean) As Integer
        Dim Status As Integer = 0

        If auto Then
            If (Status = 0) Then Status = Write("POW:ATT:AUTO 1")
        Else
            If (Status = 0) Then Status = Write("POW:ATT:AUTO 0")
            Dim cmd As String = String.Format("POW:ATT {0}", attDb)
            If (Status = 0) Then Status = Write(cmd)
        End If

        Return Status
    End Function

    Private Function GetAttenuator(ByRef attDb As Double, ByRef auto As Boolean) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""

        If (Status = 0) Then Status = Write("POW:ATT:AUTO?")
        If (Status = 0) Then Status = Read(Resp, 0)
        Select Case Resp.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        ' Reset first, so a failed query reports 0 dB.
        attDb = 0
        If (Status = 0) Then Status = Write("POW:ATT?")
        If (Status = 0) Then Status = Read(Resp, 0)
        If (Status = 0) Then attDb = Val(Resp)

        Return Status
    End Function

    Private Function SetReferenceLevel(level As Double, Optional traceNum As Integer = 1) As Integer
        Dim Status As Integer = 0
        ' InvariantCulture keeps a decimal point. For example, -10.5 is sent as
        ' ":DISP:WIN:TRAC:Y:RLEV -10.5". The traceNum argument is not placed in the command.
        Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":DISP:WIN:TRAC:Y:RLEV {0}", level)
        If (Status = 0) Then Status = Write(cmd)

        Return Status
    End Function

    Private Function GetReferenceLevel(ByRef level As Double, Optional traceNum As Integer = 1) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""

        Dim cmd As String = String.Format(":DISP:WIN:TRAC:Y:RLEV?")
        If (Status = 0) Then Status = Write(cmd)
        If (Status = 0) Then Status = Read(Resp, 0)
        If (Status = 0) Then level = Val(Resp)

        Return Status
    End Function

    ''' <summary>
    ''' The offset uses the same invariant formatting as the reference level. Setup sends the offset
    ''' before the reference level.
    ''' </summary>
    Private Function SetReferenceLevelOffset(level As Double, Optional traceNum As Integer = 1) As Integer
        Dim Status As Integer = 0

        Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":DISP:WIN:TRAC:Y:RLEV:OFFS {0}", level)
        If (Status = 0) Then Status = Write(cmd)

        Return Status
    End Function

    Private Function GetReferenceLevelOffset(ByRef level As Double, Optional traceNum As Integer = 1) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""

        Dim cmd As String = String.Format(":DISP:WIN:TRAC:Y:RLEV:OFFS?")
        If (Status = 0) Then Status = Write(cmd)
        If (Status = 0) Then Status = Read(Resp, 0)
        If (Status = 0) Then level = Val(Resp)

        Return Status
    End Function

    Private Function SetAverageCount(count As Integer) As Integer
        Dim Status As Integer = 0
        ' Counts above 1000 are clamped. For example, 5000 is sent as 1000. The same count is used
        ' for both the sweep count and the trace average count.
        If count > 1000 Then count = 1000

        Dim cmd As String = String.Format(":SWE:COUN {0}", count)
        If (Status = 0) Then Status = Write(cmd)

        cmd = String.Format(":TRAC:AVER:COUN {0}", count)
        If (Status = 0) Then Status = Write(cmd)

        Return Status
    End Function

    Private Function GetAverageCount(ByRef count As Integer) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""
        ' Reset first, so a failed query reports 0 sweeps.
        count = 0

        If (Status = 0) Then Status = Write(":SWE:COUN?")
        If (Status = 0) Then Status = Read(Resp, 0)
        If (Status = 0) Then count = CInt(Val(Resp))

        Return Status
    End Function

    Private Function SetTraceType(type As SaParameter.TraceModeType, Optional traceNum As Integer = 1) As Integer
        Dim Status As Integer = 0

        Dim typeStr As String = ""
        ' A mode not listed here leaves typeStr empty, so the MODE command is sent with no
        ' argument.
        Select Case type
            Case SaParameter.TraceModeType.Write
                typeStr = "WRIT"
            Case SaParameter.TraceModeType.Max
                typeStr = "MAXH"
            Case SaParameter.TraceModeType.Min
                typeStr = "MINH"
            Case SaParameter.TraceModeType.Video
                typeStr = "VID"
            Case SaParameter.TraceModeType.Power
                typeStr = "POW"
        End Select

        ' traceNum selects the trace in the command. For example, Max on trace 1 sends
        ' ":TRAC1:MODE MAXH".
        Dim cmd As String = String.Format(":TRAC{0}:MODE {1}", traceNum, typeStr)
        If (Status = 0) Then Status = Write(cmd)

        Return Status
    End Function

    Private Function GetTraceType(ByRef type As SaParameter.TraceModeType, Optional traceNum As Integer = 1) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""

        Dim cmd As String = String.Format(":TRAC{0}:MODE?", traceNum)
        If (Status = 0) Then Status = Write(cmd)
        If (Status = 0) Then Status = Read(Resp, 0)

        If (Status = 0) Then
            ' Any reply not listed here maps to Write.
            Select Case Resp.Trim.ToUpper
                Case "WRIT"
                    type = SaParameter.TraceModeType.Write
                Case "MAXH"
                    type = SaParameter.TraceModeType.Max
                Case "MINH"
                    type = SaParameter.TraceModeType.Min
                Case "VID"
                    type = SaParameter.TraceModeType.Video
                Case "POW"
                    type = SaParameter.TraceModeType.Power
                Case Else
                    type = SaParameter.TraceModeType.Write
            End Select
        End If

        Return Status
    End Function

    Private Function SetLevelUnit(unit As String) As Integer
        Dim Status As Integer = 0
        ' The unit is upper-cased before sending. For example, "dBuV" becomes ":UNIT:POW DBUV".
        Dim val = unit.ToUpper            '[DBM|DBMV|DBUV|DBMA|DBPW|V|W|DBUA|A|DBPT|DBG]
        Dim cmd As String = String.Format(":UNIT:POW {0}", val)
        If (Status = 0) Then Status = Write(cmd)
        Return Status
    End Function

    Private Function GetLevelUnit(ByRef unit As String) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""

        If (Status = 0) Then Status = Write(":UNIT:POW?")
        If (Status = 0) Then Status = Read(Resp, 0)
        If (Status = 0) Then
            ' Replies are mapped back to mixed-case unit names. Any other reply maps to "dBm",
            ' including units that SetLevelUnit can send but that are not listed here.
            Select Case Resp.Trim.ToUpper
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
        Return Status
    End Function

    Private Function ContinuousSweep() As Integer
        Dim Status As Integer = 0
        Status = Write(":INIT:CONT ON")
        Return Status
    End Function

    Private Function SingleSweep() As Integer
        Dim Status As Integer = 0
        ' Turns continuous sweeping off, so each INIT:IMM from Sweep starts one sweep sequence.
        Status = Write(":INIT:CONT OFF") 'also: INIT:CONT OFF, INIT:CONT 0, INIT:CONT 1
        Return Status
    End Function

    Private Function SetInternalPreAmp(setting As String) As Integer
        Dim val = ""
        ' The current preamp state is read first, and no command is sent when it already matches
        ' the request. For example, a request of "On" with a reply of "0" gives "Off", so
        ' ":POW:GAIN:STAT 1" is written.
        Dim Status = GetInternalPreAmp(val)
        ' If the query fails, GetInternalPreAmp reports "Off". An "Off" request therefore returns
        ' the failure status here, and an "On" request skips the write below and returns it too.
        If val = setting Then Return Status ' no change
        Select Case setting
            Case "Off"
                If Status <> 0 Then
                    Return Status
                End If
                Status = Write(":POW:GAIN:STAT 0")
            Case "On"
                If Status = 0 Then
                    Status = Write(":POW:GAIN:STAT 1")
                End If
        End Select
        Return Status
    End Function

    Private Function GetInternalPreAmp(ByRef setting As String) As Integer
        Dim Status As Integer = 0
        Dim Resp As String = ""

        Dim cmd As String = String.Format(":POW:GAIN:STAT?")
        If (Status = 0) Then Status = Write(cmd)
        If (Status = 0) Then Status = Read(Resp, 0)

        ' This runs even when the query failed. The empty reply then falls to the Else branch and
        ' reports "Off".
        Select Case Resp.Trim.ToUpper
            Case "ON", "1"
                setting = "On"
            Case "OFF", "0"
                setting = "Off"
            Case Else 'return off
                setting = "Off"
        End Select

        Return Status
    End Function

    ''' <summary>
    ''' Sends no command and returns 0, so Setup's last step never changes Status.
    ''' </summary>
    Private Function SetRfCupling(DcCoupl As Boolean) As Integer
        Dim Status As Integer = 0

        Return Status
    End Function

    ''' <summary>
    ''' Always reports False and 0, which matches the DcCoupl property.
    ''' </summary>
    Private Function GetRfCupling(ByRef DcCoupl As Boolean) As Integer
        Dim Status As Integer = 0
        DcCoupl = False
        Return Status
    End Function

#End Region

End Class
End Namespace
