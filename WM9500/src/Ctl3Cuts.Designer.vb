<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Ctl3Cuts
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Ctl3Cuts))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LabelYZ_R = New System.Windows.Forms.Label()
        Me.LabelXY_R = New System.Windows.Forms.Label()
        Me.LabelYZ_F = New System.Windows.Forms.Label()
        Me.LabelXY_F = New System.Windows.Forms.Label()
        Me.PictureBoxYZ = New System.Windows.Forms.PictureBox()
        Me.PictureBoxXY = New System.Windows.Forms.PictureBox()
        Me.PictureBoxXZ = New System.Windows.Forms.PictureBox()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBoxYZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxXY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxXZ, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Panel1.Controls.Add(Me.LabelYZ_R)
        Me.Panel1.Controls.Add(Me.LabelXY_R)
        Me.Panel1.Controls.Add(Me.LabelYZ_F)
        Me.Panel1.Controls.Add(Me.LabelXY_F)
        Me.Panel1.Controls.Add(Me.PictureBoxYZ)
        Me.Panel1.Controls.Add(Me.PictureBoxXY)
        Me.Panel1.Controls.Add(Me.PictureBoxXZ)
        Me.Panel1.Name = "Panel1"
        '
        'LabelYZ_R
        '
        resources.ApplyResources(Me.LabelYZ_R, "LabelYZ_R")
        Me.LabelYZ_R.ForeColor = System.Drawing.Color.LightGray
        Me.LabelYZ_R.Name = "LabelYZ_R"
        '
        'LabelXY_R
        '
        resources.ApplyResources(Me.LabelXY_R, "LabelXY_R")
        Me.LabelXY_R.ForeColor = System.Drawing.Color.LightGray
        Me.LabelXY_R.Name = "LabelXY_R"
        '
        'LabelYZ_F
        '
        resources.ApplyResources(Me.LabelYZ_F, "LabelYZ_F")
        Me.LabelYZ_F.ForeColor = System.Drawing.Color.LightGray
        Me.LabelYZ_F.Name = "LabelYZ_F"
        '
        'LabelXY_F
        '
        resources.ApplyResources(Me.LabelXY_F, "LabelXY_F")
        Me.LabelXY_F.ForeColor = System.Drawing.Color.LightGray
        Me.LabelXY_F.Name = "LabelXY_F"
        '
        'PictureBoxYZ
        '
        resources.ApplyResources(Me.PictureBoxYZ, "PictureBoxYZ")
        Me.PictureBoxYZ.BackColor = System.Drawing.Color.Magenta
        Me.PictureBoxYZ.Name = "PictureBoxYZ"
        Me.PictureBoxYZ.TabStop = False
        '
        'PictureBoxXY
        '
        resources.ApplyResources(Me.PictureBoxXY, "PictureBoxXY")
        Me.PictureBoxXY.BackColor = System.Drawing.Color.Magenta
        Me.PictureBoxXY.Name = "PictureBoxXY"
        Me.PictureBoxXY.TabStop = False
        '
        'PictureBoxXZ
        '
        resources.ApplyResources(Me.PictureBoxXZ, "PictureBoxXZ")
        Me.PictureBoxXZ.BackColor = System.Drawing.Color.Magenta
        Me.PictureBoxXZ.Name = "PictureBoxXZ"
        Me.PictureBoxXZ.TabStop = False
        '
        'Ctl3Cuts
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Panel1)
        Me.Name = "Ctl3Cuts"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBoxYZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxXY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxXZ, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents LabelYZ_R As Label
    Friend WithEvents LabelXY_R As Label
    Friend WithEvents LabelYZ_F As Label
    Friend WithEvents LabelXY_F As Label
    Friend WithEvents PictureBoxYZ As PictureBox
    Friend WithEvents PictureBoxXY As PictureBox
    Friend WithEvents PictureBoxXZ As PictureBox
End Class
