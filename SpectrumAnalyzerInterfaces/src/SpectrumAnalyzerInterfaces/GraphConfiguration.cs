using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace SpectrumAnalyzerInterfaces
{
    /// <summary>
    /// The settings panel that TraceGraph lays over itself from its Config button: zone mode, the
    /// zone's start and stop frequencies, and which traces are shown.
    /// </summary>
    internal class GraphConfiguration : UserControl
    {
        private readonly CheckBox zone = new CheckBox { Text = "Zone mode", AutoSize = true };
        private readonly NumericUpDown star = new NumericUpDown { ThousandsSeparator = true, Width = 150 };
        private readonly NumericUpDown stop = new NumericUpDown { ThousandsSeparator = true, Width = 150 };
        private readonly CheckedListBox traces = new CheckedListBox { CheckOnClick = true, Height = 80 };
        /// <summary>True while SetValue fills the trace list, so that filling raises no event.</summary>
        private bool filling;

        public event EventHandler<ZoneModeEventArgs> ZONEChanged;
        public event EventHandler<ZoneFreqEventArgs> FREQChanged;
        public event EventHandler<TraceVisibleEventArgs> TraceVisibleChanged;

        public GraphConfiguration()
        {
            var apply = new Button { Text = "Apply", AutoSize = true };
            var close = new Button { Text = "Close", AutoSize = true };
            zone.CheckedChanged += (sender, e) => ZONEChanged?.Invoke(this, new ZoneModeEventArgs(zone.Checked));
            apply.Click += (sender, e) => FREQChanged?.Invoke(this, new ZoneFreqEventArgs(star.Value, stop.Value));
            close.Click += (sender, e) => Visible = false;
            traces.ItemCheck += (sender, e) =>
            {
                if (!filling) TraceVisibleChanged?.Invoke(this, new TraceVisibleEventArgs(e.Index, e.NewValue == CheckState.Checked));
            };
            var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown, AutoScroll = true };
            panel.Controls.AddRange(new Control[]
            {
                zone,
                new Label { Text = "Start [Hz]", AutoSize = true }, star,
                new Label { Text = "Stop [Hz]", AutoSize = true }, stop,
                apply, traces, close
            });
            Controls.Add(panel);
        }

        /// <summary>Sets the highest frequency that start and stop accept.</summary>
        public void SetMax(decimal stopHz)
        {
            star.Maximum = stop.Maximum = stopHz;
        }

        /// <summary>Shows the zone's frequencies and one check per trace, ticked when it is shown.</summary>
        public void SetValue(decimal starHz, decimal stopHz, List<TraceParam> traceParams)
        {
            star.Value = Math.Min(starHz, star.Maximum);
            stop.Value = Math.Min(stopHz, stop.Maximum);
            filling = true;
            traces.Items.Clear();
            foreach (var item in traceParams)
            {
                traces.Items.Add(item.FormattedString, item.Visible);
            }
            filling = false;
        }
    }
}
