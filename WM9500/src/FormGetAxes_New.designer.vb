<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormGetAxes_New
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
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormGetAxes_New))
		Me.LayoutAxes = New System.Windows.Forms.TableLayoutPanel()
		Me.TextBox_Z = New System.Windows.Forms.TextBox()
		Me.LabelUnitAxisZ = New System.Windows.Forms.Label()
		Me.TextBox_Y = New System.Windows.Forms.TextBox()
		Me.LabelUnitAxisY = New System.Windows.Forms.Label()
		Me.LabelUnitAxisX = New System.Windows.Forms.Label()
		Me.LabelAxisX = New System.Windows.Forms.Label()
		Me.LabelAxisY = New System.Windows.Forms.Label()
		Me.LabelAxisZ = New System.Windows.Forms.Label()
		Me.TextBox_X = New System.Windows.Forms.TextBox()
		Me.LabelMessage = New System.Windows.Forms.Label()
		Me.ButtonCancel = New System.Windows.Forms.Button()
		Me.ButtonOkay = New System.Windows.Forms.Button()
		Me.TimerMeasure = New System.Windows.Forms.Timer(Me.components)
		Me.LabelTrackable = New System.Windows.Forms.Label()
		Me.ImageTrackable = New System.Windows.Forms.ImageList(Me.components)
		Me.LabelDioStatus = New System.Windows.Forms.Label()
		Me.ImageDio = New System.Windows.Forms.ImageList(Me.components)
		Me.LayoutAxes.SuspendLayout()
		Me.SuspendLayout()
		'
		'LayoutAxes
		'
		resources.ApplyResources(Me.LayoutAxes, "LayoutAxes")
		Me.LayoutAxes.Controls.Add(Me.TextBox_Z, 1, 2)
		Me.LayoutAxes.Controls.Add(Me.LabelUnitAxisZ, 2, 2)
		Me.LayoutAxes.Controls.Add(Me.TextBox_Y, 1, 1)
		Me.LayoutAxes.Controls.Add(Me.LabelUnitAxisY, 2, 1)
		Me.LayoutAxes.Controls.Add(Me.LabelUnitAxisX, 2, 0)
		Me.LayoutAxes.Controls.Add(Me.LabelAxisX, 0, 0)
		Me.LayoutAxes.Controls.Add(Me.LabelAxisY, 0, 1)
		Me.LayoutAxes.Controls.Add(Me.LabelAxisZ, 0, 2)
		Me.LayoutAxes.Controls.Add(Me.TextBox_X, 1, 0)
		Me.LayoutAxes.Name = "LayoutAxes"
		'
		'TextBox_Z
		'
		resources.ApplyResources(Me.TextBox_Z, "TextBox_Z")
		Me.TextBox_Z.BackColor = System.Drawing.SystemColors.Window
		Me.TextBox_Z.Name = "TextBox_Z"
		Me.TextBox_Z.ReadOnly = True
		'
		'LabelUnitAxisZ
		'
		resources.ApplyResources(Me.LabelUnitAxisZ, "LabelUnitAxisZ")
		Me.LabelUnitAxisZ.Name = "LabelUnitAxisZ"
		'
		'TextBox_Y
		'
		resources.ApplyResources(Me.TextBox_Y, "TextBox_Y")
		Me.TextBox_Y.BackColor = System.Drawing.SystemColors.Window
		Me.TextBox_Y.Name = "TextBox_Y"
		Me.TextBox_Y.ReadOnly = True
		'
		'LabelUnitAxisY
		'
		resources.ApplyResources(Me.LabelUnitAxisY, "LabelUnitAxisY")
		Me.LabelUnitAxisY.Name = "LabelUnitAxisY"
		'
		'LabelUnitAxisX
		'
		resources.ApplyResources(Me.LabelUnitAxisX, "LabelUnitAxisX")
		Me.LabelUnitAxisX.Name = "LabelUnitAxisX"
		'
		'LabelAxisX
		'
		resources.ApplyResources(Me.LabelAxisX, "LabelAxisX")
		Me.LabelAxisX.Name = "LabelAxisX"
		'
		'LabelAxisY
		'
		resources.ApplyResources(Me.LabelAxisY, "LabelAxisY")
		Me.LabelAxisY.Name = "LabelAxisY"
		'
		'LabelAxisZ
		'
		resources.ApplyResources(Me.LabelAxisZ, "LabelAxisZ")
		Me.LabelAxisZ.Name = "LabelAxisZ"
		'
		'TextBox_X
		'
		resources.ApplyResources(Me.TextBox_X, "TextBox_X")
		Me.TextBox_X.BackColor = System.Drawing.SystemColors.Window
		Me.TextBox_X.Name = "TextBox_X"
		Me.TextBox_X.ReadOnly = True
		'
		'LabelMessage
		'
		resources.ApplyResources(Me.LabelMessage, "LabelMessage")
		Me.LabelMessage.Name = "LabelMessage"
		'
		'ButtonCancel
		'
		resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
		Me.ButtonCancel.Name = "ButtonCancel"
		Me.ButtonCancel.UseVisualStyleBackColor = True
		'
		'ButtonOkay
		'
		resources.ApplyResources(Me.ButtonOkay, "ButtonOkay")
		Me.ButtonOkay.Name = "ButtonOkay"
		Me.ButtonOkay.UseVisualStyleBackColor = True
		'
		'TimerMeasure
		'
		'
		'LabelTrackable
		'
		Me.LabelTrackable.BackColor = System.Drawing.Color.Transparent
		resources.ApplyResources(Me.LabelTrackable, "LabelTrackable")
		Me.LabelTrackable.ImageList = Me.ImageTrackable
		Me.LabelTrackable.Name = "LabelTrackable"
		'
		'ImageTrackable
		'
		Me.ImageTrackable.ImageStream = CType(resources.GetObject("ImageTrackable.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImageTrackable.TransparentColor = System.Drawing.Color.Transparent
		Me.ImageTrackable.Images.SetKeyName(0, "Trackable_s.png")
		Me.ImageTrackable.Images.SetKeyName(1, "UnTrackable_s.png")
		'
		'LabelDioStatus
		'
		Me.LabelDioStatus.BackColor = System.Drawing.Color.Transparent
		resources.ApplyResources(Me.LabelDioStatus, "LabelDioStatus")
		Me.LabelDioStatus.ImageList = Me.ImageDio
		Me.LabelDioStatus.Name = "LabelDioStatus"
		'
		'ImageDio
		'
		Me.ImageDio.ImageStream = CType(resources.GetObject("ImageDio.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImageDio.TransparentColor = System.Drawing.Color.Transparent
		Me.ImageDio.Images.SetKeyName(0, "SwitchOn.png")
		Me.ImageDio.Images.SetKeyName(1, "SwitchOff.png")
		'
		'FormGetAxes_New
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		resources.ApplyResources(Me, "$this")
		Me.Controls.Add(Me.LabelTrackable)
		Me.Controls.Add(Me.LabelDioStatus)
		Me.Controls.Add(Me.ButtonCancel)
		Me.Controls.Add(Me.ButtonOkay)
		Me.Controls.Add(Me.LayoutAxes)
		Me.Controls.Add(Me.LabelMessage)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FormGetAxes_New"
		Me.ShowInTaskbar = False
		Me.LayoutAxes.ResumeLayout(False)
		Me.LayoutAxes.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Friend WithEvents LayoutAxes As TableLayoutPanel
	Friend WithEvents LabelUnitAxisZ As Label
	Friend WithEvents LabelUnitAxisY As Label
	Friend WithEvents LabelUnitAxisX As Label
	Friend WithEvents LabelAxisX As Label
	Friend WithEvents LabelAxisY As Label
	Friend WithEvents LabelAxisZ As Label
	Friend WithEvents LabelMessage As Label
	Friend WithEvents ButtonCancel As Button
	Friend WithEvents ButtonOkay As Button
	Friend WithEvents TimerMeasure As Timer
	Friend WithEvents LabelTrackable As Label
	Friend WithEvents ImageTrackable As ImageList
	Friend WithEvents LabelDioStatus As Label
	Friend WithEvents ImageDio As ImageList
	Friend WithEvents TextBox_X As TextBox
	Friend WithEvents TextBox_Y As TextBox
	Friend WithEvents TextBox_Z As TextBox
End Class
