// Stand-in for the Logicool C920 web camera, whose frames the plug-in SaCont WebCameraC920
// takes over TCP. "FRAME w h" is answered with the byte count of one JPEG frame of w x h pixels,
// then the frame: a test card with a grid, the frame number and the time.
// Run: C920Camera.exe 127.0.0.1:<port>
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Net.Sockets;
using System.Threading;

public static class Camera
{
    static int FrameNo;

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
        {
            Stream s = c.GetStream();
            try
            {
                for (string line; (line = r.ReadLine()) != null; )
                {
                    string[] f = line.Trim().Split(' ');
                    byte[] data = f.Length == 3 && f[0] == "FRAME" ? Frame(int.Parse(f[1]), int.Parse(f[2])) : new byte[0];
                    byte[] head = System.Text.Encoding.ASCII.GetBytes(data.Length + "\n");
                    s.Write(head, 0, head.Length);
                    s.Write(data, 0, data.Length);
                }
            }
            catch (IOException) { }
        }
    }

    static byte[] Frame(int w, int h)
    {
        using (var bmp = new Bitmap(w, h))
        using (Graphics g = Graphics.FromImage(bmp))
        using (var ms = new MemoryStream())
        {
            g.Clear(Color.DimGray);
            for (int x = 0; x < w; x += Math.Max(1, w / 8)) g.DrawLine(Pens.Silver, x, 0, x, h);
            for (int y = 0; y < h; y += Math.Max(1, h / 6)) g.DrawLine(Pens.Silver, 0, y, w, y);
            g.DrawString(string.Format("C920 #{0} {1:HH:mm:ss.f}", Interlocked.Increment(ref FrameNo), DateTime.Now),
                         SystemFonts.DefaultFont, Brushes.White, 8, 8);
            bmp.Save(ms, ImageFormat.Jpeg);
            return ms.ToArray();
        }
    }
}
