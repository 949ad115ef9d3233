<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormResult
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormResult))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmenuSaveImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmenuCopyImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.CbMapDataNrd = New System.Windows.Forms.ComboBox()
        Me.ButtonCondition = New System.Windows.Forms.Button()
        Me.cbSelMethodTHM = New System.Windows.Forms.ComboBox()
        Me.CbLinLog = New System.Windows.Forms.ComboBox()
        Me.ButtonDispMaltipleMarkerWindow = New System.Windows.Forms.Button()
        Me.LayoutResTrace = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelResPos = New System.Windows.Forms.Label()
        Me.LabelResLevel = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.cbNoDataMode = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboDispType = New System.Windows.Forms.ComboBox()
        Me.ComboMapKind = New System.Windows.Forms.ComboBox()
        Me.NumericResOpacity = New System.Windows.Forms.NumericUpDown()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cMenuMoveToMaxPt = New System.Windows.Forms.ToolStripMenuItem()
        Me.cMenuMoveToMaxPtSelectedPlane = New System.Windows.Forms.ToolStripMenuItem()
        Me.cMenuMoveToMaxPtAllPlane = New System.Windows.Forms.ToolStripMenuItem()
        Me.cMenuOthers = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmenuExtendMap2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmenuShowWorst = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cnenuSaveImage2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmaneCopyImage2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmenuSaveImageWithMarker = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmenuCopyImageWithMarker = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmenuDeleteHere = New System.Windows.Forms.ToolStripMenuItem()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.ButtonResFix = New System.Windows.Forms.Button()
        Me.ButtonResAutoGrad = New System.Windows.Forms.Button()
        Me.TextResGradHi = New System.Windows.Forms.TextBox()
        Me.LabelResGrad4 = New System.Windows.Forms.Label()
        Me.LabelResGrad3 = New System.Windows.Forms.Label()
        Me.LabelResGrad2 = New System.Windows.Forms.Label()
        Me.TextResGradLo = New System.Windows.Forms.TextBox()
        Me.PictureGradientResult = New System.Windows.Forms.PictureBox()
        Me.ComboResUnit = New System.Windows.Forms.ComboBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.NumericResOpacity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.PictureGradientResult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.SplitContainer1, "SplitContainer1")
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TableLayoutPanel5)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TableLayoutPanel3)
        '
        'TableLayoutPanel5
        '
        resources.ApplyResources(Me.TableLayoutPanel5, "TableLayoutPanel5")
        Me.TableLayoutPanel5.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TableLayoutPanel5.Controls.Add(Me.Panel5, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.LayoutResTrace, 0, 1)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmenuSaveImage, Me.cmenuCopyImage})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'cmenuSaveImage
        '
        Me.cmenuSaveImage.Name = "cmenuSaveImage"
        resources.ApplyResources(Me.cmenuSaveImage, "cmenuSaveImage")
        '
        'cmenuCopyImage
        '
        Me.cmenuCopyImage.Name = "cmenuCopyImage"
        resources.ApplyResources(Me.cmenuCopyImage, "cmenuCopyImage")
        '
        'Panel5
        '
        Me.Panel5.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Panel5.Controls.Add(Me.TableLayoutPanel6)
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Name = "Panel5"
        '
        'TableLayoutPanel6
        '
        resources.ApplyResources(Me.TableLayoutPanel6, "TableLayoutPanel6")
        Me.TableLayoutPanel6.Controls.Add(Me.CbMapDataNrd, 4, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.ButtonCondition, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.cbSelMethodTHM, 3, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.CbLinLog, 2, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.ButtonDispMaltipleMarkerWindow, 1, 0)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        '
        'CbMapDataNrd
        '
        Me.CbMapDataNrd.FormattingEnabled = True
        Me.CbMapDataNrd.Items.AddRange(New Object() {resources.GetString("CbMapDataNrd.Items"), resources.GetString("CbMapDataNrd.Items1")})
        resources.ApplyResources(Me.CbMapDataNrd, "CbMapDataNrd")
        Me.CbMapDataNrd.Name = "CbMapDataNrd"
        '
        'ButtonCondition
        '
        resources.ApplyResources(Me.ButtonCondition, "ButtonCondition")
        Me.ButtonCondition.Name = "ButtonCondition"
        Me.ButtonCondition.UseVisualStyleBackColor = True
        '
        'cbSelMethodTHM
        '
        Me.cbSelMethodTHM.FormattingEnabled = True
        Me.cbSelMethodTHM.Items.AddRange(New Object() {resources.GetString("cbSelMethodTHM.Items"), resources.GetString("cbSelMethodTHM.Items1")})
        resources.ApplyResources(Me.cbSelMethodTHM, "cbSelMethodTHM")
        Me.cbSelMethodTHM.Name = "cbSelMethodTHM"
        '
        'CbLinLog
        '
        Me.CbLinLog.FormattingEnabled = True
        Me.CbLinLog.Items.AddRange(New Object() {resources.GetString("CbLinLog.Items"), resources.GetString("CbLinLog.Items1")})
        resources.ApplyResources(Me.CbLinLog, "CbLinLog")
        Me.CbLinLog.Name = "CbLinLog"
        '
        'ButtonDispMaltipleMarkerWindow
        '
        resources.ApplyResources(Me.ButtonDispMaltipleMarkerWindow, "ButtonDispMaltipleMarkerWindow")
        Me.ButtonDispMaltipleMarkerWindow.Name = "ButtonDispMaltipleMarkerWindow"
        Me.ButtonDispMaltipleMarkerWindow.UseVisualStyleBackColor = True
        '
        'LayoutResTrace
        '
        resources.ApplyResources(Me.LayoutResTrace, "LayoutResTrace")
        Me.LayoutResTrace.ContextMenuStrip = Me.ContextMenuStrip1
        Me.LayoutResTrace.Name = "LayoutResTrace"
        '
        'TableLayoutPanel3
        '
        resources.ApplyResources(Me.TableLayoutPanel3, "TableLayoutPanel3")
        Me.TableLayoutPanel3.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TableLayoutPanel3.Controls.Add(Me.LabelResPos, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelResLevel, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel2, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        '
        'LabelResPos
        '
        resources.ApplyResources(Me.LabelResPos, "LabelResPos")
        Me.LabelResPos.Name = "LabelResPos"
        '
        'LabelResLevel
        '
        resources.ApplyResources(Me.LabelResLevel, "LabelResLevel")
        Me.LabelResLevel.Name = "LabelResLevel"
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.TableLayoutPanel3.SetColumnSpan(Me.Panel2, 2)
        Me.Panel2.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Panel2.Controls.Add(Me.cbNoDataMode)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.ComboDispType)
        Me.Panel2.Controls.Add(Me.ComboMapKind)
        Me.Panel2.Controls.Add(Me.NumericResOpacity)
        Me.Panel2.Name = "Panel2"
        '
        'cbNoDataMode
        '
        Me.cbNoDataMode.AutoCompleteCustomSource.AddRange(New String() {resources.GetString("cbNoDataMode.AutoCompleteCustomSource"), resources.GetString("cbNoDataMode.AutoCompleteCustomSource1"), resources.GetString("cbNoDataMode.AutoCompleteCustomSource2")})
        Me.cbNoDataMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbNoDataMode.FormattingEnabled = True
        Me.cbNoDataMode.Items.AddRange(New Object() {resources.GetString("cbNoDataMode.Items"), resources.GetString("cbNoDataMode.Items1"), resources.GetString("cbNoDataMode.Items2")})
        resources.ApplyResources(Me.cbNoDataMode, "cbNoDataMode")
        Me.cbNoDataMode.Name = "cbNoDataMode"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ComboDispType
        '
        Me.ComboDispType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboDispType.FormattingEnabled = True
        Me.ComboDispType.Items.AddRange(New Object() {resources.GetString("ComboDispType.Items"), resources.GetString("ComboDispType.Items1")})
        resources.ApplyResources(Me.ComboDispType, "ComboDispType")
        Me.ComboDispType.Name = "ComboDispType"
        '
        'ComboMapKind
        '
        Me.ComboMapKind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboMapKind.FormattingEnabled = True
        Me.ComboMapKind.Items.AddRange(New Object() {resources.GetString("ComboMapKind.Items"), resources.GetString("ComboMapKind.Items1"), resources.GetString("ComboMapKind.Items2")})
        resources.ApplyResources(Me.ComboMapKind, "ComboMapKind")
        Me.ComboMapKind.Name = "ComboMapKind"
        '
        'NumericResOpacity
        '
        Me.NumericResOpacity.DecimalPlaces = 1
        Me.NumericResOpacity.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        resources.ApplyResources(Me.NumericResOpacity, "NumericResOpacity")
        Me.NumericResOpacity.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericResOpacity.Name = "NumericResOpacity"
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.TableLayoutPanel3.SetColumnSpan(Me.Panel1, 2)
        Me.Panel1.ContextMenuStrip = Me.ContextMenuStrip2
        Me.Panel1.Name = "Panel1"
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cMenuMoveToMaxPt, Me.cMenuOthers, Me.ToolStripSeparator2, Me.cmenuDeleteHere})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        '
        'cMenuMoveToMaxPt
        '
        Me.cMenuMoveToMaxPt.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cMenuMoveToMaxPtSelectedPlane, Me.cMenuMoveToMaxPtAllPlane})
        Me.cMenuMoveToMaxPt.Name = "cMenuMoveToMaxPt"
        resources.ApplyResources(Me.cMenuMoveToMaxPt, "cMenuMoveToMaxPt")
        '
        'cMenuMoveToMaxPtSelectedPlane
        '
        Me.cMenuMoveToMaxPtSelectedPlane.Name = "cMenuMoveToMaxPtSelectedPlane"
        resources.ApplyResources(Me.cMenuMoveToMaxPtSelectedPlane, "cMenuMoveToMaxPtSelectedPlane")
        '
        'cMenuMoveToMaxPtAllPlane
        '
        Me.cMenuMoveToMaxPtAllPlane.Name = "cMenuMoveToMaxPtAllPlane"
        resources.ApplyResources(Me.cMenuMoveToMaxPtAllPlane, "cMenuMoveToMaxPtAllPlane")
        '
        'cMenuOthers
        '
        Me.cMenuOthers.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmenuExtendMap2, Me.cmenuShowWorst, Me.ToolStripSeparator1, Me.cnenuSaveImage2, Me.cmaneCopyImage2, Me.cmenuSaveImageWithMarker, Me.cmenuCopyImageWithMarker})
        Me.cMenuOthers.Name = "cMenuOthers"
        resources.ApplyResources(Me.cMenuOthers, "cMenuOthers")
        '
        'cmenuExtendMap2
        '
        Me.cmenuExtendMap2.Name = "cmenuExtendMap2"
        resources.ApplyResources(Me.cmenuExtendMap2, "cmenuExtendMap2")
        '
        'cmenuShowWorst
        '
        Me.cmenuShowWorst.Name = "cmenuShowWorst"
        resources.ApplyResources(Me.cmenuShowWorst, "cmenuShowWorst")
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'cnenuSaveImage2
        '
        Me.cnenuSaveImage2.Name = "cnenuSaveImage2"
        resources.ApplyResources(Me.cnenuSaveImage2, "cnenuSaveImage2")
        '
        'cmaneCopyImage2
        '
        Me.cmaneCopyImage2.Name = "cmaneCopyImage2"
        resources.ApplyResources(Me.cmaneCopyImage2, "cmaneCopyImage2")
        '
        'cmenuSaveImageWithMarker
        '
        Me.cmenuSaveImageWithMarker.Name = "cmenuSaveImageWithMarker"
        resources.ApplyResources(Me.cmenuSaveImageWithMarker, "cmenuSaveImageWithMarker")
        '
        'cmenuCopyImageWithMarker
        '
        Me.cmenuCopyImageWithMarker.Name = "cmenuCopyImageWithMarker"
        resources.ApplyResources(Me.cmenuCopyImageWithMarker, "cmenuCopyImageWithMarker")
        '
        'ToolStripSeparator2
        '
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'cmenuDeleteHere
        '
        resources.ApplyResources(Me.cmenuDeleteHere, "cmenuDeleteHere")
        Me.cmenuDeleteHere.Name = "cmenuDeleteHere"
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TableLayoutPanel1.Controls.Add(Me.SplitContainer1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel4, 1, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'TableLayoutPanel4
        '
        resources.ApplyResources(Me.TableLayoutPanel4, "TableLayoutPanel4")
        Me.TableLayoutPanel4.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TableLayoutPanel4.Controls.Add(Me.TableLayoutPanel2, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.Panel3, 0, 0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.TableLayoutPanel2, "TableLayoutPanel2")
        Me.TableLayoutPanel2.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TableLayoutPanel2.Controls.Add(Me.ButtonResFix, 0, 11)
        Me.TableLayoutPanel2.Controls.Add(Me.ButtonResAutoGrad, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.TextResGradHi, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelResGrad4, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelResGrad3, 1, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelResGrad2, 1, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.TextResGradLo, 1, 10)
        Me.TableLayoutPanel2.Controls.Add(Me.PictureGradientResult, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.ComboResUnit, 0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        '
        'ButtonResFix
        '
        resources.ApplyResources(Me.ButtonResFix, "ButtonResFix")
        Me.TableLayoutPanel2.SetColumnSpan(Me.ButtonResFix, 2)
        Me.ButtonResFix.Name = "ButtonResFix"
        Me.ButtonResFix.UseVisualStyleBackColor = True
        '
        'ButtonResAutoGrad
        '
        resources.ApplyResources(Me.ButtonResAutoGrad, "ButtonResAutoGrad")
        Me.TableLayoutPanel2.SetColumnSpan(Me.ButtonResAutoGrad, 2)
        Me.ButtonResAutoGrad.Name = "ButtonResAutoGrad"
        Me.ButtonResAutoGrad.UseVisualStyleBackColor = True
        '
        'TextResGradHi
        '
        resources.ApplyResources(Me.TextResGradHi, "TextResGradHi")
        Me.TextResGradHi.Name = "TextResGradHi"
        '
        'LabelResGrad4
        '
        resources.ApplyResources(Me.LabelResGrad4, "LabelResGrad4")
        Me.LabelResGrad4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelResGrad4.Name = "LabelResGrad4"
        '
        'LabelResGrad3
        '
        resources.ApplyResources(Me.LabelResGrad3, "LabelResGrad3")
        Me.LabelResGrad3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelResGrad3.Name = "LabelResGrad3"
        '
        'LabelResGrad2
        '
        resources.ApplyResources(Me.LabelResGrad2, "LabelResGrad2")
        Me.LabelResGrad2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelResGrad2.Name = "LabelResGrad2"
        '
        'TextResGradLo
        '
        resources.ApplyResources(Me.TextResGradLo, "TextResGradLo")
        Me.TextResGradLo.Name = "TextResGradLo"
        '
        'PictureGradientResult
        '
        resources.ApplyResources(Me.PictureGradientResult, "PictureGradientResult")
        Me.PictureGradientResult.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PictureGradientResult.Name = "PictureGradientResult"
        Me.TableLayoutPanel2.SetRowSpan(Me.PictureGradientResult, 9)
        Me.PictureGradientResult.TabStop = False
        '
        'ComboResUnit
        '
        resources.ApplyResources(Me.ComboResUnit, "ComboResUnit")
        Me.TableLayoutPanel2.SetColumnSpan(Me.ComboResUnit, 2)
        Me.ComboResUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboResUnit.FormattingEnabled = True
        Me.ComboResUnit.Name = "ComboResUnit"
        '
        'Panel3
        '
        Me.Panel3.ContextMenuStrip = Me.ContextMenuStrip1
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'FormResult
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "FormResult"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.NumericResOpacity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.PictureGradientResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LayoutResTrace As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ComboDispType As System.Windows.Forms.ComboBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TextResGradHi As System.Windows.Forms.TextBox
    Friend WithEvents LabelResGrad4 As System.Windows.Forms.Label
    Friend WithEvents LabelResGrad3 As System.Windows.Forms.Label
    Friend WithEvents LabelResGrad2 As System.Windows.Forms.Label
    Friend WithEvents TextResGradLo As System.Windows.Forms.TextBox
    Friend WithEvents ButtonResFix As System.Windows.Forms.Button
    Friend WithEvents ButtonResAutoGrad As System.Windows.Forms.Button
    Friend WithEvents PictureGradientResult As System.Windows.Forms.PictureBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ComboMapKind As System.Windows.Forms.ComboBox
    Friend WithEvents NumericResOpacity As System.Windows.Forms.NumericUpDown
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents ComboResUnit As System.Windows.Forms.ComboBox
    Friend WithEvents LabelResPos As System.Windows.Forms.Label
    Friend WithEvents LabelResLevel As System.Windows.Forms.Label
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonCondition As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents CbMapDataNrd As System.Windows.Forms.ComboBox
    Friend WithEvents cbNoDataMode As System.Windows.Forms.ComboBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmenuSaveImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmenuCopyImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cbSelMethodTHM As System.Windows.Forms.ComboBox
    Friend WithEvents cmenuDeleteHere As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cMenuMoveToMaxPt As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cMenuMoveToMaxPtSelectedPlane As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cMenuMoveToMaxPtAllPlane As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cMenuOthers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmenuExtendMap2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmenuShowWorst As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cnenuSaveImage2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmaneCopyImage2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmenuSaveImageWithMarker As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmenuCopyImageWithMarker As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CbLinLog As System.Windows.Forms.ComboBox
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonDispMaltipleMarkerWindow As System.Windows.Forms.Button
End Class
