Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormSetOffset
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetOffset))
        Me.lSenserOffs = New System.Windows.Forms.Label()
        Me.nudOffsmmY = New System.Windows.Forms.NumericUpDown()
        Me.btnQuit = New System.Windows.Forms.Button()
        Me.btnSet = New System.Windows.Forms.Button()
        Me.lMp = New System.Windows.Forms.Label()
        Me.btnOpenTpp = New System.Windows.Forms.Button()
        Me.lProjectFile = New System.Windows.Forms.Label()
        Me.lResMsg = New System.Windows.Forms.Label()
        Me.cbMakerPlate = New System.Windows.Forms.ComboBox()
        Me.lPf = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.nudOffsmmZ = New System.Windows.Forms.NumericUpDown()
        CType(Me.nudOffsmmY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudOffsmmZ, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lSenserOffs
        '
        resources.ApplyResources(Me.lSenserOffs, "lSenserOffs")
        Me.lSenserOffs.Name = "lSenserOffs"
        '
        'nudOffsmmY
        '
        resources.ApplyResources(Me.nudOffsmmY, "nudOffsmmY")
        Me.nudOffsmmY.DecimalPlaces = 1
        Me.nudOffsmmY.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudOffsmmY.Maximum = New Decimal(New Integer() {2000, 0, 0, 0})
        Me.nudOffsmmY.Minimum = New Decimal(New Integer() {500, 0, 0, -2147483648})
        Me.nudOffsmmY.Name = "nudOffsmmY"
        '
        'btnQuit
        '
        resources.ApplyResources(Me.btnQuit, "btnQuit")
        Me.btnQuit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.UseVisualStyleBackColor = True
        '
        'btnSet
        '
        resources.ApplyResources(Me.btnSet, "btnSet")
        Me.btnSet.Name = "btnSet"
        Me.btnSet.UseVisualStyleBackColor = True
        '
        'lMp
        '
        resources.ApplyResources(Me.lMp, "lMp")
        Me.lMp.Name = "lMp"
        '
        'btnOpenTpp
        '
        resources.ApplyResources(Me.btnOpenTpp, "btnOpenTpp")
        Me.btnOpenTpp.Name = "btnOpenTpp"
        Me.btnOpenTpp.UseVisualStyleBackColor = True
        '
        'lProjectFile
        '
        resources.ApplyResources(Me.lProjectFile, "lProjectFile")
        Me.lProjectFile.BackColor = System.Drawing.SystemColors.Window
        Me.lProjectFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lProjectFile.Name = "lProjectFile"
        '
        'lResMsg
        '
        resources.ApplyResources(Me.lResMsg, "lResMsg")
        Me.lResMsg.Name = "lResMsg"
        '
        'cbMakerPlate
        '
        resources.ApplyResources(Me.cbMakerPlate, "cbMakerPlate")
        Me.cbMakerPlate.FormattingEnabled = True
        Me.cbMakerPlate.Name = "cbMakerPlate"
        '
        'lPf
        '
        resources.ApplyResources(Me.lPf, "lPf")
        Me.lPf.Name = "lPf"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'nudOffsmmZ
        '
        resources.ApplyResources(Me.nudOffsmmZ, "nudOffsmmZ")
        Me.nudOffsmmZ.DecimalPlaces = 1
        Me.nudOffsmmZ.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudOffsmmZ.Maximum = New Decimal(New Integer() {2000, 0, 0, 0})
        Me.nudOffsmmZ.Minimum = New Decimal(New Integer() {500, 0, 0, -2147483648})
        Me.nudOffsmmZ.Name = "nudOffsmmZ"
        '
        'FormSetOffset
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnQuit
        Me.ControlBox = False
        Me.Controls.Add(Me.nudOffsmmZ)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lPf)
        Me.Controls.Add(Me.cbMakerPlate)
        Me.Controls.Add(Me.lResMsg)
        Me.Controls.Add(Me.lProjectFile)
        Me.Controls.Add(Me.btnOpenTpp)
        Me.Controls.Add(Me.lMp)
        Me.Controls.Add(Me.btnSet)
        Me.Controls.Add(Me.btnQuit)
        Me.Controls.Add(Me.nudOffsmmY)
        Me.Controls.Add(Me.lSenserOffs)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetOffset"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        CType(Me.nudOffsmmY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudOffsmmZ, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lSenserOffs As System.Windows.Forms.Label
    Friend WithEvents nudOffsmmY As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnQuit As System.Windows.Forms.Button
    Friend WithEvents btnSet As System.Windows.Forms.Button
    Friend WithEvents lMp As Label
    Friend WithEvents btnOpenTpp As Button
    Friend WithEvents lProjectFile As Label
    Friend WithEvents lResMsg As Label
    Friend WithEvents cbMakerPlate As ComboBox
    Friend WithEvents lPf As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents nudOffsmmZ As NumericUpDown
End Class
