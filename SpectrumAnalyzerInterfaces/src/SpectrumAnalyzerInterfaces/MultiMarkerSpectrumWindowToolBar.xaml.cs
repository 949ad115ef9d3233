/*
 * Turns clicks, toggles, selections and value changes on the toolbar's XAML controls into plain
 * .NET events that a hosting window subscribes to, so the window never handles those controls
 * directly. Each private listener first checks that the sender is the expected named control, then
 * builds an argument object from the current control state and passes it to a protected virtual On
 * method, which raises the matching public event only when a handler is attached. The numeric
 * trace selector is shared state: its current value feeds both peak-search requests and
 * marking-target changes, and MaximumTraces sets its upper bound. InitializeComponent in the
 * constructor must run before any named control is touched.
 */
using System.Windows;
using System.Windows.Controls;

namespace SpectrumAnalyzerInterfaces
{
  /// <summary>
  /// MultiMarkerSpectrumWindowToolBar.xaml の相互作用ロジック
  /// </summary>
  public partial class MultiMarkerSpectrumWindowToolBar : System.Windows.Controls.UserControl
  {
    #region Events

    #region Open
    //--------
    /// <summary>
    /// Openボタンがクリックされたときに発生するイベントです。
    /// </summary>
    public event System.EventHandler Open;
    //--------
    #endregion

    #region Save
    //--------
    /// <summary>
    /// Saveボタンがクリックされたときに発生するイベントです。
    /// </summary>
    public event System.EventHandler Save;
    //--------
    #endregion

    #region SaveAs
    //--------
    /// <summary>
    /// SaveAsボタンがクリックされたときに発生するイベントです。
    /// </summary>
    public event System.EventHandler SaveAs;
    //--------
    #endregion

    #region Exit
    //--------
    /// <summary>
    /// Exitボタンがクリックされたときに発生するイベントです。
    /// </summary>
    public event System.EventHandler Exit;
    //--------
    #endregion

    #region ImageCopy
    //--------
    /// <summary>
    /// ImageCopyボタンがクリックされたときに発生するイベントです。
    /// </summary>
    public event System.EventHandler ImageCopy;
    //--------
    #endregion

    #region ImageSave
    //--------
    /// <summary>
    /// ImageSaveボタンがクリックされたときに発生するイベントです。
    /// </summary>
    public event System.EventHandler ImageSave;
    //--------
    #endregion

    #region About
    //--------
    /// <summary>
    /// Aboutボタンがクリックされたときに発生するイベントです。
    /// </summary>
    public event System.EventHandler About;
    //--------
    #endregion

    #region PeakSearch
    //--------
    /// <summary>
    /// PeakSearchボタンがクリックされたときに発生するイベントです。
    /// </summary>
    public event System.EventHandler<PeakSearchEventArgs> PeakSearch;
    //--------
    #endregion

    #region ChangeYUnit
    //--------
    /// <summary>
    /// 表示単位が変更された際に発生するイベントです。
    /// </summary>
    public event System.EventHandler<ChangeYUnitEventArgs> ChangeYUnit;
    //--------
    #endregion

    #region ChangeXScale
    //--------
    /// <summary>
    /// X軸スケールが変更された際に発生するイベントです。
    /// </summary>
    public event System.EventHandler<ChangeXScaleEventArgs> ChangeXScale;
    //--------
    #endregion

    #region ChangeMarkingTarget
    //--------
    /// <summary>
    /// マーキング対象が変更された際に発生するイベントです。
    /// </summary>
    public event System.EventHandler<ChangeMarkingTargetEventArgs> ChangeMarkingTarget;
    //--------
    #endregion

    #endregion

    #region EventInvokers

    #region OnOpen
    //--------
    /// <summary>
    /// Openボタンがクリックされたときに発生します。
    /// </summary>
    /// <param name="e">イベントデータを格納しているSystem.EventArgs。</param>
    protected virtual void OnOpen(System.EventArgs e)
    {
      // The null-conditional call reads the delegate once and skips the call when nothing is
      // subscribed; because the method is virtual, a derived toolbar can override it to act before
      // raising Open, or to not raise it at all.
      this.Open?.Invoke(this, e);
    }
    //--------
    #endregion

    #region OnSave
    //--------
    /// <summary>
    /// Saveボタンがクリックされたときに発生します。
    /// </summary>
    /// <param name="e">イベントデータを格納しているSystem.EventArgs。</param>
    protected virtual void OnSave(System.EventArgs e)
    {
      // Same pattern as OnOpen: with no subscriber, a Save click is silently dropped.
      this.Save?.Invoke(this, e);
    }
    //--------
    #endregion

