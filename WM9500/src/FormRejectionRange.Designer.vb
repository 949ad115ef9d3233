<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormRejectionRange
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドしてコンポーネント一覧をクリーンアップします。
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormRejectionRange))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOkay = New System.Windows.Forms.Button()
        Me.dgNrInfo = New System.Windows.Forms.DataGridView()
        Me.Column0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cValid = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.cStartFreq = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cStopFreq = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cNote = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cbTraceVisible = New System.Windows.Forms.CheckBox()
        CType(Me.dgNrInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOkay
        '
        resources.ApplyResources(Me.ButtonOkay, "ButtonOkay")
        Me.ButtonOkay.Name = "ButtonOkay"
        Me.ButtonOkay.UseVisualStyleBackColor = True
        '
        'dgNrInfo
        '
        resources.ApplyResources(Me.dgNrInfo, "dgNrInfo")
        Me.dgNrInfo.AllowUserToResizeColumns = False
        Me.dgNrInfo.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft YaHei UI", 11.25!)
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgNrInfo.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgNrInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgNrInfo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column0, Me.cValid, Me.cStartFreq, Me.cStopFreq, Me.cNote})
        Me.dgNrInfo.Name = "dgNrInfo"
        Me.dgNrInfo.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.dgNrInfo.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgNrInfo.RowTemplate.Height = 21
        '
        'Column0
        '
        Me.Column0.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        resources.ApplyResources(Me.Column0, "Column0")
        Me.Column0.Name = "Column0"
        Me.Column0.ReadOnly = True
        Me.Column0.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column0.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'cValid
        '
        Me.cValid.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        resources.ApplyResources(Me.cValid, "cValid")
        Me.cValid.Name = "cValid"
        Me.cValid.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'cStartFreq
        '
        Me.cStartFreq.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle2.NullValue = Nothing
        Me.cStartFreq.DefaultCellStyle = DataGridViewCellStyle2
        resources.ApplyResources(Me.cStartFreq, "cStartFreq")
        Me.cStartFreq.Name = "cStartFreq"
        Me.cStartFreq.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'cStopFreq
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.cStopFreq.DefaultCellStyle = DataGridViewCellStyle3
        resources.ApplyResources(Me.cStopFreq, "cStopFreq")
        Me.cStopFreq.Name = "cStopFreq"
        Me.cStopFreq.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'cNote
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.cNote.DefaultCellStyle = DataGridViewCellStyle4
        resources.ApplyResources(Me.cNote, "cNote")
        Me.cNote.Name = "cNote"
        Me.cNote.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'cbTraceVisible
        '
        resources.ApplyResources(Me.cbTraceVisible, "cbTraceVisible")
        Me.cbTraceVisible.Name = "cbTraceVisible"
        Me.cbTraceVisible.UseVisualStyleBackColor = True
        '
        'FormRejectionRange
        '
        Me.AcceptButton = Me.ButtonOkay
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.ButtonCancel
        Me.ControlBox = False
        Me.Controls.Add(Me.cbTraceVisible)
        Me.Controls.Add(Me.dgNrInfo)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOkay)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormRejectionRange"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        CType(Me.dgNrInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ButtonCancel As Button
    Friend WithEvents ButtonOkay As Button
    Friend WithEvents dgNrInfo As DataGridView
    Friend WithEvents cbTraceVisible As CheckBox
    Friend WithEvents Column0 As DataGridViewTextBoxColumn
    Friend WithEvents cValid As DataGridViewCheckBoxColumn
    Friend WithEvents cStartFreq As DataGridViewTextBoxColumn
    Friend WithEvents cStopFreq As DataGridViewTextBoxColumn
    Friend WithEvents cNote As DataGridViewTextBoxColumn
End Class
