using System;

namespace SpectrumAnalyzerInterfaces
{
    /// <summary>
    /// Event data holding one zone-mode flag, fixed at construction.
    /// </summary>
    public class ZoneModeEventArgs : EventArgs
    {
        public readonly bool Value;

        public ZoneModeEventArgs(bool value)
        {
            Value = value;
        }
    }
}