    #region OnSaveAs
    //--------
    /// <summary>
    /// SaveAsボタンがクリックされたときに発生します。
    /// </summary>
    /// <param name="e">イベントデータを格納しているSystem.EventArgs。</param>
    protected virtual void OnSaveAs(System.EventArgs e)
    {
      // With no subscriber, SaveAs does nothing.
      this.SaveAs?.Invoke(this, e);
    }
    //--------
    #endregion

    #region OnExit
    //--------
    /// <summary>
    /// Exitボタンがクリックされたときに発生します。
    /// </summary>
    /// <param name="e">イベントデータを格納しているSystem.EventArgs。</param>
    protected virtual void OnExit(System.EventArgs e)
    {
      // The toolbar itself closes nothing; any exit behaviour belongs entirely to the subscriber.
      this.Exit?.Invoke(this, e);
    }
    //--------
    #endregion

    #region OnImageCopy
    //--------
    /// <summary>
    /// ImageCopyボタンがクリックされたときに発生します。
    /// </summary>
    /// <param name="e">イベントデータを格納しているSystem.EventArgs。</param>
    protected virtual void OnImageCopy(System.EventArgs e)
    {
      // The toolbar has no image logic of its own; copying is left to whoever handles ImageCopy.
      this.ImageCopy?.Invoke(this, e);
    }
    //--------
    #endregion

    #region OnImageSave
    //--------
    /// <summary>
    /// ImageSaveボタンがクリックされたときに発生します。
    /// </summary>
    /// <param name="e">イベントデータを格納しているSystem.EventArgs。</param>
    protected virtual void OnImageSave(System.EventArgs e)
    {
      // As with ImageCopy, saving the image is done by the subscriber, not here.
      this.ImageSave?.Invoke(this, e);
    }
    //--------
    #endregion

    #region OnAbout
    //--------
    /// <summary>
    /// Aboutボタンがクリックされたときに発生します。
    /// </summary>
    /// <param name="e">イベントデータを格納しているSystem.EventArgs。</param>
    protected virtual void OnAbout(System.EventArgs e)
    {
      // With no subscriber, About does nothing.
      this.About?.Invoke(this, e);
    }
    //--------
    #endregion

    #region OnPeakSearch
    //--------
    /// <summary>
    /// PeakSearchボタンがクリックされたときに発生します。
    /// </summary>
    /// <param name="e">イベントデータを格納しているPeakSearchEventArgs。</param>
    protected virtual void OnPeakSearch(PeakSearchEventArgs e)
    {
      // Both the single-peak and the top-10 buttons funnel through here, differing only in the
      // peak count stored in the args.
      if (this.PeakSearch != null)
      {
        this.PeakSearch(this, e);
      }
    }
    //--------
    #endregion

    #region OnChangeXScale
    //--------
    /// <summary>
    /// X軸スケールが変更された際に発生します。
    /// </summary>
    /// <param name="e">イベントデータを格納しているChangeXScaleEventArgs。</param>
    protected virtual void OnChangeXScale(ChangeXScaleEventArgs e)
    {
      // The args carry the new log or linear choice as a single boolean.
      if (this.ChangeXScale != null)
      {
        this.ChangeXScale(this, e);
      }
    }
    //--------
    #endregion

    #region OnChangeYUnit
    //--------
    /// <summary>
    /// 表示単位が変更された際に発生します。
    /// </summary>
    /// <param name="e">イベントデータを格納しているChangeYUnitEventArgs。</param>
    protected virtual void OnChangeYUnit(ChangeYUnitEventArgs e)
    {
      // Raised only when the combo selection resolved to a ComboBoxItem, so subscribers always
      // receive a parsed unit value.
      if (this.ChangeYUnit != null)
      {
        this.ChangeYUnit(this, e);
      }
    }
    //--------
    #endregion

    #region OnChangeMarkingTarget
    //--------
    /// <summary>
    /// マーキング対象が変更された際に発生します。
    /// </summary>
    /// <param name="e">イベントデータを格納しているChangeMarkingTargetEventArgs。</param>
    protected virtual void OnChangeMarkingTarget(ChangeMarkingTargetEventArgs e)
    {
      // The args hold the selector's trace number, the same number later peak searches will use.
      if (this.ChangeMarkingTarget != null)
      {
        this.ChangeMarkingTarget(this, e);
      }
    }
    //--------
    #endregion

    #endregion

    #region EventListeners

    #region MenuOpen_Click
    //--------
    /// <summary>
    /// Openボタンがクリックされたときのイベントリスナです。
    /// </summary>
    /// <param name="sender">イベントのソースです。</param>
    /// <param name="e">イベントデータを格納しているRoutedEventArgs。</param>
    private void MenuOpen_Click(object sender, System.Windows.RoutedEventArgs e)
    {
      // Returns without raising anything if this handler has been attached to any element other
      // than MenuOpen.
      if (sender!=this.MenuOpen)
      {
        return;
      }
      // EventArgs.Empty is passed because Open carries no data.
      this.OnOpen(System.EventArgs.Empty);
    }
    //--------
    #endregion

