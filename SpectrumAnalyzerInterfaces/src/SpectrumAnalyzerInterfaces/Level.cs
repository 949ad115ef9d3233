/*
 * Formats a level as its number, a space and the unit name. A double keeps two decimals, so -50.5
 * with dBm gives "-50.50 dBm". A decimal keeps at most one, so -50.5m gives "-50.5" and -50m gives
 * "-50".
 */
namespace SpectrumAnalyzerInterfaces
{
    internal static class Level
    {
        #region Settings
        private const char space = ' ';
        #endregion

        #region Method
        internal static string GetText(double value1, YUnitType value2)
        {
            return value1.ToString("0.00") + space + value2.ToString();
        }

        internal static string GetText(decimal value1, YUnitType value2)
        {
            return value1.ToString("0.#") + space + value2.ToString();
        }
        #endregion
    }
}
