<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CtlParamNardaEHP50F
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
        Me.ButtonWaveform = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBoxSpan = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBoxInputRange = New System.Windows.Forms.ComboBox()
        Me.PanelFocusShelter = New System.Windows.Forms.Panel()
        Me.LabelBatteryVolt = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ComboBoxYUnitE = New System.Windows.Forms.ComboBox()
        Me.ComboBoxYUnitM = New System.Windows.Forms.ComboBox()
        Me.LabelBattery = New System.Windows.Forms.Label()
        Me.PanelBattery = New System.Windows.Forms.Panel()
        Me.PanelFrame = New System.Windows.Forms.Panel()
        Me.PanelBar = New System.Windows.Forms.Panel()
        Me.PanelBattery.SuspendLayout()
        Me.PanelFrame.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonWaveform
        '
        Me.ButtonWaveform.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ButtonWaveform.Location = New System.Drawing.Point(238, 367)
        Me.ButtonWaveform.Name = "ButtonWaveform"
        Me.ButtonWaveform.Size = New System.Drawing.Size(135, 32)
        Me.ButtonWaveform.TabIndex = 74
        Me.ButtonWaveform.Text = "Check Waveform"
        Me.ButtonWaveform.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(11, 136)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(42, 16)
        Me.Label1.TabIndex = 108
        Me.Label1.Text = "Span"
        '
        'ComboBoxSpan
        '
        Me.ComboBoxSpan.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxSpan.FormattingEnabled = True
        Me.ComboBoxSpan.Location = New System.Drawing.Point(113, 129)
        Me.ComboBoxSpan.Name = "ComboBoxSpan"
        Me.ComboBoxSpan.Size = New System.Drawing.Size(190, 24)
        Me.ComboBoxSpan.TabIndex = 109
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(11, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(91, 16)
        Me.Label2.TabIndex = 110
        Me.Label2.Text = "Input/Range"
        '
        'ComboBoxInputRange
        '
        Me.ComboBoxInputRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxInputRange.FormattingEnabled = True
        Me.ComboBoxInputRange.Location = New System.Drawing.Point(113, 30)
        Me.ComboBoxInputRange.Name = "ComboBoxInputRange"
        Me.ComboBoxInputRange.Size = New System.Drawing.Size(190, 24)
        Me.ComboBoxInputRange.TabIndex = 111
        '
        'PanelFocusShelter
        '
        Me.PanelFocusShelter.Location = New System.Drawing.Point(26, 376)
        Me.PanelFocusShelter.Name = "PanelFocusShelter"
        Me.PanelFocusShelter.Size = New System.Drawing.Size(77, 23)
        Me.PanelFocusShelter.TabIndex = 112
        '
        'LabelBatteryVolt
        '
        Me.LabelBatteryVolt.AutoSize = True
        Me.LabelBatteryVolt.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelBatteryVolt.Location = New System.Drawing.Point(216, 6)
        Me.LabelBatteryVolt.Name = "LabelBatteryVolt"
        Me.LabelBatteryVolt.Size = New System.Drawing.Size(32, 16)
        Me.LabelBatteryVolt.TabIndex = 114
        Me.LabelBatteryVolt.Text = "---"
        Me.LabelBatteryVolt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Timer1
        '
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(195, 62)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 16)
        Me.Label3.TabIndex = 116
        Me.Label3.Text = "Unit"
        '
        'ComboBoxYUnitE
        '
        Me.ComboBoxYUnitE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxYUnitE.FormattingEnabled = True
        Me.ComboBoxYUnitE.Location = New System.Drawing.Point(233, 59)
        Me.ComboBoxYUnitE.Name = "ComboBoxYUnitE"
        Me.ComboBoxYUnitE.Size = New System.Drawing.Size(70, 24)
        Me.ComboBoxYUnitE.TabIndex = 118
        '
        'ComboBoxYUnitM
        '
        Me.ComboBoxYUnitM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxYUnitM.FormattingEnabled = True
        Me.ComboBoxYUnitM.Location = New System.Drawing.Point(260, 59)
        Me.ComboBoxYUnitM.Name = "ComboBoxYUnitM"
        Me.ComboBoxYUnitM.Size = New System.Drawing.Size(70, 24)
        Me.ComboBoxYUnitM.TabIndex = 119
        '
        'LabelBattery
        '
        Me.LabelBattery.AutoSize = True
        Me.LabelBattery.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelBattery.Location = New System.Drawing.Point(11, 6)
        Me.LabelBattery.Name = "LabelBattery"
        Me.LabelBattery.Size = New System.Drawing.Size(60, 16)
        Me.LabelBattery.TabIndex = 120
        Me.LabelBattery.Text = "Battery"
        '
        'PanelBattery
        '
        Me.PanelBattery.Controls.Add(Me.PanelFrame)
        Me.PanelBattery.Controls.Add(Me.LabelBattery)
        Me.PanelBattery.Controls.Add(Me.LabelBatteryVolt)
        Me.PanelBattery.Location = New System.Drawing.Point(0, 254)
        Me.PanelBattery.Name = "PanelBattery"
        Me.PanelBattery.Size = New System.Drawing.Size(321, 29)
        Me.PanelBattery.TabIndex = 122
        '
        'PanelFrame
        '
        Me.PanelFrame.BackColor = System.Drawing.Color.DimGray
        Me.PanelFrame.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelFrame.Controls.Add(Me.PanelBar)
        Me.PanelFrame.Location = New System.Drawing.Point(113, 5)
        Me.PanelFrame.Name = "PanelFrame"
        Me.PanelFrame.Size = New System.Drawing.Size(100, 20)
        Me.PanelFrame.TabIndex = 124
        '
        'PanelBar
        '
        Me.PanelBar.BackColor = System.Drawing.Color.LawnGreen
        Me.PanelBar.Location = New System.Drawing.Point(0, 0)
        Me.PanelBar.Name = "PanelBar"
        Me.PanelBar.Size = New System.Drawing.Size(50, 15)
        Me.PanelBar.TabIndex = 124
        '
        'CtlParamNardaEHP50F
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelBattery)
        Me.Controls.Add(Me.ComboBoxYUnitE)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PanelFocusShelter)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ComboBoxInputRange)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ComboBoxSpan)
        Me.Controls.Add(Me.ButtonWaveform)
        Me.Controls.Add(Me.ComboBoxYUnitM)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 12.0!)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimumSize = New System.Drawing.Size(380, 410)
        Me.Name = "CtlParamNardaEHP50F"
        Me.Size = New System.Drawing.Size(380, 410)
        Me.PanelBattery.ResumeLayout(False)
        Me.PanelBattery.PerformLayout()
        Me.PanelFrame.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonWaveform As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxSpan As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxInputRange As System.Windows.Forms.ComboBox
    Friend WithEvents PanelFocusShelter As System.Windows.Forms.Panel
    Friend WithEvents LabelBatteryVolt As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label3 As Label
    Friend WithEvents ComboBoxYUnitE As ComboBox
    Friend WithEvents ComboBoxYUnitM As ComboBox
    Friend WithEvents LabelBattery As Label
    Friend WithEvents PanelBattery As Panel
    Friend WithEvents PanelFrame As Panel
    Friend WithEvents PanelBar As Panel
End Class
