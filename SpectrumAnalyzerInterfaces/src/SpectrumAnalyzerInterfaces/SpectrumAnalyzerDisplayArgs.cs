/*
 * Declares a handler type for events that carry SaDisplayEventArgs data.
 */
using System;

namespace SpectrumAnalyzerInterfaces
{
    /// <summary>
    /// Follows the standard .NET sender-plus-arguments event pattern.
    /// </summary>
    public delegate void SaDisplayEventHandler(object sender, SaDisplayEventArgs e);
}
