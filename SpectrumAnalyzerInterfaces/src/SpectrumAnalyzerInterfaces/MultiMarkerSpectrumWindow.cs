using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using SpectrumAnalyzerInterfaces.Properties;

namespace SpectrumAnalyzerInterfaces
{
    /// <summary>
    /// Window with a TraceGraph and its markers: the marker toolbar on top and the marker grid
    /// beside the graph (both WPF, hosted), and a menu for the marker file, the image and the grid's
    /// dock side.
    /// </summary>
    public class MultiMarkerSpectrumWindow : Form
    {
        private const string markerFilter = "Marker file (*.json)|*.json|All files (*.*)|*.*";
        private readonly MenuStrip menu = new MenuStrip();
        private int maximumTraces = 1;
        /// <summary>The file last opened or saved, where Save writes.</summary>
        private string markerFile;
        /// <summary>Show a setting in the WPF toolbar and grid; null where WPF is missing.</summary>
        private Action<bool> showLogScale;
        private Action<YUnitType> showYUnit;
        private Action<int> showMaximumTraces;

        public TraceGraph Graph { get; } = new TraceGraph { Dock = DockStyle.Fill };

        /// <summary>When true, closing the window hides it, so that it can be shown again.</summary>
        public bool Background { get; set; }

        public string InitialDirectory { get; set; }

        public int MaximumTraces
        {
            get => maximumTraces;
            set { maximumTraces = value; showMaximumTraces?.Invoke(value); }
        }

        public bool IsLogScale
        {
            get => Graph.LogScale;
            set { Graph.LogScale = value; showLogScale?.Invoke(value); }
        }

        /// <summary>The displayed level unit by name (dBm, dBuV, dBuA).</summary>
        public string YUnit
        {
            get => Graph.LevelUnit.ToString();
            set { Graph.LevelUnit = SpectrumAnalyzerInterfaces.YUnit.ParseOrDefault(value); showYUnit?.Invoke(Graph.LevelUnit); }
        }

        public MultiMarkerSpectrumWindow()
        {
            ClientSize = new Size(900, 600);
            Controls.Add(Graph);
            var file = new ToolStripMenuItem(TextResources.File);
            file.DropDownItems.Add(TextResources.Open, null, (s, e) => OpenMarkers());
            file.DropDownItems.Add(TextResources.Save, null, (s, e) => SaveMarkers(markerFile));
            file.DropDownItems.Add(TextResources.SaveAs, null, (s, e) => SaveMarkers(null));
            file.DropDownItems.Add(new ToolStripSeparator());
            file.DropDownItems.Add(TextResources.Exit, null, (s, e) => Close());
            var image = new ToolStripMenuItem(TextResources.Image);
            image.DropDownItems.Add(TextResources.CopyToClipboard, null, (s, e) => CopyImage());
            image.DropDownItems.Add(TextResources.Save, null, (s, e) => SaveImage());
            menu.Items.AddRange(new ToolStripItem[] { file, image });
            try
            {
                AddWpfParts();
            }
            catch (FileNotFoundException)
            {
                // No WPF here (Mono): the window runs with the graph and the menu.
            }
            menu.Items.Add(TextResources.About, null, (s, e) => ShowAbout());
            Controls.Add(menu);
            MainMenuStrip = menu;
        }

