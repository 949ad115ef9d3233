/*
 * Event data holding the grid row index of the marker to delete.
 */
using System;

namespace SpectrumAnalyzerInterfaces
{
    public class MarkerDeleteEventArgs : EventArgs
    {
        public int Index { get; internal set; }
    }
}
