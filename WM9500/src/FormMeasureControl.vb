''' <summary>
''' Dialog that shows and edits a MeasureControlInfo handed in by the caller. The constructor keeps
''' that object, sets the numeric input ranges and loads the check boxes and labels from it. OK
''' writes the three check box states back into the object and closes with OK, while Cancel closes
''' without writing. The LED group box is enabled only while LED-off mode is checked.
''' </summary>
Public Class FormMeasureControl

    Private ReadOnly MeasureCtrl As New MeasureControlInfo

    Public Sub New(ByRef Info As MeasureControlInfo)
        InitializeComponent()

        MeasureCtrl = Info

        NumericExposure.Minimum = 1
        NumericExposure.Maximum = 7500
        NumericThreshold.Minimum = 0
        NumericThreshold.Maximum = 255
        NumericIntensity.Minimum = 0
        NumericIntensity.Maximum = 15
        SetValues()
    End Sub

    Private Sub SetValues()
        CheckBoxMeasUntrackable.Checked = MeasureCtrl.MeasureAtUntrackable
        CheckBoxSwitchTriggerMode.Checked = MeasureCtrl.SwitchTriggerMode

        CheckBoxLedOffMode.Checked = MeasureCtrl.LedOffMode
        LabelWaitTimeAfterLedOff.Text = MeasureCtrl.WaitTimeAfterLedOff.ToString()
        LabelDetectTimeAfterLedOn.Text = MeasureCtrl.DetectTimeAfterLedOn.ToString()
        ' Applied here because CheckedChanged fires only when the value changes, so a load that
        ' leaves the box unchanged would leave the group's state stale.
        LedControlsEnabled(CheckBoxLedOffMode.Checked)
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        MeasureCtrl.MeasureAtUntrackable = CheckBoxMeasUntrackable.Checked
        MeasureCtrl.SwitchTriggerMode = CheckBoxSwitchTriggerMode.Checked

        ' The wait and detect times appear only as labels, so nothing is written back for them.
        MeasureCtrl.LedOffMode = CheckBoxLedOffMode.Checked

        DialogResult = DialogResult.OK
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub LedControlsEnabled(enabled As Boolean)
        GroupBoxLedControls.Enabled = enabled
    End Sub

    Private Sub CheckBoxLedControl_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxLedOffMode.CheckedChanged
        LedControlsEnabled(CheckBoxLedOffMode.Checked)
    End Sub

    Private Sub ButtonSetDefault_Click(sender As Object, e As EventArgs) Handles ButtonSetDefault.Click
        ' A nonzero result from Read(False) leads to SetDefault; in both cases the controls are
        ' then reloaded from the object.
        If (MeasureCtrl.Read(False) <> 0) Then
            MeasureCtrl.SetDefault()
        End If
        SetValues()
    End Sub


End Class
