<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CtlDepthIndicator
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

    'Windows フォーム デザイナのために必要です
    Private components As System.ComponentModel.IContainer

    ' メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    ' Windows フォーム デザイナを使用して変更できます。  
    ' コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CtlDepthIndicator))
        Me.PictureBoxDepth = New System.Windows.Forms.PictureBox()
        Me.LabelUpper = New System.Windows.Forms.Label()
        Me.LabelLower = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        CType(Me.PictureBoxDepth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBoxDepth
        '
        resources.ApplyResources(Me.PictureBoxDepth, "PictureBoxDepth")
        Me.PictureBoxDepth.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PictureBoxDepth.Name = "PictureBoxDepth"
        Me.PictureBoxDepth.TabStop = False
        '
        'LabelUpper
        '
        resources.ApplyResources(Me.LabelUpper, "LabelUpper")
        Me.LabelUpper.BackColor = System.Drawing.Color.White
        Me.LabelUpper.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelUpper.Name = "LabelUpper"
        '
        'LabelLower
        '
        resources.ApplyResources(Me.LabelLower, "LabelLower")
        Me.LabelLower.BackColor = System.Drawing.Color.White
        Me.LabelLower.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelLower.Name = "LabelLower"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'CtlDepthIndicator
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LabelLower)
        Me.Controls.Add(Me.LabelUpper)
        Me.Controls.Add(Me.PictureBoxDepth)
        Me.Controls.Add(Me.Label1)
        Me.Name = "CtlDepthIndicator"
        CType(Me.PictureBoxDepth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PictureBoxDepth As PictureBox
    Friend WithEvents LabelUpper As Label
    Friend WithEvents LabelLower As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
End Class