        /// <summary>
        /// Hosts the toolbar and the marker grid and joins them to the graph. In a method of its
        /// own, which throws on being called where the WPF assemblies are missing.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void AddWpfParts()
        {
            var toolBar = new MultiMarkerSpectrumWindowToolBar();
            var grid = new MarkerGrid();
            var units = new List<YUnitType>(SpectrumAnalyzerInterfaces.YUnit.Types);
            units.ForEach(u => toolBar.CmbYUnit.Items.Add(new System.Windows.Controls.ComboBoxItem { Content = u.ToString() }));
            toolBar.NumTargetTraceNumber.Minimum = 1;
            toolBar.NumTargetTraceNumber.Value = 1;
            toolBar.Open += (s, e) => OpenMarkers();
            toolBar.Save += (s, e) => SaveMarkers(markerFile);
            toolBar.SaveAs += (s, e) => SaveMarkers(null);
            toolBar.Exit += (s, e) => Close();
            toolBar.ImageCopy += (s, e) => CopyImage();
            toolBar.ImageSave += (s, e) => SaveImage();
            toolBar.About += (s, e) => ShowAbout();
            toolBar.PeakSearch += (s, e) => Graph.PeakSearch(e.TargetTraceNumber, e.Count);
            toolBar.ChangeXScale += (s, e) => Graph.LogScale = e.Log;
            toolBar.ChangeYUnit += (s, e) => Graph.LevelUnit = e.Unit;
            toolBar.ChangeMarkingTarget += (s, e) => Graph.ActiveTraceNumber = e.TraceNumber;
            Graph.MarkerChanged += (s, e) => grid.SetMarkers(e.Markers);
            grid.MarkerDelete += (s, e) => Graph.MarkerRemoveAt(e.Index);

            var gridHost = new ElementHost { Dock = DockStyle.Right, Width = 320, Child = grid };
            var toolBarHost = new ElementHost { Dock = DockStyle.Top, AutoSize = true, Child = toolBar };
            // Docked right or below the graph; collapsed, only the grid's header stays.
            EventHandler relayout = (s, e) =>
            {
                bool bottom = grid.DockType == MarkerDockType.Bottom;
                gridHost.Dock = bottom ? DockStyle.Bottom : DockStyle.Right;
                if (bottom) gridHost.Height = grid.Expanded ? 200 : MarkerGrid.HeaderHeight;
                else gridHost.Width = grid.Expanded ? 320 : MarkerGrid.HeaderHeight;
            };
            grid.DockTypeChanged += relayout;
            grid.ExpandedChanged += relayout;
            menu.Items.Add(TextResources.DockRight, null, (s, e) => grid.LstDock.SelectedIndex = 0);
            menu.Items.Add(TextResources.DockBottom, null, (s, e) => grid.LstDock.SelectedIndex = 1);

            showLogScale = v => toolBar.TglXScale.IsChecked = v;
            showYUnit = u => toolBar.CmbYUnit.SelectedIndex = units.IndexOf(u);
            showMaximumTraces = n => { toolBar.MaximumTraces = n; grid.SetTraceNumberVisibility(1 < n); };
            showMaximumTraces(maximumTraces);
            Controls.Add(gridHost);
            Controls.Add(toolBarHost);
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (Background && e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                Hide();
            }
            base.OnFormClosing(e);
        }

        private void ShowAbout()
        {
            MessageBox.Show(this, Application.ProductName + " " + Application.ProductVersion, TextResources.About);
        }

        private void OpenMarkers()
        {
            using (var dialog = new OpenFileDialog { Filter = markerFilter, InitialDirectory = InitialDirectory })
            {
                if (dialog.ShowDialog(this) != DialogResult.OK) return;
                if (Graph.MarkerImport(dialog.FileName)) markerFile = dialog.FileName;
                else MessageBox.Show(this, "No markers were read from " + dialog.FileName, Text);
            }
        }

        /// <summary>Writes the markers to path, or to a file the user picks when path is null.</summary>
        private void SaveMarkers(string path)
        {
            if (path == null)
            {
                using (var dialog = new SaveFileDialog { Filter = markerFilter, InitialDirectory = InitialDirectory })
                {
                    if (dialog.ShowDialog(this) != DialogResult.OK) return;
                    path = dialog.FileName;
                }
            }
            if (Graph.MarkerExport(path)) markerFile = path;
            else MessageBox.Show(this, "The markers could not be written to " + path, Text);
        }

        private Bitmap GraphImage()
        {
            var bitmap = new Bitmap(Graph.Width, Graph.Height);
            Graph.DrawToBitmap(bitmap, new Rectangle(Point.Empty, Graph.Size));
            return bitmap;
        }

        private void CopyImage()
        {
            using (var bitmap = GraphImage()) Clipboard.SetImage(bitmap);
        }

        private void SaveImage()
        {
            using (var dialog = new SaveFileDialog { Filter = "PNG image (*.png)|*.png", InitialDirectory = InitialDirectory })
            {
                if (dialog.ShowDialog(this) != DialogResult.OK) return;
                using (var bitmap = GraphImage()) bitmap.Save(dialog.FileName, ImageFormat.Png);
            }
        }
    }
}
