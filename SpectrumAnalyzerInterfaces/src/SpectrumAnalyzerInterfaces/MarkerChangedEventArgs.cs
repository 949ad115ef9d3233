/*
 * Event data holding display marker rows, settable only within this assembly.
 */
using System;

namespace SpectrumAnalyzerInterfaces
{
    public class MarkerChangedEventArgs : EventArgs
    {
        public DisplayMarkerInfoCollection Markers { get; internal set; }
    }
}
