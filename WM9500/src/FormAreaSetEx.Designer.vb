<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAreaSetEx
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CheckExAreaEffect = New System.Windows.Forms.CheckBox()
        Me.LabelHead1 = New System.Windows.Forms.Label()
        Me.LabelHead2 = New System.Windows.Forms.Label()
        Me.LabelHead3 = New System.Windows.Forms.Label()
        Me.LabelHead4 = New System.Windows.Forms.Label()
        Me.LabelUnitMm = New System.Windows.Forms.Label()
        Me.LabelX = New System.Windows.Forms.Label()
        Me.TextXStart = New NumericTextBox()
        Me.TextXStop = New NumericTextBox()
        Me.TextXPitch = New NumericTextBox()
        Me.TextXCheckR = New NumericTextBox()
        Me.LabelY = New System.Windows.Forms.Label()
        Me.TextYStart = New NumericTextBox()
        Me.TextYStop = New NumericTextBox()
        Me.TextYPitch = New NumericTextBox()
        Me.TextYCheckR = New NumericTextBox()
        Me.LabelZ = New System.Windows.Forms.Label()
        Me.TextZStart = New NumericTextBox()
        Me.TextZStop = New NumericTextBox()
        Me.TextZPitch = New NumericTextBox()
        Me.TextZCheckR = New NumericTextBox()
        Me.CheckAngleCheck = New System.Windows.Forms.CheckBox()
        Me.LabelHeadAngle = New System.Windows.Forms.Label()
        Me.LabelHeadRange = New System.Windows.Forms.Label()
        Me.LabelUnitDeg = New System.Windows.Forms.Label()
        Me.LabelPitch = New System.Windows.Forms.Label()
        Me.TextAnglePitch = New NumericTextBox()
        Me.TextRangePitch = New NumericTextBox()
        Me.LabelYaw = New System.Windows.Forms.Label()
        Me.TextAngleYaw = New NumericTextBox()
        Me.TextRangeYaw = New NumericTextBox()
        Me.LabelRoll = New System.Windows.Forms.Label()
        Me.TextAngleRoll = New NumericTextBox()
        Me.TextRangeRoll = New NumericTextBox()
        Me.ButtonGetAngle = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'CheckExAreaEffect
        '
        Me.CheckExAreaEffect.Location = New System.Drawing.Point(12, 12)
        Me.CheckExAreaEffect.Name = "CheckExAreaEffect"
        Me.CheckExAreaEffect.Size = New System.Drawing.Size(200, 20)
        Me.CheckExAreaEffect.TabIndex = 0
        Me.CheckExAreaEffect.Text = "Extended area"
        Me.CheckExAreaEffect.UseVisualStyleBackColor = True
        '
        'LabelHead1
        '
        Me.LabelHead1.Location = New System.Drawing.Point(60, 40)
        Me.LabelHead1.Name = "LabelHead1"
        Me.LabelHead1.Size = New System.Drawing.Size(80, 20)
        Me.LabelHead1.TabIndex = 1
        Me.LabelHead1.Text = "Start"
        Me.LabelHead1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelHead2
        '
        Me.LabelHead2.Location = New System.Drawing.Point(150, 40)
        Me.LabelHead2.Name = "LabelHead2"
        Me.LabelHead2.Size = New System.Drawing.Size(80, 20)
        Me.LabelHead2.TabIndex = 2
        Me.LabelHead2.Text = "Stop"
        Me.LabelHead2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelHead3
        '
        Me.LabelHead3.Location = New System.Drawing.Point(240, 40)
        Me.LabelHead3.Name = "LabelHead3"
        Me.LabelHead3.Size = New System.Drawing.Size(80, 20)
        Me.LabelHead3.TabIndex = 3
        Me.LabelHead3.Text = "Pitch"
        Me.LabelHead3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelHead4
        '
        Me.LabelHead4.Location = New System.Drawing.Point(330, 40)
        Me.LabelHead4.Name = "LabelHead4"
        Me.LabelHead4.Size = New System.Drawing.Size(80, 20)
        Me.LabelHead4.TabIndex = 4
        Me.LabelHead4.Text = "Check range"
        Me.LabelHead4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelUnitMm
        '
        Me.LabelUnitMm.Location = New System.Drawing.Point(420, 62)
        Me.LabelUnitMm.Name = "LabelUnitMm"
        Me.LabelUnitMm.Size = New System.Drawing.Size(40, 20)
        Me.LabelUnitMm.TabIndex = 5
        Me.LabelUnitMm.Text = "[mm]"
        Me.LabelUnitMm.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelX
        '
        Me.LabelX.Location = New System.Drawing.Point(12, 62)
        Me.LabelX.Name = "LabelX"
        Me.LabelX.Size = New System.Drawing.Size(40, 20)
        Me.LabelX.TabIndex = 6
        Me.LabelX.Text = "X"
        Me.LabelX.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextXStart
        '
        Me.TextXStart.Location = New System.Drawing.Point(60, 62)
        Me.TextXStart.Name = "TextXStart"
        Me.TextXStart.Size = New System.Drawing.Size(80, 20)
        Me.TextXStart.TabIndex = 7
        Me.TextXStart.DecimalPlaceFix = True
        Me.TextXStart.DecimalPlaces = 1
        Me.TextXStart.Increment = 1
        Me.TextXStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextXStop
        '
        Me.TextXStop.Location = New System.Drawing.Point(150, 62)
        Me.TextXStop.Name = "TextXStop"
        Me.TextXStop.Size = New System.Drawing.Size(80, 20)
        Me.TextXStop.TabIndex = 8
        Me.TextXStop.DecimalPlaceFix = True
        Me.TextXStop.DecimalPlaces = 1
        Me.TextXStop.Increment = 1
        Me.TextXStop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextXPitch
        '
        Me.TextXPitch.Location = New System.Drawing.Point(240, 62)
        Me.TextXPitch.Name = "TextXPitch"
        Me.TextXPitch.Size = New System.Drawing.Size(80, 20)
        Me.TextXPitch.TabIndex = 9
        Me.TextXPitch.DecimalPlaceFix = True
        Me.TextXPitch.DecimalPlaces = 1
        Me.TextXPitch.Increment = 1
        Me.TextXPitch.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextXCheckR
        '
        Me.TextXCheckR.Location = New System.Drawing.Point(330, 62)
        Me.TextXCheckR.Name = "TextXCheckR"
        Me.TextXCheckR.Size = New System.Drawing.Size(80, 20)
        Me.TextXCheckR.TabIndex = 10
        Me.TextXCheckR.DecimalPlaceFix = True
        Me.TextXCheckR.DecimalPlaces = 1
        Me.TextXCheckR.Increment = 1
        Me.TextXCheckR.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelY
        '
        Me.LabelY.Location = New System.Drawing.Point(12, 90)
        Me.LabelY.Name = "LabelY"
        Me.LabelY.Size = New System.Drawing.Size(40, 20)
        Me.LabelY.TabIndex = 11
        Me.LabelY.Text = "Y"
        Me.LabelY.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextYStart
        '
        Me.TextYStart.Location = New System.Drawing.Point(60, 90)
        Me.TextYStart.Name = "TextYStart"
        Me.TextYStart.Size = New System.Drawing.Size(80, 20)
        Me.TextYStart.TabIndex = 12
        Me.TextYStart.DecimalPlaceFix = True
        Me.TextYStart.DecimalPlaces = 1
        Me.TextYStart.Increment = 1
        Me.TextYStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextYStop
        '
        Me.TextYStop.Location = New System.Drawing.Point(150, 90)
        Me.TextYStop.Name = "TextYStop"
        Me.TextYStop.Size = New System.Drawing.Size(80, 20)
        Me.TextYStop.TabIndex = 13
        Me.TextYStop.DecimalPlaceFix = True
        Me.TextYStop.DecimalPlaces = 1
        Me.TextYStop.Increment = 1
        Me.TextYStop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextYPitch
        '
        Me.TextYPitch.Location = New System.Drawing.Point(240, 90)
        Me.TextYPitch.Name = "TextYPitch"
        Me.TextYPitch.Size = New System.Drawing.Size(80, 20)
        Me.TextYPitch.TabIndex = 14
        Me.TextYPitch.DecimalPlaceFix = True
        Me.TextYPitch.DecimalPlaces = 1
        Me.TextYPitch.Increment = 1
        Me.TextYPitch.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextYCheckR
        '
        Me.TextYCheckR.Location = New System.Drawing.Point(330, 90)
        Me.TextYCheckR.Name = "TextYCheckR"
        Me.TextYCheckR.Size = New System.Drawing.Size(80, 20)
        Me.TextYCheckR.TabIndex = 15
        Me.TextYCheckR.DecimalPlaceFix = True
        Me.TextYCheckR.DecimalPlaces = 1
        Me.TextYCheckR.Increment = 1
        Me.TextYCheckR.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelZ
        '
        Me.LabelZ.Location = New System.Drawing.Point(12, 118)
        Me.LabelZ.Name = "LabelZ"
        Me.LabelZ.Size = New System.Drawing.Size(40, 20)
        Me.LabelZ.TabIndex = 16
        Me.LabelZ.Text = "Z"
        Me.LabelZ.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextZStart
        '
        Me.TextZStart.Location = New System.Drawing.Point(60, 118)
        Me.TextZStart.Name = "TextZStart"
        Me.TextZStart.Size = New System.Drawing.Size(80, 20)
        Me.TextZStart.TabIndex = 17
        Me.TextZStart.DecimalPlaceFix = True
        Me.TextZStart.DecimalPlaces = 1
        Me.TextZStart.Increment = 1
        Me.TextZStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextZStop
        '
        Me.TextZStop.Location = New System.Drawing.Point(150, 118)
        Me.TextZStop.Name = "TextZStop"
        Me.TextZStop.Size = New System.Drawing.Size(80, 20)
        Me.TextZStop.TabIndex = 18
        Me.TextZStop.DecimalPlaceFix = True
        Me.TextZStop.DecimalPlaces = 1
        Me.TextZStop.Increment = 1
        Me.TextZStop.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextZPitch
        '
        Me.TextZPitch.Location = New System.Drawing.Point(240, 118)
        Me.TextZPitch.Name = "TextZPitch"
        Me.TextZPitch.Size = New System.Drawing.Size(80, 20)
        Me.TextZPitch.TabIndex = 19
        Me.TextZPitch.DecimalPlaceFix = True
        Me.TextZPitch.DecimalPlaces = 1
        Me.TextZPitch.Increment = 1
        Me.TextZPitch.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextZCheckR
        '
        Me.TextZCheckR.Location = New System.Drawing.Point(330, 118)
        Me.TextZCheckR.Name = "TextZCheckR"
        Me.TextZCheckR.Size = New System.Drawing.Size(80, 20)
        Me.TextZCheckR.TabIndex = 20
        Me.TextZCheckR.DecimalPlaceFix = True
        Me.TextZCheckR.DecimalPlaces = 1
        Me.TextZCheckR.Increment = 1
        Me.TextZCheckR.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CheckAngleCheck
        '
        Me.CheckAngleCheck.Location = New System.Drawing.Point(12, 156)
        Me.CheckAngleCheck.Name = "CheckAngleCheck"
        Me.CheckAngleCheck.Size = New System.Drawing.Size(200, 20)
        Me.CheckAngleCheck.TabIndex = 21
        Me.CheckAngleCheck.Text = "Angle check"
        Me.CheckAngleCheck.UseVisualStyleBackColor = True
        '
        'LabelHeadAngle
        '
        Me.LabelHeadAngle.Location = New System.Drawing.Point(60, 184)
        Me.LabelHeadAngle.Name = "LabelHeadAngle"
        Me.LabelHeadAngle.Size = New System.Drawing.Size(80, 20)
        Me.LabelHeadAngle.TabIndex = 22
        Me.LabelHeadAngle.Text = "Angle"
        Me.LabelHeadAngle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelHeadRange
        '
        Me.LabelHeadRange.Location = New System.Drawing.Point(150, 184)
        Me.LabelHeadRange.Name = "LabelHeadRange"
        Me.LabelHeadRange.Size = New System.Drawing.Size(80, 20)
        Me.LabelHeadRange.TabIndex = 23
        Me.LabelHeadRange.Text = "Range"
        Me.LabelHeadRange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelUnitDeg
        '
        Me.LabelUnitDeg.Location = New System.Drawing.Point(240, 206)
        Me.LabelUnitDeg.Name = "LabelUnitDeg"
        Me.LabelUnitDeg.Size = New System.Drawing.Size(40, 20)
        Me.LabelUnitDeg.TabIndex = 24
        Me.LabelUnitDeg.Text = "[deg]"
        Me.LabelUnitDeg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelPitch
        '
        Me.LabelPitch.Location = New System.Drawing.Point(12, 206)
        Me.LabelPitch.Name = "LabelPitch"
        Me.LabelPitch.Size = New System.Drawing.Size(48, 20)
        Me.LabelPitch.TabIndex = 25
        Me.LabelPitch.Text = "Pitch"
        Me.LabelPitch.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextAnglePitch
        '
        Me.TextAnglePitch.Location = New System.Drawing.Point(60, 206)
        Me.TextAnglePitch.Name = "TextAnglePitch"
        Me.TextAnglePitch.Size = New System.Drawing.Size(80, 20)
        Me.TextAnglePitch.TabIndex = 26
        Me.TextAnglePitch.DecimalPlaceFix = True
        Me.TextAnglePitch.DecimalPlaces = 1
        Me.TextAnglePitch.Increment = 1
        Me.TextAnglePitch.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextRangePitch
        '
        Me.TextRangePitch.Location = New System.Drawing.Point(150, 206)
        Me.TextRangePitch.Name = "TextRangePitch"
        Me.TextRangePitch.Size = New System.Drawing.Size(80, 20)
        Me.TextRangePitch.TabIndex = 27
        Me.TextRangePitch.DecimalPlaceFix = True
        Me.TextRangePitch.DecimalPlaces = 1
        Me.TextRangePitch.Increment = 1
        Me.TextRangePitch.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelYaw
        '
        Me.LabelYaw.Location = New System.Drawing.Point(12, 234)
        Me.LabelYaw.Name = "LabelYaw"
        Me.LabelYaw.Size = New System.Drawing.Size(48, 20)
        Me.LabelYaw.TabIndex = 28
        Me.LabelYaw.Text = "Yaw"
        Me.LabelYaw.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextAngleYaw
        '
        Me.TextAngleYaw.Location = New System.Drawing.Point(60, 234)
        Me.TextAngleYaw.Name = "TextAngleYaw"
        Me.TextAngleYaw.Size = New System.Drawing.Size(80, 20)
        Me.TextAngleYaw.TabIndex = 29
        Me.TextAngleYaw.DecimalPlaceFix = True
        Me.TextAngleYaw.DecimalPlaces = 1
        Me.TextAngleYaw.Increment = 1
        Me.TextAngleYaw.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextRangeYaw
        '
        Me.TextRangeYaw.Location = New System.Drawing.Point(150, 234)
        Me.TextRangeYaw.Name = "TextRangeYaw"
        Me.TextRangeYaw.Size = New System.Drawing.Size(80, 20)
        Me.TextRangeYaw.TabIndex = 30
        Me.TextRangeYaw.DecimalPlaceFix = True
        Me.TextRangeYaw.DecimalPlaces = 1
        Me.TextRangeYaw.Increment = 1
        Me.TextRangeYaw.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelRoll
        '
        Me.LabelRoll.Location = New System.Drawing.Point(12, 262)
        Me.LabelRoll.Name = "LabelRoll"
        Me.LabelRoll.Size = New System.Drawing.Size(48, 20)
        Me.LabelRoll.TabIndex = 31
        Me.LabelRoll.Text = "Roll"
        Me.LabelRoll.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextAngleRoll
        '
        Me.TextAngleRoll.Location = New System.Drawing.Point(60, 262)
        Me.TextAngleRoll.Name = "TextAngleRoll"
        Me.TextAngleRoll.Size = New System.Drawing.Size(80, 20)
        Me.TextAngleRoll.TabIndex = 32
        Me.TextAngleRoll.DecimalPlaceFix = True
        Me.TextAngleRoll.DecimalPlaces = 1
        Me.TextAngleRoll.Increment = 1
        Me.TextAngleRoll.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextRangeRoll
        '
        Me.TextRangeRoll.Location = New System.Drawing.Point(150, 262)
        Me.TextRangeRoll.Name = "TextRangeRoll"
        Me.TextRangeRoll.Size = New System.Drawing.Size(80, 20)
        Me.TextRangeRoll.TabIndex = 33
        Me.TextRangeRoll.DecimalPlaceFix = True
        Me.TextRangeRoll.DecimalPlaces = 1
        Me.TextRangeRoll.Increment = 1
        Me.TextRangeRoll.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ButtonGetAngle
        '
        Me.ButtonGetAngle.Location = New System.Drawing.Point(330, 204)
        Me.ButtonGetAngle.Name = "ButtonGetAngle"
        Me.ButtonGetAngle.Size = New System.Drawing.Size(110, 25)
        Me.ButtonGetAngle.TabIndex = 34
        Me.ButtonGetAngle.Text = "Get angle"
        Me.ButtonGetAngle.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(284, 300)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 25)
        Me.ButtonOK.TabIndex = 35
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(365, 300)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtonCancel.TabIndex = 36
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'FormAreaSetEx
        '
        Me.AcceptButton = Me.ButtonOK
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(452, 337)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonGetAngle)
        Me.Controls.Add(Me.TextRangeRoll)
        Me.Controls.Add(Me.TextAngleRoll)
        Me.Controls.Add(Me.LabelRoll)
        Me.Controls.Add(Me.TextRangeYaw)
        Me.Controls.Add(Me.TextAngleYaw)
        Me.Controls.Add(Me.LabelYaw)
        Me.Controls.Add(Me.TextRangePitch)
        Me.Controls.Add(Me.TextAnglePitch)
        Me.Controls.Add(Me.LabelPitch)
        Me.Controls.Add(Me.LabelUnitDeg)
        Me.Controls.Add(Me.LabelHeadRange)
        Me.Controls.Add(Me.LabelHeadAngle)
        Me.Controls.Add(Me.CheckAngleCheck)
        Me.Controls.Add(Me.TextZCheckR)
        Me.Controls.Add(Me.TextZPitch)
        Me.Controls.Add(Me.TextZStop)
        Me.Controls.Add(Me.TextZStart)
        Me.Controls.Add(Me.LabelZ)
        Me.Controls.Add(Me.TextYCheckR)
        Me.Controls.Add(Me.TextYPitch)
        Me.Controls.Add(Me.TextYStop)
        Me.Controls.Add(Me.TextYStart)
        Me.Controls.Add(Me.LabelY)
        Me.Controls.Add(Me.TextXCheckR)
        Me.Controls.Add(Me.TextXPitch)
        Me.Controls.Add(Me.TextXStop)
        Me.Controls.Add(Me.TextXStart)
        Me.Controls.Add(Me.LabelX)
        Me.Controls.Add(Me.LabelUnitMm)
        Me.Controls.Add(Me.LabelHead4)
        Me.Controls.Add(Me.LabelHead3)
        Me.Controls.Add(Me.LabelHead2)
        Me.Controls.Add(Me.LabelHead1)
        Me.Controls.Add(Me.CheckExAreaEffect)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAreaSetEx"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Extended Area"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckExAreaEffect As System.Windows.Forms.CheckBox
    Friend WithEvents LabelHead1 As System.Windows.Forms.Label
    Friend WithEvents LabelHead2 As System.Windows.Forms.Label
    Friend WithEvents LabelHead3 As System.Windows.Forms.Label
    Friend WithEvents LabelHead4 As System.Windows.Forms.Label
    Friend WithEvents LabelUnitMm As System.Windows.Forms.Label
    Friend WithEvents LabelX As System.Windows.Forms.Label
    Friend WithEvents TextXStart As NumericTextBox
    Friend WithEvents TextXStop As NumericTextBox
    Friend WithEvents TextXPitch As NumericTextBox
    Friend WithEvents TextXCheckR As NumericTextBox
    Friend WithEvents LabelY As System.Windows.Forms.Label
    Friend WithEvents TextYStart As NumericTextBox
    Friend WithEvents TextYStop As NumericTextBox
    Friend WithEvents TextYPitch As NumericTextBox
    Friend WithEvents TextYCheckR As NumericTextBox
    Friend WithEvents LabelZ As System.Windows.Forms.Label
    Friend WithEvents TextZStart As NumericTextBox
    Friend WithEvents TextZStop As NumericTextBox
    Friend WithEvents TextZPitch As NumericTextBox
    Friend WithEvents TextZCheckR As NumericTextBox
    Friend WithEvents CheckAngleCheck As System.Windows.Forms.CheckBox
    Friend WithEvents LabelHeadAngle As System.Windows.Forms.Label
    Friend WithEvents LabelHeadRange As System.Windows.Forms.Label
    Friend WithEvents LabelUnitDeg As System.Windows.Forms.Label
    Friend WithEvents LabelPitch As System.Windows.Forms.Label
    Friend WithEvents TextAnglePitch As NumericTextBox
    Friend WithEvents TextRangePitch As NumericTextBox
    Friend WithEvents LabelYaw As System.Windows.Forms.Label
    Friend WithEvents TextAngleYaw As NumericTextBox
    Friend WithEvents TextRangeYaw As NumericTextBox
    Friend WithEvents LabelRoll As System.Windows.Forms.Label
    Friend WithEvents TextAngleRoll As NumericTextBox
    Friend WithEvents TextRangeRoll As NumericTextBox
    Friend WithEvents ButtonGetAngle As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
