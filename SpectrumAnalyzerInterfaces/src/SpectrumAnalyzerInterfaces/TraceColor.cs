/*
 * Maps a trace index to one of six colors, repeating in order: index 6 gives Yellow again and
 * index 7 gives Lime.
 */
using System.Drawing;

namespace SpectrumAnalyzerInterfaces
{
    internal static class TraceColor
    {
        #region Static Variables
        private static readonly Color[] colors = new[]
        {
            Color.Yellow,
            Color.Lime,
            Color.Cyan,
            Color.Blue,
            Color.Magenta,
            Color.Red
        };
        #endregion

        #region Method
        public static Color Get(int index)
        {
            // A negative index gives a negative remainder (-1 % 6 = -1), and the array access then
            // throws.
            var i = index % colors.Length;
            return colors[i];
        }
        #endregion
    }
}
