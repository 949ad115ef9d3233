// Stand-in for the OptiTrack stereo camera (the tracker of the hand-held probe), which the plug-in
// SaCont StereoCameraOptiTrack drives over TCP. "POS" is answered with the probe tip's pose
// "x y z pitch yaw roll" (metres, degrees): the probe, held 50 mm above the origin, sweeps to and
// fro over 200 x 200 mm and tilts as it goes; the tip is shifted by the "Offset y z" of the last
// "PROJECT <project lines>". "CAMERA index videotype exposure threshold intensity" with intensity 0
// turns that camera's LEDs off: then "POS" is answered "NONE" until the next PROJECT turns them on.
// Each connection (the program opening the tracker) starts as after an empty PROJECT.
// Run: OptiTrackTracker.exe 127.0.0.1:<port>
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net.Sockets;
using System.Threading;

public static class Tracker
{
    static readonly DateTime Started = DateTime.Now;
    static readonly HashSet<string> Dark = new HashSet<string>();
    static double OffsetY, OffsetZ;

    public static void Main(string[] args)
    {
        Start(args[0]);
        Thread.Sleep(Timeout.Infinite);
    }

    public static TcpListener Start(string address) => Listener.Start(address, Serve);

    static void Serve(TcpClient c)
    {
        using (c)
        using (var r = new StreamReader(c.GetStream()))
        using (var w = new StreamWriter(c.GetStream()) { NewLine = "\n", AutoFlush = true })
        {
            lock (Dark) Answer(new[] { "PROJECT" });
            try { for (string line; (line = r.ReadLine()) != null; ) lock (Dark) w.WriteLine(Answer(line.Trim().Split(' '))); }
            catch (IOException) { }
        }
    }

    static string Answer(string[] f)
    {
        switch (f[0])
        {
            case "POS":
                return Dark.Count > 0 ? "NONE" : Pose();
            case "PROJECT":
                int i = Array.IndexOf(f, "Offset");
                OffsetY = i < 0 ? 0 : double.Parse(f[i + 1], CultureInfo.InvariantCulture);
                OffsetZ = i < 0 ? 0 : double.Parse(f[i + 2], CultureInfo.InvariantCulture);
                Dark.Clear();
                return "OK";
            case "CAMERA":
                if (f[5] == "0") Dark.Add(f[1]); else Dark.Remove(f[1]);
                return "OK";
            default:
                return "?";
        }
    }

    static string Pose()
    {
        double t = (DateTime.Now - Started).TotalSeconds;
        double x = 0.1 * Math.Sin(2 * Math.PI * t / 20), z = 0.1 * Math.Sin(2 * Math.PI * t / 7);
        return string.Format(CultureInfo.InvariantCulture, "{0:F5} {1:F5} {2:F5} {3:F2} {4:F2} {5:F2}",
            x, 0.05 + OffsetY, z + OffsetZ, 150 * z, 100 * x, 20 * Math.Sin(2 * Math.PI * t / 11));
    }
}