    #region MenuSave_Click
    //--------
    /// <summary>
    /// Saveボタンがクリックされたときのイベントリスナです。
    /// </summary>
    /// <param name="sender">イベントのソースです。</param>
    /// <param name="e">イベントデータを格納しているRoutedEventArgs。</param>
    private void MenuSave_Click(object sender, System.Windows.RoutedEventArgs e)
    {
      // Same sender guard as MenuOpen_Click, keyed to MenuSave.
      if (sender!=this.MenuSave)
      {
        return;
      }
      this.OnSave(System.EventArgs.Empty);
    }
    //--------
    #endregion

    #region MenuSaveAs_Click
    //--------
    /// <summary>
    /// SaveAsボタンがクリックされたときのイベントリスナです。
    /// </summary>
    /// <param name="sender">イベントのソースです。</param>
    /// <param name="e">イベントデータを格納しているRoutedEventArgs。</param>
    private void MenuSaveAs_Click(object sender, System.Windows.RoutedEventArgs e)
    {
      // Guards against being attached to any control other than MenuSaveAs.
      if (sender!=this.MenuSaveAs)
      {
        return;
      }
      this.OnSaveAs(System.EventArgs.Empty);
    }
    //--------
    #endregion

    #region MenuExit_Click
    //--------
    /// <summary>
    /// Exitボタンがクリックされたときのイベントリスナです。
    /// </summary>
    /// <param name="sender">イベントのソースです。</param>
    /// <param name="e">イベントデータを格納しているRoutedEventArgs。</param>
    private void MenuExit_Click(object sender, System.Windows.RoutedEventArgs e)
    {
      // Guards against being attached to any control other than MenuExit.
      if (sender!=this.MenuExit)
      {
        return;
      }
      this.OnExit(System.EventArgs.Empty);
    }
    //--------
    #endregion

    #region MenuAbout_Click
    //--------
    /// <summary>
    /// Aboutボタンがクリックされたときのイベントリスナです。
    /// </summary>
    /// <param name="sender">イベントのソースです。</param>
    /// <param name="e">イベントデータを格納しているRoutedEventArgs。</param>
    private void MenuAbout_Click(object sender, System.Windows.RoutedEventArgs e)
    {
      // Guards against being attached to any control other than MenuAbout.
      if (sender!=this.MenuAbout)
      {
        return;
      }
      this.OnAbout(System.EventArgs.Empty);
    }
    //--------
    #endregion

    #region BtnPeakSearch_Click
    //--------
    /// <summary>
    /// PeakSearchボタンがクリックされたときのイベントリスナです。
    /// </summary>
    /// <param name="sender">イベントのソースです。</param>
    /// <param name="e">イベントデータを格納しているRoutedEventArgs。</param>
    private void BtnPeakSearch_Click(object sender, System.Windows.RoutedEventArgs e)
    {
      if (sender!=this.BtnPeakSearch)
      {
        return;
      }
      // The trace number is read from the selector at click time and 1 requests a single peak;
      // with the selector at 3, subscribers receive trace 3 and count 1.
      this.OnPeakSearch(new PeakSearchEventArgs(this.NumTargetTraceNumber.Value, 1));
    }
    //--------
    #endregion

    #region BtnTop10Peak_Click
    //--------
    /// <summary>
    /// Top10Peakボタンがクリックされたときのイベントリスナです。
    /// </summary>
    /// <param name="sender">イベントのソースです。</param>
    /// <param name="e">イベントデータを格納しているRoutedEventArgs。</param>
    private void BtnTop10Peak_Click(object sender, System.Windows.RoutedEventArgs e)
    {
      if (sender!=this.BtnTop10Peak)
      {
        return;
      }
      // Same as the single-peak button but with a count of 10, so with trace 2 selected the args
      // carry 2 and 10.
      this.OnPeakSearch(new PeakSearchEventArgs(this.NumTargetTraceNumber.Value, 10));
    }
    //--------
    #endregion

    #region TglXScale_Checked
    //--------
    /// <summary>
    /// X軸スケールボタンの状態が変化した際のイベントリスナです。
    /// </summary>
    /// <param name="sender">イベントのソースです。</param>
    /// <param name="e">イベントデータを格納しているRoutedEventArgs。</param>
    private void TglXScale_Checked(object sender, System.Windows.RoutedEventArgs e)
    {
      if (sender!=this.TglXScale)
      {
        return;
      }
      // IsChecked is a nullable bool; GetValueOrDefault maps both false and the indeterminate null
      // to false, so Log is true only when the toggle is actually checked.
      var args = new ChangeXScaleEventArgs()
      {
        Log = this.TglXScale.IsChecked.GetValueOrDefault(),
      };
      this.OnChangeXScale(args);
    }
    //--------
    #endregion

