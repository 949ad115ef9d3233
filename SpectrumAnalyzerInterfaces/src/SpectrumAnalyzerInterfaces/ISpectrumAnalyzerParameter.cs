/*
 * Declares the contract for a spectrum analyzer's parameter set: frequency range, level, bandwidth
 * and sweep values as decimals, text settings as strings, and on/off flags, most of them readable
 * and writable by callers.
 */
namespace SpectrumAnalyzerInterfaces
{
    public interface ISpectrumAnalyzerParameter
    {
        /// <summary>
        /// These two flags have only getters, so callers can read them but not set them through
        /// this interface.
        /// </summary>
        bool IsZeroSpan { get;  }
        bool IsCenterSpan { get;  }
        bool AutoATT { get; set; }
        bool AutoRBW { get; set; }
        bool AutoVBW { get; set; }
        bool AutoSWT { get; set; }

        decimal FreqSTAR { get; set; }
        decimal FreqSTOP { get; set; }
        decimal FreqCENT { get; set; }
        decimal FreqSPAN { get; set; }
        decimal REF { get; set; }
        decimal ATT { get; set; }
        decimal RBW { get; set; }
        decimal VBW { get; set; }
        decimal SWT { get; set; }
        decimal PTS { get; set; }
        decimal CNT { get; set; }
        /// <summary>
        /// DET and MODE hold arrays of strings, unlike the single-string settings below.
        /// </summary>
        string[] DET { get; set; }
        string[] MODE { get; set; }
        string COUPLE { get; set; }
        string PREAMP { get; set; }
        decimal OFFSET { get; set; }
        string UNIT { get; set; }
        int UNITOffset { get; set; }
    }
}
