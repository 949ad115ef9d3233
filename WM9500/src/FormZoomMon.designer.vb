<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormZoomMon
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormZoomMon))
        Me.PictureCamera = New System.Windows.Forms.PictureBox()
        Me.BtnCapture = New System.Windows.Forms.Button()
        Me.ChkPrevImage = New System.Windows.Forms.CheckBox()
        Me.TbTransparency = New System.Windows.Forms.TrackBar()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CbSize = New System.Windows.Forms.ComboBox()
        Me.BtnProperty = New System.Windows.Forms.Button()
        CType(Me.PictureCamera, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TbTransparency, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureCamera
        '
        resources.ApplyResources(Me.PictureCamera, "PictureCamera")
        Me.PictureCamera.BackColor = System.Drawing.SystemColors.Window
        Me.PictureCamera.Name = "PictureCamera"
        Me.PictureCamera.TabStop = False
        '
        'BtnCapture
        '
        resources.ApplyResources(Me.BtnCapture, "BtnCapture")
        Me.BtnCapture.Name = "BtnCapture"
        Me.BtnCapture.UseVisualStyleBackColor = True
        '
        'ChkPrevImage
        '
        resources.ApplyResources(Me.ChkPrevImage, "ChkPrevImage")
        Me.ChkPrevImage.Name = "ChkPrevImage"
        Me.ChkPrevImage.UseVisualStyleBackColor = True
        '
        'TbTransparency
        '
        resources.ApplyResources(Me.TbTransparency, "TbTransparency")
        Me.TbTransparency.Maximum = 100
        Me.TbTransparency.Name = "TbTransparency"
        Me.TbTransparency.Value = 50
        '
        'BtnClose
        '
        resources.ApplyResources(Me.BtnClose, "BtnClose")
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'CbSize
        '
        resources.ApplyResources(Me.CbSize, "CbSize")
        Me.CbSize.FormattingEnabled = True
        Me.CbSize.Items.AddRange(New Object() {resources.GetString("CbSize.Items"), resources.GetString("CbSize.Items1"), resources.GetString("CbSize.Items2"), resources.GetString("CbSize.Items3"), resources.GetString("CbSize.Items4"), resources.GetString("CbSize.Items5"), resources.GetString("CbSize.Items6")})
        Me.CbSize.Name = "CbSize"
        '
        'BtnProperty
        '
        resources.ApplyResources(Me.BtnProperty, "BtnProperty")
        Me.BtnProperty.Name = "BtnProperty"
        Me.BtnProperty.UseVisualStyleBackColor = True
        '
        'FormZoomMon
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.BtnProperty)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CbSize)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.ChkPrevImage)
        Me.Controls.Add(Me.BtnCapture)
        Me.Controls.Add(Me.PictureCamera)
        Me.Controls.Add(Me.TbTransparency)
        Me.Name = "FormZoomMon"
        CType(Me.PictureCamera, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TbTransparency, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureCamera As System.Windows.Forms.PictureBox
    Friend WithEvents BtnCapture As System.Windows.Forms.Button
    Friend WithEvents ChkPrevImage As System.Windows.Forms.CheckBox
    Friend WithEvents TbTransparency As System.Windows.Forms.TrackBar
    Friend WithEvents BtnClose As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CbSize As System.Windows.Forms.ComboBox
    Friend WithEvents BtnProperty As System.Windows.Forms.Button
End Class
