<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormConditionView
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormConditionView))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LabelCondHeightUpper = New System.Windows.Forms.Label()
        Me.LabelCondStepUnit = New System.Windows.Forms.Label()
        Me.LabelCondStep = New System.Windows.Forms.Label()
        Me.NumericCondStep = New System.Windows.Forms.NumericUpDown()
        Me.LabelCondHeightLower = New System.Windows.Forms.Label()
        Me.NumericCondHeightUpper = New System.Windows.Forms.NumericUpDown()
        Me.NumericCondHeightLower = New System.Windows.Forms.NumericUpDown()
        Me.LabelCondHeightUpperUnit = New System.Windows.Forms.Label()
        Me.LabelCondHeightLowerUnit = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.gbExArea = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.gbAngleCheck = New System.Windows.Forms.GroupBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.lbInitPitch = New System.Windows.Forms.Label()
        Me.lbRangeYaw = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.lbInitYaw = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.lbRangeRoll = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.lbInitRoll = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.lbRangePitch = New System.Windows.Forms.Label()
        Me.lbStep = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lbStopY = New System.Windows.Forms.Label()
        Me.lbStartY = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lbStopZ = New System.Windows.Forms.Label()
        Me.lbStartZ = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lbStopX = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lbStartX = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel2.SuspendLayout()
        CType(Me.NumericCondStep, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericCondHeightUpper, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericCondHeightLower, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.gbExArea.SuspendLayout()
        Me.gbAngleCheck.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Controls.Add(Me.LabelCondHeightUpper)
        Me.Panel2.Controls.Add(Me.LabelCondStepUnit)
        Me.Panel2.Controls.Add(Me.LabelCondStep)
        Me.Panel2.Controls.Add(Me.NumericCondStep)
        Me.Panel2.Controls.Add(Me.LabelCondHeightLower)
        Me.Panel2.Controls.Add(Me.NumericCondHeightUpper)
        Me.Panel2.Controls.Add(Me.NumericCondHeightLower)
        Me.Panel2.Controls.Add(Me.LabelCondHeightUpperUnit)
        Me.Panel2.Controls.Add(Me.LabelCondHeightLowerUnit)
        Me.Panel2.Name = "Panel2"
        '
        'LabelCondHeightUpper
        '
        resources.ApplyResources(Me.LabelCondHeightUpper, "LabelCondHeightUpper")
        Me.LabelCondHeightUpper.Name = "LabelCondHeightUpper"
        '
        'LabelCondStepUnit
        '
        resources.ApplyResources(Me.LabelCondStepUnit, "LabelCondStepUnit")
        Me.LabelCondStepUnit.Name = "LabelCondStepUnit"
        '
        'LabelCondStep
        '
        resources.ApplyResources(Me.LabelCondStep, "LabelCondStep")
        Me.LabelCondStep.Name = "LabelCondStep"
        '
        'NumericCondStep
        '
        resources.ApplyResources(Me.NumericCondStep, "NumericCondStep")
        Me.NumericCondStep.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericCondStep.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericCondStep.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericCondStep.Name = "NumericCondStep"
        Me.NumericCondStep.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'LabelCondHeightLower
        '
        resources.ApplyResources(Me.LabelCondHeightLower, "LabelCondHeightLower")
        Me.LabelCondHeightLower.Name = "LabelCondHeightLower"
        '
        'NumericCondHeightUpper
        '
        resources.ApplyResources(Me.NumericCondHeightUpper, "NumericCondHeightUpper")
        Me.NumericCondHeightUpper.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericCondHeightUpper.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericCondHeightUpper.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.NumericCondHeightUpper.Name = "NumericCondHeightUpper"
        Me.NumericCondHeightUpper.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'NumericCondHeightLower
        '
        resources.ApplyResources(Me.NumericCondHeightLower, "NumericCondHeightLower")
        Me.NumericCondHeightLower.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericCondHeightLower.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericCondHeightLower.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.NumericCondHeightLower.Name = "NumericCondHeightLower"
        Me.NumericCondHeightLower.Value = New Decimal(New Integer() {100, 0, 0, -2147483648})
        '
        'LabelCondHeightUpperUnit
        '
        resources.ApplyResources(Me.LabelCondHeightUpperUnit, "LabelCondHeightUpperUnit")
        Me.LabelCondHeightUpperUnit.Name = "LabelCondHeightUpperUnit"
        '
        'LabelCondHeightLowerUnit
        '
        resources.ApplyResources(Me.LabelCondHeightLowerUnit, "LabelCondHeightLowerUnit")
        Me.LabelCondHeightLowerUnit.Name = "LabelCondHeightLowerUnit"
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.Panel1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.Panel2)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'gbExArea
        '
        resources.ApplyResources(Me.gbExArea, "gbExArea")
        Me.gbExArea.Controls.Add(Me.Label7)
        Me.gbExArea.Controls.Add(Me.Label4)
        Me.gbExArea.Controls.Add(Me.gbAngleCheck)
        Me.gbExArea.Controls.Add(Me.lbStep)
        Me.gbExArea.Controls.Add(Me.Label12)
        Me.gbExArea.Controls.Add(Me.lbStopY)
        Me.gbExArea.Controls.Add(Me.lbStartY)
        Me.gbExArea.Controls.Add(Me.Label9)
        Me.gbExArea.Controls.Add(Me.lbStopZ)
        Me.gbExArea.Controls.Add(Me.lbStartZ)
        Me.gbExArea.Controls.Add(Me.Label8)
        Me.gbExArea.Controls.Add(Me.lbStopX)
        Me.gbExArea.Controls.Add(Me.Label6)
        Me.gbExArea.Controls.Add(Me.Label5)
        Me.gbExArea.Controls.Add(Me.lbStartX)
        Me.gbExArea.Controls.Add(Me.Label3)
        Me.gbExArea.Controls.Add(Me.Label2)
        Me.gbExArea.Controls.Add(Me.Label1)
        Me.gbExArea.Name = "gbExArea"
        Me.gbExArea.TabStop = False
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'gbAngleCheck
        '
        resources.ApplyResources(Me.gbAngleCheck, "gbAngleCheck")
        Me.gbAngleCheck.Controls.Add(Me.Label15)
        Me.gbAngleCheck.Controls.Add(Me.lbInitPitch)
        Me.gbAngleCheck.Controls.Add(Me.lbRangeYaw)
        Me.gbAngleCheck.Controls.Add(Me.Label28)
        Me.gbAngleCheck.Controls.Add(Me.lbInitYaw)
        Me.gbAngleCheck.Controls.Add(Me.Label27)
        Me.gbAngleCheck.Controls.Add(Me.Label18)
        Me.gbAngleCheck.Controls.Add(Me.Label26)
        Me.gbAngleCheck.Controls.Add(Me.lbRangeRoll)
        Me.gbAngleCheck.Controls.Add(Me.Label24)
        Me.gbAngleCheck.Controls.Add(Me.lbInitRoll)
        Me.gbAngleCheck.Controls.Add(Me.Label23)
        Me.gbAngleCheck.Controls.Add(Me.Label21)
        Me.gbAngleCheck.Controls.Add(Me.lbRangePitch)
        Me.gbAngleCheck.Name = "gbAngleCheck"
        Me.gbAngleCheck.TabStop = False
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'lbInitPitch
        '
        resources.ApplyResources(Me.lbInitPitch, "lbInitPitch")
        Me.lbInitPitch.BackColor = System.Drawing.SystemColors.Window
        Me.lbInitPitch.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbInitPitch.Name = "lbInitPitch"
        '
        'lbRangeYaw
        '
        resources.ApplyResources(Me.lbRangeYaw, "lbRangeYaw")
        Me.lbRangeYaw.BackColor = System.Drawing.SystemColors.Window
        Me.lbRangeYaw.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbRangeYaw.Name = "lbRangeYaw"
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        '
        'lbInitYaw
        '
        resources.ApplyResources(Me.lbInitYaw, "lbInitYaw")
        Me.lbInitYaw.BackColor = System.Drawing.SystemColors.Window
        Me.lbInitYaw.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbInitYaw.Name = "lbInitYaw"
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.Name = "Label27"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        '
        'lbRangeRoll
        '
        resources.ApplyResources(Me.lbRangeRoll, "lbRangeRoll")
        Me.lbRangeRoll.BackColor = System.Drawing.SystemColors.Window
        Me.lbRangeRoll.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbRangeRoll.Name = "lbRangeRoll"
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        '
        'lbInitRoll
        '
        resources.ApplyResources(Me.lbInitRoll, "lbInitRoll")
        Me.lbInitRoll.BackColor = System.Drawing.SystemColors.Window
        Me.lbInitRoll.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbInitRoll.Name = "lbInitRoll"
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'lbRangePitch
        '
        resources.ApplyResources(Me.lbRangePitch, "lbRangePitch")
        Me.lbRangePitch.BackColor = System.Drawing.SystemColors.Window
        Me.lbRangePitch.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbRangePitch.Name = "lbRangePitch"
        '
        'lbStep
        '
        resources.ApplyResources(Me.lbStep, "lbStep")
        Me.lbStep.BackColor = System.Drawing.SystemColors.Window
        Me.lbStep.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbStep.Name = "lbStep"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'lbStopY
        '
        resources.ApplyResources(Me.lbStopY, "lbStopY")
        Me.lbStopY.BackColor = System.Drawing.SystemColors.Window
        Me.lbStopY.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbStopY.Name = "lbStopY"
        '
        'lbStartY
        '
        resources.ApplyResources(Me.lbStartY, "lbStartY")
        Me.lbStartY.BackColor = System.Drawing.SystemColors.Window
        Me.lbStartY.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbStartY.Name = "lbStartY"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'lbStopZ
        '
        resources.ApplyResources(Me.lbStopZ, "lbStopZ")
        Me.lbStopZ.BackColor = System.Drawing.SystemColors.Window
        Me.lbStopZ.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbStopZ.Name = "lbStopZ"
        '
        'lbStartZ
        '
        resources.ApplyResources(Me.lbStartZ, "lbStartZ")
        Me.lbStartZ.BackColor = System.Drawing.SystemColors.Window
        Me.lbStartZ.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbStartZ.Name = "lbStartZ"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'lbStopX
        '
        resources.ApplyResources(Me.lbStopX, "lbStopX")
        Me.lbStopX.BackColor = System.Drawing.SystemColors.Window
        Me.lbStopX.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbStopX.Name = "lbStopX"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'lbStartX
        '
        resources.ApplyResources(Me.lbStartX, "lbStartX")
        Me.lbStartX.BackColor = System.Drawing.SystemColors.Window
        Me.lbStartX.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbStartX.Name = "lbStartX"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'FormConditionView
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.gbExArea)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormConditionView"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.NumericCondStep, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericCondHeightUpper, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericCondHeightLower, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.gbExArea.ResumeLayout(False)
        Me.gbExArea.PerformLayout()
        Me.gbAngleCheck.ResumeLayout(False)
        Me.gbAngleCheck.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LabelCondHeightUpper As System.Windows.Forms.Label
    Friend WithEvents LabelCondStepUnit As System.Windows.Forms.Label
    Friend WithEvents LabelCondStep As System.Windows.Forms.Label
    Friend WithEvents NumericCondStep As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelCondHeightLower As System.Windows.Forms.Label
    Friend WithEvents NumericCondHeightUpper As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericCondHeightLower As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelCondHeightUpperUnit As System.Windows.Forms.Label
    Friend WithEvents LabelCondHeightLowerUnit As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents gbExArea As System.Windows.Forms.GroupBox
    Friend WithEvents gbAngleCheck As System.Windows.Forms.GroupBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lbInitPitch As System.Windows.Forms.Label
    Friend WithEvents lbRangeYaw As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents lbInitYaw As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents lbRangeRoll As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents lbInitRoll As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents lbRangePitch As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lbStopY As System.Windows.Forms.Label
    Friend WithEvents lbStartY As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lbStopZ As System.Windows.Forms.Label
    Friend WithEvents lbStartZ As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lbStopX As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lbStartX As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lbStep As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
