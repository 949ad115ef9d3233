using System;

namespace SpectrumAnalyzerInterfaces
{
    /// <summary>
    /// Event data holding start and stop decimals; the constructor does not check their order.
    /// </summary>
    public class ZoneFreqEventArgs : EventArgs
    {
        public readonly decimal STAR;
        public readonly decimal STOP;

        public ZoneFreqEventArgs(decimal star, decimal stop)
        {
            STAR = star;
            STOP = stop;
        }
    }
}
