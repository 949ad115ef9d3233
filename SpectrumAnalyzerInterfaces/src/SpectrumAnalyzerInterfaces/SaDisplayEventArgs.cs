/*
 * Immutable event data giving a displayed span as start and stop frequencies in Hz, together with
 * the matching start and stop sweep-point indices.
 */
using System;

namespace SpectrumAnalyzerInterfaces {
    public class SaDisplayEventArgs : EventArgs {
        public readonly decimal StartHz;
        public readonly decimal StopHz;
        public readonly int StartSweepPoint;
        public readonly int StopSweepPoint;

        /// <summary>
        /// Internal, so only this assembly can create instances.
        /// </summary>
        internal SaDisplayEventArgs(decimal startHz, decimal stopHz, int startSweepPoint, int stopSweepPoint) {
            StartHz = startHz;
            StopHz = stopHz;
            StartSweepPoint = startSweepPoint;
            StopSweepPoint = stopSweepPoint;
        }
    }
}
