''' <summary>What several test classes share: the program's measuring-mode start and the instrument stand-ins.</summary>
Friend Module Helpers
    ''' <summary>
    ''' Main shown as Program.Main shows it in measuring mode: Load would take this runner for a
    ''' viewer, so the form is shown without it and runs InitForm, which Load runs in measuring mode.
    ''' </summary>
    Friend Function StartMeasuring(Main As FormMain) As FormMain
        RemoveHandler Main.Load, DirectCast([Delegate].CreateDelegate(GetType(EventHandler), Main, "FormMain_Load"), EventHandler)
        Main.Show()
        Assert.Equal(0, GetType(FormMain).GetMethod("InitForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, Nothing))
        Return Main
    End Function
End Module

''' <summary>A stand-in of stubs/ (by default the VISA instruments' one) started with Args on a free port, stopped on Dispose.</summary>
Friend Class StandIn
    Implements IDisposable
    Private ReadOnly Sim As Process
    Public ReadOnly Port As String

    Public Sub New(Args As String, Optional Script As String = "InstrumentSim/instrument_sim.py")
        Dim File As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "stubs", Script)
        Sim = Process.Start(New ProcessStartInfo("python3", """" & File & """ " & Args & " --port 0") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Port = Sim.StandardOutput.ReadLine().Split(" "c)(1)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Sim.Kill()
        Sim.Dispose()
    End Sub
End Class
