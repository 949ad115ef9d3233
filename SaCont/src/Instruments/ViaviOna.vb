' Drives a network-connected spectrum analyzer with text commands sent over a SocketClient, and
' implements ISpectrumAnalyzer so the host program can configure it, run sweeps and read traces.
' Open takes the host and port from the resource string and connects, and Initialize resets the
' instrument. Setup pushes an SaParameter down through the private Set helpers, and ReadParams
' pulls the same settings back through the matching Get helpers. Both copy their parameters into
' InstParams, which Sweep, SetTraceType and GetTrace read later for trace mode, sweep count and
' point count. A measurement runs as Sweep, then repeated CheckSweepComplete polls until the
' status byte reports completion, then GetTrace. Failures are passed to LogError and returned as
' the exception's HResult, except in Open, which returns -1.
Imports Plugin.Driver
Imports Plugin.Logging

Namespace Instruments
Public Class ViaviOna
    Implements ISpectrumAnalyzer

    ''' <summary>
    ''' Every command and query in this class goes through this one connection. Each query is a Send
    ''' followed by a Recv, so the replies stay paired with their commands.
    ''' </summary>
    Private Sockt As New SocketClient
    ''' <summary>
    ''' Last applied or read settings, filled by Setup or ReadParams. Sweep, SetTraceType and
    ''' GetTrace depend on it, so one of those two must run before a sweep.
    ''' </summary>
    Private InstParams As New SaParameter


    ''' <summary>
    ''' Unit multipliers used to build the Hz tables and to scale the MHz replies from the Get
    ''' helpers to Hz.
    ''' </summary>
    Public Const KHz As Double = 1000
    Public Const MHz As Double = 1000 * KHz
    Public Const GHz As Double = 1000 * MHz
    Public Const ms = 0.001

    ''' <summary>
    ''' Selectable RBW values in Hz, exposed unchanged through RbwItemsHz. Each product is stored as
    ''' a Long, so for example 1.3 * KHz becomes 1300.
    ''' </summary>
    Private ReadOnly RbwItemsHzValue As Long() = {
        1 * KHz, 1.3 * KHz, 1.5 * KHz, 2 * KHz, 3 * KHz, 3.5 * KHz,
        4.5 * KHz, 6 * KHz, 9 * KHz, 12 * KHz, 13 * KHz, 16 * KHz, 24 * KHz, 27 * KHz, 30 * KHz,
        35 * KHz, 36 * KHz, 40 * KHz, 50 * KHz, 54 * KHz, 60 * KHz,
        80 * KHz, 100 * KHz, 120 * KHz, 160 * KHz, 170 * KHz, 200 * KHz,
        250 * KHz, 270 * KHz, 300 * KHz, 360 * KHz, 400 * KHz, 450 * KHz,
        500 * KHz, 600 * KHz, 750 * KHz, 800 * KHz, 850 * KHz, 1000 * KHz, 1200 * KHz, 1500 * KHz,
        1600 * KHz, 2000 * KHz, 2500 * KHz, 2700 * KHz, 3000 * KHz, 3500 * KHz, 4500 * KHz, 4800 * KHz,
        5500 * KHz, 5700 * KHz, 6000 * KHz, 7000 * KHz, 8000 * KHz, 8300 * KHz, 9000 * KHz, 12000 * KHz,
        13000 * KHz, 15000 * KHz, 18000 * KHz, 25000 * KHz, 30000 * KHz}
    ''' <summary>
    ''' Selectable VBW values in Hz, exposed through VbwItemsHz.
    ''' </summary>
    Private ReadOnly VbwItemsHzValue As Long() = {
        1.5, 3, 30, 300, 1.5 * KHz, 3 * KHz, 30 * KHz, 300 * KHz, 3 * MHz, 10 * MHz
    }
    ''' <summary>
    ''' Detector choices offered to callers. SetDetector and GetDetector translate each of these
    ''' five to and from the instrument's text.
    ''' </summary>
    Private ReadOnly DetectorItemsValue As SaParameter.DetectorType() = {
        SaParameter.DetectorType.Normal,
        SaParameter.DetectorType.Peak,
        SaParameter.DetectorType.RMS,
        SaParameter.DetectorType.NegativePeak,
        SaParameter.DetectorType.Sample
    }
    ''' <summary>
    ''' The exact preamp strings accepted by SetInternalPreAmp and produced by GetInternalPreAmp.
    ''' </summary>
    Private ReadOnly PreampItemsValue As String() = {
        "Off",
        "On"
    }
    ''' <summary>
    ''' GetSweepPoints reports this same point count of 501.
    ''' </summary>
    Private ReadOnly TracePointsMax As Integer = 501

    ''' <summary>
    ''' ModelCount and ModelNameList expose this list, which holds a single entry.
    ''' </summary>
    Private ReadOnly ModelNameArray As String() = {
        "Ona"
    }
    ''' <summary>
    ''' True when the start and stop frequencies are equal. Setup sets it before SetRbw and
    ''' SetSweepTime, which then skip sending their Auto mode commands.
    ''' </summary>
    Private ZeroSpanMode As Boolean
    ''' <summary>
    ''' Reset to 0 at the start of each Sweep.
    ''' </summary>
    Private SweepCount As Integer
    Private LogLevel As Plugin.Logging.Level
    Private ModelName_ As String
    Private VisaResource_ As String

#Region "ISpectrumAnalyzer Implementation"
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

    ''' <summary>
    ''' Taken from the socket. CheckOpc uses it to fake a completed sweep when no instrument is
    ''' connected.
    ''' </summary>
    Public ReadOnly Property LiveMode As Boolean Implements ISpectrumAnalyzer.LiveMode
        Get
            Return Sockt.LiveMode
        End Get
    End Property

    Public ReadOnly Property ModelName As String Implements ISpectrumAnalyzer.ModelName
        Get
            Return ModelName_
        End Get
    End Property

    Public ReadOnly Property VisaResource As String Implements ISpectrumAnalyzer.VisaResource
        Get
            Return VisaResource_
        End Get
    End Property

    Public ReadOnly Property ModelCount As Integer Implements ISpectrumAnalyzer.ModelCount
        Get
            Return ModelNameArray.Length
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string for an index outside the model list, rather than throwing.
    ''' </summary>
    Public ReadOnly Property ModelNameList(index As Integer) As String Implements ISpectrumAnalyzer.ModelNameList
        Get
            Dim v = ""
            If index >= 0 And index < ModelNameArray.Length Then
                v = ModelNameArray(index)
            End If
            Return v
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
    ''' Returns 0 on success or -1 on any failure. That includes a resource string with fewer than
    ''' five colon-separated fields and a port that is not an integer.
    ''' </summary>
    Public Function Open(Model As String, VisaResource As String, Live As Boolean,
                         Log As Plugin.Logging.Level) As Integer _
            Implements ISpectrumAnalyzer.Open
        ModelName_ = Model
        LogLevel = Log
        VisaResource_ = VisaResource
        Try
            ' Splitting on single colons leaves empty fields between double colons. For example
            ' "TCPIP0::host::5025::SOCKET" splits into TCPIP0, "", host, "", 5025, "", SOCKET, so
            ' index 2 holds the host and index 4 holds the port.
            Dim bufs = VisaResource.Split(":"c)
            Dim address = bufs(2)
            Dim port = CInt(bufs(4))
            Sockt.Connect(address, port, Live)
            ' Replies are taken as line-feed terminated from here on.
            Sockt.NewLine = vbLf
            Return 0
        Catch ex As Exception
            LogError(ex)
            Return -1
        End Try
    End Function

    Public Function Close() As Integer Implements ISpectrumAnalyzer.Close
        Sockt.DisConnect()
        Return 0
    End Function

    Public Function GoToLocal() As Integer Implements ISpectrumAnalyzer.GoToLocal
        Return 0
    End Function

    Public Function Initialize() As Integer Implements ISpectrumAnalyzer.Initialize
        Try
            ' *OPC? returns only after the reset and clear have finished. Reading its reply makes
            ' Initialize block until then and keeps the next query's reply from mixing with it.
            Sockt.Send("*RST;*CLS;*OPC?")
            Sockt.Recv(2048)
            Sockt.Send("SPECtrum:TRAce:SELect Trace01")
        Catch ex As Exception
            LogError(ex)
            Return ex.HResult
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Leaves Param unchanged and returns 0. The parameterless overload passes InstParams here.
    ''' </summary>
    Public Function SetDefaults(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.SetDefaults
        Return 0
    End Function

    Public Function SetDefaults() As Integer Implements ISpectrumAnalyzer.SetDefaults
        SetDefaults(InstParams)
        Return 0
    End Function

    Public Function Setup(Param As SaParameter) As Integer Implements ISpectrumAnalyzer.Setup
        ' Copied before any command is sent, because SetTraceType reads InstParams.SweepCount
        ' while this Setup is still running.
        InstParams.CopyFrom(Param)

        Try
            Sockt.Send("*CLS")
            Sockt.Send("SPECtrum:TRAce:SELect Trace01")


            SetLevelUnit(Param.YaxisUnit)       'Dbuv DbV or W

            ' Must be computed before SetRbw and SetSweepTime below, which consult it.
            ZeroSpanMode = Param.FreqStartHz = Param.FreqStopHz

            ' In zero span the start frequency becomes the center. For example, start and stop
            ' both at 100 MHz send "SPECtrum:FREQuency:CENTer 100000000 HZ".
            If ZeroSpanMode Then
                Dim cmd As String
                Sockt.Send("SPECtrum:FREQuency:SPAN:ZERO")    'Zero Span
                cmd = String.Format("SPECtrum:FREQuency:CENTer {0} HZ", Param.FreqStartHz)
                Sockt.Send(cmd)
            Else
                SetStartFrequency(Param.FreqStartHz)
                SetStopFrequency(Param.FreqStopHz)
            End If

            SetDetector(Param.Detector)

            ' Maps the caller's trace mode to the trace type sent to the instrument. Any mode
            ' other than Maximum or Minimum falls back to WriteThrough.
            Dim tr As SaParameter.TraceType
            Select Case Param.TraceMode
                Case SaParameter.TraceModeType.WriteThrough
                    tr = SaParameter.TraceType.WriteThrough
                Case SaParameter.TraceModeType.Maximum
                    tr = SaParameter.TraceType.Maximum
                Case SaParameter.TraceModeType.Minimum
                    tr = SaParameter.TraceType.Minimum
                Case Else
                    tr = SaParameter.TraceType.WriteThrough
            End Select
            SetTraceType(tr, 1)
            ' The preamp command is skipped only when the instrument reports Off and Off is also
            ' requested. An unrecognised reply leaves preAmp empty, so the requested setting is
            ' sent.
            Dim preAmp As String = ""
            GetInternalPreAmp(preAmp)
            If Not (preAmp = "Off" And Param.PreAmp = "Off") Then
                SetInternalPreAmp(Param.PreAmp)
            End If

            SetSweepPoints(Param.TracePoints)
            ' The attenuation is first sent as 0 here and then sent again with the requested value
            ' after the reference level.
            SetAttenuator(AttDb:=0, auto:=True)

            SetReferenceLevelOffset(Param.ReferenceLevelOffset)
            SetReferenceLevel(Param.ReferenceLevel)     'Use after level unit
            SetAttenuator(Param.AttDb, Param.AttAuto)
            SetRbw(Param.RbwHz, Param.RbwAuto)
            SetVbw(Param.VbwHz, Param.VbwAuto)
            SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
            SetRfCupling(Param.DcCoupling)

        Catch ex As Exception
            LogError(ex)
            Return ex.HResult
        End Try
        Return 0

    End Function

    ''' <summary>
    ''' Reads each setting back from the instrument into Param, then stores the result in InstParams
    ''' so later sweeps and trace reads use the instrument's actual state.
    ''' </summary>
    Public Function ReadParams(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.ReadParams
        Try
            Sockt.Send("SPECtrum:TRAce:SELect Trace01")       '1 Trace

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
            Dim trcType As SaParameter.TraceType = SaParameter.TraceType.WriteThrough
            GetTraceType(trcType)

            Select Case trcType
                Case SaParameter.TraceType.WriteThrough
                    Param.TraceMode = SaParameter.TraceModeType.WriteThrough
                Case SaParameter.TraceType.Maximum
                    Param.TraceMode = SaParameter.TraceModeType.Maximum
                Case SaParameter.TraceType.Minimum
                    Param.TraceMode = SaParameter.TraceModeType.Minimum
                Case Else
                    Param.TraceMode = SaParameter.TraceModeType.WriteThrough
            End Select
            ' The average count is copied into Param.SweepCount only for a Max or Min trace with a
            ' count above 1. Otherwise the caller's SweepCount is left as it was.
            Dim Count As Integer
            GetSweepCount(Count)
            If Count > 1 AndAlso trcType <> SaParameter.TraceType.WriteThrough Then Param.SweepCount = Count

            GetInternalPreAmp(Param.PreAmp)

            GetSweepPoints(Param.TracePoints)
            GetRfCupling(Param.DcCoupling)
            InstParams.CopyFrom(Param)
        Catch ex As Exception
            LogError(ex)
            Return ex.HResult
        End Try
        Return 0

    End Function

    ''' <summary>
    ''' Arms one sweep and returns without waiting for it to finish. The caller then polls
    ''' CheckSweepComplete until it reports completion.
    ''' </summary>
    Public Function Sweep(Optional Mode As SaParameter.TraceModeType = SaParameter.TraceModeType.WriteThrough,
                          Optional SweepCount As Integer = 1) As Integer Implements ISpectrumAnalyzer.Sweep
        Try
            Me.SweepCount = 0
            ' Switching to ClearWrite first also sets the average count to 1, before any Max or
            ' Min hold from InstParams is applied again with InstParams.SweepCount.
            SetTraceType(SaParameter.TraceType.WriteThrough, 1)

            Select Case InstParams.TraceMode
                Case SaParameter.TraceModeType.Maximum
                    SetTraceType(SaParameter.TraceType.Maximum, 1)
                Case SaParameter.TraceModeType.Minimum
                    SetTraceType(SaParameter.TraceType.Minimum, 1)
            End Select
            CmdOpcStart("SPECtrum:SWEEp:ONCE")
        Catch ex As Exception
            LogError(ex)
            Return ex.HResult

        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Returns 0 with Complete set from the status byte. On a socket or parse failure it returns
    ''' the HResult and leaves Complete False.
    ''' </summary>
    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer _
        Implements ISpectrumAnalyzer.CheckSweepComplete
        Dim Value As Integer = 0
        Try
            CheckOpc(Complete)
            Return Value
        Catch ex As Exception
            LogError(ex)
            Return ex.HResult
        End Try
    End Function

    ''' <summary>
    ''' Reads InstParams.TracePoints values from one comma-separated reply and adds Offset to each.
    ''' For example, field "-45.2" with Offset 10 becomes -35.2.
    ''' </summary>
    Public Function GetTrace(ByRef Trace As Double(), Optional Offset As Double = 0,
                             Optional traceNo As Integer = 1) As Integer Implements ISpectrumAnalyzer.GetTrace
        Try

            Dim cmd = String.Format("SPECtrum:TRACe:DATA?") 'Read Trace?
            Sockt.Send(cmd)
            ' Gives the instrument time to prepare the trace data before the receive.
            SocketClient.Wait(300)
            ' Sized for the full comma-separated reply of the trace points.
            Dim bufferSize = 60140
            Dim Buf = Sockt.Recv(bufferSize)
            Dim Values = Buf.Split(","c)
            ' Trace is resized before parsing. If the reply holds fewer fields than TracePoints,
            ' the indexing throws and the HResult is returned, leaving Trace partly filled.
            ReDim Trace(InstParams.TracePoints - 1)
            For n = 0 To InstParams.TracePoints - 1
                Trace(n) = Offset + CDbl(Values(n))
            Next

        Catch ex As Exception
            LogError(ex)
            Return ex.HResult
        End Try

        Return 0

    End Function

    Public Function Alignment(State As Boolean) As Integer Implements ISpectrumAnalyzer.Alignment
        Return 0

    End Function

    Public Function SetContinuousSweep() As Integer Implements ISpectrumAnalyzer.SetContinuousSweep
        Try
            ContinuousSweep()
        Catch ex As Exception
            LogError(ex)

            Return ex.HResult
        End Try
        Return 0

    End Function

    Public Function SetSingleSweep() As Integer Implements ISpectrumAnalyzer.SetSingleSweep
        Try
            SingleSweep()
        Catch ex As Exception
            LogError(ex)

            Return ex.HResult
        End Try
        Return 0

    End Function

    Public Function Send(Sd As String) As Integer Implements ISpectrumAnalyzer.Send
        Return 0
    End Function

    Public Function SendRecive(Sd As String, ByRef Rd As String) As Integer Implements ISpectrumAnalyzer.SendRecive
        Return 0
    End Function

    ''' <summary>
    ''' Returns the numeric code that comes before the first comma of the error reply. For example,
    ''' a reply "-113,..." returns -113, and a reply starting with 0 returns 0.
    ''' </summary>
    Public Function QueryError(ErrMsg As String) As Integer Implements ISpectrumAnalyzer.QueryError
        Dim Ret As Integer = 0
        Try
            Sockt.Send("SYST:ERR?")
            ErrMsg = Sockt.Recv(2048)
            Ret = CInt(ErrMsg.Split(","c)(0))
        Catch ex As Exception
            LogError(ex)
            Return ex.HResult
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Handles only "UpdateDuringSweepMode" with a Boolean obj1, which it answers with False. Any
    ''' other request leaves both objects untouched and returns 0.
    ''' </summary>
    Public Function MultiFunction(func As String, ByRef obj1 As Object,
                                  ByRef obj2 As Object) As Integer Implements ISpectrumAnalyzer.MultiFunction
        Dim HResult = 0
        If func = "UpdateDuringSweepMode" AndAlso obj1.GetType Is GetType(Boolean) Then
            obj1 = False
        End If
        Return HResult
    End Function

#End Region

    ''' <summary>
    ''' Uses the same completion handshake as Sweep, so CheckSweepComplete can poll this sweep the
    ''' same way.
    ''' </summary>
    Private Sub StartSingleSweep()
        CmdOpcStart("INIT:IMM")
    End Sub

    ''' <summary>
    ''' Prepares the IEEE 488.2 status system before sending a command. *CLS clears the status, *ESE
    ''' 1 enables the Operation Complete bit, and *ESR? reads and clears the event register.
    ''' Appending *OPC then makes completion set the Event Status Bit in the status byte, which
    ''' CheckOpc tests.
    ''' </summary>
    Private Sub CmdOpcStart(ByVal command As String)
        Sockt.Send("*CLS;*ESE 1;*ESR?")
        ' The *ESR? reply is read only so that it does not become the reply to a later query.
        Dim Dt As String = Sockt.Recv(2048)
        Dim cmd = String.Format("{0};*OPC", command)
        Sockt.Send(cmd)
    End Sub

    ''' <summary>
    ''' Polls *STB? and reports completion when bit 5 (&amp;H20, the Event Status Bit) is set. That
    ''' bit is enabled by the *ESE 1 sent in CmdOpcStart.
    ''' </summary>
    Private Sub CheckOpc(ByRef Complete As Boolean)
        Dim stb As Integer = 0
        Complete = False
        Sockt.Send("*STB?")
        If Me.LiveMode Then stb = CInt(Sockt.Recv(2048))
        ' With no live connection, the status byte is forced to the completed value so that
        ' simulated sweeps finish on the first poll.
        If Me.LiveMode = 0 Then stb = &H20      'Simulation

        If (stb And &H20) Then Complete = True
    End Sub

    Private Sub SetStartFrequency(ByVal freqHz As Double)
        Dim cmd = String.Format("SPECtrum:FREQuency:STARt {0} HZ", freqHz)
        Sockt.Send(cmd)
    End Sub

    ''' <summary>
    ''' The instrument replies in MHz, so the value is scaled to Hz. For example, "100" becomes 100
    ''' * 1,000,000 = 1e8 Hz.
    ''' </summary>
    Private Sub GetStartFrequency(ByRef freqHz As Double)
        Dim Rsp As String = ""
        Sockt.Send("SPECtrum:FREQuency:STARt?")
        Rsp = Sockt.Recv(2048)
        freqHz = CDbl(Rsp) * MHz
    End Sub

    Private Sub SetStopFrequency(ByVal freqHz As Double)
        Dim cmd = String.Format("SPECtrum:FREQuency:STOP {0} HZ", freqHz)
        Sockt.Send(cmd)
    End Sub

    Private Sub GetStopFrequency(ByRef freqHz As Double)
        Dim Rsp As String = ""
        Sockt.Send("SPECtrum:FREQuency:STOP?")
        Rsp = Sockt.Recv(2048)
        freqHz = CDbl(Rsp) * MHz
    End Sub


    ''' <summary>
    ''' Auto mode is not sent in zero span, and a manual value is sent in Hz.
    ''' </summary>
    Private Sub SetRbw(ByVal rbwHz As Double, ByVal auto As Boolean)
        If auto Then
            If Not ZeroSpanMode Then Sockt.Send("SPECtrum:RBW:MODE Auto")       'Default Auto
        Else
            Dim cmd = String.Format("SPECtrum:RBW {0} HZ", rbwHz)
            Sockt.Send(cmd)
        End If
    End Sub

    ''' <summary>
    ''' Reads the mode first, treating anything other than AUTO in any case as manual, and then
    ''' reads the bandwidth in MHz, scaling it to Hz.
    ''' </summary>
    Private Sub GetRbw(ByRef rbwHz As Double, ByRef auto As Boolean)
        Dim Rsp As String = ""
        Sockt.Send("SPECtrum:RBW:MODE?")
        Rsp = Sockt.Recv(2048)
        Dim Mode = Rsp.Trim.ToUpper
        If Mode = "AUTO" Then
            auto = True
        Else
            auto = False
        End If
        Sockt.Send("SPECtrum:RBW?")
        Rsp = Sockt.Recv(2048)
        rbwHz = CDbl(Rsp) * MHz
    End Sub

    Private Sub SetVbw(ByVal vbwHz As Double, ByVal auto As Boolean)
        If auto Then
            Sockt.Send("SPECtrum:VBW:MODE Auto")
        Else
            Dim cmd = String.Format("SPECtrum:VBW {0} HZ", vbwHz)
            Sockt.Send(cmd)
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as GetRbw: the mode, then the bandwidth, with the MHz reply scaled to Hz.
    ''' </summary>
    Private Sub GetVbw(ByRef vbwHz As Double, ByRef auto As Boolean)
        Dim Rsp As String = ""
        Sockt.Send("SPECtrum:VBW:MODE?")
        Rsp = Sockt.Recv(2048)
        Dim Mode = Rsp.Trim.ToUpper
        If Mode = "AUTO" Then
            auto = True
        Else
            auto = False
        End If
        Sockt.Send("SPECtrum:VBW?")
        Rsp = Sockt.Recv(2048)
        vbwHz = CDbl(Rsp) * MHz
    End Sub


    Private Sub SetSweepPoints(ByVal points As Integer)
    End Sub

    Private Sub GetSweepPoints(ByRef points As Integer)
        points = 501
    End Sub

    ''' <summary>
    ''' Auto mode is not sent in zero span. A manual time uses the invariant culture so that the
    ''' decimal point is always a period, for example 0.05 is sent as "0.05 s" on any locale.
    ''' </summary>
    Private Sub SetSweepTime(ByVal timeSec As Double, ByVal auto As Boolean)
        If auto Then
            If Not ZeroSpanMode Then Sockt.Send("SPECtrum:SWEEp:TIME:MODE Auto")
        Else
            Dim cmd = String.Format(Globalization.CultureInfo.InvariantCulture, "SPECtrum:SWEEp:TIME {0} s", timeSec)
            Sockt.Send(cmd)
        End If
    End Sub

    Private Sub GetSweepTime(ByRef timeSec As Double, ByRef auto As Boolean)
        Dim Rsp As String = ""
        Sockt.Send("SPECtrum:SWEEp:TIME:MODE?")
        Rsp = Sockt.Recv(2048)
        Dim Mode = Rsp.Trim.ToUpper
        If Mode = "AUTO" Then
            auto = True
        Else
            auto = False
        End If
        Sockt.Send("SPECtrum:SWEEp:TIME?")
        Rsp = Sockt.Recv(2048)
        ' Unlike the frequency and bandwidth replies, the sweep time is used as returned, with no
        ' unit scaling.
        timeSec = CDbl(Rsp)
    End Sub

    ''' <summary>
    ''' Maps each of the five DetectorItems values to its command word.
    ''' </summary>
    Private Sub SetDetector(ByVal detector As SaParameter.DetectorType)
        Dim dt = ""
        Select Case detector
            Case SaParameter.DetectorType.Normal
                dt = "Normal"
            Case SaParameter.DetectorType.Peak
                dt = "Peak"
            Case SaParameter.DetectorType.RMS
                dt = "RMS"
            Case SaParameter.DetectorType.NegativePeak
                dt = "NegativePeak"
            Case SaParameter.DetectorType.Sample
                dt = "Sample"
        End Select
        Dim cmd = String.Format("SPECtrum:TRAce:DETector {0}", dt)
        Sockt.Send(cmd)
    End Sub

    Private Sub GetDetector(ByRef detector As SaParameter.DetectorType)
        Dim Rsp As String
        Sockt.Send("SPECtrum:TRAce:DETector?")
        Rsp = Sockt.Recv(2048)
        ' Only the first three letters are compared, so any reply beginning with them matches.
        ' Unknown replies become Peak, and a reply shorter than three characters throws.
        Dim Mode = Rsp.Trim.ToUpper.Substring(0, 3)
        Select Case Mode
            Case "NOR"
                detector = SaParameter.DetectorType.Normal
            Case "PEA"
                detector = SaParameter.DetectorType.Peak
            Case "RMS"
                detector = SaParameter.DetectorType.RMS
            Case "NEG"
                detector = SaParameter.DetectorType.NegativePeak
            Case "SAM"
                detector = SaParameter.DetectorType.Sample
            Case Else
                detector = SaParameter.DetectorType.Peak
        End Select
    End Sub

    Private Sub SetAttenuator(ByVal attDb As Double, ByVal auto As Boolean)
        Dim cmd = String.Format("SPECtrum:AMPlitude:ATTenuation {0}", attDb)
        Sockt.Send(cmd)
    End Sub

    ''' <summary>
    ''' Always reports auto as False and reads only the attenuation value.
    ''' </summary>
    Private Sub GetAttenuator(ByRef attDb As Double, ByRef auto As Boolean)
        Dim Rsp As String
        auto = False
        Sockt.Send("SPECtrum:AMPlitude:ATTenuation?")
        Rsp = Sockt.Recv(2048)
        attDb = CDbl(Rsp)
    End Sub

    ''' <summary>
    ''' Invariant culture keeps a fractional level such as -10.5 from being sent with a comma.
    ''' </summary>
    Private Sub SetReferenceLevel(ByVal level As Double)
        Dim cmd = String.Format(Globalization.CultureInfo.InvariantCulture, "SPECtrum:AMPlitude:REFerence {0}", level)
        Sockt.Send(cmd)
    End Sub

    Private Sub GetReferenceLevel(ByRef level As Double)
        Dim Rsp As String
        Dim cmd = String.Format("SPECtrum:AMPlitude:REFerence?")
        Sockt.Send(cmd)
        Rsp = Sockt.Recv(2048)
        level = CDbl(Rsp)
    End Sub

    Private Sub SetReferenceLevelOffset(ByVal level As Double)
    End Sub

    Private Sub GetReferenceLevelOffset(ByRef level As Double)
        level = 0
    End Sub

    Private Sub SetAverageCount(count As Integer)
        Dim cmd = String.Format("SPECtrum:AVERage {0}", count)
        Sockt.Send(cmd)
    End Sub

    Private Sub GetAverageCount(ByRef count As Integer)


        Dim rsp = ""
        Sockt.Send("SPECtrum:AVERage?")
        rsp = Sockt.Recv(2048)
        count = CInt(rsp)
    End Sub


    ''' <summary>
    ''' Sends the trace type and then sets the average count to match it: 1 for ClearWrite, or
    ''' InstParams.SweepCount for Max and Min. For example, Maximum on trace 1 sends
    ''' "SPECtrum:TRAce1:TYPE Max".
    ''' </summary>
    Private Sub SetTraceType(ByVal type As SaParameter.TraceType, Optional traceNo As Integer = 1)
        Dim TrcType = "ClearWrite"
        Select Case type
            Case SaParameter.TraceType.WriteThrough
                TrcType = "ClearWrite"
            Case SaParameter.TraceType.VideoAverage
                ' VideoAverage has no separate mode here and is sent as ClearWrite.
                TrcType = "ClearWrite"       'To Compatible old
            Case SaParameter.TraceType.Maximum
                TrcType = "Max"
            Case SaParameter.TraceType.Minimum
                TrcType = "Min"
            Case Else
                TrcType = "ClearWrite"
        End Select
        Dim cmd = String.Format("SPECtrum:TRAce{0}:TYPE {1}", traceNo, TrcType)
        Sockt.Send(cmd)
        If TrcType = "ClearWrite" Then
            SetAverageCount(1)
        Else
            SetAverageCount(Me.InstParams.SweepCount)
        End If
    End Sub

    ''' <summary>
    ''' Recognises only MAX and MIN, in any case. Every other reply is reported as WriteThrough.
    ''' </summary>
    Private Sub GetTraceType(ByRef type As SaParameter.TraceType, Optional traceNo As Integer = 1)
        Dim cmd = String.Format("SPECtrum:TRAce{0}:TYPE?", traceNo)
        Sockt.Send(cmd)
        Dim buf = Sockt.Recv(2048).Trim.ToUpper
        Select Case buf
            Case "MAX"
                type = SaParameter.TraceType.Maximum
            Case "MIN"
                type = SaParameter.TraceType.Minimum
            Case Else
                type = SaParameter.TraceType.WriteThrough
        End Select

    End Sub

    ''' <summary>
    ''' The sweep count is read from the same average query as GetAverageCount.
    ''' </summary>
    Private Sub GetSweepCount(ByRef Count As Integer)
        Dim DataResp = ""
        Sockt.Send("SPECtrum:AVERage?")
        DataResp = Sockt.Recv(2048)
        Count = CInt(DataResp)
    End Sub

    ''' <summary>
    ''' Values outside the listed units fall back to dBm.
    ''' </summary>
    Private Sub SetLevelUnit(unit As String)
        Dim buf = unit.ToUpper
        Select Case unit
            Case SaParameter.LevelUnit.dBm
                buf = "dBm"
            Case SaParameter.LevelUnit.dBmV
                buf = "dBMV"
            Case SaParameter.LevelUnit.V
                buf = "V"
            Case SaParameter.LevelUnit.W
                buf = "W"
            Case SaParameter.LevelUnit.dBuV
                buf = "dBuV"
            Case Else
                buf = "dBm"
        End Select
        Dim cmd = String.Format("SPECtrum:AMPlitude:UNIT {0}", buf)
        Sockt.Send(cmd)
    End Sub

    ''' <summary>
    ''' The reply is compared in upper case and mapped back to the mixed-case unit names, with
    ''' anything unrecognised reported as dBm.
    ''' </summary>
    Private Sub GetLevelUnit(ByRef unit As String)
        Sockt.Send("SPECtrum:AMPlitude:UNIT?")
        Dim Rsp = Sockt.Recv(2048)
        Dim Mode = Rsp.Trim.ToUpper
        Select Case Mode
            Case "DBM"
                unit = "dBm"
            Case "DBMV"
                unit = "dBmV"
            Case "V"
                unit = "V"
            Case "W"
                unit = "W"
            Case "DBUV"
                unit = "dBuV"
            Case Else
                unit = "dBm"
        End Select
    End Sub


    Private Sub ContinuousSweep()
        Sockt.Send("SPECtrum:SWEEp:MODE Continue")
    End Sub

    Private Sub SingleSweep()
        Sockt.Send("SPECtrum:SWEEp:MODE Single")
    End Sub

    Private Sub SetAutoAlignment(ByVal auto As Boolean)

    End Sub


    ''' <summary>
    ''' Only the exact strings "Off" and "On" send a command, and any other value sends nothing.
    ''' </summary>
    Private Sub SetInternalPreAmp(ByVal setting As String)
        Dim sett = setting
        Select Case sett
            Case "Off"
                Sockt.Send("SPECtrum:AMPlitude:PREAmp1 Off")
            Case "On"
                Sockt.Send("SPECtrum:AMPlitude:PREAmp1 On")
            Case Else
                Return
        End Select
    End Sub

    ''' <summary>
    ''' Accepts ON/OFF or 1/0 in any case. A failed receive reports "Off", and any other reply
    ''' leaves setting unchanged.
    ''' </summary>
    Private Sub GetInternalPreAmp(ByRef setting As String)
        Dim Rsp As String
        Sockt.Send("SPECtrum:AMPlitude:PREAmp1?")
        Try
            Rsp = Sockt.Recv(2048).Trim.ToUpper
            Select Case Rsp
                Case "OFF", "0"
                    setting = "Off"
                Case "ON", "1"
                    setting = "On"
            End Select
        Catch ex As Exception
            setting = "Off"
        End Try

    End Sub

    Private Sub GetUncalState(ByRef uncal As Boolean)

    End Sub

    Private Sub SetRfCupling(ByVal DcCoupl As Boolean)

    End Sub

    Private Sub GetRfCupling(ByRef DcCoupl As Boolean)

    End Sub

End Class
End Namespace
