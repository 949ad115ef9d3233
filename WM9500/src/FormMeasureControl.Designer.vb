<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMeasureControl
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMeasureControl))
        Me.NumericExposure = New System.Windows.Forms.NumericUpDown()
        Me.NumericThreshold = New System.Windows.Forms.NumericUpDown()
        Me.NumericIntensity = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.CheckBoxSwitchTriggerMode = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CheckBoxLedOffMode = New System.Windows.Forms.CheckBox()
        Me.CheckBoxMeasUntrackable = New System.Windows.Forms.CheckBox()
        Me.ButtonSetDefault = New System.Windows.Forms.Button()
        Me.GroupBoxLedControls = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LabelDetectTimeAfterLedOn = New System.Windows.Forms.Label()
        Me.LabelWaitTimeAfterLedOff = New System.Windows.Forms.Label()
        CType(Me.NumericExposure, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericIntensity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxLedControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'NumericExposure
        '
        resources.ApplyResources(Me.NumericExposure, "NumericExposure")
        Me.NumericExposure.Name = "NumericExposure"
        '
        'NumericThreshold
        '
        resources.ApplyResources(Me.NumericThreshold, "NumericThreshold")
        Me.NumericThreshold.Name = "NumericThreshold"
        '
        'NumericIntensity
        '
        resources.ApplyResources(Me.NumericIntensity, "NumericIntensity")
        Me.NumericIntensity.Name = "NumericIntensity"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'ButtonOK
        '
        resources.ApplyResources(Me.ButtonOK, "ButtonOK")
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'CheckBoxSwitchTriggerMode
        '
        resources.ApplyResources(Me.CheckBoxSwitchTriggerMode, "CheckBoxSwitchTriggerMode")
        Me.CheckBoxSwitchTriggerMode.Name = "CheckBoxSwitchTriggerMode"
        Me.CheckBoxSwitchTriggerMode.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'CheckBoxLedOffMode
        '
        resources.ApplyResources(Me.CheckBoxLedOffMode, "CheckBoxLedOffMode")
        Me.CheckBoxLedOffMode.Name = "CheckBoxLedOffMode"
        Me.CheckBoxLedOffMode.UseVisualStyleBackColor = True
        '
        'CheckBoxMeasUntrackable
        '
        resources.ApplyResources(Me.CheckBoxMeasUntrackable, "CheckBoxMeasUntrackable")
        Me.CheckBoxMeasUntrackable.Name = "CheckBoxMeasUntrackable"
        Me.CheckBoxMeasUntrackable.UseVisualStyleBackColor = True
        '
        'ButtonSetDefault
        '
        resources.ApplyResources(Me.ButtonSetDefault, "ButtonSetDefault")
        Me.ButtonSetDefault.Name = "ButtonSetDefault"
        Me.ButtonSetDefault.UseVisualStyleBackColor = True
        '
        'GroupBoxLedControls
        '
        resources.ApplyResources(Me.GroupBoxLedControls, "GroupBoxLedControls")
        Me.GroupBoxLedControls.Controls.Add(Me.Label7)
        Me.GroupBoxLedControls.Controls.Add(Me.Label6)
        Me.GroupBoxLedControls.Controls.Add(Me.LabelDetectTimeAfterLedOn)
        Me.GroupBoxLedControls.Controls.Add(Me.LabelWaitTimeAfterLedOff)
        Me.GroupBoxLedControls.Controls.Add(Me.Label2)
        Me.GroupBoxLedControls.Controls.Add(Me.Label5)
        Me.GroupBoxLedControls.Name = "GroupBoxLedControls"
        Me.GroupBoxLedControls.TabStop = False
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'LabelDetectTimeAfterLedOn
        '
        resources.ApplyResources(Me.LabelDetectTimeAfterLedOn, "LabelDetectTimeAfterLedOn")
        Me.LabelDetectTimeAfterLedOn.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelDetectTimeAfterLedOn.Name = "LabelDetectTimeAfterLedOn"
        '
        'LabelWaitTimeAfterLedOff
        '
        resources.ApplyResources(Me.LabelWaitTimeAfterLedOff, "LabelWaitTimeAfterLedOff")
        Me.LabelWaitTimeAfterLedOff.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelWaitTimeAfterLedOff.Name = "LabelWaitTimeAfterLedOff"
        '
        'FormMeasureControl
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.NumericExposure)
        Me.Controls.Add(Me.NumericThreshold)
        Me.Controls.Add(Me.CheckBoxLedOffMode)
        Me.Controls.Add(Me.NumericIntensity)
        Me.Controls.Add(Me.GroupBoxLedControls)
        Me.Controls.Add(Me.ButtonSetDefault)
        Me.Controls.Add(Me.CheckBoxMeasUntrackable)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CheckBoxSwitchTriggerMode)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.Label4)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMeasureControl"
        CType(Me.NumericExposure, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericIntensity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxLedControls.ResumeLayout(False)
        Me.GroupBoxLedControls.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NumericExposure As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericThreshold As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericIntensity As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents CheckBoxSwitchTriggerMode As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxLedOffMode As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxMeasUntrackable As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonSetDefault As System.Windows.Forms.Button
    Friend WithEvents GroupBoxLedControls As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents LabelDetectTimeAfterLedOn As System.Windows.Forms.Label
    Friend WithEvents LabelWaitTimeAfterLedOff As System.Windows.Forms.Label
End Class
