<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormDataTool
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDataTool))
        Me.cbMode = New System.Windows.Forms.ComboBox()
        Me.btnExec = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnFrom = New System.Windows.Forms.Button()
        Me.lFromtitl = New System.Windows.Forms.Label()
        Me.lTotitl = New System.Windows.Forms.Label()
        Me.btnTo = New System.Windows.Forms.Button()
        Me.lModetitle = New System.Windows.Forms.Label()
        Me.tbFromData = New System.Windows.Forms.TextBox()
        Me.tbToDir = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'cbMode
        '
        resources.ApplyResources(Me.cbMode, "cbMode")
        Me.cbMode.BackColor = System.Drawing.Color.LemonChiffon
        Me.cbMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMode.FormattingEnabled = True
        Me.cbMode.Items.AddRange(New Object() {resources.GetString("cbMode.Items"), resources.GetString("cbMode.Items1"), resources.GetString("cbMode.Items2")})
        Me.cbMode.Name = "cbMode"
        '
        'btnExec
        '
        resources.ApplyResources(Me.btnExec, "btnExec")
        Me.btnExec.Name = "btnExec"
        Me.btnExec.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnFrom
        '
        resources.ApplyResources(Me.btnFrom, "btnFrom")
        Me.btnFrom.Image = My.Resources.Resources.PrintEntireDocument
        Me.btnFrom.Name = "btnFrom"
        Me.btnFrom.UseVisualStyleBackColor = True
        '
        'lFromtitl
        '
        resources.ApplyResources(Me.lFromtitl, "lFromtitl")
        Me.lFromtitl.Name = "lFromtitl"
        '
        'lTotitl
        '
        resources.ApplyResources(Me.lTotitl, "lTotitl")
        Me.lTotitl.Name = "lTotitl"
        '
        'btnTo
        '
        resources.ApplyResources(Me.btnTo, "btnTo")
        Me.btnTo.Image = My.Resources.Resources.Folder
        Me.btnTo.Name = "btnTo"
        Me.btnTo.UseVisualStyleBackColor = True
        '
        'lModetitle
        '
        resources.ApplyResources(Me.lModetitle, "lModetitle")
        Me.lModetitle.Name = "lModetitle"
        '
        'tbFromData
        '
        resources.ApplyResources(Me.tbFromData, "tbFromData")
        Me.tbFromData.Name = "tbFromData"
        Me.tbFromData.TabStop = False
        '
        'tbToDir
        '
        resources.ApplyResources(Me.tbToDir, "tbToDir")
        Me.tbToDir.Name = "tbToDir"
        Me.tbToDir.TabStop = False
        '
        'FormDataTool
        '
        Me.AcceptButton = Me.btnExec
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.tbToDir)
        Me.Controls.Add(Me.tbFromData)
        Me.Controls.Add(Me.lModetitle)
        Me.Controls.Add(Me.btnTo)
        Me.Controls.Add(Me.lTotitl)
        Me.Controls.Add(Me.lFromtitl)
        Me.Controls.Add(Me.btnFrom)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnExec)
        Me.Controls.Add(Me.cbMode)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDataTool"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbMode As ComboBox
    Friend WithEvents btnExec As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnFrom As Button
    Friend WithEvents lFromtitl As Label
    Friend WithEvents lTotitl As Label
    Friend WithEvents btnTo As Button
    Friend WithEvents lModetitle As Label
    Friend WithEvents tbFromData As TextBox
    Friend WithEvents tbToDir As TextBox
End Class
