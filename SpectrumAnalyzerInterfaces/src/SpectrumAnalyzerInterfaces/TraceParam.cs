/*
 * Holds one trace's detector name, mode name and samples, checking on construction that both names
 * are non-empty and that there are at least two samples. FormattedString gives the "det mode "
 * legend text, and Visible lets the graph skip drawing the trace.
 */
using System;

namespace SpectrumAnalyzerInterfaces {
    public class TraceParam {
        const string Format = "{0} {1} ";
        public readonly string Det;
        public readonly string Mode;
        public readonly double[] Trace;
        internal string FormattedString {
            get => string.Format(Format, Det, Mode);
        }
        internal bool Visible = true;

        public TraceParam(string det, string mode, double[] trace) {
            if (null == det || 0 == det.Length) throw new ArgumentNullException(nameof(det));
            if (null == mode || 0 == mode.Length) throw new ArgumentNullException(nameof(mode));
            if (null == trace) throw new ArgumentNullException(nameof(trace));
            if (trace.Length < 2) throw new ArgumentException(nameof(trace));

            Det = det;
            Mode = mode;
            Trace = trace;
        }
    }
}
