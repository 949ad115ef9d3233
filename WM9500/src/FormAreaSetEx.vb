''' <summary>
''' Edits the extended area (AreaInfo.ExArea): the X/Y/Z ranges with their pitch and check range,
''' and the angle check. "Get angle" takes the probe's present angle from the stereo camera as the
''' reference angle.
''' </summary>
Public Class FormAreaSetEx
    Public Property PlugStereoCam As PluginStereoCamera
    Public Property PlugDio As PluginDio

    ''' <summary>
    ''' Holds a copy of the area passed to SetData. GetData starts from it, so any AreaInfo fields
    ''' this dialog does not show are returned unchanged.
    ''' </summary>
    Private AreaValue As New AreaInfo

    Public Sub SetData(ByVal area As AreaInfo)
        ' The area is copied, so edits stay inside the dialog until the caller reads GetData.
        AreaValue.CopyFrom(area)
        With AreaValue.ExArea
            CheckExAreaEffect.Checked = .ExAreaEffect
            TextXStart.Value = .mXStart
            TextXStop.Value = .mXStop
            TextXPitch.Value = .mXPitch
            TextXCheckR.Value = .mXCheckR
            TextYStart.Value = .mYStart
            TextYStop.Value = .mYStop
            TextYPitch.Value = .mYPitch
            TextYCheckR.Value = .mYCheckR
            TextZStart.Value = .mZStart
            TextZStop.Value = .mZStop
            TextZPitch.Value = .mZPitch
            TextZCheckR.Value = .mZCheckR
            CheckAngleCheck.Checked = .AngleCheck
            TextAnglePitch.Value = .Angle.Pitch
            TextAngleYaw.Value = .Angle.Yaw
            TextAngleRoll.Value = .Angle.Roll
            TextRangePitch.Value = .AgCheckR.Pitch
            TextRangeYaw.Value = .AgCheckR.Yaw
            TextRangeRoll.Value = .AgCheckR.Roll
        End With
    End Sub

    ''' <summary>
    ''' The area given to SetData with the dialog's extended-area values.
    ''' </summary>
    Public Function GetData() As AreaInfo
        ' A new AreaInfo is built on each call, so the result is separate from both AreaValue and
        ' the caller's original.
        Dim area As New AreaInfo
        area.CopyFrom(AreaValue)
        With area.ExArea
            .ExAreaEffect = CheckExAreaEffect.Checked
            .mXStart = TextXStart.Value
            .mXStop = TextXStop.Value
            .mXPitch = TextXPitch.Value
            .mXCheckR = TextXCheckR.Value
            .mYStart = TextYStart.Value
            .mYStop = TextYStop.Value
            .mYPitch = TextYPitch.Value
            .mYCheckR = TextYCheckR.Value
            .mZStart = TextZStart.Value
            .mZStop = TextZStop.Value
            .mZPitch = TextZPitch.Value
            .mZCheckR = TextZCheckR.Value
            .AngleCheck = CheckAngleCheck.Checked
            .Angle.Pitch = TextAnglePitch.Value
            .Angle.Yaw = TextAngleYaw.Value
            .Angle.Roll = TextAngleRoll.Value
            .AgCheckR.Pitch = TextRangePitch.Value
            .AgCheckR.Yaw = TextRangeYaw.Value
            .AgCheckR.Roll = TextRangeRoll.Value
        End With
        Return area
    End Function

    ''' <summary>
    ''' Setting the check boxes in SetData raises CheckedChanged only if their value changes, so
    ''' Load applies the enable state once more.
    ''' </summary>
    Private Sub FormAreaSetEx_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetEnable()
    End Sub

    Private Sub Check_CheckedChanged(sender As Object, e As EventArgs) Handles CheckExAreaEffect.CheckedChanged, CheckAngleCheck.CheckedChanged
        SetEnable()
    End Sub

    Private Sub SetEnable()
        Dim ex As Boolean = CheckExAreaEffect.Checked
        ' The angle fields need both boxes checked. For example, extended area on and angle check
        ' off leaves the range fields enabled but the angle fields disabled.
        Dim ag As Boolean = ex AndAlso CheckAngleCheck.Checked
        ' The extended-area box first enables every NumericTextBox among the form's own controls.
        ' The loop below then overrides that for the six angle boxes.
        For Each c As Control In Controls
            If TypeOf c Is NumericTextBox Then c.Enabled = ex
        Next
        CheckAngleCheck.Enabled = ex
        For Each c As Control In {TextAnglePitch, TextAngleYaw, TextAngleRoll, TextRangePitch, TextRangeYaw, TextRangeRoll}
            c.Enabled = ag
        Next
        ' Get angle also needs the stereo camera to be set and open.
        ButtonGetAngle.Enabled = ag AndAlso PlugStereoCam IsNot Nothing AndAlso PlugStereoCam.IsOpen
    End Sub

    Private Sub ButtonGetAngle_Click(sender As Object, e As EventArgs) Handles ButtonGetAngle.Click
        Dim x, y, z As Double
        Dim angle As New Direction
        ' Zero means the measurement succeeded. Only the angle is used and x, y, z are ignored; on
        ' failure the fields keep their values.
        If PlugStereoCam.Measure6(x, y, z, angle) = 0 Then
            TextAnglePitch.Value = angle.Pitch
            TextAngleYaw.Value = angle.Yaw
            TextAngleRoll.Value = angle.Roll
        Else
            Beep()
        End If
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        ' Typed text that was not yet validated is taken before the values are read.
        Me.ValidateChildren()
        ' OK tells the caller that GetData holds the accepted values.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
