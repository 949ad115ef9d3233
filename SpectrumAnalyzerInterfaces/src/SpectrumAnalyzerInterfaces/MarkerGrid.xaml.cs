/*
 * A WPF control showing marker rows in a data grid. It lets the user delete a row, collapse or
 * expand the panel, and choose docking at the right or bottom. Each user action updates the public
 * state, raises the matching event, and then calls ChangeControlLayout. That method repositions
 * and rotates CZone and TglExpand and shows or hides the grid; it also runs on every resize. The
 * control never removes items itself: a deletion is only reported through MarkerDelete with the
 * row index.
 */
using MaterialDesignThemes.Wpf;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace SpectrumAnalyzerInterfaces
{
    /// <summary>
    /// MarkerGrid.xaml の相互作用ロジック
    /// </summary>
    public partial class MarkerGrid : UserControl
    {
        #region Settings
        public const int HeaderHeight = 50;
        #endregion

        #region Events
        public event EventHandler<MarkerDeleteEventArgs> MarkerDelete;
        public event EventHandler ExpandedChanged;
        public event EventHandler DockTypeChanged;
        #endregion

        #region Variables
        public MarkerDockType DockType { get; protected set; }

        public bool Expanded { get; protected set; } = true;

        #endregion

        #region Constructors
        public MarkerGrid()
        {
            InitializeComponent();
        }
        #endregion

        #region Delegate methods
        /// <summary>
        /// List&lt;T&gt; raises no change notifications, so rows added to the same list later do
        /// not appear. Passing a new collection (Create always returns one) refreshes the grid.
        /// </summary>
        public void SetMarkers(DisplayMarkerInfoCollection obj)
        {
            Grd.ItemsSource = obj;
        }

        public void SetTraceNumberVisibility(bool value)
        {
            TraceColumn.Visibility = value ? Visibility.Visible : Visibility.Hidden;
        }
        #endregion

        #region Event handlers
        /// <summary>
        /// Zone width is copied from ActualWidth or ActualHeight, so the layout must be recomputed
        /// on each resize.
        /// </summary>
        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            ChangeControlLayout();
        }
        #endregion

        #region Internal event invokers
        protected virtual void OnMarkerDelete(MarkerDeleteEventArgs e)
        {
            MarkerDelete?.Invoke(this, e);
        }

        protected virtual void OnDockTypeChanged(EventArgs e)
        {
            DockTypeChanged?.Invoke(this, e);
        }

        protected virtual void OnExpandedChanged(EventArgs e)
        {
            ExpandedChanged?.Invoke(this, e);
        }

        #endregion

        #region XAML event handlers
        private void BtnDelete_Click(object sender, RoutedEventArgs e)
        {
            // Uses the focused row (CurrentItem). With no current row, or a missing grid, the
            // index is -1 and no event is raised.
            var index = Grd?.Items?.IndexOf(Grd.CurrentItem) ?? -1;
            if (index < 0)
            {
                return;
            }
            OnMarkerDelete(new MarkerDeleteEventArgs { Index = index });
        }

        private void TglExpand_Click(object sender, RoutedEventArgs e)
        {
            // The extra sender check limits the handler to clicks on the expand toggle itself.
            if (sender == TglExpand)
            {
                // An indeterminate toggle (null) counts as collapsed.
                this.Expanded = TglExpand.IsChecked ?? false;
                OnExpandedChanged(EventArgs.Empty);
                ChangeControlLayout();
            }
        }

        private void LstDock_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (sender == LstDock)
            {
                // Index 0 selects Right and 1 selects Bottom; any other value, including -1 for no
                // selection, falls back to Right.
                this.DockType = LstDock.SelectedIndex switch
                {
                    0 => MarkerDockType.Right,
                    1 => MarkerDockType.Bottom,
                    _ => MarkerDockType.Right,
                };
                OnDockTypeChanged(EventArgs.Empty);
                ChangeControlLayout();
            }
        }
        #endregion

        #region Private methods
        /// <summary>
        /// Returns false and changes nothing if a named element does not exist yet or DockType is
        /// neither Right nor Bottom; otherwise applies the layout and returns true.
        /// </summary>
        private bool ChangeControlLayout()
        {
            var grid = this.Grd;
            var zone = this.CZone;
            var tgle = this.TglExpand;
            if (grid == null || zone == null || tgle == null)
            {
                return false;
            }

            // レイアウトに必要な数値
            var row = 0;
            // The defaults describe the right-docked, expanded layout: zone at row 0, column 1,
            // unrotated, with the toggle turned 180 degrees.
            var col = 1;
            var rotZone = 0;
            var rotBtn = 180;
            var exchange = false;
            switch (DockType)
            {
                case MarkerDockType.Right:
                    // Right-docked and collapsed, the zone moves to row 1, column 0 and turns 90
                    // degrees. Because its axes are swapped, its width is taken from the control's
                    // height.
                    if (this.Expanded == false)
                    {
                        row = 1;
                        col = 0;
                        exchange = true;
                        rotZone = 90;
                    }
                    break;
                case MarkerDockType.Bottom:
                    // Bottom-docked keeps the zone in place; only the toggle turns, to -90 when
                    // expanded, and stays at 180 when collapsed.
                    if (this.Expanded)
                    {
                        rotBtn = -90;
                    }
                    break;
                default:
                    return false;
            }

            // レイアウトに必要な項目を変更
            zone.SetValue(Grid.RowProperty, row);
            zone.SetValue(Grid.ColumnProperty, col);
            zone.LayoutTransform = new RotateTransform(rotZone);
            // Example: a 300×600 control docked right and collapsed gives the rotated zone a width
            // of 600; otherwise the width would be 300.
            zone.Width = exchange ? this.ActualHeight : this.ActualWidth;
            tgle.LayoutTransform = new RotateTransform(rotBtn);

            // 展開状態を反映
            grid.Visibility = this.Expanded ? Visibility.Visible : Visibility.Collapsed;

            return true;
        }
        #endregion
    }
}
