Imports Plugin

Public Class CtlElt400
    Private ReadOnly m_PlugTs As PluginTester = Nothing

    Public Sub New(ByVal Palam As Driver.FieldTesterParameter)
        'コントロールのデフォルトコンストラクター
        InitializeComponent()
        InitControls()
        Me.SetParam(Palam)
    End Sub

    Public Sub New(ByRef plugTs As PluginTester, ByVal Palam As Driver.FieldTesterParameter)
        '元々はこのコンストラクタがなくItestTesterクラスを直接見ていたが外部モジュールのため機能不全になった。単体でも動作するよう新設。

        'コントロールのデフォルトコンストラクター
        InitializeComponent()
        Me.m_PlugTs = plugTs
        InitControls()
        Me.SetParam(Palam)
    End Sub

    Public Sub SetPalam(ByVal Palam As Driver.FieldTesterParameter)
        Me.InitControls()
        Me.SetParam(Palam)
    End Sub

    Public Sub GetPalam(ByRef Palam As Driver.FieldTesterParameter)
        Me.GetParam(Palam)
    End Sub

    ''' <summary>
    ''' コントロールの初期化処理
    ''' 設定項目の更新など
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitControls()
        ' A failed assignment here is skipped and the remaining defaults are still applied.
        ' SetParam has no such guard; its numeric values are clamped to the control limits instead.
        On Error Resume Next

        'Detector設定
        ComboTesterDetector.Items.Clear()
        ComboTesterDetector.Items.AddRange(Driver.FieldTesterParameter.DetectorStr)
        ' Enum values are used as list indexes, so the order of each string array must match its
        ' enum. GetParam casts the indexes back the same way.
        ComboTesterDetector.SelectedIndex = Driver.FieldTesterParameter.DetectorMode.Peak

        'Low cut Freq設定
        ComboTesterLowCutFreq.Items.Clear()
        ComboTesterLowCutFreq.Items.AddRange(Driver.FieldTesterParameter.LowCutFreqStr)
        ComboTesterLowCutFreq.SelectedIndex = Driver.FieldTesterParameter.LowCutFreqType.no

        'Max Hold設定
        ComboTesterMaxHold.Items.Clear()
        ComboTesterMaxHold.Items.AddRange(Driver.FieldTesterParameter.MaxHoldStr)

        ' Entries must be text that Boolean.Parse accepts. SetParam selects by
        ' prm.MaxHold.ToString and GetParam parses the selected text.
        ComboTesterMaxHold.SelectedIndex = 0

        'Max Hold Count設定
        NumericTesterMaxHoldCount.Value = 1

        'Max Hold Interval設定
        NumericTesterMaxHoldInterval.Value = 0.1D

        'Range設定
        ComboTesterRange.Items.Clear()
        ComboTesterRange.Items.AddRange(Driver.FieldTesterParameter.RangeStr)
        ComboTesterRange.SelectedIndex = Driver.FieldTesterParameter.RangeType.no

        'Wait Time設定
        NumericTesterWaitSec.Value = 0

    End Sub

    ''' <summary>
    ''' 機器パラメータ表示処理
    ''' 機器から取得したパラメータをコントロールに表示する処理
    ''' </summary>
    ''' <param name="prm"></param>
    ''' <remarks></remarks>
    Private Sub SetParam(ByVal prm As Driver.FieldTesterParameter)
        'Icnirp 設定
        If Not (IsNothing(m_PlugTs)) Then
            ' When a plugin is given, its ICNIRP year replaces the parameter's year on load and on
            ' save. Without a plugin, the parameter's own year is kept.
            prm.ICNIRP_Year = m_PlugTs.ICNIRP_Year
        End If

        'Operange Mode設定
        ComboTesterOperMode.Items.Clear()
        ComboTesterOperMode.Items.AddRange(prm.OperatingModeStr)
        ' Setting the mode raises its SelectedIndexChanged handler, which overwrites the detector.
        ' The detector is assigned after this line so the stored value wins, as long as the mode
        ' allows it.
        ComboTesterOperMode.SelectedIndex = prm.OperatingMode

        'Detector設定
        ComboTesterDetector.SelectedIndex = prm.Detector

        'Low cut Freq設定
        ComboTesterLowCutFreq.SelectedIndex = prm.LowCutFreq

        'Max Hold設定
        ComboTesterMaxHold.Text = prm.MaxHold.ToString

        'Max Hold Count設定
        SetNumericValue(NumericTesterMaxHoldCount, prm.MaxHoldCount)

        'Max Hold Interval設定
        SetNumericValue(NumericTesterMaxHoldInterval, prm.MaxHoldInterval)

        'Range設定
        ComboTesterRange.SelectedIndex = prm.Range

        'Wait Time設定
        SetNumericValue(NumericTesterWaitSec, prm.WaitSec)

    End Sub

    ''' <summary>
    '''指定されたNumericコントロールに指定された値を設定する処理
    '''Numericコントロールの限界値を超えたときも正常に動作するようにする
    ''' </summary>
    ''' <param name="NumericObj"></param>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    Private Sub SetNumericValue(ByVal NumericObj As NumericUpDown, ByVal Value As Double)
        ' Clamps to the control's limits. For the interval (0.1 to 10), 12.5 becomes 10 and 0
        ' becomes 0.1.
        If Value < Convert.ToDouble(NumericObj.Minimum) Then
            Value = Convert.ToDouble(NumericObj.Minimum)
        End If
        If Convert.ToDouble(NumericObj.Maximum) < Value Then
            Value = Convert.ToDouble(NumericObj.Maximum)
        End If
        NumericObj.Value = Value

    End Sub

    ''' <summary>
    ''' 機器への設定パラメータ取得処理
    ''' コントロールに設定されている値をパラメータとして設定する処理
    ''' </summary>
    ''' <param name="prm"></param>
    ''' <remarks></remarks>
    Private Sub GetParam(ByRef prm As Driver.FieldTesterParameter)
        'Icnirp 設定
        If Not (IsNothing(m_PlugTs)) Then
            prm.ICNIRP_Year = m_PlugTs.ICNIRP_Year
        End If

        'Operange Mode設定
        prm.OperatingMode = CType(ComboTesterOperMode.SelectedIndex, Driver.FieldTesterParameter.OperatingModeType)

        'Detector設定
        prm.Detector = CType(ComboTesterDetector.SelectedIndex, Driver.FieldTesterParameter.DetectorMode)

        'Low cut Freq設定
        prm.LowCutFreq = CType(ComboTesterLowCutFreq.SelectedIndex, Driver.FieldTesterParameter.LowCutFreqType)

        'Max Hold設定
        prm.MaxHold = Boolean.Parse((ComboTesterMaxHold.Text))

        'Max Hold Count設定
        prm.MaxHoldCount = Convert.ToInt32(NumericTesterMaxHoldCount.Value)

        'Max Hold Interval設定
        prm.MaxHoldInterval = CType(NumericTesterMaxHoldInterval.Value, Double)

        'Range設定
        prm.Range = CType(ComboTesterRange.SelectedIndex, Driver.FieldTesterParameter.RangeType)

        'Wait Time設定
        prm.WaitSec = CType(NumericTesterWaitSec.Value, Double)

        'B1032 with FLS120('Detector' is hot item)
        If ComboTesterMaxHold.Visible = False Then
            '不可視のコントロールからの設定を却下
            prm.MaxHold = False
            ' These match the defaults in InitControls, so keep both in step.
            prm.MaxHoldCount = 1
            prm.MaxHoldInterval = 0.1
            prm.WaitSec = 0
        End If
    End Sub


#Region " その他の関数と処理 "
    Private Sub ComboTesterOperMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboTesterOperMode.SelectedIndexChanged
        ' Modes 0 and 1 pair with detector index 0, and higher modes with index 1. Any mode change
        ' resets the detector to that default.
        If ComboTesterOperMode.SelectedIndex <= 1 Then
            ComboTesterDetector.SelectedIndex = 0
        Else
            ComboTesterDetector.SelectedIndex = 1
        End If
    End Sub

    Private Sub ComboTesterDetector_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboTesterDetector.SelectedIndexChanged
        ' This blocks detector index 0 when the mode index is above 1. The reassignment re-enters
        ' this handler once, and then finds index 1 and stops.
        If ComboTesterOperMode.SelectedIndex > 1 Then
            If ComboTesterDetector.SelectedIndex = 0 Then
                ComboTesterDetector.SelectedIndex = 1
            End If
        End If
    End Sub
#End Region


End Class
