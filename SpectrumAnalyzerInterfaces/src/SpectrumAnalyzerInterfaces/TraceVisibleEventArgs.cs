/*
 * Event data reporting a trace number and whether it is shown; both values are fixed by the
 * constructor.
 */
using System;

namespace SpectrumAnalyzerInterfaces
{
    public class TraceVisibleEventArgs : EventArgs
    {
        /// <summary>トレースの番号
        /// </summary>
        public readonly int Index;
        /// <summary>表示設定
        /// </summary>
        public readonly bool Visible;

        public TraceVisibleEventArgs(int i, bool b)
        {
            Index = i;
            Visible = b;
        }
    }
}
