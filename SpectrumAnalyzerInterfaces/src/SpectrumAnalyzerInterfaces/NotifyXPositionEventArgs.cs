/*
 * Event data holding the cursor-position text for the analyzer's X axis. Text stays null with the
 * parameterless constructor and can be set only within this assembly.
 */
using System;

namespace SpectrumAnalyzerInterfaces
{
    /// <summary>現在位置をアナライザのX軸に通知するためのクラス
    /// </summary>
    public class NotifyXPositionEventArgs : EventArgs
    {
        #region Property
        /// <summary>カーソルの位置を表すテキスト
        /// </summary>
        public string Text { get; internal set; }
        #endregion

        #region Constructors
        public NotifyXPositionEventArgs()
        {

        }

        public NotifyXPositionEventArgs(string text)
        {
            Text = text;
        }
        #endregion
    }
}
