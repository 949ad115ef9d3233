<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormConfig
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします.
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

    'Windows フォーム デザイナで必要です.
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です.
    'Windows フォーム デザイナを使用して変更できます.  
    'コード エディタを使って変更しないでください.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormConfig))
        Me.ButtonOkay = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TextVisa = New System.Windows.Forms.TextBox()
        Me.TabPageIndication = New System.Windows.Forms.TabPage()
        Me.LayoutColor = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelColorTargetOffName = New System.Windows.Forms.Label()
        Me.LabelColorTargetOffColor = New System.Windows.Forms.Label()
        Me.LabelColorTargetOff = New System.Windows.Forms.Label()
        Me.LabelColorTargetOnName = New System.Windows.Forms.Label()
        Me.LabelColorMarkerName = New System.Windows.Forms.Label()
        Me.LabelColorGridName = New System.Windows.Forms.Label()
        Me.LabelColorMarkerColor = New System.Windows.Forms.Label()
        Me.LabelColorGrid = New System.Windows.Forms.Label()
        Me.LabelColorTargetOn = New System.Windows.Forms.Label()
        Me.LabelColorMarker = New System.Windows.Forms.Label()
        Me.LabelColorGridColor = New System.Windows.Forms.Label()
        Me.LabelColorTargetOnColor = New System.Windows.Forms.Label()
        Me.NumericWidthGrid = New System.Windows.Forms.NumericUpDown()
        Me.NumericWidthTarget = New System.Windows.Forms.NumericUpDown()
        Me.LabelColor = New System.Windows.Forms.Label()
        Me.LabelWidth = New System.Windows.Forms.Label()
        Me.NumericWidthTargetOff = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPageHardware = New System.Windows.Forms.TabPage()
        Me.LayoutHardware = New System.Windows.Forms.TableLayoutPanel()
        Me.ComboSensorModel = New System.Windows.Forms.ComboBox()
        Me.LabelSensorModel = New System.Windows.Forms.Label()
        Me.ComboTesterModel = New System.Windows.Forms.ComboBox()
        Me.LabelTesterModel = New System.Windows.Forms.Label()
        Me.LabelVisa = New System.Windows.Forms.Label()
        Me.LabelTesterPort = New System.Windows.Forms.Label()
        Me.ComboTesterPort = New System.Windows.Forms.ComboBox()
        Me.TabPageFolder = New System.Windows.Forms.TabPage()
        Me.ButtonTTPf = New System.Windows.Forms.Button()
        Me.TextTTPf = New System.Windows.Forms.TextBox()
        Me.TextCond = New System.Windows.Forms.TextBox()
        Me.TextTemp = New System.Windows.Forms.TextBox()
        Me.TextData = New System.Windows.Forms.TextBox()
        Me.LabelTTPf = New System.Windows.Forms.Label()
        Me.ButtonCond = New System.Windows.Forms.Button()
        Me.LabelCond = New System.Windows.Forms.Label()
        Me.ButtonTemp = New System.Windows.Forms.Button()
        Me.LabelTemp = New System.Windows.Forms.Label()
        Me.ButtonData = New System.Windows.Forms.Button()
        Me.LabelData = New System.Windows.Forms.Label()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabPageIndication.SuspendLayout()
        Me.LayoutColor.SuspendLayout()
        CType(Me.NumericWidthGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericWidthTarget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericWidthTargetOff, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageHardware.SuspendLayout()
        Me.LayoutHardware.SuspendLayout()
        Me.TabPageFolder.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonOkay
        '
        resources.ApplyResources(Me.ButtonOkay, "ButtonOkay")
        Me.ButtonOkay.Name = "ButtonOkay"
        Me.ToolTip1.SetToolTip(Me.ButtonOkay, resources.GetString("ButtonOkay.ToolTip"))
        Me.ButtonOkay.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ToolTip1.SetToolTip(Me.ButtonCancel, resources.GetString("ButtonCancel.ToolTip"))
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'TextVisa
        '
        resources.ApplyResources(Me.TextVisa, "TextVisa")
        Me.LayoutHardware.SetColumnSpan(Me.TextVisa, 2)
        Me.TextVisa.Name = "TextVisa"
        Me.ToolTip1.SetToolTip(Me.TextVisa, resources.GetString("TextVisa.ToolTip"))
        '
        'TabPageIndication
        '
        resources.ApplyResources(Me.TabPageIndication, "TabPageIndication")
        Me.TabPageIndication.Controls.Add(Me.LayoutColor)
        Me.TabPageIndication.Name = "TabPageIndication"
        Me.ToolTip1.SetToolTip(Me.TabPageIndication, resources.GetString("TabPageIndication.ToolTip"))
        Me.TabPageIndication.UseVisualStyleBackColor = True
        '
        'LayoutColor
        '
        resources.ApplyResources(Me.LayoutColor, "LayoutColor")
        Me.LayoutColor.Controls.Add(Me.LabelColorTargetOffName, 2, 4)
        Me.LayoutColor.Controls.Add(Me.LabelColorTargetOffColor, 1, 4)
        Me.LayoutColor.Controls.Add(Me.LabelColorTargetOff, 0, 4)
        Me.LayoutColor.Controls.Add(Me.LabelColorTargetOnName, 2, 3)
        Me.LayoutColor.Controls.Add(Me.LabelColorMarkerName, 2, 2)
        Me.LayoutColor.Controls.Add(Me.LabelColorGridName, 2, 1)
        Me.LayoutColor.Controls.Add(Me.LabelColorMarkerColor, 1, 2)
        Me.LayoutColor.Controls.Add(Me.LabelColorGrid, 0, 1)
        Me.LayoutColor.Controls.Add(Me.LabelColorTargetOn, 0, 3)
        Me.LayoutColor.Controls.Add(Me.LabelColorMarker, 0, 2)
        Me.LayoutColor.Controls.Add(Me.LabelColorGridColor, 1, 1)
        Me.LayoutColor.Controls.Add(Me.LabelColorTargetOnColor, 1, 3)
        Me.LayoutColor.Controls.Add(Me.NumericWidthGrid, 3, 1)
        Me.LayoutColor.Controls.Add(Me.NumericWidthTarget, 3, 3)
        Me.LayoutColor.Controls.Add(Me.LabelColor, 1, 0)
        Me.LayoutColor.Controls.Add(Me.LabelWidth, 3, 0)
        Me.LayoutColor.Controls.Add(Me.NumericWidthTargetOff, 3, 4)
        Me.LayoutColor.Controls.Add(Me.Label1, 2, 0)
        Me.LayoutColor.Name = "LayoutColor"
        Me.ToolTip1.SetToolTip(Me.LayoutColor, resources.GetString("LayoutColor.ToolTip"))
        '
        'LabelColorTargetOffName
        '
        resources.ApplyResources(Me.LabelColorTargetOffName, "LabelColorTargetOffName")
        Me.LabelColorTargetOffName.BackColor = System.Drawing.Color.Transparent
        Me.LabelColorTargetOffName.Name = "LabelColorTargetOffName"
        Me.ToolTip1.SetToolTip(Me.LabelColorTargetOffName, resources.GetString("LabelColorTargetOffName.ToolTip"))
        '
        'LabelColorTargetOffColor
        '
        resources.ApplyResources(Me.LabelColorTargetOffColor, "LabelColorTargetOffColor")
        Me.LabelColorTargetOffColor.BackColor = System.Drawing.Color.LightSlateGray
        Me.LabelColorTargetOffColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelColorTargetOffColor.Name = "LabelColorTargetOffColor"
        Me.ToolTip1.SetToolTip(Me.LabelColorTargetOffColor, resources.GetString("LabelColorTargetOffColor.ToolTip"))
        '
        'LabelColorTargetOff
        '
        resources.ApplyResources(Me.LabelColorTargetOff, "LabelColorTargetOff")
        Me.LabelColorTargetOff.Name = "LabelColorTargetOff"
        Me.ToolTip1.SetToolTip(Me.LabelColorTargetOff, resources.GetString("LabelColorTargetOff.ToolTip"))
        '
        'LabelColorTargetOnName
        '
        resources.ApplyResources(Me.LabelColorTargetOnName, "LabelColorTargetOnName")
        Me.LabelColorTargetOnName.BackColor = System.Drawing.Color.Transparent
        Me.LabelColorTargetOnName.Name = "LabelColorTargetOnName"
        Me.ToolTip1.SetToolTip(Me.LabelColorTargetOnName, resources.GetString("LabelColorTargetOnName.ToolTip"))
        '
        'LabelColorMarkerName
        '
        resources.ApplyResources(Me.LabelColorMarkerName, "LabelColorMarkerName")
        Me.LabelColorMarkerName.BackColor = System.Drawing.Color.Transparent
        Me.LabelColorMarkerName.Name = "LabelColorMarkerName"
        Me.ToolTip1.SetToolTip(Me.LabelColorMarkerName, resources.GetString("LabelColorMarkerName.ToolTip"))
        '
        'LabelColorGridName
        '
        resources.ApplyResources(Me.LabelColorGridName, "LabelColorGridName")
        Me.LabelColorGridName.BackColor = System.Drawing.Color.Transparent
        Me.LabelColorGridName.Name = "LabelColorGridName"
        Me.ToolTip1.SetToolTip(Me.LabelColorGridName, resources.GetString("LabelColorGridName.ToolTip"))
        '
        'LabelColorMarkerColor
        '
        resources.ApplyResources(Me.LabelColorMarkerColor, "LabelColorMarkerColor")
        Me.LabelColorMarkerColor.BackColor = System.Drawing.Color.Thistle
        Me.LabelColorMarkerColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelColorMarkerColor.Name = "LabelColorMarkerColor"
        Me.ToolTip1.SetToolTip(Me.LabelColorMarkerColor, resources.GetString("LabelColorMarkerColor.ToolTip"))
        '
        'LabelColorGrid
        '
        resources.ApplyResources(Me.LabelColorGrid, "LabelColorGrid")
        Me.LabelColorGrid.Name = "LabelColorGrid"
        Me.ToolTip1.SetToolTip(Me.LabelColorGrid, resources.GetString("LabelColorGrid.ToolTip"))
        '
        'LabelColorTargetOn
        '
        resources.ApplyResources(Me.LabelColorTargetOn, "LabelColorTargetOn")
        Me.LabelColorTargetOn.Name = "LabelColorTargetOn"
        Me.ToolTip1.SetToolTip(Me.LabelColorTargetOn, resources.GetString("LabelColorTargetOn.ToolTip"))
        '
        'LabelColorMarker
        '
        resources.ApplyResources(Me.LabelColorMarker, "LabelColorMarker")
        Me.LabelColorMarker.Name = "LabelColorMarker"
        Me.ToolTip1.SetToolTip(Me.LabelColorMarker, resources.GetString("LabelColorMarker.ToolTip"))
        '
        'LabelColorGridColor
        '
        resources.ApplyResources(Me.LabelColorGridColor, "LabelColorGridColor")
        Me.LabelColorGridColor.BackColor = System.Drawing.Color.White
        Me.LabelColorGridColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelColorGridColor.Name = "LabelColorGridColor"
        Me.ToolTip1.SetToolTip(Me.LabelColorGridColor, resources.GetString("LabelColorGridColor.ToolTip"))
        '
        'LabelColorTargetOnColor
        '
        resources.ApplyResources(Me.LabelColorTargetOnColor, "LabelColorTargetOnColor")
        Me.LabelColorTargetOnColor.BackColor = System.Drawing.Color.OrangeRed
        Me.LabelColorTargetOnColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelColorTargetOnColor.Name = "LabelColorTargetOnColor"
        Me.ToolTip1.SetToolTip(Me.LabelColorTargetOnColor, resources.GetString("LabelColorTargetOnColor.ToolTip"))
        '
        'NumericWidthGrid
        '
        resources.ApplyResources(Me.NumericWidthGrid, "NumericWidthGrid")
        Me.NumericWidthGrid.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.NumericWidthGrid.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericWidthGrid.Name = "NumericWidthGrid"
        Me.ToolTip1.SetToolTip(Me.NumericWidthGrid, resources.GetString("NumericWidthGrid.ToolTip"))
        Me.NumericWidthGrid.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'NumericWidthTarget
        '
        resources.ApplyResources(Me.NumericWidthTarget, "NumericWidthTarget")
        Me.NumericWidthTarget.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericWidthTarget.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericWidthTarget.Name = "NumericWidthTarget"
        Me.ToolTip1.SetToolTip(Me.NumericWidthTarget, resources.GetString("NumericWidthTarget.ToolTip"))
        Me.NumericWidthTarget.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LabelColor
        '
        resources.ApplyResources(Me.LabelColor, "LabelColor")
        Me.LabelColor.Name = "LabelColor"
        Me.ToolTip1.SetToolTip(Me.LabelColor, resources.GetString("LabelColor.ToolTip"))
        '
        'LabelWidth
        '
        resources.ApplyResources(Me.LabelWidth, "LabelWidth")
        Me.LabelWidth.Name = "LabelWidth"
        Me.ToolTip1.SetToolTip(Me.LabelWidth, resources.GetString("LabelWidth.ToolTip"))
        '
        'NumericWidthTargetOff
        '
        resources.ApplyResources(Me.NumericWidthTargetOff, "NumericWidthTargetOff")
        Me.NumericWidthTargetOff.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericWidthTargetOff.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericWidthTargetOff.Name = "NumericWidthTargetOff"
        Me.NumericWidthTargetOff.ReadOnly = True
        Me.ToolTip1.SetToolTip(Me.NumericWidthTargetOff, resources.GetString("NumericWidthTargetOff.ToolTip"))
        Me.NumericWidthTargetOff.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        'TabPageHardware
        '
        resources.ApplyResources(Me.TabPageHardware, "TabPageHardware")
        Me.TabPageHardware.Controls.Add(Me.LayoutHardware)
        Me.TabPageHardware.Name = "TabPageHardware"
        Me.ToolTip1.SetToolTip(Me.TabPageHardware, resources.GetString("TabPageHardware.ToolTip"))
        Me.TabPageHardware.UseVisualStyleBackColor = True
        '
        'LayoutHardware
        '
        resources.ApplyResources(Me.LayoutHardware, "LayoutHardware")
        Me.LayoutHardware.Controls.Add(Me.ComboSensorModel, 1, 0)
        Me.LayoutHardware.Controls.Add(Me.LabelSensorModel, 0, 0)
        Me.LayoutHardware.Controls.Add(Me.ComboTesterModel, 1, 1)
        Me.LayoutHardware.Controls.Add(Me.LabelTesterModel, 0, 1)
        Me.LayoutHardware.Controls.Add(Me.LabelVisa, 0, 2)
        Me.LayoutHardware.Controls.Add(Me.LabelTesterPort, 0, 3)
        Me.LayoutHardware.Controls.Add(Me.TextVisa, 1, 2)
        Me.LayoutHardware.Controls.Add(Me.ComboTesterPort, 1, 3)
        Me.LayoutHardware.Name = "LayoutHardware"
        Me.ToolTip1.SetToolTip(Me.LayoutHardware, resources.GetString("LayoutHardware.ToolTip"))
        '
        'ComboSensorModel
        '
        resources.ApplyResources(Me.ComboSensorModel, "ComboSensorModel")
        Me.ComboSensorModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSensorModel.FormattingEnabled = True
        Me.ComboSensorModel.Items.AddRange(New Object() {resources.GetString("ComboSensorModel.Items"), resources.GetString("ComboSensorModel.Items1"), resources.GetString("ComboSensorModel.Items2"), resources.GetString("ComboSensorModel.Items3"), resources.GetString("ComboSensorModel.Items4")})
        Me.ComboSensorModel.Name = "ComboSensorModel"
        Me.ToolTip1.SetToolTip(Me.ComboSensorModel, resources.GetString("ComboSensorModel.ToolTip"))
        '
        'LabelSensorModel
        '
        resources.ApplyResources(Me.LabelSensorModel, "LabelSensorModel")
        Me.LabelSensorModel.Name = "LabelSensorModel"
        Me.ToolTip1.SetToolTip(Me.LabelSensorModel, resources.GetString("LabelSensorModel.ToolTip"))
        '
        'ComboTesterModel
        '
        resources.ApplyResources(Me.ComboTesterModel, "ComboTesterModel")
        Me.ComboTesterModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTesterModel.FormattingEnabled = True
        Me.ComboTesterModel.Items.AddRange(New Object() {resources.GetString("ComboTesterModel.Items"), resources.GetString("ComboTesterModel.Items1"), resources.GetString("ComboTesterModel.Items2"), resources.GetString("ComboTesterModel.Items3"), resources.GetString("ComboTesterModel.Items4")})
        Me.ComboTesterModel.Name = "ComboTesterModel"
        Me.ToolTip1.SetToolTip(Me.ComboTesterModel, resources.GetString("ComboTesterModel.ToolTip"))
        '
        'LabelTesterModel
        '
        resources.ApplyResources(Me.LabelTesterModel, "LabelTesterModel")
        Me.LabelTesterModel.Name = "LabelTesterModel"
        Me.ToolTip1.SetToolTip(Me.LabelTesterModel, resources.GetString("LabelTesterModel.ToolTip"))
        '
        'LabelVisa
        '
        resources.ApplyResources(Me.LabelVisa, "LabelVisa")
        Me.LabelVisa.Name = "LabelVisa"
        Me.ToolTip1.SetToolTip(Me.LabelVisa, resources.GetString("LabelVisa.ToolTip"))
        '
        'LabelTesterPort
        '
        resources.ApplyResources(Me.LabelTesterPort, "LabelTesterPort")
        Me.LabelTesterPort.Name = "LabelTesterPort"
        Me.ToolTip1.SetToolTip(Me.LabelTesterPort, resources.GetString("LabelTesterPort.ToolTip"))
        '
        'ComboTesterPort
        '
        resources.ApplyResources(Me.ComboTesterPort, "ComboTesterPort")
        Me.ComboTesterPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTesterPort.FormattingEnabled = True
        Me.ComboTesterPort.Items.AddRange(New Object() {resources.GetString("ComboTesterPort.Items"), resources.GetString("ComboTesterPort.Items1"), resources.GetString("ComboTesterPort.Items2"), resources.GetString("ComboTesterPort.Items3"), resources.GetString("ComboTesterPort.Items4")})
        Me.ComboTesterPort.Name = "ComboTesterPort"
        Me.ToolTip1.SetToolTip(Me.ComboTesterPort, resources.GetString("ComboTesterPort.ToolTip"))
        '
        'TabPageFolder
        '
        resources.ApplyResources(Me.TabPageFolder, "TabPageFolder")
        Me.TabPageFolder.Controls.Add(Me.ButtonTTPf)
        Me.TabPageFolder.Controls.Add(Me.TextTTPf)
        Me.TabPageFolder.Controls.Add(Me.TextCond)
        Me.TabPageFolder.Controls.Add(Me.TextTemp)
        Me.TabPageFolder.Controls.Add(Me.TextData)
        Me.TabPageFolder.Controls.Add(Me.LabelTTPf)
        Me.TabPageFolder.Controls.Add(Me.ButtonCond)
        Me.TabPageFolder.Controls.Add(Me.LabelCond)
        Me.TabPageFolder.Controls.Add(Me.ButtonTemp)
        Me.TabPageFolder.Controls.Add(Me.LabelTemp)
        Me.TabPageFolder.Controls.Add(Me.ButtonData)
        Me.TabPageFolder.Controls.Add(Me.LabelData)
        Me.TabPageFolder.Name = "TabPageFolder"
        Me.ToolTip1.SetToolTip(Me.TabPageFolder, resources.GetString("TabPageFolder.ToolTip"))
        Me.TabPageFolder.UseVisualStyleBackColor = True
        '
        'ButtonTTPf
        '
        resources.ApplyResources(Me.ButtonTTPf, "ButtonTTPf")
        Me.ButtonTTPf.Name = "ButtonTTPf"
        Me.ToolTip1.SetToolTip(Me.ButtonTTPf, resources.GetString("ButtonTTPf.ToolTip"))
        Me.ButtonTTPf.UseVisualStyleBackColor = True
        '
        'TextTTPf
        '
        resources.ApplyResources(Me.TextTTPf, "TextTTPf")
        Me.TextTTPf.Name = "TextTTPf"
        Me.TextTTPf.ReadOnly = True
        Me.ToolTip1.SetToolTip(Me.TextTTPf, resources.GetString("TextTTPf.ToolTip"))
        '
        'TextCond
        '
        resources.ApplyResources(Me.TextCond, "TextCond")
        Me.TextCond.Name = "TextCond"
        Me.TextCond.ReadOnly = True
        Me.ToolTip1.SetToolTip(Me.TextCond, resources.GetString("TextCond.ToolTip"))
        '
        'TextTemp
        '
        resources.ApplyResources(Me.TextTemp, "TextTemp")
        Me.TextTemp.Name = "TextTemp"
        Me.TextTemp.ReadOnly = True
        Me.ToolTip1.SetToolTip(Me.TextTemp, resources.GetString("TextTemp.ToolTip"))
        '
        'TextData
        '
        resources.ApplyResources(Me.TextData, "TextData")
        Me.TextData.Name = "TextData"
        Me.ToolTip1.SetToolTip(Me.TextData, resources.GetString("TextData.ToolTip"))
        '
        'LabelTTPf
        '
        resources.ApplyResources(Me.LabelTTPf, "LabelTTPf")
        Me.LabelTTPf.Name = "LabelTTPf"
        Me.ToolTip1.SetToolTip(Me.LabelTTPf, resources.GetString("LabelTTPf.ToolTip"))
        '
        'ButtonCond
        '
        resources.ApplyResources(Me.ButtonCond, "ButtonCond")
        Me.ButtonCond.Name = "ButtonCond"
        Me.ToolTip1.SetToolTip(Me.ButtonCond, resources.GetString("ButtonCond.ToolTip"))
        Me.ButtonCond.UseVisualStyleBackColor = True
        '
        'LabelCond
        '
        resources.ApplyResources(Me.LabelCond, "LabelCond")
        Me.LabelCond.Name = "LabelCond"
        Me.ToolTip1.SetToolTip(Me.LabelCond, resources.GetString("LabelCond.ToolTip"))
        '
        'ButtonTemp
        '
        resources.ApplyResources(Me.ButtonTemp, "ButtonTemp")
        Me.ButtonTemp.Name = "ButtonTemp"
        Me.ToolTip1.SetToolTip(Me.ButtonTemp, resources.GetString("ButtonTemp.ToolTip"))
        Me.ButtonTemp.UseVisualStyleBackColor = True
        '
        'LabelTemp
        '
        resources.ApplyResources(Me.LabelTemp, "LabelTemp")
        Me.LabelTemp.Name = "LabelTemp"
        Me.ToolTip1.SetToolTip(Me.LabelTemp, resources.GetString("LabelTemp.ToolTip"))
        '
        'ButtonData
        '
        resources.ApplyResources(Me.ButtonData, "ButtonData")
        Me.ButtonData.Name = "ButtonData"
        Me.ToolTip1.SetToolTip(Me.ButtonData, resources.GetString("ButtonData.ToolTip"))
        Me.ButtonData.UseVisualStyleBackColor = True
        '
        'LabelData
        '
        resources.ApplyResources(Me.LabelData, "LabelData")
        Me.LabelData.Name = "LabelData"
        Me.ToolTip1.SetToolTip(Me.LabelData, resources.GetString("LabelData.ToolTip"))
        '
        'TabControl
        '
        resources.ApplyResources(Me.TabControl, "TabControl")
        Me.TabControl.Controls.Add(Me.TabPageFolder)
        Me.TabControl.Controls.Add(Me.TabPageHardware)
        Me.TabControl.Controls.Add(Me.TabPageIndication)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.ToolTip1.SetToolTip(Me.TabControl, resources.GetString("TabControl.ToolTip"))
        '
        'FormConfig
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOkay)
        Me.Controls.Add(Me.TabControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FormConfig"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.TabPageIndication.ResumeLayout(False)
        Me.LayoutColor.ResumeLayout(False)
        Me.LayoutColor.PerformLayout()
        CType(Me.NumericWidthGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericWidthTarget, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericWidthTargetOff, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageHardware.ResumeLayout(False)
        Me.LayoutHardware.ResumeLayout(False)
        Me.LayoutHardware.PerformLayout()
        Me.TabPageFolder.ResumeLayout(False)
        Me.TabPageFolder.PerformLayout()
        Me.TabControl.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonOkay As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TabPageIndication As System.Windows.Forms.TabPage
    Friend WithEvents LayoutColor As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelColorTargetOffName As System.Windows.Forms.Label
    Friend WithEvents LabelColorTargetOffColor As System.Windows.Forms.Label
    Friend WithEvents LabelColorTargetOff As System.Windows.Forms.Label
    Friend WithEvents LabelColorTargetOnName As System.Windows.Forms.Label
    Friend WithEvents LabelColorMarkerName As System.Windows.Forms.Label
    Friend WithEvents LabelColorGridName As System.Windows.Forms.Label
    Friend WithEvents LabelColorMarkerColor As System.Windows.Forms.Label
    Friend WithEvents LabelColorGrid As System.Windows.Forms.Label
    Friend WithEvents LabelColorTargetOn As System.Windows.Forms.Label
    Friend WithEvents LabelColorMarker As System.Windows.Forms.Label
    Friend WithEvents LabelColorGridColor As System.Windows.Forms.Label
    Friend WithEvents LabelColorTargetOnColor As System.Windows.Forms.Label
    Friend WithEvents NumericWidthGrid As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericWidthTarget As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelColor As System.Windows.Forms.Label
    Friend WithEvents LabelWidth As System.Windows.Forms.Label
    Friend WithEvents NumericWidthTargetOff As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPageHardware As TabPage
    Friend WithEvents LayoutHardware As TableLayoutPanel
    Friend WithEvents ComboSensorModel As ComboBox
    Friend WithEvents LabelSensorModel As Label
    Friend WithEvents ComboTesterModel As ComboBox
    Friend WithEvents LabelTesterModel As Label
    Friend WithEvents LabelVisa As Label
    Friend WithEvents LabelTesterPort As Label
    Friend WithEvents TextVisa As TextBox
    Friend WithEvents ComboTesterPort As ComboBox
    Friend WithEvents TabPageFolder As TabPage
    Friend WithEvents ButtonTTPf As Button
    Friend WithEvents TextTTPf As TextBox
    Friend WithEvents TextCond As TextBox
    Friend WithEvents TextTemp As TextBox
    Friend WithEvents TextData As TextBox
    Friend WithEvents LabelTTPf As Label
    Friend WithEvents ButtonCond As Button
    Friend WithEvents LabelCond As Label
    Friend WithEvents ButtonTemp As Button
    Friend WithEvents LabelTemp As Label
    Friend WithEvents ButtonData As Button
    Friend WithEvents LabelData As Label
    Friend WithEvents TabControl As TabControl
End Class