    #region CmbYUnit_SelectionChanged
    //--------
    /// <summary>
    /// Y軸表示単位選択が変更された際のイベントリスナです。
    /// </summary>
    /// <param name="sender">イベントのソースです。</param>
    /// <param name="e">イベントデータを格納しているSelectionChangedEventArgs。</param>
    private void CmbYUnit_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
    {
      if (sender!=this.CmbYUnit)
      {
        return;
      }
      // A cleared selection (null) or an item that is not a ComboBoxItem raises nothing, and the
      // displayed unit stays as it was.
      if (this.CmbYUnit.SelectedItem is System.Windows.Controls.ComboBoxItem item)
      {
        // The unit comes from the item's displayed content text, so renaming a combo item's label
        // in XAML changes what is parsed here.
        YUnitType value = YUnit.ParseOrDefault((item as System.Windows.Controls.ComboBoxItem).Content.ToString());
        OnChangeYUnit(new ChangeYUnitEventArgs()
        {
          Unit = value,
        });
      }
    }
    //--------
    #endregion

    #region NumTargetTraceNumber_ValueChanged
    //--------
    /// <summary>
    /// マーキング対象の値が変化した際のイベントリスナです。
    /// </summary>
    /// <param name="sender">イベントのソースです。</param>
    /// <param name="e">イベントデータを格納しているRoutedPropertyChangedEventArgs。</param>
    private void NumTargetTraceNumber_ValueChanged(object sender, System.Windows.RoutedPropertyChangedEventArgs<int> e)
    {
      if (sender!=this.NumTargetTraceNumber)
      {
        return;
      }
      // Uses the control's Value property rather than the event's NewValue.
      OnChangeMarkingTarget(new ChangeMarkingTargetEventArgs(this.NumTargetTraceNumber.Value));
    }
    //--------
    #endregion

    #region MenuImageCopy_Click
    //--------
    /// <summary>
    /// ImageCopyメニューがクリックされた際のイベントハンドラです。
    /// </summary>
    /// <param name="sender">イベントのソースです。</param>
    /// <param name="e">イベントデータを格納しているRoutedEventArgs。</param>
    private void MenuImageCopy_Click(object sender, System.Windows.RoutedEventArgs e)
    {
      // Guards against being attached to any control other than MenuImageCopy.
      if (sender!=this.MenuImageCopy)
      {
        return;
      }
      // ImageCopy carries no data, so EventArgs.Empty is used.
      this.OnImageCopy(System.EventArgs.Empty);
    }
    //--------
    #endregion

    #region MenuImageSave_Click
    //--------
    /// <summary>
    /// ImageSaveメニューがクリックされた際のイベントハンドラです。
    /// </summary>
    /// <param name="sender">イベントのソースです。</param>
    /// <param name="e">イベントデータを格納しているRoutedEventArgs。</param>
    private void MenuImageSave_Click(object sender, System.Windows.RoutedEventArgs e)
    {
      // Guards against being attached to any control other than MenuImageSave.
      if (sender!=this.MenuImageSave)
      {
        return;
      }
      // ImageSave carries no data, so EventArgs.Empty is used.
      this.OnImageSave(System.EventArgs.Empty);
    }
    //--------
    #endregion

    #endregion

    #region Properties

    #region MaximumTraces
    //--------
    /// <summary>
    /// 最大トレース数を取得または設定して、マーキング対象の選択肢を更新します。
    /// (ゼロ以下である場合は対象外とし、変更しない。)
    /// </summary>
    public int MaximumTraces
    {
      get
      {
        // Reads straight from the selector, so after a rejected set the getter still returns the
        // previous maximum.
        return this.NumTargetTraceNumber.Maximum;
      }
      set
      {
        // Zero or negative values are ignored entirely: neither the maximum nor the group's
        // visibility changes.
        if (0 < value)
        {
          this.NumTargetTraceNumber.Maximum = value;
          // The trace group is shown only when there is more than one trace to choose from: 4
          // gives Visible, 1 gives Hidden. Hidden, unlike Collapsed, keeps the group's layout
          // space, so the rest of the toolbar does not shift.
          this.TargetTraceGroup.Visibility = (1 < value ? System.Windows.Visibility.Visible : System.Windows.Visibility.Hidden);
        }
      }
    }
    //--------
    #endregion

    #endregion

    #region Constructors
    //--------
    /// <summary>
    /// スペクトラム表示ウィンドウツールバー用のクラスのインスタンスを初期化します。
    /// </summary>
    //--------
    public MultiMarkerSpectrumWindowToolBar()
    {
      // Loads the XAML and assigns the named control fields; MaximumTraces and every sender check
      // depend on those fields, which stay null until this call completes.
      this.InitializeComponent();
    }
    //--------
    #endregion
  }
}
