''' <summary>
''' One live round per VISA driver, through PluginSa in the order the program calls it, each against
''' an instrument stand-in (stubs/InstrumentSim) that has that instrument's own sweep point count.
''' The VISA libraries are the stand-ins in stubs/visa32 and stubs/IviVisaInterop.
''' </summary>
Public Class LiveVisaTests
    ' model, the instrument's point count, trace length (the points asked for), trace peak: the stand-in's
    ' signal peaks 20 dB under the reference level (-10 here); the scopes set no reference level; the
    ' meters read its field of 30 uT and 10 V/m: the ELT-400 as 15 % of the public limit, the NBM-520
    ' in V/m, the THM1176 in T
    Private Shared ReadOnly Rounds As Object(,) = {
        {"Advantest R3132", 501, 1001, -30.0}, {"Anritsu MS2830A", 1001, 1001, -30.0},
        {"Anritsu MS2720T", 551, 551, -30.0}, {"BradaTec NS-30A", 500, 500, -30.0},
        {"KeySight N9320B", 461, 461, -30.0}, {"HP 8563A", 601, 601, -30.0},
        {"Agilent E4402B", 1001, 1001, -30.0}, {"Anritsu MS2661B", 501, 501, -30.0},
        {"SL#-BASE_B", 801, 801, -30.0}, {"Narda NBM-520", 1, 1, 10.0},
        {"Narda THM1176", 1, 40, 0.00003}, {"Keysight MXR", 1001, 1001, -20.0},
        {"R&S RTM-2000", 1001, 1001, -20.0}, {"RSA3045", 1001, 1001, -30.0},
        {"FSV", 1183, 1183, -30.0}, {"Rohde&Schwarz FSV", 1001, 1001, -30.0},
        {"Tektronix RSA306B", 801, 801, -30.0}, {"Narda ELT-400", 1, 1, 15.0}}

    <Fact>
    Public Sub EachVisaDriverRunsALiveRoundAndGetsTheStandInsTrace()
        For i As Integer = 0 To Rounds.GetLength(0) - 1
            Dim model As String = Rounds(i, 0)
            Dim trace() As Double = LiveRound(model, Rounds(i, 1), Rounds(i, 2))
            Assert.True(trace.Length = Rounds(i, 2), model & ": " & trace.Length & " points")
            Assert.True(Math.Abs(trace.Max() - Rounds(i, 3)) < If(Rounds(i, 3) > 0, Rounds(i, 3) / 1000, 0.2), model & ": peak " & trace.Max())
        Next
        ' Setup applies what it is given: the driver's own defaults turn a preamp that is on off,
        ' and a manual VBW of 3 MHz, which the BradaTec lists, is set as 3 MHz
        For Each model As String In {"KeySight N9320B", "FSV", "Anritsu MS2661B", "Anritsu MS2830A", "Tektronix RSA306B", "RSA3045"}
            Assert.True(Applied(model, Sub(q) q.PreAmp = "On", Nothing).PreAmp = "Off", model & ": the preamp is not Off after the defaults")
        Next
        Assert.Equal(3000000, Applied("BradaTec NS-30A", Sub(q)
                                                             q.VbwAuto = False
                                                             q.VbwHz = 3000000
                                                         End Sub).VbwHz)
        ' the second model of each Anritsu driver gets its own default range too
        Assert.Equal(9000, Applied("Anritsu MS2850A", {Nothing}).FreqStartHz)
        Assert.Equal(7100000000, Applied("Anritsu MS2721B", {Nothing}).FreqStopHz)
        ' What Setup changes in what it is given holds without a ReadParams after it: the R3132's
        ' trace has the point count it sets, RIGOL's Write mode waits for its one sweep; and an
        ' Anritsu reference level offset that is not 0 is switched on
        Using sim As New StandIn("--points 501")
            Assert.Equal(1001, Round("Advantest R3132", "TCPIP0::127.0.0.1::" & sim.Port & "::SOCKET", Sub(q) q.TracePoints = 800, 300, False, False).Length)
        End Using
        Using sim As New StandIn("")
            Round("RSA3045", "TCPIP0::127.0.0.1::" & sim.Port & "::SOCKET", Sub(q) q.SweepCount = 3, 300, False, False)
        End Using
        Using sim As New StandIn("")
            Round("Anritsu MS2830A", "TCPIP0::127.0.0.1::" & sim.Port & "::SOCKET", Sub(q) q.ReferenceLevelOffset = 5, 300, False)
            Using c As New Net.Sockets.TcpClient("127.0.0.1", CInt(sim.Port)), r As New IO.StreamReader(c.GetStream())
                Dim ask() As Byte = Text.Encoding.ASCII.GetBytes(":DISP:WIND:TRAC:Y:RLEV:OFFS:STAT?" & vbLf)
                c.GetStream().Write(ask, 0, ask.Length)
                Assert.Equal("ON", r.ReadLine())
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Open, then for each change Setup with the driver's defaults so changed (Nothing: as they are),
    ''' then ReadParams; returns what was read back.
    ''' </summary>
    Private Shared Function Applied(model As String, ParamArray changes() As Action(Of SaParameter)) As SaParameter
        Using sim As New StandIn("")
            Dim sa As New WM9500.PluginSa, p As New SaParameter With {.SaModelName = model}
            Check(model, "Open", sa.Open(model, "TCPIP0::127.0.0.1::" & sim.Port & "::SOCKET", True, Plugin.Logging.Level.Silent))
            p.SetDefaults()
            For Each change As Action(Of SaParameter) In changes
                sa.SetDefaults(p)
                If change IsNot Nothing Then change(p)
                Check(model, "Setup", sa.Setup(p))
            Next
            Check(model, "ReadParams", sa.ReadParams(p))
            sa.Close()
            Return p
        End Using
    End Function

    Private Shared Function LiveRound(model As String, points As Integer, asked As Integer) As Double()
        Using sim As New StandIn("--points " & points)
            Dim port As String = sim.Port
            ' the serial meters go by their serial resource name, mapped to the stand-in's port
            Environment.SetEnvironmentVariable("VISA32_MAP", "ASRL3::INSTR=127.0.0.1:" & port)
            Dim resource As String = If(model.StartsWith("Narda"), "ASRL3::INSTR", "TCPIP0::127.0.0.1::" & port & "::SOCKET")
            Return Round(model, resource, Sub(p)
                                              p.TracePoints = asked
                                              p.PreAmp = "Off"
                                          End Sub, 300, True)
        End Using
    End Function

    ''' <summary>
    ''' Open, the battery check, Initialize, Setup, (ReadParams,) (QueryError,) Sweep, CheckSweepComplete
    ''' polled up to polls times, GetTrace and Close through PluginSa, as the program calls them;
    ''' returns the trace.
    ''' </summary>
    Friend Shared Function Round(model As String, resource As String, setParam As Action(Of SaParameter), polls As Integer, queryError As Boolean, Optional readBack As Boolean = True) As Double()
        Dim sa As New WM9500.PluginSa
        Check(model, "Open", sa.Open(model, resource, True, Plugin.Logging.Level.Silent))
        Assert.NotEqual("---", sa.GetBatteryStatus(True)) ' Start's battery check (the EHP-50F; the others answer "")
        Dim p As New SaParameter
        p.SaModelName = model
        If sa.DefParam IsNot Nothing Then p.SetDefparam(sa.DefParam, True)
        p.SetDefaults()
        If setParam IsNot Nothing Then setParam(p)
        Check(model, "Initialize", sa.Initialize())
        Check(model, "Setup", sa.Setup(p))
        If readBack Then Check(model, "ReadParams", sa.ReadParams(p))
        If queryError Then sa.QueryError()
        Check(model, "Sweep", sa.Sweep(p.TraceMode, p.SweepCount))
        Dim done As Boolean = False
        For n As Integer = 1 To polls
            Check(model, "CheckSweepComplete", sa.CheckSweepComplete(done))
            If done Then Exit For
            Threading.Thread.Sleep(10)
        Next
        Assert.True(done, model & ": the sweep never completed")
        Dim trace() As Double = Nothing
        Check(model, "GetTrace", sa.GetTrace(trace, p.ReferenceLevel))
        Check(model, "Close", sa.Close())
        Return trace
    End Function

    Private Shared Sub Check(model As String, name As String, rc As Integer)
        Assert.True(rc = 0, model & ": " & name & " returned " & rc)
    End Sub
End Class
