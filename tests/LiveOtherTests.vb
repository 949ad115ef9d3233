''' <summary>
''' One live round per instrument driver that is not on VISA, through PluginSa in the order the program
''' calls it, each against its stand-in: stubs/NonVisaSim (the NRA and the ONA over TCP, the EHP-50F on a
''' pseudo-terminal, whose modem lines libptymodem.so keeps when preloaded into mono) and stubs/rf001sdk.
''' </summary>
Public Class LiveOtherTests
    <Fact>
    Public Sub EachDriverOffVisaRunsALiveRoundAgainstItsStandIn()
        ' the analysers' signal peaks 20 dB under the reference level (-10) in the middle of the span
        Dim trace() As Double = LiveRound("Narda NRA-3000RX", "nra", "TCPIP::127.0.0.1::{0}", Sub(p) p.NRAUnitStr = "DBM")
        Assert.Equal(501, trace.Length)
        Assert.Equal(-30.0, trace(250), 2)
        Dim ona As SaParameter = Nothing
        trace = LiveRound("Ona", "ona", "TCPIP0::127.0.0.1::{0}::SOCKET", Sub(p) ona = p)
        Assert.Equal(501, trace.Length)
        Assert.Equal(-30.0, trace(250), 2)
        Assert.Equal(0.02, ona.SweepTimeS, 3) ' read back in seconds: the stand-in's shortest sweep
        ' a carrier of -30 dBm at 150 MHz, swept from 100 to 500 MHz in steps of the 1 MHz RBW
        trace = LiveRound("RFNet RF001", Nothing, "", Nothing)
        Assert.Equal(401, trace.Length)
        Assert.Equal(50, Array.IndexOf(trace, trace.Max()))
        Assert.Equal(-30.0, trace(50), 2)
        ' X, Y, Z and their total, 413 points each; span 1 kHz puts the 50 Hz line in bin 21
        trace = LiveRound("Narda EHP-50F", "ehp50f", "{0}", Sub(p) p.DefParamValue("Span") = "3")
        Assert.Equal(1652, trace.Length)
        Assert.Equal(1239 + 21, Array.IndexOf(trace, trace.Max()))
    End Sub

    Private Shared Function LiveRound(model As String, device As String, resource As String, setParam As Action(Of SaParameter)) As Double()
        Dim sim As StandIn = Nothing
        Dim link As String = Path.Combine(Path.GetTempPath(), "ttyEHP" & Process.GetCurrentProcess().Id)
        If device IsNot Nothing Then sim = New StandIn(device & " --link " & link, "NonVisaSim/nonvisa_sim.py")
        Try
            If sim IsNot Nothing Then resource = String.Format(resource, sim.Port)
            Return LiveVisaTests.Round(model, resource, setParam, 500, False)
        Finally
            If sim IsNot Nothing Then
                sim.Dispose()
                File.Delete(link)
            End If
        End Try
    End Function
End Class
