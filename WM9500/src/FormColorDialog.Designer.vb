<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormColorDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormColorDialog))
        Me.ListViewColor = New System.Windows.Forms.ListView()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOkay = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ListViewColor
        '
        resources.ApplyResources(Me.ListViewColor, "ListViewColor")
        Me.ListViewColor.BackColor = System.Drawing.Color.White
        Me.ListViewColor.HideSelection = False
        Me.ListViewColor.Name = "ListViewColor"
        Me.ListViewColor.UseCompatibleStateImageBehavior = False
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
        'FormColorDialog
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOkay)
        Me.Controls.Add(Me.ListViewColor)
        Me.Name = "FormColorDialog"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ListViewColor As Windows.Forms.ListView
    Friend WithEvents ButtonCancel As Windows.Forms.Button
    Friend WithEvents ButtonOkay As Windows.Forms.Button
End Class
