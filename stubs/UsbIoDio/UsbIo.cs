// Stand-in for the Km2Net USB-IO2.0(AKI) DIO of the hand-held probe, whose ports the plug-in
// SaCont DioKm2NetUsbIo2 exchanges over TCP. "IO n" writes the output port n (bit 0: LED) and
// is answered with the input port (bit 0: trigger switch, 1 = pressed).
// Run: UsbIoDio.exe 127.0.0.1:<port>; each Enter presses or releases the trigger switch.
using System;
using System.IO;
using System.Net.Sockets;
using System.Threading;

public static class UsbIo
{
    public static bool Trigger { get; set; }
    static int OutPort;

    public static void Main(string[] args)
    {
        Start(args[0]);
        while (Console.ReadLine() != null) { Trigger = !Trigger; Console.WriteLine("Trigger " + (Trigger ? "on" : "off")); }
        Thread.Sleep(Timeout.Infinite);
    }

    public static TcpListener Start(string address) => Listener.Start(address, Serve);

    static void Serve(TcpClient c)
    {
        using (c)
        using (var r = new StreamReader(c.GetStream()))
        using (var w = new StreamWriter(c.GetStream()) { NewLine = "\n", AutoFlush = true })
        {
            try { for (string line; (line = r.ReadLine()) != null; ) w.WriteLine(Exchange(line.Trim())); }
            catch (IOException) { }
        }
    }

    static string Exchange(string cmd)
    {
        int n;
        if (!cmd.StartsWith("IO ") || !int.TryParse(cmd.Substring(3), out n)) return "?";
        if ((n & 1) != (OutPort & 1)) Console.WriteLine("LED " + ((n & 1) != 0 ? "on" : "off"));
        OutPort = n;
        return Trigger ? "1" : "0";
    }
}
