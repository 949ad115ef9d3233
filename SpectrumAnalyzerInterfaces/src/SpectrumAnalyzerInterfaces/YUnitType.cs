namespace SpectrumAnalyzerInterfaces
{
    /// <summary>
    /// YUnitType: Specifies the unit for the Y-axis scale.
    /// </summary>
    public enum YUnitType
    {
        dBm = 0,

        /// <summary>
        /// Char literals become their integer codes, so dBuV is stored as 107 and dBuA as 73.
        /// </summary>
        dBuV = 'k',

        dBuA = 'I',
    }
}
