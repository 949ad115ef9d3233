<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCalibSetting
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormCalibSetting))
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOkay = New System.Windows.Forms.Button()
        Me.LabelMessage = New System.Windows.Forms.Label()
        Me.RadioBallOne = New System.Windows.Forms.RadioButton()
        Me.RadioBallSome = New System.Windows.Forms.RadioButton()
        Me.LabelBall = New System.Windows.Forms.Label()
        Me.LayoutBall = New System.Windows.Forms.TableLayoutPanel()
        Me.LayoutBall.SuspendLayout()
        Me.SuspendLayout()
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
        'LabelMessage
        '
        resources.ApplyResources(Me.LabelMessage, "LabelMessage")
        Me.LabelMessage.Name = "LabelMessage"
        '
        'RadioBallOne
        '
        resources.ApplyResources(Me.RadioBallOne, "RadioBallOne")
        Me.RadioBallOne.Name = "RadioBallOne"
        Me.RadioBallOne.TabStop = True
        Me.RadioBallOne.UseVisualStyleBackColor = True
        '
        'RadioBallSome
        '
        resources.ApplyResources(Me.RadioBallSome, "RadioBallSome")
        Me.RadioBallSome.Name = "RadioBallSome"
        Me.RadioBallSome.TabStop = True
        Me.RadioBallSome.UseVisualStyleBackColor = True
        '
        'LabelBall
        '
        resources.ApplyResources(Me.LabelBall, "LabelBall")
        Me.LabelBall.Name = "LabelBall"
        '
        'LayoutBall
        '
        resources.ApplyResources(Me.LayoutBall, "LayoutBall")
        Me.LayoutBall.Controls.Add(Me.LabelBall, 0, 0)
        Me.LayoutBall.Controls.Add(Me.RadioBallSome, 1, 1)
        Me.LayoutBall.Controls.Add(Me.RadioBallOne, 1, 0)
        Me.LayoutBall.Name = "LayoutBall"
        '
        'FormCalibSetting
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.LayoutBall)
        Me.Controls.Add(Me.LabelMessage)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOkay)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCalibSetting"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.LayoutBall.ResumeLayout(False)
        Me.LayoutBall.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ButtonCancel As Button
    Friend WithEvents ButtonOkay As Button
    Friend WithEvents LabelMessage As Label
    Friend WithEvents RadioBallOne As RadioButton
    Friend WithEvents RadioBallSome As RadioButton
    Friend WithEvents LabelBall As Label
    Friend WithEvents LayoutBall As TableLayoutPanel
End Class
