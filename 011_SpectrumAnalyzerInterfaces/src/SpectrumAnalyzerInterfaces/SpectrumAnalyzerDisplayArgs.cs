using System;

namespace SpectrumAnalyzerInterfaces
{
    public delegate void SaDisplayEventHandler(object sender, SaDisplayEventArgs e);

    /// <summary>
    /// Both values are captured once at construction; the private setters keep handlers from
    /// changing them.
    /// </summary>
    public class SaDisplayEventArgs(in string direction, in uint value) : EventArgs
    {
        public string Direction { get; private set; } = direction;
        public uint Value { get; private set; } = value;
    };
}
