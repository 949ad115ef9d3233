' Implements the spectrum-analyzer driver interface for two Anritsu models by turning SaParameter
' fields into SCPI-style command strings and parsing the replies, all through the base class Write
' and Read. Each step runs only while the integer code err is still zero, so the first failure
' skips the remaining guarded writes and is returned. Setup copies the requested parameters into
' the shared InstParams and then pushes each setting in a fixed order. ReadParams queries the
' instrument and refreshes InstParams, which GetTrace later uses for the unit offset and the read
' size. A sweep is started with an OPC-armed command, and the caller then polls CheckSweepComplete
' until the event status register reports completion.
Imports System.Math
Imports Plugin


''' <summary>
''' Most public members satisfy ISpectrumAnalyzer by delegating to private helpers, and the Shadows
''' members hide the same-named base members so the interface binds to these versions.
''' </summary>
Public Class Anritsu
    Inherits Driver.InstDriver
    Implements Driver.ISpectrumAnalyzer

    '------------------------------------------------------------------------------------------
    '   Set up driver details
    '------------------------------------------------------------------------------------------

    Public Const KHz As Double = 1000
    ''' <summary>
    ''' Unit multipliers, so 9 * KHz is 9000 Hz, 6 * GHz is 6000000000 Hz and 125 * ms is 0.125 s.
    ''' </summary>
    Public Const MHz As Double = 1000000
    Public Const GHz As Double = 1000000000
    Public Const ms As Double = 0.001

    'Stored SA parameters class
    Private InstParams As New Driver.SaParameter

#Region "Properties & Initialize"
    'Put additional driver hard values here (used for validation).
    Private ReadOnly RbwItemsHzValue() As Long = {1, 3, 10, 30, 100, 300, 1000, 3000, 10000, 30000, 100000, 300000, 1000000, 3000000, 8000000}
    ''' <summary>
    ''' VBW choices in Hz, offered through VbwItemsHz. This list reaches 50 MHz, while the RBW list
    ''' above stops at 8 MHz.
    ''' </summary>
    Private ReadOnly VbwItemsHzValue() As Long = {1, 3, 10, 30, 100, 300, 1000, 3000, 10000, 30000, 100000, 300000, 1000000, 3000000, 10000000, 30000000, 50000000}
    ''' <summary>
    ''' The five detectors offered here are the five that SetDetector maps to an instrument
    ''' mnemonic.
    ''' </summary>
    Private ReadOnly DetectorItemsValue() As Driver.SaParameter.DetectorType = {Driver.SaParameter.DetectorType.Normal, Driver.SaParameter.DetectorType.Positive, Driver.SaParameter.DetectorType.Negative, Driver.SaParameter.DetectorType.Sample, Driver.SaParameter.DetectorType.rms}
    ''' <summary>
    ''' These strings must match exactly, because SetInternalPreAmp compares them case-sensitively
    ''' and GetInternalPreAmp returns these same spellings.
    ''' </summary>
    Private ReadOnly PreampItemsValue() As String = {"Off", "On"}
    ''' <summary>
    ''' The index into this array is what ModelNameList takes, and SetDefaults matches these exact
    ''' strings to choose the frequency span.
    ''' </summary>
    Private ReadOnly ModelNameArray() As String = {"Anritsu MS2830A", "Anritsu MS2850A"}

    'Flag for handling an abort from the UI during sweep
    Public Property IsAbort As Boolean Implements Driver.ISpectrumAnalyzer.IsAbort

#End Region

#Region "General Instrument Control, Status & Config Functions"
    ''' <summary>
    ''' Always False, whatever the instrument state.
    ''' </summary>
    Public Shadows ReadOnly Property DcCoupl As Boolean Implements Driver.ISpectrumAnalyzer.DcCoupl
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing, so callers get no default parameter list from this driver.
    ''' </summary>
    Public Shadows ReadOnly Property DefParam As String() Implements Driver.ISpectrumAnalyzer.DefParam
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' LiveMode, ModelName and VisaResource only pass through base state that Open sets.
    ''' </summary>
    Public Shadows ReadOnly Property LiveMode As Boolean Implements Driver.ISpectrumAnalyzer.LiveMode
        Get
            Return MyBase.LiveMode
        End Get
    End Property

    Public Shadows ReadOnly Property ModelName As String Implements Driver.ISpectrumAnalyzer.ModelName
        Get
            Return MyBase.ModelName
        End Get
    End Property

    Public Shadows ReadOnly Property VisaResource As String Implements Driver.ISpectrumAnalyzer.VisaResource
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
    ''' An index outside the array gives an empty string. For example, with two models, index 2 or
    ''' -1 returns "".
    ''' </summary>
    Public ReadOnly Property ModelNameList(ByVal index As Integer) As String Implements Driver.ISpectrumAnalyzer.ModelNameList
        Get
            Dim name As String = ""
            If index >= 0 And index < ModelNameArray.Length Then
                name = ModelNameArray(index)
            End If
            Return name
        End Get
    End Property

    ''' <summary>
    ''' Returns the field itself. The item lists are fixed when the driver is constructed.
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

    ''' <summary>
    ''' Model, live flag and log level are stored on the base before the session opens. Later calls
    ''' depend on them: SetDefaults switches on ModelName and CheckOpc reads LiveMode. The base
    ''' Open's code is returned unchanged.
    ''' </summary>
    Public Overloads Function Open(ByVal Model As String, ByVal VisaResource As String, ByVal Live As Boolean, ByVal Log As Plugin.Logging.Level) As Integer Implements Driver.ISpectrumAnalyzer.Open
        MyBase.ModelName = Model
        MyBase.LiveMode = Live
        MyBase.LogLevel = Log
        Return MyBase.Open(VisaResource)
    End Function

    Public Shadows Function Close() As Integer Implements Driver.ISpectrumAnalyzer.Close
        Return MyBase.Close
    End Function

    Public Shadows Function GoToLocal() As Integer Implements Driver.ISpectrumAnalyzer.GoToLocal
        Return MyBase.GoToLocal()
    End Function

    ''' <summary>
    ''' *RST resets the instrument and *CLS clears its status. *OPC? makes it reply only once those
    ''' have finished, so the Read waits for the reset; the reply text itself is discarded.
    ''' </summary>
    Public Shadows Function Initialize() As Integer Implements Driver.ISpectrumAnalyzer.Initialize
        Dim err As Integer = 0
        Dim sResp As String = ""

        If err = 0 Then err = Write("*RST;*CLS;*OPC?")
        If err = 0 Then err = Read(sResp)

        Return err
    End Function

    ' Return default parameters for this instrument, when in live mode.
    Public Shadows Function SetDefaults(ByRef Param As Driver.SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.SetDefaults
        ' Only fills Param; nothing is sent to the instrument. RBW and VBW of 3000000 Hz are
        ' values in the item lists, and SweepTimeS becomes 125 * 0.001 = 0.125 s.
        Param.ReferenceLevel = 0
        Param.AttDb = 10
        Param.AttAuto = True
        Param.RbwHz = 3000000
        Param.RbwAuto = True
        Param.VbwHz = 3000000
        Param.VbwAuto = True
        Param.SweepTimeS = 125 * ms
        Param.SweepTimeAuto = True
        Param.Detector = Driver.SaParameter.DetectorType.Positive
        Param.TraceMode = Driver.SaParameter.TraceModeType.Normal
        Param.SweepCount = 1
        Param.TracePoints = 1001
        Param.PreAmp = "Off"

        ' Both models get 9 kHz to 6 GHz, which lies within the range of each.
        Select Case ModelName
            ' A ModelName matching neither string leaves FreqStartHz and FreqStopHz as they were
            ' passed in.
            Case "Anritsu MS2830A", "Anritsu MS2850A"
                Param.FreqStartHz = 9 * KHz
                Param.FreqStopHz = 6 * GHz
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Fills the stored InstParams rather than a caller's object. GetTrace later reads InstParams
    ''' for the unit and point count; the inner call's result is ignored because it always returns
    ''' 0.
    ''' </summary>
    Public Shadows Function SetDefaults() As Integer Implements Driver.ISpectrumAnalyzer.SetDefaults
        SetDefaults(InstParams)
        Return 0
    End Function

#End Region

#Region "Data Acquisition & Analysis Functions"

    ''' <summary>
    ''' InstParams is copied before any write, so GetTrace uses the requested unit and point count
    ''' even if a later step fails. After a failure the guarded writes are skipped, but the preamp
    ''' query below still runs.
    ''' </summary>
    Public Shadows Function Setup(ByVal Param As Driver.SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.Setup
        Dim err As Integer = 0
        InstParams.CopyFrom(Param)
        'Setup parameters with other functions, don't blindly write to Param, as the function may not set it. Param must reflect the instrument state at return.

        If err = 0 Then err = Write(":CALC:MARK1:MODE OFF")
        ' The unit is written before the reference level, because SetReferenceLevel sends a bare
        ' number that the instrument reads in its current unit.
        If err = 0 Then err = SetLevelUnit(Param.YaxisUnit)
        If err = 0 Then err = SetStartFrequency(Param.FreqStartHz)
        If err = 0 Then err = SetStopFrequency(Param.FreqStopHz)
        If err = 0 Then err = SetDetector(Param.Detector)

        ' A TraceMode outside these four cases leaves traceMode at its enum default value.
        Dim traceMode As Driver.SaParameter.TraceType  'traceType
        Select Case Param.TraceMode
            Case Driver.SaParameter.TraceModeType.Normal
                traceMode = Driver.SaParameter.TraceType.Normal
            Case Driver.SaParameter.TraceModeType.MaxHold
                traceMode = Driver.SaParameter.TraceType.MaxHold
            Case Driver.SaParameter.TraceModeType.MinHold
                traceMode = Driver.SaParameter.TraceType.MinHold
            Case Driver.SaParameter.TraceModeType.Average
                traceMode = Driver.SaParameter.TraceType.Average
        End Select
        If err = 0 Then err = SetTraceType(traceMode)
        ' SweepCount is always written as the averaging count, whatever trace mode was chosen.
        If err = 0 Then err = SetAverageCount(Param.SweepCount)

        ' The current preamp state is read first, and the write is skipped only when both the
        ' current and requested states are "Off". For example, current "On" with requested "Off"
        ' writes, and so does current "" with requested "Off". The query's return code is not
        ' checked.
        Dim oldPreAmpState As String = ""
        GetInternalPreAmp(oldPreAmpState)
        If Not ((oldPreAmpState = "Off") And (Param.PreAmp = "Off")) Then
            If err = 0 Then err = SetInternalPreAmp(Param.PreAmp)
        End If

        If err = 0 Then err = SetSweepPoints(Param.TracePoints)
        ' Attenuation is set to auto before the reference level and its offset are written, and
        ' the requested attenuation is applied only afterwards. The final attenuator setting is
        ' therefore the one from Param, not whatever auto chose while the level changed.
        If err = 0 Then err = SetAttenuator(0, True)
        If err = 0 Then err = SetReferenceLevelOffset(Param.ReferenceLevelOffset)
        If err = 0 Then err = SetReferenceLevel(Param.ReferenceLevel)
        If err = 0 Then err = SetAttenuator(Param.AttDb, Param.AttAuto)
        If err = 0 Then err = SetRbw(Param.RbwHz, Param.RbwAuto)

        ' With the rms detector no VBW command is sent, so the instrument keeps its existing VBW
        ' and VBW-auto state.
        Select Case Param.Detector
            Case Driver.SaParameter.DetectorType.rms
                'skip
            Case Else
                If err = 0 Then err = SetVbw(Param.VbwHz, Param.VbwAuto)
        End Select
        ' Sweep time is written last. SetSweepTime itself sends nothing when the instrument
        ' reports the FFT sweep rule.
        If err = 0 Then err = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
        Return err
    End Function

    'Poll the instrument for its current settings, should match the SaParameter fields.
    Public Shadows Function ReadParams(ByRef Param As Driver.SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.ReadParams
        ' The return codes of the individual getters are not collected, so this returns 0. A
        ' failed query leaves its field as that getter left it, and several getters zero their
        ' value before reading.
        Dim err As Integer = 0
        With Param
            GetLevelUnit(.YaxisUnit)

            GetStartFrequency(.FreqStartHz)

            GetStopFrequency(.FreqStopHz)

            GetReferenceLevelOffset(.ReferenceLevelOffset)
            GetReferenceLevel(.ReferenceLevel)

            GetAttenuator(.AttDb, .AttAuto)

            GetRbw(.RbwHz, .RbwAuto)

            GetVbw(.VbwHz, .VbwAuto)

            GetSweepTime(.SweepTimeS, .SweepTimeAuto)


            GetDetector(.Detector)

            ' GetTraceType maps an unrecognised reply to Normal. If its query fails, traceType
            ' keeps the enum default and is mapped from that.
            Dim traceType As Driver.SaParameter.TraceType
            GetTraceType(traceType)
            Select Case traceType
                Case Driver.SaParameter.TraceType.Normal
                    Param.TraceMode = Driver.SaParameter.TraceModeType.Normal
                Case Driver.SaParameter.TraceType.MaxHold
                    Param.TraceMode = Driver.SaParameter.TraceModeType.MaxHold
                Case Driver.SaParameter.TraceType.MinHold
                    Param.TraceMode = Driver.SaParameter.TraceModeType.MinHold
                Case Driver.SaParameter.TraceType.Average
                    Param.TraceMode = Driver.SaParameter.TraceModeType.Average
            End Select
            GetAverageCount(.SweepCount)
            GetInternalPreAmp(.PreAmp)
            GetSweepPoints(.TracePoints)
        End With

        'update the instparams to what is set locally
        InstParams.CopyFrom(Param)
        Return err
    End Function

    ''' <summary>
    ''' Mode and SweepCount are not used; the trace mode and count come from Setup. The call returns
    ''' as soon as the sweep is started, and completion is found by polling CheckSweepComplete.
    ''' </summary>
    Public Shadows Function Sweep(Optional ByVal Mode As Driver.SaParameter.TraceModeType = Driver.SaParameter.TraceModeType.Normal, Optional ByVal SweepCount As Integer = 1) As Integer Implements Driver.ISpectrumAnalyzer.Sweep
        'Configured for Live mode (could queary error after some commands to verify settings later)
        Dim err As Integer = 0
        If err = 0 Then err = StartSweep()
        Return err
    End Function

    ''' <summary>
    ''' Each call consumes the OPC bit, so a polling loop must stop at the first True.
    ''' </summary>
    Public Shadows Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements Driver.ISpectrumAnalyzer.CheckSweepComplete
        Return CheckOpc(Complete)
    End Function

    'Grab the trace points from the instrument. Check that TracePoints has the correct number of points requested, 1001 default, or use ReadParams.
    Public Shadows Function GetTrace(ByRef Trace() As Double, Optional ByVal Offset As Double = 0, Optional ByVal traceNum As Integer = 1) As Integer Implements Driver.ISpectrumAnalyzer.GetTrace
        ' Depends on InstParams being current, through Setup or ReadParams, for both the unit and
        ' the read size. If any step fails, Trace is left untouched.
        Dim err As Integer = 0
        Dim cmdResp As String = ""
        Dim scale As Double = 0

        Select Case InstParams.YaxisUnit 'why?  Is this kludge necesitated by detached device?
            ' For dBuV the scale is 90 + 10*log10(50) ≈ 106.99, so a value of -50 becomes about
            ' 56.99. For dBuA it is 90 - 16.99 ≈ 73.01, and any other unit adds nothing.
            Case "dBm" : scale = 0
            Case "dBuV" : scale = 90 + 10.0 * Log10(50)
            Case "dBuA" : scale = 90 - 10.0 * Log10(50)
            Case Else
        End Select

        ' ASCII format gives comma-separated text, which the loop below splits and converts.
        If err = 0 Then err = Write(":FORM:DATA ASC")

        'Allow 20 bytes per data point.
        Dim requestCount As Integer = 20 * InstParams.TracePoints
        ' For example, traceNum 2 sends ":TRAC? TRACE2". The read limit just above is 20 * 1001 =
        ' 20020 characters for the default point count.
        Dim command As String = String.Format(":TRAC? TRACE{0}", traceNum)
        If err = 0 Then err = Write(command)
        If err = 0 Then err = Read(cmdResp, requestCount)

        If err = 0 Then 'Need points and convert the answer to an array of Double
            Dim FullString As String = cmdResp
            ' Trace is resized to the number of comma-separated fields in the reply, so its length
            ' follows the instrument rather than TracePoints.
            Dim temp() As String = FullString.Split(",")
            Dim last As Integer = temp.Length - 1
            ReDim Trace(last)
            For nn As Integer = 0 To last
                ' Each point is Offset + reading + scale. For example, Offset 2 with reading -50
                ' in dBm gives -48.
                Trace(nn) = Offset + CDbl(temp(nn)) + scale
            Next
        End If

        Return err
    End Function

    'Control Alignemnts. This instrument uses auto calibration. Not supported by the Spectrum Analyzer.
    Public Shadows Function Alignment(ByVal State As Boolean) As Integer Implements Driver.ISpectrumAnalyzer.Alignment
        ' SetAutoAlignment sends nothing and returns 0, so this always succeeds without touching
        ' the instrument.
        Dim err As Integer = 0
        If err = 0 Then err = SetAutoAlignment(State)
        Return err
    End Function

    ''' <summary>
    ''' Sets continuous sweeping; SetSingleSweep below sets single sweeping.
    ''' </summary>
    Public Shadows Function SetContinuousSweep() As Integer Implements Driver.ISpectrumAnalyzer.SetContinuousSweep
        Return ContinuousSweep()
    End Function

    Public Shadows Function SetSingleSweep() As Integer Implements Driver.ISpectrumAnalyzer.SetSingleSweep
        Return SingleSweep()
    End Function

#End Region

#Region "Advanced Features"

    ''' <summary>
    ''' Send, SendRecive and MultiFunction send nothing and return 0, and SendRecive leaves Rd
    ''' unchanged.
    ''' </summary>
    Public Shadows Function Send(Sd As String) As Integer Implements Driver.ISpectrumAnalyzer.Send
        Return 0
    End Function

    Public Shadows Function SendRecive(Sd As String, ByRef Rd As String) As Integer Implements Driver.ISpectrumAnalyzer.SendRecive
        Return 0
    End Function

    ''' <summary>
    ''' Returns the number before the first comma of the SYST:ERR? reply. For example,
    ''' -113,"Undefined header" gives -113 and 0,"No error" gives 0. If the write or read fails,
    ''' ErrNo stays 0 rather than taking the failure code.
    ''' </summary>
    Public Shadows Function QueryError(ErrMsg As String) As Integer Implements Driver.ISpectrumAnalyzer.QueryError
        Dim ErrNo As Integer = 0
        Dim err As Integer = Write("SYST:ERR?")
        If err = 0 Then err = Read(ErrMsg, 256)
        If err = 0 Then ErrNo = CInt(ErrMsg.Split(",")(0))
        Return ErrNo
    End Function

    Public Shadows Function MultiFunction(func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements Driver.ISpectrumAnalyzer.MultiFunction
        Return 0
    End Function

#End Region

#Region "Sub & Helper Functions"

    ''' <summary>
    ''' :ABOR stops any sweep still running, and its result is ignored. INIT:IMM then starts a new
    ''' sweep armed for OPC polling.
    ''' </summary>
    Private Overloads Function StartSweep() As Integer
        Write(":ABOR")
        Return CmdOpcStart("INIT:IMM")
    End Function

    'Note: this function is intended to start something on the instrument that must be polled using "CheckSweepComplete"
    ' There ought to be a matched command that waits for the same Ops to complete.
    ' (There probably is!?)
    Private Function CmdOpcStart(ByVal command As String)
        ' *ESE 1 enables the OPC bit, and reading *ESR? clears the register, so a stale OPC from
        ' an earlier operation cannot end the first poll. The command then goes out with *OPC
        ' appended, for example "INIT:IMM;*OPC", so the bit sets only when that command's work
        ' finishes.
        Dim err As Integer = 0
        Dim sResp As String = ""

        If err = 0 Then err = Write("*ESE 1;*ESR?")
        If err = 0 Then err = Read(sResp)

        Dim cmd As String = String.Format("{0};*OPC", command)

        If err = 0 Then err = Write(cmd)

        Return err
    End Function

    Private Function CheckOpc(ByRef Complete As Boolean)
        Dim err As Integer = 0
        Dim sResp As String = ""
        ' Val returns 0 for an empty or non-numeric reply, so a failed read counts as not
        ' complete, except in non-live mode below, where every poll reports complete.
        Complete = False

        ' Reading *ESR? clears the event status register, so each poll uses up the OPC bit. Once a
        ' poll sees it set, the next one reads "0" again, so callers must stop polling at the first
        ' True.
        If err = 0 Then err = Write("*ESE 1;*ESR?")
        If err = 0 Then err = Read(sResp)

        ' The register value is a sum of bits. The OPC bit (1) counts, also together with any
        ' other event bit (for example 33).
        If (CInt(Val(sResp)) And 1) = 1 Then Complete = True
        If Not LiveMode Then Complete = True
        Return err
    End Function

    'Sets the Start Frequency with given Hz value
    ' Swp:start
    Private Function SetStartFrequency(ByVal freqHz As Double) As Integer
        ' The value goes out with an explicit HZ suffix, for example 9000 becomes ":FREQ:STAR
        ' 9000HZ".
        Dim err As Integer = 0
        Dim cmd As String = String.Format(":FREQ:STAR {0}HZ", freqHz)
        If err = 0 Then err = Write(cmd)
        Return err
    End Function

    'Gets the Start Frequency in Hz
    Private Function GetStartFrequency(ByRef freqHz As Double) As Integer
        ' Val parses the leading number with a period as the decimal point, for example
        ' "9.000000000E+03" gives 9000. A failed query leaves freqHz unchanged.
        Dim err As Integer = 0
        Dim resp As String = ""
        If err = 0 Then err = Write(":FREQ:STAR?")
        If err = 0 Then err = Read(resp)
        If err = 0 Then freqHz = Val(resp)
        Return err
    End Function

    'Sets the Stop Frequency with given Hz value
    Private Function SetStopFrequency(ByVal freqHz As Double) As Integer
        ' Same pattern as SetStartFrequency, for example ":FREQ:STOP 6000000000HZ".
        Dim err As Integer = 0
        Dim cmd As String = String.Format(":FREQ:STOP {0}HZ", freqHz)
        If err = 0 Then err = Write(cmd)
        Return err
    End Function

    'Gets the Stop Frequency in Hz
    Private Function GetStopFrequency(ByRef freqHz As Double) As Integer
        Dim err As Integer = 0
        Dim resp As String = ""
        If err = 0 Then err = Write(":FREQ:STOP?")
        If err = 0 Then err = Read(resp)
        If err = 0 Then freqHz = Val(resp)
        Return err
    End Function

    'Sets the RBW in Hz, set Auto true to let instrument set value
    Private Function SetRbw(ByVal rbwHz As Double, ByVal auto As Boolean) As Integer
        ' Auto sends only the auto switch. For a fixed value, auto is switched off first so the
        ' explicit value is kept, for example 3000000 gives ":BAND 3000000HZ".
        Dim err As Integer = 0
        If auto Then
            If err = 0 Then err = Write(":BAND:AUTO ON")
        Else
            If err = 0 Then err = Write(":BAND:AUTO OFF")
            Dim cmd As String = String.Format(":BAND {0}HZ", rbwHz)
            If err = 0 Then err = Write(cmd)
        End If
        Return err
    End Function

    'Gets the Rbw in Hz, and if Auto was enabled
    Private Function GetRbw(ByRef rbwHz As Double, ByRef auto As Boolean) As Integer
        ' The auto flag accepts ON/1 or OFF/0, and any other reply, including an empty one after a
        ' failed read, leaves auto as passed in. rbwHz is zeroed, so a failed value read returns
        ' 0.
        Dim err As Integer = 0
        Dim resp As String = ""

        'First read Auto
        If err = 0 Then err = Write(":BAND:AUTO?")
        If err = 0 Then err = Read(resp)
        Select Case resp.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        rbwHz = 0.0
        'Now read value
        If err = 0 Then err = Write(":BAND?")
        If err = 0 Then err = Read(resp)
        If err = 0 Then rbwHz = Val(resp)
        Return err
    End Function

    'Sets the VBW in Hz, set Auto true to let instrument set value
    Private Function SetVbw(ByVal vbwHz As Double, ByVal auto As Boolean) As Integer
        ' Same order as SetRbw: the auto switch alone, or auto off followed by the value.
        Dim err As Integer = 0
        If auto Then
            If err = 0 Then err = Write(":BAND:VID:AUTO ON")
        Else
            If err = 0 Then err = Write(":BAND:VID:AUTO OFF")
            Dim cmd As String = String.Format(":BAND:VID {0}HZ", vbwHz)
            If err = 0 Then err = Write(cmd)
        End If
        Return err
    End Function

    'Gets the Vbw in Hz, and if Auto was enabled
    Private Function GetVbw(ByRef vbwHz As Double, ByRef auto As Boolean) As Integer
        ' Same parsing as GetRbw. vbwHz is 0 when the value query fails.
        Dim err As Integer = 0
        Dim resp As String = ""

        'First read Auto
        If err = 0 Then err = Write(":BAND:VID:AUTO?")
        If err = 0 Then err = Read(resp)
        Select Case resp.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        vbwHz = 0.0
        'Now read value
        If err = 0 Then err = Write(":BAND:VID?")
        If err = 0 Then err = Read(resp)
        If err = 0 Then vbwHz = Val(resp)
        Return err
    End Function

    'Sets the SweepPoints
    Private Function SetSweepPoints(ByVal points As Integer) As Integer
        Dim err As Integer = 0
        Dim cmd As String = String.Format(":SWE:POIN {0}", points)
        If err = 0 Then err = Write(cmd)
        Return err
    End Function

    'Gets the SweepPoints
    Private Function GetSweepPoints(ByRef points As Integer) As Integer
        ' CInt(Val(...)) rounds the parsed value, for example "1001" gives 1001.
        Dim err As Integer = 0
        Dim resp As String = ""
        If err = 0 Then err = Write(":SWE:POIN?")
        If err = 0 Then err = Read(resp)
        If err = 0 Then points = CInt(Val(resp))
        Return err
    End Function

    ''' <summary>
    ''' The sweep rule type is queried first. A reply of exactly "FFT" returns without sending any
    ''' sweep-time command. If that query fails, resp stays empty and the guarded writes below are
    ''' skipped.
    ''' </summary>
    Private Function SetSweepTime(ByVal timeSec As Double, ByVal auto As Boolean) As Integer
        Dim err As Integer = 0
        'read this as a workaround to setting sweeptime not allowed when sweep is RTYPE fft
        Dim resp As String = ""
        If err = 0 Then err = Write(":SWE:RUL:RTYP?")
        If err = 0 Then err = Read(resp)
        If resp.Trim = "FFT" Then
            Return err
        Else
            If auto Then
                If err = 0 Then err = Write(":SWE:TIME:AUTO ON")
            Else
                If err = 0 Then err = Write(":SWE:TIME:AUTO OFF")

                ' Invariant culture keeps a period as the decimal point, for example 0.125 gives
                ' ":SWE:TIME 0.125".
                Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":SWE:TIME {0}", timeSec)
                If err = 0 Then err = Write(cmd)
            End If
        End If
        Return err

    End Function


    'Gets the SweepTime
    Private Function GetSweepTime(ByRef timeSec As Double, ByRef auto As Boolean) As Integer
        ' Same parsing as GetRbw. timeSec is 0 when the value query fails.
        Dim err As Integer = 0
        Dim resp As String = ""

        'First read Auto
        If err = 0 Then err = Write(":SWE:TIME:AUTO?")
        If err = 0 Then err = Read(resp)
        Select Case resp.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        timeSec = 0.0
        'Now read value
        If err = 0 Then err = Write(":SWE:TIME?")
        If err = 0 Then err = Read(resp)
        If err = 0 Then timeSec = Val(resp)
        Return err
    End Function

    ''' <summary>
    ''' The mnemonics here are the same ones GetDetector parses back, so a Setup followed by
    ''' ReadParams round-trips the detector.
    ''' </summary>
    Private Function SetDetector(ByVal detector As Driver.SaParameter.DetectorType) As Integer
        Dim err As Integer = 0
        Dim det As String = ""
        Select Case detector
            Case Driver.SaParameter.DetectorType.Normal
                det = "NORM"
            Case Driver.SaParameter.DetectorType.Positive
                det = "POS"
            Case Driver.SaParameter.DetectorType.Negative
                det = "NEG"
            Case Driver.SaParameter.DetectorType.Sample
                det = "SAMP"
            Case Driver.SaParameter.DetectorType.rms
                det = "RMS"
            Case Else

        End Select
        Dim cmd As String = String.Format(":DET {0}", det)
        If err = 0 Then err = Write(cmd)
        Return err
    End Function

    ''' <summary>
    ''' An unrecognised reply maps to Positive, and a failed query leaves detector unchanged.
    ''' </summary>
    Private Function GetDetector(ByRef detector As Driver.SaParameter.DetectorType) As Integer
        Dim err As Integer = 0
        Dim resp As String = ""
        If err = 0 Then err = Write(":DET?")
        If err = 0 Then err = Read(resp)
        If err = 0 Then
            Select Case resp.Trim.ToUpper
                Case "NORM"
                    detector = Driver.SaParameter.DetectorType.Normal
                Case "POS"
                    detector = Driver.SaParameter.DetectorType.Positive
                Case "NEG"
                    detector = Driver.SaParameter.DetectorType.Negative
                Case "SAMP"
                    detector = Driver.SaParameter.DetectorType.Sample
                Case "RMS"
                    detector = Driver.SaParameter.DetectorType.rms
                Case Else
                    detector = Driver.SaParameter.DetectorType.Positive
            End Select
        End If
        Return err
    End Function

    ''' <summary>
    ''' Auto sends only the auto switch. Otherwise auto is switched off before the value, for
    ''' example 10 gives ":POW:ATT 10".
    ''' </summary>
    Private Function SetAttenuator(ByVal attDb As Double, ByVal auto As Boolean) As Integer
        Dim err As Integer = 0

        If auto Then
            If err = 0 Then err = Write(":POW:ATT:AUTO ON")
        Else
            If err = 0 Then err = Write(":POW:ATT:AUTO OFF")
            Dim cmd As String = String.Format(":POW:ATT {0}", attDb)
            If err = 0 Then err = Write(cmd)
        End If
        Return err
    End Function

    ''' <summary>
    ''' Same parsing as GetRbw. attDb is 0 when the value query fails.
    ''' </summary>
    Private Function GetAttenuator(ByRef attDb As Double, ByRef auto As Boolean) As Integer
        Dim err As Integer = 0
        Dim resp As String = ""

        'First read Auto
        If err = 0 Then err = Write(":POW:ATT:AUTO?")
        If err = 0 Then err = Read(resp)
        Select Case resp.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        attDb = 0.0
        'Now read value
        If err = 0 Then err = Write(":POW:ATT?")
        If err = 0 Then err = Read(resp)
        If err = 0 Then attDb = Val(resp)
        Return err
    End Function

    'Sets the Reference Level in current units, normally dBm
    Private Function SetReferenceLevel(ByVal level As Double, Optional ByVal traceNum As Integer = 1) As Integer
        ' traceNum picks the display window, and invariant culture keeps the period, for example
        ' -10.5 on window 1 gives ":DISP:WIND1:TRAC:Y:RLEV -10.5".
        Dim err As Integer = 0
        Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":DISP:WIND{0}:TRAC:Y:RLEV {1}", traceNum, level)

        If err = 0 Then err = Write(cmd)
        Return err
    End Function

    ''' <summary>
    ''' Val parses the reply, and a failed query leaves level unchanged.
    ''' </summary>
    Private Function GetReferenceLevel(ByRef level As Double, Optional ByVal traceNum As Integer = 1) As Integer
        Dim err As Integer = 0
        Dim resp As String = ""
        Dim cmd As String = String.Format(":DISP:WIND{0}:TRAC:Y:RLEV?", traceNum)

        If err = 0 Then err = Write(cmd)
        If err = 0 Then err = Read(resp)
        If err = 0 Then level = Val(resp)
        Return err
    End Function


    Private Function SetReferenceLevelOffset(ByVal level As Double, Optional ByVal traceNum As Integer = 1) As Integer
        ' The offset value is written before its on/off state. For example, 3.5 sends the offset
        ' and then switches the state on.
        Dim err As Integer = 0
        Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":DISP:WIND{0}:TRAC:Y:RLEV:OFFS {1}", traceNum, level)

        If err = 0 Then err = Write(cmd)

        ' A zero offset also switches the offset state off, and a non-zero offset switches it on.
        If level = 0 Then
            cmd = String.Format(":DISP:WIND{0}:TRAC:Y:RLEV:OFFS:STAT OFF", traceNum)
            If err = 0 Then err = Write(cmd)
        Else
            cmd = String.Format(":DISP:WIND{0}:TRAC:Y:RLEV:OFFS:STAT ON", traceNum)
            If err = 0 Then err = Write(cmd)
        End If

        Return err
    End Function

    ''' <summary>
    ''' Reads only the offset value, not its on/off state.
    ''' </summary>
    Private Function GetReferenceLevelOffset(ByRef level As Double, Optional ByVal traceNum As Integer = 1) As Integer
        Dim err As Integer = 0
        Dim resp As String = ""
        Dim cmd As String = String.Format(":DISP:WIND{0}:TRAC:Y:RLEV:OFFS?", traceNum)

        If err = 0 Then err = Write(cmd)
        If err = 0 Then err = Read(resp)
        If err = 0 Then level = Val(resp)
        Return err
    End Function

    ''' <summary>
    ''' Setup writes SweepCount here for every trace mode.
    ''' </summary>
    Private Function SetAverageCount(ByVal count As Integer) As Integer
        Dim err As Integer = 0
        Dim cmd As String = String.Format(":AVER:COUN {0}", count)
        If err = 0 Then err = Write(cmd)
        Return err
    End Function

    ''' <summary>
    ''' count is zeroed first, so a failed query returns 0.
    ''' </summary>
    Private Function GetAverageCount(ByRef count As Integer) As Integer
        Dim err As Integer = 0
        Dim resp As String = ""
        count = 0
        If err = 0 Then err = Write(":AVER:COUN?")
        If err = 0 Then err = Read(resp)
        If err = 0 Then count = CInt(Val(resp))
        Return err
    End Function

    ''' <summary>
    ''' Normal maps to storage mode "OFF", meaning each sweep replaces the trace. For example,
    ''' MaxHold on trace 1 sends ":TRAC1:STOR:MODE MAXH".
    ''' </summary>
    Private Function SetTraceType(ByVal type As Driver.SaParameter.TraceType, Optional ByVal traceNum As Integer = 1) As Integer
        Dim err As Integer = 0
        Dim typeString As String = ""
        Select Case type
            Case Driver.SaParameter.TraceType.Normal
                typeString = "OFF"
            Case Driver.SaParameter.TraceType.Average
                typeString = "AVER"
            Case Driver.SaParameter.TraceType.MaxHold
                typeString = "MAXH"
            Case Driver.SaParameter.TraceType.MinHold
                typeString = "MINH"
        End Select
        Dim cmd As String = String.Format(":TRAC{0}:STOR:MODE {1}", traceNum, typeString)
        If err = 0 Then err = Write(cmd)
        Return err
    End Function

    ''' <summary>
    ''' An unrecognised reply maps to Normal, and a failed query leaves type unchanged.
    ''' </summary>
    Private Function GetTraceType(ByRef type As Driver.SaParameter.TraceType, Optional ByVal traceNum As Integer = 1) As Integer
        Dim err As Integer = 0
        Dim resp As String = ""
        Dim cmd As String = String.Format(":TRAC{0}:STOR:MODE?", traceNum)

        If err = 0 Then err = Write(cmd)
        If err = 0 Then err = Read(resp)
        If err = 0 Then
            Select Case resp.Trim.ToUpper
                Case "OFF"
                    type = Driver.SaParameter.TraceType.Normal
                Case "AVER"
                    type = Driver.SaParameter.TraceType.Average
                Case "MAXH"
                    type = Driver.SaParameter.TraceType.MaxHold
                Case "MINH"
                    type = Driver.SaParameter.TraceType.MinHold
                Case Else
                    type = Driver.SaParameter.TraceType.Normal
            End Select
        End If
        Return err
    End Function

    ''' <summary>
    ''' The unit is upper-cased for the instrument, and the two per-metre units lose their slash.
    ''' For example, "dBuV/m" becomes "DBUVM" and "dBuV" becomes "DBUV". The special-case match is
    ''' case-sensitive.
    ''' </summary>
    Private Function SetLevelUnit(ByVal unit As String) As Integer
        Dim err As Integer = 0

        Dim unitUpper As String = unit.ToUpper
        ' special cases
        Select Case unit
            Case "dBuV/m" : unitUpper = "DBUVM"
            Case "dBuA/m" : unitUpper = "DBUAM"
            Case Else

        End Select

        Dim cmd As String = String.Format(":UNIT:POW {0}", unitUpper)
        If err = 0 Then err = Write(cmd)

        Return err
    End Function

    'Gets the Level Unit, maybe inconsistent on different instruments
    Private Function GetLevelUnit(ByRef unit As String) As Integer
        ' Maps the reply back to the mixed-case names that GetTrace's scale selection matches. An
        ' unknown reply becomes "dBm", and a failed query leaves unit unchanged.
        Dim err As Integer = 0
        Dim resp As String = ""

        If err = 0 Then err = Write(":UNIT:POW?")
        If err = 0 Then err = Read(resp)
        If err = 0 Then
            Dim unitUpper As String = resp.Trim().ToUpper
            Select Case unitUpper
                Case "DBM" : unit = "dBm"
                Case "DBMV" : unit = "dBmV"
                Case "DBMA" : unit = "dBmA"
                Case "V" : unit = "V"
                Case "W" : unit = "W"
                Case "A" : unit = "A"
                Case "DBUV" : unit = "dBuV"
                Case "DBUA" : unit = "dBuA"
                Case "DBUVM" : unit = "dBuV/m"
                Case "DBUAM" : unit = "dBuA/m"
                Case "DBPT" : unit = "dBpT"
                Case "DBG" : unit = "dBG"
                Case Else : unit = "dBm"
            End Select
        End If
        Return err
    End Function

    ''' <summary>
    ''' :INIT:CONT ON makes the instrument sweep repeatedly.
    ''' </summary>
    Private Overloads Function ContinuousSweep() As Integer
        'Setup Continuous sweep mode, will normally be a run / hold button for front panel control
        Return Write(":INIT:CONT ON")
    End Function

    ''' <summary>
    ''' :INIT:CONT OFF leaves sweeps to be started one at a time, as StartSweep does.
    ''' </summary>
    Private Overloads Function SingleSweep() As Integer
        'Setup Shidle sweep mode, will normally be a run / hold button for front panel control
        Return Write(":INIT:CONT OFF")
    End Function


    ''' <summary>
    ''' auto is ignored; nothing is sent and 0 is returned.
    ''' </summary>
    Private Overloads Function SetAutoAlignment(ByVal auto As Boolean) As Integer
        'could issue command here to turn off aligne if auto = false, but this may compromise performance assumption
        Return 0
    End Function

    ''' <summary>
    ''' Only the exact strings "Off" and "On" produce a write. Any other string sends nothing and
    ''' returns 0.
    ''' </summary>
    Private Function SetInternalPreAmp(ByVal setting As String) As Integer
        Dim err As Integer = 0
        Select Case setting
            Case "Off"
                If err = 0 Then err = Write(":POW:GAIN OFF")
            Case "On"
                If err = 0 Then err = Write(":POW:GAIN ON")
        End Select
        Return err
    End Function


    ''' <summary>
    ''' setting is cleared first and stays "" for an unrecognised reply or a failed read. In Setup
    ''' that makes the skip test false, so the requested state is written.
    ''' </summary>
    Private Function GetInternalPreAmp(ByRef setting As String) As Integer
        Dim err As Integer = 0
        Dim resp As String = ""
        setting = ""
        Dim cmd As String = String.Format(":POW:GAIN?")
        If err = 0 Then err = Write(cmd)
        If err = 0 Then err = Read(resp)
        Select Case resp.Trim.ToUpper
            Case "ON", "1"
                setting = "On"
            Case "OFF", "0"
                setting = "Off"
        End Select
        Return err
    End Function

#End Region

End Class
