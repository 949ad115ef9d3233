/*
 * Parameterless exception that TraceGraphBasic.Add throws when a trace is longer than PTS.
 */
using System;

namespace SpectrumAnalyzerInterfaces {
    public class SweepPointsDifferException : Exception {
        public SweepPointsDifferException() : base() {
        }
    }
}
