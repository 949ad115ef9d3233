Imports System.ComponentModel
Imports System.Math
Imports System.Threading
Imports System.Windows.Media.Media3D
Imports Microsoft.WindowsAPICodePack.DirectX
Imports Microsoft.WindowsAPICodePack.DirectX.Direct3D10
Imports Microsoft.WindowsAPICodePack.DirectX.Controls


Partial Class Form3Ddisp
    Inherits System.Windows.Forms.Form

    'Form はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer = Nothing

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form3Ddisp))
        Me.lFps = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.nudRatio = New System.Windows.Forms.NumericUpDown
        Me.Label7 = New System.Windows.Forms.Label
        Me.nudSize = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.cbPhoto = New System.Windows.Forms.CheckBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.nudTrsp = New System.Windows.Forms.NumericUpDown
        Me.cbFrame = New System.Windows.Forms.CheckBox
        Me.cbBox = New System.Windows.Forms.CheckBox
        Me.CheckLight = New System.Windows.Forms.CheckBox
        Me.btnQuit = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ndZoom = New System.Windows.Forms.NumericUpDown
        Me.lZoom = New System.Windows.Forms.Label
        Me.ndPitch = New System.Windows.Forms.NumericUpDown
        Me.lPitch = New System.Windows.Forms.Label
        Me.ndYaw = New System.Windows.Forms.NumericUpDown
        Me.lYaw = New System.Windows.Forms.Label
        Me.hs_x_s = New System.Windows.Forms.HScrollBar
        Me.hs_x_e = New System.Windows.Forms.HScrollBar
        Me.hs_y_s = New System.Windows.Forms.HScrollBar
        Me.hs_y_e = New System.Windows.Forms.HScrollBar
        Me.hs_z_s = New System.Windows.Forms.HScrollBar
        Me.hs_z_e = New System.Windows.Forms.HScrollBar
        Me.GroupBox1.SuspendLayout()
        CType(Me.nudRatio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTrsp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ndZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ndPitch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ndYaw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lFps
        '
        Me.lFps.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lFps.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lFps.Location = New System.Drawing.Point(12, 484)
        Me.lFps.Name = "lFps"
        Me.lFps.Size = New System.Drawing.Size(103, 20)
        Me.lFps.TabIndex = 7
        Me.lFps.Text = " FPS="
        Me.lFps.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.nudRatio)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.nudSize)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(173, 40)
        Me.GroupBox1.TabIndex = 203
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Size"
        '
        'nudRatio
        '
        Me.nudRatio.Location = New System.Drawing.Point(128, 15)
        Me.nudRatio.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudRatio.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudRatio.Name = "nudRatio"
        Me.nudRatio.Size = New System.Drawing.Size(37, 19)
        Me.nudRatio.TabIndex = 190
        Me.nudRatio.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(92, 18)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(32, 12)
        Me.Label7.TabIndex = 189
        Me.Label7.Text = "Ratio"
        '
        'nudSize
        '
        Me.nudSize.Location = New System.Drawing.Point(44, 15)
        Me.nudSize.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.nudSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudSize.Name = "nudSize"
        Me.nudSize.Size = New System.Drawing.Size(37, 19)
        Me.nudSize.TabIndex = 173
        Me.nudSize.Value = New Decimal(New Integer() {7, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(26, 12)
        Me.Label1.TabIndex = 170
        Me.Label1.Text = "Size"
        '
        'cbPhoto
        '
        Me.cbPhoto.AutoSize = True
        Me.cbPhoto.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbPhoto.Checked = True
        Me.cbPhoto.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPhoto.Location = New System.Drawing.Point(193, 25)
        Me.cbPhoto.Name = "cbPhoto"
        Me.cbPhoto.Size = New System.Drawing.Size(53, 16)
        Me.cbPhoto.TabIndex = 202
        Me.cbPhoto.Text = "Photo"
        Me.cbPhoto.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(631, 27)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(12, 12)
        Me.Label6.TabIndex = 199
        Me.Label6.Text = "Y"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(507, 27)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 12)
        Me.Label5.TabIndex = 196
        Me.Label5.Text = "Z"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(380, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(12, 12)
        Me.Label3.TabIndex = 193
        Me.Label3.Text = "X"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Enabled = False
        Me.Label2.Location = New System.Drawing.Point(590, 485)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 12)
        Me.Label2.TabIndex = 192
        Me.Label2.Text = "transparent"
        Me.Label2.Visible = False
        '
        'nudTrsp
        '
        Me.nudTrsp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.nudTrsp.Enabled = False
        Me.nudTrsp.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudTrsp.Location = New System.Drawing.Point(659, 485)
        Me.nudTrsp.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudTrsp.Name = "nudTrsp"
        Me.nudTrsp.Size = New System.Drawing.Size(45, 19)
        Me.nudTrsp.TabIndex = 204
        Me.nudTrsp.Value = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudTrsp.Visible = False
        '
        'cbFrame
        '
        Me.cbFrame.AutoSize = True
        Me.cbFrame.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbFrame.Location = New System.Drawing.Point(310, 25)
        Me.cbFrame.Name = "cbFrame"
        Me.cbFrame.Size = New System.Drawing.Size(56, 16)
        Me.cbFrame.TabIndex = 208
        Me.cbFrame.Text = "Frame"
        Me.cbFrame.UseVisualStyleBackColor = True
        '
        'cbBox
        '
        Me.cbBox.AutoSize = True
        Me.cbBox.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbBox.Location = New System.Drawing.Point(256, 25)
        Me.cbBox.Name = "cbBox"
        Me.cbBox.Size = New System.Drawing.Size(44, 16)
        Me.cbBox.TabIndex = 207
        Me.cbBox.Text = "Box"
        Me.cbBox.UseVisualStyleBackColor = True
        '
        'CheckLight
        '
        Me.CheckLight.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckLight.AutoSize = True
        Me.CheckLight.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CheckLight.Checked = True
        Me.CheckLight.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckLight.Location = New System.Drawing.Point(535, 486)
        Me.CheckLight.Name = "CheckLight"
        Me.CheckLight.Size = New System.Drawing.Size(49, 16)
        Me.CheckLight.TabIndex = 206
        Me.CheckLight.Text = "Light"
        Me.CheckLight.UseVisualStyleBackColor = True
        '
        'btnQuit
        '
        Me.btnQuit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnQuit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnQuit.Location = New System.Drawing.Point(717, 484)
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.Size = New System.Drawing.Size(35, 21)
        Me.btnQuit.TabIndex = 205
        Me.btnQuit.Text = "X"
        '
        'Timer1
        '
        Me.Timer1.Interval = 250
        '
        'ndZoom
        '
        Me.ndZoom.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ndZoom.DecimalPlaces = 1
        Me.ndZoom.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.ndZoom.Location = New System.Drawing.Point(435, 486)
        Me.ndZoom.Maximum = New Decimal(New Integer() {25, 0, 0, 65536})
        Me.ndZoom.Minimum = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.ndZoom.Name = "ndZoom"
        Me.ndZoom.Size = New System.Drawing.Size(52, 19)
        Me.ndZoom.TabIndex = 214
        Me.ndZoom.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ndZoom.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lZoom
        '
        Me.lZoom.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lZoom.AutoSize = True
        Me.lZoom.Location = New System.Drawing.Point(398, 489)
        Me.lZoom.Name = "lZoom"
        Me.lZoom.Size = New System.Drawing.Size(33, 12)
        Me.lZoom.TabIndex = 213
        Me.lZoom.Text = "Zoom"
        '
        'ndPitch
        '
        Me.ndPitch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ndPitch.Location = New System.Drawing.Point(327, 487)
        Me.ndPitch.Maximum = New Decimal(New Integer() {181, 0, 0, 0})
        Me.ndPitch.Minimum = New Decimal(New Integer() {181, 0, 0, -2147483648})
        Me.ndPitch.Name = "ndPitch"
        Me.ndPitch.Size = New System.Drawing.Size(50, 19)
        Me.ndPitch.TabIndex = 212
        Me.ndPitch.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lPitch
        '
        Me.lPitch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lPitch.AutoSize = True
        Me.lPitch.Location = New System.Drawing.Point(294, 490)
        Me.lPitch.Name = "lPitch"
        Me.lPitch.Size = New System.Drawing.Size(31, 12)
        Me.lPitch.TabIndex = 211
        Me.lPitch.Text = "Pitch"
        '
        'ndYaw
        '
        Me.ndYaw.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ndYaw.Location = New System.Drawing.Point(219, 487)
        Me.ndYaw.Maximum = New Decimal(New Integer() {181, 0, 0, 0})
        Me.ndYaw.Minimum = New Decimal(New Integer() {181, 0, 0, -2147483648})
        Me.ndYaw.Name = "ndYaw"
        Me.ndYaw.Size = New System.Drawing.Size(50, 19)
        Me.ndYaw.TabIndex = 210
        Me.ndYaw.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lYaw
        '
        Me.lYaw.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lYaw.AutoSize = True
        Me.lYaw.Location = New System.Drawing.Point(189, 490)
        Me.lYaw.Name = "lYaw"
        Me.lYaw.Size = New System.Drawing.Size(26, 12)
        Me.lYaw.TabIndex = 209
        Me.lYaw.Text = "Yaw"
        '
        'hs_x_s
        '
        Me.hs_x_s.Location = New System.Drawing.Point(396, 19)
        Me.hs_x_s.Name = "hs_x_s"
        Me.hs_x_s.Size = New System.Drawing.Size(100, 12)
        Me.hs_x_s.TabIndex = 215
        '
        'hs_x_e
        '
        Me.hs_x_e.Location = New System.Drawing.Point(396, 32)
        Me.hs_x_e.Name = "hs_x_e"
        Me.hs_x_e.Size = New System.Drawing.Size(100, 12)
        Me.hs_x_e.SmallChange = 10
        Me.hs_x_e.TabIndex = 216
        '
        'hs_y_s
        '
        Me.hs_y_s.Location = New System.Drawing.Point(523, 19)
        Me.hs_y_s.Name = "hs_y_s"
        Me.hs_y_s.Size = New System.Drawing.Size(100, 12)
        Me.hs_y_s.TabIndex = 217
        '
        'hs_y_e
        '
        Me.hs_y_e.Location = New System.Drawing.Point(523, 32)
        Me.hs_y_e.Name = "hs_y_e"
        Me.hs_y_e.Size = New System.Drawing.Size(100, 12)
        Me.hs_y_e.TabIndex = 218
        '
        'hs_z_s
        '
        Me.hs_z_s.Location = New System.Drawing.Point(649, 19)
        Me.hs_z_s.Name = "hs_z_s"
        Me.hs_z_s.Size = New System.Drawing.Size(100, 12)
        Me.hs_z_s.TabIndex = 219
        '
        'hs_z_e
        '
        Me.hs_z_e.Location = New System.Drawing.Point(649, 32)
        Me.hs_z_e.Name = "hs_z_e"
        Me.hs_z_e.Size = New System.Drawing.Size(100, 12)
        Me.hs_z_e.TabIndex = 220
        '
        'Form3Ddisp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(764, 513)
        Me.Controls.Add(Me.hs_z_e)
        Me.Controls.Add(Me.hs_z_s)
        Me.Controls.Add(Me.hs_y_e)
        Me.Controls.Add(Me.hs_y_s)
        Me.Controls.Add(Me.hs_x_e)
        Me.Controls.Add(Me.hs_x_s)
        Me.Controls.Add(Me.ndZoom)
        Me.Controls.Add(Me.lZoom)
        Me.Controls.Add(Me.ndPitch)
        Me.Controls.Add(Me.lPitch)
        Me.Controls.Add(Me.ndYaw)
        Me.Controls.Add(Me.lYaw)
        Me.Controls.Add(Me.cbFrame)
        Me.Controls.Add(Me.cbBox)
        Me.Controls.Add(Me.CheckLight)
        Me.Controls.Add(Me.btnQuit)
        Me.Controls.Add(Me.nudTrsp)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cbPhoto)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lFps)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(780, 551)
        Me.Name = "Form3Ddisp"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "3DDisp"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.nudRatio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTrsp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ndZoom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ndPitch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ndYaw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lFps As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents nudRatio As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents nudSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbPhoto As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents nudTrsp As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbFrame As System.Windows.Forms.CheckBox
    Friend WithEvents cbBox As System.Windows.Forms.CheckBox
    Friend WithEvents CheckLight As System.Windows.Forms.CheckBox
    Friend WithEvents btnQuit As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ndZoom As System.Windows.Forms.NumericUpDown
    Friend WithEvents lZoom As System.Windows.Forms.Label
    Friend WithEvents ndPitch As System.Windows.Forms.NumericUpDown
    Friend WithEvents lPitch As System.Windows.Forms.Label
    Friend WithEvents ndYaw As System.Windows.Forms.NumericUpDown
    Friend WithEvents lYaw As System.Windows.Forms.Label
    Friend WithEvents hs_x_s As System.Windows.Forms.HScrollBar
    Friend WithEvents hs_x_e As System.Windows.Forms.HScrollBar
    Friend WithEvents hs_y_s As System.Windows.Forms.HScrollBar
    Friend WithEvents hs_y_e As System.Windows.Forms.HScrollBar
    Friend WithEvents hs_z_s As System.Windows.Forms.HScrollBar
    Friend WithEvents hs_z_e As System.Windows.Forms.HScrollBar
End Class
