<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CtlStdMap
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CtlStdMap))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PictureBoxXZ = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RadioResDispSummary = New System.Windows.Forms.RadioButton()
        Me.RadioResDispEach = New System.Windows.Forms.RadioButton()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PictureBoxXZ, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.PictureBoxXZ, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'PictureBoxXZ
        '
        resources.ApplyResources(Me.PictureBoxXZ, "PictureBoxXZ")
        Me.PictureBoxXZ.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PictureBoxXZ.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBoxXZ.Name = "PictureBoxXZ"
        Me.PictureBoxXZ.TabStop = False
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Controls.Add(Me.RadioResDispSummary)
        Me.Panel1.Controls.Add(Me.RadioResDispEach)
        Me.Panel1.Name = "Panel1"
        '
        'RadioResDispSummary
        '
        resources.ApplyResources(Me.RadioResDispSummary, "RadioResDispSummary")
        Me.RadioResDispSummary.Name = "RadioResDispSummary"
        Me.RadioResDispSummary.UseVisualStyleBackColor = True
        '
        'RadioResDispEach
        '
        resources.ApplyResources(Me.RadioResDispEach, "RadioResDispEach")
        Me.RadioResDispEach.Name = "RadioResDispEach"
        Me.RadioResDispEach.UseVisualStyleBackColor = True
        '
        'CtlStdMap
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "CtlStdMap"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PictureBoxXZ, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents PictureBoxXZ As PictureBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents RadioResDispEach As RadioButton
    Friend WithEvents RadioResDispSummary As RadioButton
End Class
