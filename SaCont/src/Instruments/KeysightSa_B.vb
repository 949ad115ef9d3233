' Drives a swept spectrum analyzer through SCPI text commands, using the inherited Write, Read,
' Spoll and Wait calls to implement the ISpectrumAnalyzer contract. Setup pushes a SaParameter to
' the instrument in a fixed order and caches it in InstParams, and ReadParams queries the
' instrument back into a SaParameter and refreshes the same cache. A measurement runs as Sweep,
' then repeated CheckSweepComplete polls until Complete is True, then GetTrace, and the last two
' read SweepCount, TraceMode and TracePoints from the cache. ZeroSpanMode, set by Setup, changes
' how RBW and sweep time are written and how sweep time is read back. Most helpers chain steps on
' ret, so the first nonzero Write or Read status skips the remaining steps and is returned.
Option Explicit On

Imports System.Threading

Namespace Instruments
Public Class KeysightSa_B
    Inherits Plugin.Driver.InstDriver
    Implements Plugin.Driver.ISpectrumAnalyzer

    ''' <summary>
    ''' Cached copy of the last parameters applied by Setup or read back by ReadParams.
    ''' CheckSweepComplete and GetTrace take the sweep target and trace size from it, so one of
    ''' those two must run before a measurement.
    ''' </summary>
    Private InstParams As New Plugin.Driver.SaParameter
    ''' <summary>
    ''' Scaling factors for callers building parameters in base units, e.g. 2.5 * GHz = 2500000000
    ''' Hz for FreqStartHz, or 20 * ms = 0.02 s for SweepTimeS.
    ''' </summary>
    Public Const KHz As Double = 1000
    Public Const MHz As Double = 1000000
    Public Const GHz As Double = 1000000000
    Public Const ms As Double = 0.001

    Public ReadOnly Property DcCoupl As Boolean Implements Plugin.Driver.ISpectrumAnalyzer.DcCoupl
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing, so callers reading default parameters must handle a null array.
    ''' </summary>
    Public ReadOnly Property DefParam As String() Implements Plugin.Driver.ISpectrumAnalyzer.DefParam
        Get
            Return Nothing
        End Get
    End Property

    Public Property IsAbort As Boolean Implements Plugin.Driver.ISpectrumAnalyzer.IsAbort

    Public ReadOnly Property LiveMode As Boolean Implements Plugin.Driver.ISpectrumAnalyzer.LiveMode
        Get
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
            Return MyBase.VisaResourceStr
        End Get
    End Property

    Public ReadOnly Property ModelCount As Integer Implements Plugin.Driver.ISpectrumAnalyzer.ModelCount
        Get
            Return ModelNameArray.Length
        End Get
    End Property

    ''' <summary>
    ''' An index outside the model list yields an empty string instead of an exception, e.g. index 2
    ''' with the two names in ModelNameArray returns "".
    ''' </summary>
    Public ReadOnly Property ModelNameList(index As Integer) As String Implements Plugin.Driver.ISpectrumAnalyzer.ModelNameList
        Get
            Dim Result As String = ""

            If (index >= 0) And (index < ModelNameArray.Length) Then
                Result = ModelNameArray(index)
            End If

            Return Result
        End Get
    End Property

    ''' <summary>
    ''' The option lists are returned as the driver's own array instances, so a caller that changes
    ''' an element changes what this instance reports afterwards.
    ''' </summary>
    Public ReadOnly Property RbwItemsHz As Long() Implements Plugin.Driver.ISpectrumAnalyzer.RbwItemsHz
        Get
            Return RbwItemsHzValue
        End Get
    End Property
    Public ReadOnly Property VbwItemsHz As Long() Implements Plugin.Driver.ISpectrumAnalyzer.VbwItemsHz
        Get
            Return VbwItemsHzValue
        End Get
    End Property
    Public ReadOnly Property DetectorItems As Plugin.Driver.SaParameter.DetectorType() Implements Plugin.Driver.ISpectrumAnalyzer.DetectorItems
        Get
            Return DetectorItemsValue
        End Get
    End Property
    Public ReadOnly Property PreampItems As String() Implements Plugin.Driver.ISpectrumAnalyzer.PreampItems
        Get
            Return PreampItemsValue
        End Get
    End Property


    ''' <summary>
    ''' Model, live flag and log level are stored on the base before MyBase.Open runs. The timeout
    ''' is assigned after the open whatever ret is, and ret is returned unchanged.
    ''' </summary>
    Public Function Open(ByVal Model As String, ByVal VisaResource As String, ByVal Live As Boolean, ByVal Log As Plugin.Logging.Level) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Open
        Dim ret As Integer

        MyBase.ModelName = Model
        MyBase.LiveMode = Live
        LogLevel = Log

        ret = MyBase.Open(VisaResource)

        MyBase.TimeOut = 10000 'For EMI_test


        Return ret
    End Function

    Function Close() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Close
        Return MyBase.Close()
    End Function

    Function GoToLocal() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.GoToLocal
        Return MyBase.GoToLocal()
    End Function


    ''' <summary>
    ''' Resets the instrument and selects the SA application, then waits before clearing status. The
    ''' "*CLS;*OPC?" query does not return until pending operations finish, so the Read acts as a
    ''' barrier; its reply text is not inspected. Wait runs even when an earlier Write failed.
    ''' </summary>
    Function Initialize() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Initialize
        Dim ret As Integer = 0
        Dim Resp As String = ""

        If (ret = 0) Then ret = Write("*RST")
        If (ret = 0) Then ret = Write("INST:SEL 'SA'")
        Wait(5000)
        If (ret = 0) Then ret = Write("*CLS;*OPC?")
        If (ret = 0) Then ret = Read(Resp)

        Return ret
    End Function

    Function SetDefaults(ByRef Param As Plugin.Driver.SaParameter) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SetDefaults
        Dim ret As Integer

        Return ret
    End Function

    Function SetDefaults() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SetDefaults
        Dim ret As Integer

        ret = SetDefaults(InstParams)

        Return 0
    End Function

    ''' <summary>
    ''' The cache is overwritten before any command goes out, so it holds the requested values even
    ''' if a later step fails. When start equals stop the analyzer is put in zero span at that
    ''' frequency, e.g. start = stop = 100000000 sends ":FREQ:SPAN 0 HZ" then ":FREQ:CENT 100000000
    ''' HZ". ZeroSpanMode must be assigned here, before SetRbw and SetSweepTime run further down,
    ''' because both branch on it.
    ''' </summary>
    Function Setup(ByVal Param As Plugin.Driver.SaParameter) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Setup
        Dim ret As Integer = 0
        Dim Cmd As String

        InstParams.CopyFrom(Param)

        If (ret = 0) Then ret = Write("*CLS")

        If (ret = 0) Then ret = SetLevelUnit(Param.YaxisUnit)
        If (Param.FreqStartHz = Param.FreqStopHz) Then '
            ZeroSpanMode = True
            If (ret = 0) Then ret = Write(":FREQ:SPAN 0 HZ")

            Cmd = String.Format(":FREQ:CENT {0} HZ", Param.FreqStartHz)
            If (ret = 0) Then ret = Write(Cmd)
        Else
            ZeroSpanMode = False
            If (ret = 0) Then ret = SetStartFrequency(Param.FreqStartHz)
            If (ret = 0) Then ret = SetStopFrequency(Param.FreqStopHz)
        End If
        If (ret = 0) Then ret = SetDetector(Param.Detector)

        Dim TraceType As Plugin.Driver.SaParameter.TraceType

        TraceType = Plugin.Driver.SaParameter.TraceType.ClearWrite
        ' Average, MaxHold and MinHold also send Param.SweepCount as the averaging count; Clear
        ' sends no count. Any mode without a case keeps ClearWrite.
        Select Case (Param.TraceMode)
            Case Plugin.Driver.SaParameter.TraceModeType.Clear
                TraceType = Plugin.Driver.SaParameter.TraceType.ClearWrite
            Case Plugin.Driver.SaParameter.TraceModeType.Average
                TraceType = Plugin.Driver.SaParameter.TraceType.Average
                SetAverageCount(Param.SweepCount)
            Case Plugin.Driver.SaParameter.TraceModeType.MaxHold
                TraceType = Plugin.Driver.SaParameter.TraceType.MaxHold
                SetAverageCount(Param.SweepCount)
            Case Plugin.Driver.SaParameter.TraceModeType.MinHold
                TraceType = Plugin.Driver.SaParameter.TraceType.MinHold
                SetAverageCount(Param.SweepCount)
        End Select
        If (ret = 0) Then ret = SetTraceType(TraceType)

        Dim CurrentPreAmp As String = ""

        ' The current preamp state is read first and a gain command is written only when the
        ' current or the requested state is not "Off". A failed or unrecognised query leaves
        ' CurrentPreAmp as "", which counts as not "Off", so the write still happens.
        GetInternalPreAmp(CurrentPreAmp)

        If (CurrentPreAmp <> "Off") Or (Param.PreAmp <> "Off") Then
            ' No effect to workaround.
            If (ret = 0) Then ret = SetInternalPreAmp(Param.PreAmp)
        End If

        If (ret = 0) Then ret = SetSweepPoints(Param.TracePoints)
        ' Attenuation is forced to 0 dB in manual mode before the reference level offset and
        ' reference level are written, and the requested attenuation is applied only afterwards.
        ' Reordering these steps changes the attenuator state the instrument holds when the
        ' reference level arrives.
        If (ret = 0) Then ret = SetAttenuator(0, True)
        If (ret = 0) Then ret = SetReferenceLevelOffset(Param.ReferenceLevelOffset)
        If (ret = 0) Then ret = SetReferenceLevel(Param.ReferenceLevel)
        If (ret = 0) Then ret = SetAttenuator(Param.AttDb, Param.AttAuto)
        If (ret = 0) Then ret = SetRbw(Param.RbwHz, Param.RbwAuto)
        If (ret = 0) Then ret = SetVbw(Param.VbwHz, Param.VbwAuto)
        If (ret = 0) Then ret = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)

        Return ret
    End Function

    ''' <summary>
    ''' Each getter's status is not folded into ret, so the method returns 0 and every field holds
    ''' either the instrument's value or the fallback that getter leaves on failure. For example,
    ''' the RBW, VBW, sweep time and attenuation getters zero their value before querying, so a
    ''' failed read gives 0.
    ''' </summary>
    Function ReadParams(ByRef Param As Plugin.Driver.SaParameter) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.ReadParams
        Dim ret As Integer = 0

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

        Dim TraceType As Plugin.Driver.SaParameter.TraceType = Plugin.Driver.SaParameter.TraceType.ClearWrite
        GetTraceType(TraceType)
        Select Case (TraceType)
            Case Plugin.Driver.SaParameter.TraceType.ClearWrite
                Param.TraceMode = Plugin.Driver.SaParameter.TraceModeType.Clear
            Case Plugin.Driver.SaParameter.TraceType.Average
                Param.TraceMode = Plugin.Driver.SaParameter.TraceModeType.Average
            Case Plugin.Driver.SaParameter.TraceType.MaxHold
                Param.TraceMode = Plugin.Driver.SaParameter.TraceModeType.MaxHold
            Case Plugin.Driver.SaParameter.TraceType.MinHold
                Param.TraceMode = Plugin.Driver.SaParameter.TraceModeType.MinHold
        End Select
        ' Clear/write needs a single sweep, so SweepCount is forced to 1. For the other modes
        ' Param.SweepCount keeps whatever value the caller passed in, because the averaging count
        ' is not queried here.
        If (Param.TraceMode = Plugin.Driver.SaParameter.TraceModeType.Clear) Then
            Param.SweepCount = 1
        End If

        GetInternalPreAmp(Param.PreAmp)
        GetSweepPoints(Param.TracePoints)

        ' The cache is refreshed from the read-back values, so a later CheckSweepComplete or
        ' GetTrace uses what the instrument reported.
        InstParams.CopyFrom(Param)

        Return ret
    End Function

    ''' <summary>
    ''' True after Setup saw equal start and stop frequencies. It stays False until Setup runs, so
    ''' ReadParams called first reads sweep time through the swept-span query.
    ''' </summary>
    Private ZeroSpanMode As Boolean

    ''' <summary>
    ''' Resets the completion counter that CheckSweepComplete increments, so each Sweep starts
    ''' counting from zero. For the hold modes the trace type is first set to clear/write and then
    ''' to the hold type, so the hold starts from a fresh trace. The number of sweeps to wait for
    ''' comes from InstParams, not from the SweepCount argument.
    ''' </summary>
    Function Sweep(Optional ByVal Mode As Plugin.Driver.SaParameter.TraceModeType = Plugin.Driver.SaParameter.TraceModeType.Clear, Optional ByVal SweepCount As Integer = 1) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Sweep
        Dim ret As Integer = 0

        Write(":INIT:REST")

        Me.SweepCount = 0

        Select Case (Mode)
            Case Plugin.Driver.SaParameter.TraceModeType.Clear
                If (ret = 0) Then ret = Write("TRAC1:TYPE CLRW")
            Case Plugin.Driver.SaParameter.TraceModeType.Average
                If (ret = 0) Then ret = Write("TRAC1:TYPE AVG")
            Case Plugin.Driver.SaParameter.TraceModeType.MaxHold
                If (ret = 0) Then ret = Write("TRAC1:TYPE CLRW")
                If (ret = 0) Then ret = Write("TRAC1:TYPE MAXH")
            Case Plugin.Driver.SaParameter.TraceModeType.MinHold
                If (ret = 0) Then ret = Write("TRAC1:TYPE CLRW")
                If (ret = 0) Then ret = Write("TRAC1:TYPE MINH")
        End Select

        If (ret = 0) Then ret = StartSingleSweep()

        Return ret
    End Function

    ''''
    '''' Check Sweep complete
    ''''
    Dim SweepCount As Integer
    ''' <summary>
    ''' Meant to be polled after Sweep. Each poll that sees operation complete adds one to the
    ''' Me.SweepCount field; the local SweepCount, which shadows the field, is the target from the
    ''' cache, forced to 1 in Average mode. Example with MaxHold and a target of 3: the first and
    ''' second completions leave the count at 1 and 2 and start another single sweep, and the third
    ''' sets Complete to True without restarting. A target of 0 or 1 completes on the first
    ''' completion. A sweep is restarted only when the poll itself succeeded.
    ''' </summary>
    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.CheckSweepComplete
        Dim ret As Integer = 0

        Dim opc As Boolean = False
        ret = CInt(CheckOpc(opc))

        Dim SweepCount As Integer = InstParams.SweepCount
        If (InstParams.TraceMode = Plugin.Driver.SaParameter.TraceModeType.Average) Then
            SweepCount = 1
        End If

        Complete = False

        ' if sweep complete, 
        If (opc) Then
            Me.SweepCount += 1

            If (Me.SweepCount >= SweepCount) Then
                ' Does not restart sweep

                Complete = True
            Else

                '' Restart single sweep
                If (ret = 0) Then ret = StartSingleSweep()
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Switches to ASCII output, queries the trace and sizes the read buffer at 20 bytes per cached
    ''' trace point, e.g. 801 points allow 16020 bytes. The reply is split on commas and Trace is
    ''' resized to the number of fields, so its length follows the reply, not TracePoints. Offset is
    ''' added to every point, e.g. a reading of -45.2 with Offset 10 becomes -35.2. On any failed
    ''' step Trace is left untouched.
    ''' </summary>
    Function GetTrace(ByRef Trace() As Double, Optional ByVal Offset As Double = 0, Optional ByVal traceNo As Integer = 1) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.GetTrace
        Dim ret As Integer = 0
        Dim Resp As String = ""
        Dim nbyte As Integer
        Dim Cmd As String

        If (ret = 0) Then ret = Write("FORM ASCii,0")
        nbyte = 20 * InstParams.TracePoints
        Cmd = String.Format(":TRAC{0}:DATA?", traceNo)
        If (ret = 0) Then ret = Write(Cmd)
        If (ret = 0) Then ret = Read(Resp, nbyte)
        If (ret = 0) Then
            Dim Str() As String = Resp.Split(","c)
            Dim LastIndex As Integer = Str.Length - 1
            ReDim Trace(LastIndex)

            For n As Integer = 0 To LastIndex Step 1
                Trace(n) = Offset + CDbl(Str(n))
            Next
        End If

        Return ret
    End Function

    Public Function Alignment(ByVal State As Boolean) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Alignment
        Dim ret As Integer = 0

        If (ret = 0) Then ret = SetAutoAlignment(State)

        Return ret
    End Function

    Function SetContinuousSweep() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SetContinuousSweep
        Return ContinuousSweep()
    End Function

    Function SetSingleSweep() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SetSingleSweep
        Return SingleSweep()
    End Function


    Function Send(ByVal Sd As String) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Send
        Return 0
    End Function

    Function SendRecive(ByVal Sd As String, ByRef Rd As String) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SendRecive
        Return 0
    End Function

    ''' <summary>
    ''' The return value is the instrument's error number, the integer before the first comma of the
    ''' "SYST:ERR?" reply, not an I/O status, e.g. a reply "-113,..." gives -113. When the Write or
    ''' Read fails, InstErr stays 0.
    ''' </summary>
    Function QueryError(ByVal ErrMsg As String) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.QueryError
        Dim InstErr As Integer = 0
        Dim ret As Integer = 0

        'Instrument事由取得
        ret = Write("SYST:ERR?")
        If (ret = 0) Then ret = Read(ErrMsg, 256)
        If (ret = 0) Then InstErr = CInt(ErrMsg.Split(","c)(0))

        Return InstErr

    End Function

    ''' <summary>
    ''' Only the "UpdateDuringSweepMode" request is recognised; it answers False when obj1 holds a
    ''' Boolean. Any other request leaves both objects unchanged and returns 0.
    ''' </summary>
    Function MultiFunction(ByVal func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.MultiFunction
        Dim ret As Integer = 0

        If (func = "UpdateDuringSweepMode") Then
            If (obj1.GetType Is GetType(Boolean)) Then
                obj1 = False
            End If
        End If
        Return ret
    End Function

#Region "non IF functions"
    ''' <summary>
    ''' Starts one sweep with INIT:IMM, armed so that the instrument signals completion through the
    ''' status byte that CheckOpc polls.
    ''' </summary>
    Private Function StartSingleSweep() As Integer
        Return CInt(CmdOpcStart("INIT:IMM"))
    End Function

    ''' <summary>
    ''' "*CLS" clears the status registers, "*ESE 1" lets the operation-complete bit of the event
    ''' status register set the event summary bit (&amp;H20) of the status byte, and the "*ESR?"
    ''' read clears the event register. Appending ";*OPC" to the command sets the operation-complete
    ''' bit once that command finishes, which is what CheckOpc detects. The Read must come before
    ''' the command, or stale events could report an early completion.
    ''' </summary>
    Private Function CmdOpcStart(ByVal command As String)
        Dim ret As Integer = 0
        Dim Resp As String = ""

        If (ret = 0) Then ret = Write("*CLS;*ESE 1;*ESR?")
        If (ret = 0) Then ret = Read(Resp)

        Dim Cmd As String = String.Format("{0};*OPC", command)
        If (ret = 0) Then ret = Write(Cmd)

        Return ret
    End Function


    ''' <summary>
    ''' Reads the status byte with a serial poll and reports completion when the event summary bit
    ''' &amp;H20 is set, which CmdOpcStart arranges to happen once the armed command finishes.
    ''' </summary>
    Private Function CheckOpc(ByRef Complete As Boolean)
        Dim stb As Integer = 0
        Dim ret As Integer = 0

        Complete = False

        ret = CInt(Spoll(stb))

        ' SL900SA may not support GPIB. If LiveMode is False, Return OPC true.
        If (Not LiveMode) Then
            stb = &H20
        End If
        ' When not live, stb is forced to &H20, so every poll reports completion whatever Spoll
        ' returned.
        If ((stb And &H20) <> 0&) Then
            Complete = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' The frequency is written in Hz, e.g. 1500000000 becomes ":FREQ:STAR 1500000000 HZ".
    ''' </summary>
    Private Function SetStartFrequency(ByVal freqHz As Double) As Integer
        Dim ret As Integer = 0
        Dim Cmd As String

        Cmd = String.Format(":FREQ:STAR {0} HZ", freqHz)
        If (ret = 0) Then ret = Write(Cmd)

        Return ret
    End Function

    ''' <summary>
    ''' Val parses the leading number of the reply, so a reply such as "+1.50000000E+009" gives
    ''' 1500000000, and a reply with no leading number gives 0. On a failed Write or Read freqHz
    ''' keeps its previous value.
    ''' </summary>
    Private Function GetStartFrequency(ByRef freqHz As Double) As Integer
        Dim ret As Integer = 0
        Dim Resp As String = ""

        If (ret = 0) Then ret = Write(":FREQ:STAR?")
        If (ret = 0) Then ret = Read(Resp)
        If (ret = 0) Then freqHz = CDbl(Val(Resp))

        Return ret
    End Function

    Private Function SetStopFrequency(ByVal freqHz As Double) As Integer
        Dim ret As Integer = 0

        Dim Cmd As String

        Cmd = String.Format(":FREQ:STOP {0} HZ", freqHz)
        If (ret = 0) Then ret = Write(Cmd)

        Return ret
    End Function

    Private Function GetStopFrequency(ByRef freqHz As Double) As Integer
        Dim ret As Integer = 0
        Dim Resp As String = ""

        If (ret = 0) Then ret = Write(":FREQ:STOP?")
        If (ret = 0) Then ret = Read(Resp)
        If (ret = 0) Then freqHz = CDbl(Val(Resp))

        Return ret
    End Function

    ''' <summary>
    ''' In zero span an automatic RBW sends nothing, so the instrument keeps its current RBW. A
    ''' manual value is always written, e.g. 30000 becomes ":BAND 30000 HZ".
    ''' </summary>
    Private Function SetRbw(ByVal rbwHz As Double, ByVal auto As Boolean) As Integer
        Dim ret As Integer = 0
        Dim Cmd As String

        If (auto = True) Then
            If (ZeroSpanMode = False) Then
                If (ret = 0) Then ret = Write(":BAND:AUTO ON")
            End If
        Else
            Cmd = String.Format(":BAND {0} HZ", rbwHz)
            If (ret = 0) Then ret = Write(Cmd)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' The auto flag changes only for a recognised reply ("ON"/"1" or "OFF"/"0"); a failed read
    ''' leaves Resp empty and the flag unchanged. rbwHz is zeroed before the value query, so a
    ''' failure there returns 0.
    ''' </summary>
    Private Function GetRbw(ByRef rbwHz As Double, ByRef auto As Boolean) As Integer
        Dim ret As Integer = 0
        Dim Resp As String = ""

        Dim strAuto As String = ""

        If (ret = 0) Then ret = Write(":BAND:AUTO?")
        If (ret = 0) Then ret = Read(Resp)

        ' AUTO mode?
        strAuto = Resp.Trim.ToUpper
        Select Case (strAuto)
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        ' Get the RBW value.
        rbwHz = 0
        If (ret = 0) Then ret = Write(":BAND?")
        If (ret = 0) Then ret = Read(Resp)
        If (ret = 0) Then rbwHz = CDbl(Val(Resp))


        Return ret
    End Function

    ''' <summary>
    ''' Unlike SetRbw, automatic VBW is sent in zero span as well.
    ''' </summary>
    Private Function SetVbw(ByVal vbwHz As Double, ByVal auto As Boolean) As Integer
        Dim ret As Integer = 0
        Dim Cmd As String

        If (auto = True) Then
            If (ret = 0) Then ret = Write(":BAND:VID:AUTO ON")

        Else
            Cmd = String.Format(":BAND:VID {0} HZ", vbwHz)
            If (ret = 0) Then ret = Write(Cmd)
        End If

        Return ret
    End Function

    Private Function GetVbw(ByRef vbwHz As Double, ByRef auto As Boolean) As Integer
        Dim ret As Integer = 0
        Dim Resp As String = ""

        Dim strAuto As String = ""

        If (ret = 0) Then ret = Write(":BAND:VID:AUTO?")
        If (ret = 0) Then ret = Read(Resp)

        ' AUTO mode?
        strAuto = Resp.Trim.ToUpper
        Select Case (strAuto)
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        ' Get the VBW value.
        vbwHz = 0
        If (ret = 0) Then ret = Write(":BAND:VID?")
        If (ret = 0) Then ret = Read(Resp)
        If (ret = 0) Then vbwHz = CDbl(Val(Resp))

        Return ret
    End Function

    ''' <summary>
    ''' Requests above TracePointsMax are capped, e.g. 1001 becomes 801 and ":SWE:POIN 801" is sent.
    ''' Lower values are sent unchanged.
    ''' </summary>
    Private Function SetSweepPoints(ByVal points As Integer) As Integer
        Dim ret As Integer = 0
        Dim Cmd As String

        If (points > TracePointsMax) Then points = TracePointsMax

        Cmd = String.Format(":SWE:POIN {0}", points)
        If (ret = 0) Then ret = Write(Cmd)

        Return ret
    End Function

    Private Function GetSweepPoints(ByRef points As Integer) As Integer
        Dim ret As Integer = 0
        Dim Resp As String = ""

        If (ret = 0) Then ret = Write(":SWE:POIN?")
        If (ret = 0) Then ret = Read(Resp)
        If (ret = 0) Then points = CInt(Val(Resp))

        Return ret
    End Function

    ''' <summary>
    ''' Automatic time in a swept span turns acquisition auto on. In zero span an automatic request
    ''' is still sent as a manual "SWE:TIME" with timeSec. A manual request turns acquisition auto
    ''' off and writes "SWE:TIME" in zero span or "SWE:ACQ" in a swept span. The invariant culture
    ''' keeps a point as the decimal separator, e.g. 0.02 becomes "SWE:TIME 0.02".
    ''' </summary>
    Private Function SetSweepTime(ByVal timeSec As Double, ByVal auto As Boolean) As Integer
        Dim ret As Integer = 0
        Dim Cmd As String
        If (auto = True) Then
            If (ZeroSpanMode = False) Then
                If (ret = 0) Then ret = Write(":SWE:ACQ:AUTO ON")
            Else
                If (ZeroSpanMode = True) Then
                    Cmd = String.Format(":SWE:ACQ:AUTO OFF")
                    If (ret = 0) Then ret = Write(Cmd)

                    Cmd = String.Format(Globalization.CultureInfo.InvariantCulture, "SWE:TIME {0}", timeSec)
                    If (ret = 0) Then ret = Write(Cmd)
                End If

            End If
        Else
            Cmd = String.Format(":SWE:ACQ:AUTO OFF")
            If (ret = 0) Then ret = Write(Cmd)
            If (ZeroSpanMode = True) Then
                Cmd = String.Format(Globalization.CultureInfo.InvariantCulture, "SWE:TIME {0}", timeSec)
                If (ret = 0) Then ret = Write(Cmd)
            Else
                Cmd = String.Format(Globalization.CultureInfo.InvariantCulture, "SWE:ACQ {0}", timeSec)
                If (ret = 0) Then ret = Write(Cmd)
            End If

        End If

        Return ret
    End Function

    ''' <summary>
    ''' Mirrors SetSweepTime: zero span reads ":SWE:TIME?", a swept span reads ":SWE:ACQ?". The auto
    ''' flag is updated only on a recognised reply, and timeSec is 0 if the value query fails.
    ''' </summary>
    Private Function GetSweepTime(ByRef timeSec As Double, ByRef auto As Boolean) As Integer
        Dim ret As Integer = 0
        Dim Resp As String = ""

        Dim strAuto As String = ""

        If (ret = 0) Then ret = Write(":SWE:ACQ:AUTO?")
        If (ret = 0) Then ret = Read(Resp)

        ' AUTO mode?
        strAuto = Resp.Trim.ToUpper
        Select Case (strAuto)
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        ' Get the sweep time.
        timeSec = 0.0
        If (ZeroSpanMode = True) Then
            If (ret = 0) Then ret = Write(":SWE:TIME?")
        Else
            If (ret = 0) Then ret = Write(":SWE:ACQ?")
        End If
        If (ret = 0) Then ret = Read(Resp)
        If (ret = 0) Then timeSec = CDbl(Val(Resp))

        Return ret
    End Function

    ''' <summary>
    ''' Seven detector types have a command string. GetDetector also recognises "EPOS" and "MPOS",
    ''' so a type read back from the instrument can be one with no case here.
    ''' </summary>
    Private Function SetDetector(ByVal detector As Plugin.Driver.SaParameter.DetectorType) As Integer
        Dim ret As Integer = 0
        Dim setting As String = ""

        Select Case (detector)
            Case Plugin.Driver.SaParameter.DetectorType.NORMal
                setting = "NORM"
            Case Plugin.Driver.SaParameter.DetectorType.Average
                setting = "AVER"
            Case Plugin.Driver.SaParameter.DetectorType.POSitivePeak
                setting = "POS"
            Case Plugin.Driver.SaParameter.DetectorType.SAMPle
                setting = "SAMP"
            Case Plugin.Driver.SaParameter.DetectorType.NEGativePeak
                setting = "NEG"
            Case Plugin.Driver.SaParameter.DetectorType.QuasiPeak
                setting = "QPD"
            Case Plugin.Driver.SaParameter.DetectorType.EAverage
                setting = "EAV"
        End Select

        Dim Cmd = String.Format(":DET {0}", setting)
        If (ret = 0) Then ret = Write(Cmd)

        Return ret
    End Function

    ''' <summary>
    ''' A reply not in the table is reported as POSitivePeak. A failed Write or Read leaves detector
    ''' as the caller passed it.
    ''' </summary>
    Private Function GetDetector(ByRef detector As Plugin.Driver.SaParameter.DetectorType) As Integer
        Dim ret As Integer = 0
        Dim Resp As String = ""

        If (ret = 0) Then ret = Write(":DET?")
        If (ret = 0) Then ret = Read(Resp)

        If (ret = 0) Then
            Dim setting As String = Resp.Trim.ToUpper

            Select Case (setting)
                Case "NORM"
                    detector = Plugin.Driver.SaParameter.DetectorType.NORMal
                Case "AVER"
                    detector = Plugin.Driver.SaParameter.DetectorType.Average
                Case "POS"
                    detector = Plugin.Driver.SaParameter.DetectorType.POSitivePeak
                Case "SAMP"
                    detector = Plugin.Driver.SaParameter.DetectorType.SAMPle
                Case "NEG"
                    detector = Plugin.Driver.SaParameter.DetectorType.NEGativePeak
                Case "QPD"
                    detector = Plugin.Driver.SaParameter.DetectorType.QuasiPeak
                Case "EAV"
                    detector = Plugin.Driver.SaParameter.DetectorType.EAverage
                Case "EPOS"
                    detector = Plugin.Driver.SaParameter.DetectorType.ETERP
                Case "MPOS"
                    detector = Plugin.Driver.SaParameter.DetectorType.MT1p5KHzETERP
                Case Else
                    detector = Plugin.Driver.SaParameter.DetectorType.POSitivePeak
            End Select
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Manual attenuation is written in dB, e.g. 10 becomes ":POW:ATT 10"; automatic mode sends no
    ''' value.
    ''' </summary>
    Private Function SetAttenuator(ByVal attDb As Double, ByVal auto As Boolean) As Integer
        Dim ret As Integer = 0
        Dim Cmd As String = ""

        If (auto = True) Then
            If (ret = 0) Then ret = Write(":POW:ATT:AUTO ON")
        Else
            Cmd = String.Format(":POW:ATT {0}", attDb)
            If (ret = 0) Then ret = Write(Cmd)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Follows the same pattern as the RBW and VBW getters: the auto flag changes only on a
    ''' recognised reply, and attDb is 0 when the value query fails.
    ''' </summary>
    Private Function GetAttenuator(ByRef attDb As Double, ByRef auto As Boolean) As Integer
        Dim ret As Integer = 0
        Dim Resp As String = ""

        Dim strAuto As String = ""

        If (ret = 0) Then ret = Write(":POW:ATT:AUTO?")
        If (ret = 0) Then ret = Read(Resp)

        ' AUTO mode?
        strAuto = Resp.Trim.ToUpper
        Select Case (strAuto)
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        ' Get the attenuation.
        attDb = 0.0
        If (ret = 0) Then ret = Write(":POW:ATT?")
        If (ret = 0) Then ret = Read(Resp)
        If (ret = 0) Then attDb = CDbl(Val(Resp))

        Return ret
    End Function


    ''' <summary>
    ''' Uses the invariant culture so a fractional level keeps a point, e.g. level -10.5 on trace 1
    ''' becomes ":DISP:WIND:TRAC1:Y:RLEV -10.5".
    ''' </summary>
    Private Function SetReferenceLevel(ByVal level As Double, Optional ByVal traceNo As Integer = 1) As Integer
        Dim ret As Integer = 0
        Dim Cmd As String

        Cmd = String.Format(Globalization.CultureInfo.InvariantCulture, ":DISP:WIND:TRAC{0}:Y:RLEV {1}", traceNo, level)
        If (ret = 0) Then ret = Write(Cmd)

        Return ret
    End Function

    Private Function GetReferenceLevel(ByRef level As Double, Optional ByVal traceNo As Integer = 1) As Integer
        Dim ret As Integer = 0
        Dim Resp As String = ""

        Dim Cmd As String = String.Format(":DISP:WIND:TRAC{0}:Y:RLEV?", traceNo)
        If (ret = 0) Then ret = Write(Cmd)
        If (ret = 0) Then ret = Read(Resp)
        If (ret = 0) Then level = CDbl(Val(Resp))

        Return ret
    End Function

    ''' <summary>
    ''' Returns 0 without any command, so Setup's offset step always passes and ReadParams leaves
    ''' Param.ReferenceLevelOffset at the value the caller supplied.
    ''' </summary>
    Private Function SetReferenceLevelOffset(ByVal level As Double, Optional ByVal traceNo As Integer = 1) As Integer
        ' SL900SA is not support
        Return 0
    End Function

    Private Function GetReferenceLevelOffset(ByRef level As Double, Optional ByVal traceNo As Integer = 1) As Integer
        'SL900SA is not supported
        Return 0
    End Function


    ''' <summary>
    ''' Setup passes Param.SweepCount here for the averaging and hold modes, e.g. 5 becomes
    ''' ":AVER:COUN 5".
    ''' </summary>
    Private Function SetAverageCount(ByVal count As Integer) As Integer
        Dim ret As Integer = 0
        Dim Cmd As String

        Cmd = String.Format(":AVER:COUN {0}", count)
        If (ret = 0) Then ret = Write(Cmd)

        Return ret
    End Function

    Private Function GetAverageCount(ByRef count As Integer) As Integer
        Dim ret As Integer = 0
        Dim Resp As String = ""

        count = 0
        If (ret = 0) Then ret = Write(":AVER:COUN?")
        If (ret = 0) Then ret = Read(Resp)
        If (ret = 0) Then count = CInt(Val(Resp))

        Return ret
    End Function

    ''' <summary>
    ''' Any type without a case is written as clear/write. traceNo selects the trace, and callers
    ''' here always use the default of 1.
    ''' </summary>
    Private Function SetTraceType(ByVal type As Plugin.Driver.SaParameter.TraceType, Optional ByVal traceNo As Integer = 1) As Integer
        Dim ret As Integer = 0
        Dim setting As String
        Dim Cmd As String
        Select Case (type)
            Case Plugin.Driver.SaParameter.TraceType.ClearWrite
                setting = "CLRW"
            Case Plugin.Driver.SaParameter.TraceType.Average
                setting = "AVG"
            Case Plugin.Driver.SaParameter.TraceType.MaxHold
                setting = "MAXH"
            Case Plugin.Driver.SaParameter.TraceType.MinHold
                setting = "MINH"
            Case Else
                setting = "CLRW"
        End Select

        Cmd = String.Format(":TRAC{0}:TYPE {1}", traceNo, setting)
        If (ret = 0) Then ret = Write(Cmd)

        Return ret
    End Function

    ''' <summary>
    ''' Accepts both short and long forms of each trace type and maps an unknown reply to
    ''' ClearWrite. A failed read leaves type unchanged, which is why ReadParams presets it to
    ''' ClearWrite.
    ''' </summary>
    Private Function GetTraceType(ByRef type As Plugin.Driver.SaParameter.TraceType, Optional ByVal traceNo As Integer = 1) As Integer
        Dim ret As Integer = 0
        Dim Resp As String = ""

        Dim Cmd As String = String.Format(":TRAC{0}:TYPE?", traceNo)
        If (ret = 0) Then ret = Write(Cmd)
        If (ret = 0) Then ret = Read(Resp)

        If (ret = 0) Then
            Dim setting As String = Resp.Trim.ToUpper

            Select Case (setting)
                Case "CLRW", "CLEARWRITE"
                    type = Plugin.Driver.SaParameter.TraceType.ClearWrite
                Case "AVG", "AVERAGE"
                    type = Plugin.Driver.SaParameter.TraceType.Average
                Case "MAXH", "MAXHOLD"
                    type = Plugin.Driver.SaParameter.TraceType.MaxHold
                Case "MINH", "MINHOLD"
                    type = Plugin.Driver.SaParameter.TraceType.MinHold
                Case Else
                    type = Plugin.Driver.SaParameter.TraceType.ClearWrite
            End Select
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Matching is case-sensitive against the original string, and setting starts as the
    ''' upper-cased input, so a unit with no case is still sent upper-cased, e.g. "dBpT" becomes
    ''' "AMPL:UNIT DBPT".
    ''' </summary>
    Private Function SetLevelUnit(ByVal unit As String) As Integer
        Dim ret As Integer = 0
        Dim setting As String = unit.ToUpper
        Select Case (unit)
            Case Plugin.Driver.SaParameter.LevelUnit.dBm
                setting = "DBM"
            Case Plugin.Driver.SaParameter.LevelUnit.dBmV
                setting = "DBMV"
            Case Plugin.Driver.SaParameter.LevelUnit.dBmA
                setting = "DBMA"
            Case Plugin.Driver.SaParameter.LevelUnit.V
                setting = "V"
            Case Plugin.Driver.SaParameter.LevelUnit.W
                setting = "W"
            Case Plugin.Driver.SaParameter.LevelUnit.A
                setting = "A"
            Case Plugin.Driver.SaParameter.LevelUnit.dBuV
                setting = "DBUV"
            Case Plugin.Driver.SaParameter.LevelUnit.dBuA
                setting = "DBUA"
            Case "dBuV/m"
                setting = "DBUVM"
            Case "dBuA/m"
                setting = "DBUAM"
        End Select

        Dim Cmd As String = String.Format("AMPL:UNIT {0}", setting)
        If (ret = 0) Then ret = Write(Cmd)

        Return ret
    End Function

    ''' <summary>
    ''' Maps the instrument's upper-case unit names back to the mixed-case forms used in
    ''' SaParameter, with "dBm" for an unknown reply. A failed Write or Read leaves unit as passed
    ''' in.
    ''' </summary>
    Private Function GetLevelUnit(ByRef unit As String) As Integer
        Dim ret As Integer = 0
        Dim Resp As String = ""

        If (ret = 0) Then ret = Write(":AMPL:UNIT?")
        If (ret = 0) Then ret = Read(Resp)

        If (ret = 0) Then
            Dim setting As String = Resp.Trim.ToUpper
            Select Case (setting)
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

        Return ret
    End Function

    ''' <summary>
    ''' Puts the instrument in continuous sweeping; SingleSweep below turns continuous mode off so
    ''' each INIT:IMM from StartSingleSweep triggers one sweep.
    ''' </summary>
    Private Function ContinuousSweep() As Integer
        Dim ret As Integer = 0

        ret = Write(":INIT:CONT ON")

        Return ret
    End Function

    Private Function SingleSweep() As Integer
        Dim ret As Integer = 0

        ret = Write(":INIT:CONT OFF")

        Return ret
    End Function


    ''' <summary>
    ''' True selects automatic alignment and False turns all alignment off.
    ''' </summary>
    Private Function SetAutoAlignment(ByVal auto As Boolean) As Integer
        Dim ret As Integer = 0

        If (auto = True) Then
            If (ret = 0) Then ret = Write(":ALIG:ALL AUTO")
        Else
            If (ret = 0) Then ret = Write(":ALIG:ALL OFF")
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Only the exact strings "Off" and "On" send a command. Any other value, including different
    ''' casing, sends nothing and returns 0.
    ''' </summary>
    Private Function SetInternalPreAmp(ByVal setting As String) As Integer
        Dim ret As Integer = 0

        Select Case (setting)
            Case "Off"
                If (ret = 0) Then ret = Write(":POW:GAIN OFF")
            Case "On"
                If (ret = 0) Then ret = Write(":POW:GAIN ON")
        End Select

        Return ret
    End Function

    ''' <summary>
    ''' setting is cleared first and stays "" when the reply is not recognised or the query fails.
    ''' Setup treats that empty value as a state that is not "Off".
    ''' </summary>
    Private Function GetInternalPreAmp(ByRef setting As String) As Integer
        Dim ret As Integer = 0
        Dim Resp As String = ""

        Dim strAuto As String = ""

        setting = ""

        Dim Cmd As String = String.Format(":POW:GAIN?")
        If (ret = 0) Then ret = Write(Cmd)
        If (ret = 0) Then ret = Read(Resp)

        ' PreAmp mode?
        strAuto = Resp.Trim.ToUpper
        Select Case (strAuto)
            Case "OFF", "0"
                setting = "Off"
            Case "ON", "1"
                setting = "On"
        End Select

        Return ret
    End Function

#End Region

    ''' <summary>
    ''' Fixed RBW choices exposed through RbwItemsHz in ascending order. SetRbw writes whatever
    ''' value it is given and does not check it against this list.
    ''' </summary>
    Private ReadOnly RbwItemsHzValue() As Long =
        {
            10, 20, 50, 100, 200, 1000, 3001, 5001, 9001, 10000, 20000, 30000, 100000,
            300000, 1000000, 5000001, 10000000, 20000000, 30000001
        }
    ''' <summary>
    ''' Fixed VBW choices exposed through VbwItemsHz in ascending order; SetVbw does not check
    ''' against them either.
    ''' </summary>
    Private ReadOnly VbwItemsHzValue() As Long =
        {
            10, 20, 100, 200, 1000, 5000, 10000, 30000, 100000, 300000, 1000000, 3000001, 10000000
        }
    ''' <summary>
    ''' Only NORMal is offered to callers, although SetDetector can write seven detector types.
    ''' </summary>
    Private ReadOnly DetectorItemsValue() As Plugin.Driver.SaParameter.DetectorType =
        {
            Plugin.Driver.SaParameter.DetectorType.NORMal
        }

    ''' <summary>
    ''' These are the exact, case-sensitive strings that SetInternalPreAmp accepts and
    ''' GetInternalPreAmp returns.
    ''' </summary>
    Private ReadOnly PreampItemsValue() As String =
        {
            "Off", "On"
        }

    ''' <summary>
    ''' Upper bound that SetSweepPoints applies to the requested trace points.
    ''' </summary>
    Private ReadOnly TracePointsMax As Integer = 801

    ''' <summary>
    ''' Model names reported through ModelCount and ModelNameList, in this order.
    ''' </summary>
    Private ReadOnly ModelNameArray() As String =
    {
        "SL#-BASE_B", "KSA_SamplingAnalyzer_B"
    }


End Class
End Namespace
