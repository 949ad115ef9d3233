Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.MenuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileOpenData = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileSaveHeaderData = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFileDataTool = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorFile1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuFileOpenCond = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileSaveCond = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorFile2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuFileOpenNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileOpenDiff = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorFile3 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuFilePrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileClipboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileNoiseMap = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPdfOut = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuExportTrace = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuChangeBackGroundImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorFile4 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuConf = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuConfSyst = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSetOffset = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuNRInfoEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTestStart = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTestAbort = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTestRestart = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOpenRestartData = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.LayoutTag = New System.Windows.Forms.TableLayoutPanel()
        Me.TextModel = New System.Windows.Forms.TextBox()
        Me.LabelModel = New System.Windows.Forms.Label()
        Me.LabelLot = New System.Windows.Forms.Label()
        Me.LabelSerial = New System.Windows.Forms.Label()
        Me.TextLot = New System.Windows.Forms.TextBox()
        Me.TextSerial = New System.Windows.Forms.TextBox()
        Me.LabelComment = New System.Windows.Forms.Label()
        Me.TextComment = New System.Windows.Forms.TextBox()
        Me.LabelDate = New System.Windows.Forms.Label()
        Me.LabelOperator = New System.Windows.Forms.Label()
        Me.TextDate = New System.Windows.Forms.TextBox()
        Me.TextOperator = New System.Windows.Forms.TextBox()
        Me.LabelTemp = New System.Windows.Forms.Label()
        Me.LabelHumidity = New System.Windows.Forms.Label()
        Me.TextTemp = New System.Windows.Forms.TextBox()
        Me.TextHumidity = New System.Windows.Forms.TextBox()
        Me.ButtonStart = New System.Windows.Forms.Button()
        Me.ButtonAbort = New System.Windows.Forms.Button()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelModel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelX = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelY = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelZ = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelYaw = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelPitch = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelRoll = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelClock = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmenuSaveImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmenuCopyImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPageCond1 = New System.Windows.Forms.TabPage()
        Me.LayoutSa = New System.Windows.Forms.TableLayoutPanel()
        Me.LayoutCalibration = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelCondHeightUpper = New System.Windows.Forms.Label()
        Me.LabelSurface = New System.Windows.Forms.Label()
        Me.LabelCondStepUnit = New System.Windows.Forms.Label()
        Me.PictureCalibImage = New System.Windows.Forms.PictureBox()
        Me.LabelCondStep = New System.Windows.Forms.Label()
        Me.NumericCondStep = New System.Windows.Forms.NumericUpDown()
        Me.ComboSurface = New System.Windows.Forms.ComboBox()
        Me.LabelCondHeightLower = New System.Windows.Forms.Label()
        Me.NumericCondHeightUpper = New System.Windows.Forms.NumericUpDown()
        Me.NumericCondHeightLower = New System.Windows.Forms.NumericUpDown()
        Me.ButtonCalib = New System.Windows.Forms.Button()
        Me.LabelCondHeightUpperUnit = New System.Windows.Forms.Label()
        Me.LabelCondHeightLowerUnit = New System.Windows.Forms.Label()
        Me.btnExAreaSet = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ButtonMeasureCtrl = New System.Windows.Forms.Button()
        Me.cbUseLocalSetting = New System.Windows.Forms.CheckBox()
        Me.gbSaCondSet = New System.Windows.Forms.GroupBox()
        Me.PanelInstrument = New System.Windows.Forms.Panel()
        Me.TabPageTest = New System.Windows.Forms.TabPage()
        Me.LayoutTestProg = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelTrackable = New System.Windows.Forms.Label()
        Me.ImageTrackable = New System.Windows.Forms.ImageList(Me.components)
        Me.ProgressTest = New System.Windows.Forms.ProgressBar()
        Me.PanelDio = New System.Windows.Forms.Panel()
        Me.LabelDioStatus = New System.Windows.Forms.Label()
        Me.ImageDio = New System.Windows.Forms.ImageList(Me.components)
        Me.CheckTrigSw = New System.Windows.Forms.CheckBox()
        Me.CheckPeakUpdate = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.cbSelMethodTHM = New System.Windows.Forms.ComboBox()
        Me.CbMapDataNrd = New System.Windows.Forms.ComboBox()
        Me.LabelLedIndicator = New System.Windows.Forms.Label()
        Me.LabelMeasuringIndicator = New System.Windows.Forms.Label()
        Me.LabelTestPast = New System.Windows.Forms.Label()
        Me.RadioTestDispEach = New System.Windows.Forms.RadioButton()
        Me.RadioTestDispAll = New System.Windows.Forms.RadioButton()
        Me.LayoutTest = New System.Windows.Forms.TableLayoutPanel()
        Me.LayoutTestTrace = New System.Windows.Forms.TableLayoutPanel()
        Me.LayoutTestNoise = New System.Windows.Forms.TableLayoutPanel()
        Me.CheckTestDispFix = New System.Windows.Forms.CheckBox()
        Me.ComboTestUnit = New System.Windows.Forms.ComboBox()
        Me.PictureGradientTest = New System.Windows.Forms.PictureBox()
        Me.LabelTestGrad5 = New System.Windows.Forms.Label()
        Me.LabelTestGrad4 = New System.Windows.Forms.Label()
        Me.LabelTestGrad3 = New System.Windows.Forms.Label()
        Me.LabelTestGrad2 = New System.Windows.Forms.Label()
        Me.LabelTestGrad1 = New System.Windows.Forms.Label()
        Me.TextTestLog = New System.Windows.Forms.TextBox()
        Me.PictureTestAxis3 = New System.Windows.Forms.PictureBox()
        Me.CheckTestAutoGrad = New System.Windows.Forms.CheckBox()
        Me.PictureTestNoise = New System.Windows.Forms.PictureBox()
        Me.ButtonTestMaximum = New System.Windows.Forms.Button()
        Me.ImageMaximize = New System.Windows.Forms.ImageList(Me.components)
        Me.TabPageResult = New System.Windows.Forms.TabPage()
        Me.TimerClock = New System.Windows.Forms.Timer(Me.components)
        Me.GroupTag = New System.Windows.Forms.GroupBox()
        Me.LayoutButton = New System.Windows.Forms.TableLayoutPanel()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonRestart = New System.Windows.Forms.Button()
        Me.TextTestGrad5 = New System.Windows.Forms.TextBox()
        Me.TextTestGrad1 = New System.Windows.Forms.TextBox()
        Me.ToolTipRes = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip.SuspendLayout()
        Me.LayoutTag.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.TabPageCond1.SuspendLayout()
        Me.LayoutSa.SuspendLayout()
        Me.LayoutCalibration.SuspendLayout()
        CType(Me.PictureCalibImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericCondStep, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericCondHeightUpper, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericCondHeightLower, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.gbSaCondSet.SuspendLayout()
        Me.TabPageTest.SuspendLayout()
        Me.LayoutTestProg.SuspendLayout()
        Me.PanelDio.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.LayoutTest.SuspendLayout()
        Me.LayoutTestNoise.SuspendLayout()
        CType(Me.PictureGradientTest, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureTestAxis3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureTestNoise, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupTag.SuspendLayout()
        Me.LayoutButton.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip
        '
        Me.MenuStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFile, Me.MenuConf, Me.MenuTest, Me.MenuHelp})
        resources.ApplyResources(Me.MenuStrip, "MenuStrip")
        Me.MenuStrip.Name = "MenuStrip"
        '
        'MenuFile
        '
        Me.MenuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFileOpenData, Me.MenuFileSaveHeaderData, Me.MenuFileSave, Me.MenuFileSaveAs, Me.menuFileDataTool, Me.SeparatorFile1, Me.MenuFileOpenCond, Me.MenuFileSaveCond, Me.SeparatorFile2, Me.MenuFileOpenNew, Me.MenuFileOpenDiff, Me.SeparatorFile3, Me.MenuFilePrint, Me.MenuFileImage, Me.MenuFileClipboard, Me.MenuFileNoiseMap, Me.menuPdfOut, Me.MenuExportTrace, Me.MenuChangeBackGroundImage, Me.SeparatorFile4, Me.MenuFileExit})
        Me.MenuFile.Name = "MenuFile"
        resources.ApplyResources(Me.MenuFile, "MenuFile")
        '
        'MenuFileOpenData
        '
        Me.MenuFileOpenData.Name = "MenuFileOpenData"
        resources.ApplyResources(Me.MenuFileOpenData, "MenuFileOpenData")
        '
        'MenuFileSaveHeaderData
        '
        resources.ApplyResources(Me.MenuFileSaveHeaderData, "MenuFileSaveHeaderData")
        Me.MenuFileSaveHeaderData.Name = "MenuFileSaveHeaderData"
        '
        'MenuFileSave
        '
        resources.ApplyResources(Me.MenuFileSave, "MenuFileSave")
        Me.MenuFileSave.Name = "MenuFileSave"
        '
        'MenuFileSaveAs
        '
        resources.ApplyResources(Me.MenuFileSaveAs, "MenuFileSaveAs")
        Me.MenuFileSaveAs.Name = "MenuFileSaveAs"
        '
        'menuFileDataTool
        '
        Me.menuFileDataTool.Name = "menuFileDataTool"
        resources.ApplyResources(Me.menuFileDataTool, "menuFileDataTool")
        '
        'SeparatorFile1
        '
        Me.SeparatorFile1.Name = "SeparatorFile1"
        resources.ApplyResources(Me.SeparatorFile1, "SeparatorFile1")
        '
        'MenuFileOpenCond
        '
        Me.MenuFileOpenCond.Name = "MenuFileOpenCond"
        resources.ApplyResources(Me.MenuFileOpenCond, "MenuFileOpenCond")
        '
        'MenuFileSaveCond
        '
        Me.MenuFileSaveCond.Name = "MenuFileSaveCond"
        resources.ApplyResources(Me.MenuFileSaveCond, "MenuFileSaveCond")
        '
        'SeparatorFile2
        '
        Me.SeparatorFile2.Name = "SeparatorFile2"
        resources.ApplyResources(Me.SeparatorFile2, "SeparatorFile2")
        '
        'MenuFileOpenNew
        '
        Me.MenuFileOpenNew.Name = "MenuFileOpenNew"
        resources.ApplyResources(Me.MenuFileOpenNew, "MenuFileOpenNew")
        '
        'MenuFileOpenDiff
        '
        resources.ApplyResources(Me.MenuFileOpenDiff, "MenuFileOpenDiff")
        Me.MenuFileOpenDiff.Name = "MenuFileOpenDiff"
        '
        'SeparatorFile3
        '
        Me.SeparatorFile3.Name = "SeparatorFile3"
        resources.ApplyResources(Me.SeparatorFile3, "SeparatorFile3")
        '
        'MenuFilePrint
        '
        Me.MenuFilePrint.Name = "MenuFilePrint"
        resources.ApplyResources(Me.MenuFilePrint, "MenuFilePrint")
        '
        'MenuFileImage
        '
        Me.MenuFileImage.Name = "MenuFileImage"
        resources.ApplyResources(Me.MenuFileImage, "MenuFileImage")
        '
        'MenuFileClipboard
        '
        Me.MenuFileClipboard.Name = "MenuFileClipboard"
        resources.ApplyResources(Me.MenuFileClipboard, "MenuFileClipboard")
        '
        'MenuFileNoiseMap
        '
        Me.MenuFileNoiseMap.Name = "MenuFileNoiseMap"
        resources.ApplyResources(Me.MenuFileNoiseMap, "MenuFileNoiseMap")
        '
        'menuPdfOut
        '
        resources.ApplyResources(Me.menuPdfOut, "menuPdfOut")
        Me.menuPdfOut.Name = "menuPdfOut"
        '
        'MenuExportTrace
        '
        Me.MenuExportTrace.Name = "MenuExportTrace"
        resources.ApplyResources(Me.MenuExportTrace, "MenuExportTrace")
        '
        'MenuChangeBackGroundImage
        '
        Me.MenuChangeBackGroundImage.Name = "MenuChangeBackGroundImage"
        resources.ApplyResources(Me.MenuChangeBackGroundImage, "MenuChangeBackGroundImage")
        '
        'SeparatorFile4
        '
        Me.SeparatorFile4.Name = "SeparatorFile4"
        resources.ApplyResources(Me.SeparatorFile4, "SeparatorFile4")
        '
        'MenuFileExit
        '
        Me.MenuFileExit.Name = "MenuFileExit"
        resources.ApplyResources(Me.MenuFileExit, "MenuFileExit")
        '
        'MenuConf
        '
        Me.MenuConf.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuConfSyst, Me.menuSetOffset, Me.menuNRInfoEdit})
        Me.MenuConf.Name = "MenuConf"
        resources.ApplyResources(Me.MenuConf, "MenuConf")
        '
        'MenuConfSyst
        '
        Me.MenuConfSyst.Name = "MenuConfSyst"
        resources.ApplyResources(Me.MenuConfSyst, "MenuConfSyst")
        '
        'menuSetOffset
        '
        Me.menuSetOffset.Name = "menuSetOffset"
        resources.ApplyResources(Me.menuSetOffset, "menuSetOffset")
        '
        'menuNRInfoEdit
        '
        Me.menuNRInfoEdit.Name = "menuNRInfoEdit"
        resources.ApplyResources(Me.menuNRInfoEdit, "menuNRInfoEdit")
        '
        'MenuTest
        '
        Me.MenuTest.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuTestStart, Me.MenuTestAbort, Me.MenuTestRestart, Me.MenuOpenRestartData})
        Me.MenuTest.Name = "MenuTest"
        resources.ApplyResources(Me.MenuTest, "MenuTest")
        '
        'MenuTestStart
        '
        Me.MenuTestStart.Name = "MenuTestStart"
        resources.ApplyResources(Me.MenuTestStart, "MenuTestStart")
        '
        'MenuTestAbort
        '
        Me.MenuTestAbort.Name = "MenuTestAbort"
        resources.ApplyResources(Me.MenuTestAbort, "MenuTestAbort")
        '
        'MenuTestRestart
        '
        Me.MenuTestRestart.Name = "MenuTestRestart"
        resources.ApplyResources(Me.MenuTestRestart, "MenuTestRestart")
        '
        'MenuOpenRestartData
        '
        Me.MenuOpenRestartData.Name = "MenuOpenRestartData"
        resources.ApplyResources(Me.MenuOpenRestartData, "MenuOpenRestartData")
        '
        'MenuHelp
        '
        Me.MenuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuHelpAbout})
        Me.MenuHelp.Name = "MenuHelp"
        resources.ApplyResources(Me.MenuHelp, "MenuHelp")
        '
        'MenuHelpAbout
        '
        Me.MenuHelpAbout.Name = "MenuHelpAbout"
        resources.ApplyResources(Me.MenuHelpAbout, "MenuHelpAbout")
        '
        'LayoutTag
        '
        resources.ApplyResources(Me.LayoutTag, "LayoutTag")
        Me.LayoutTag.Controls.Add(Me.TextModel, 1, 0)
        Me.LayoutTag.Controls.Add(Me.LabelModel, 0, 0)
        Me.LayoutTag.Controls.Add(Me.LabelLot, 0, 1)
        Me.LayoutTag.Controls.Add(Me.LabelSerial, 0, 2)
        Me.LayoutTag.Controls.Add(Me.TextLot, 1, 1)
        Me.LayoutTag.Controls.Add(Me.TextSerial, 1, 2)
        Me.LayoutTag.Controls.Add(Me.LabelComment, 0, 3)
        Me.LayoutTag.Controls.Add(Me.TextComment, 1, 3)
        Me.LayoutTag.Controls.Add(Me.LabelDate, 2, 0)
        Me.LayoutTag.Controls.Add(Me.LabelOperator, 2, 1)
        Me.LayoutTag.Controls.Add(Me.TextDate, 3, 0)
        Me.LayoutTag.Controls.Add(Me.TextOperator, 3, 1)
        Me.LayoutTag.Controls.Add(Me.LabelTemp, 4, 0)
        Me.LayoutTag.Controls.Add(Me.LabelHumidity, 4, 1)
        Me.LayoutTag.Controls.Add(Me.TextTemp, 5, 0)
        Me.LayoutTag.Controls.Add(Me.TextHumidity, 5, 1)
        Me.LayoutTag.Name = "LayoutTag"
        '
        'TextModel
        '
        resources.ApplyResources(Me.TextModel, "TextModel")
        Me.TextModel.Name = "TextModel"
        '
        'LabelModel
        '
        resources.ApplyResources(Me.LabelModel, "LabelModel")
        Me.LabelModel.Name = "LabelModel"
        '
        'LabelLot
        '
        resources.ApplyResources(Me.LabelLot, "LabelLot")
        Me.LabelLot.Name = "LabelLot"
        '
        'LabelSerial
        '
        resources.ApplyResources(Me.LabelSerial, "LabelSerial")
        Me.LabelSerial.Name = "LabelSerial"
        '
        'TextLot
        '
        resources.ApplyResources(Me.TextLot, "TextLot")
        Me.TextLot.Name = "TextLot"
        '
        'TextSerial
        '
        resources.ApplyResources(Me.TextSerial, "TextSerial")
        Me.TextSerial.Name = "TextSerial"
        '
        'LabelComment
        '
        resources.ApplyResources(Me.LabelComment, "LabelComment")
        Me.LabelComment.Name = "LabelComment"
        '
        'TextComment
        '
        resources.ApplyResources(Me.TextComment, "TextComment")
        Me.LayoutTag.SetColumnSpan(Me.TextComment, 5)
        Me.TextComment.Name = "TextComment"
        '
        'LabelDate
        '
        resources.ApplyResources(Me.LabelDate, "LabelDate")
        Me.LabelDate.Name = "LabelDate"
        '
        'LabelOperator
        '
        resources.ApplyResources(Me.LabelOperator, "LabelOperator")
        Me.LabelOperator.Name = "LabelOperator"
        '
        'TextDate
        '
        resources.ApplyResources(Me.TextDate, "TextDate")
        Me.TextDate.Name = "TextDate"
        '
        'TextOperator
        '
        resources.ApplyResources(Me.TextOperator, "TextOperator")
        Me.TextOperator.Name = "TextOperator"
        '
        'LabelTemp
        '
        resources.ApplyResources(Me.LabelTemp, "LabelTemp")
        Me.LabelTemp.Name = "LabelTemp"
        '
        'LabelHumidity
        '
        resources.ApplyResources(Me.LabelHumidity, "LabelHumidity")
        Me.LabelHumidity.Name = "LabelHumidity"
        '
        'TextTemp
        '
        resources.ApplyResources(Me.TextTemp, "TextTemp")
        Me.TextTemp.Name = "TextTemp"
        '
        'TextHumidity
        '
        resources.ApplyResources(Me.TextHumidity, "TextHumidity")
        Me.TextHumidity.Name = "TextHumidity"
        '
        'ButtonStart
        '
        resources.ApplyResources(Me.ButtonStart, "ButtonStart")
        Me.ButtonStart.Name = "ButtonStart"
        Me.ButtonStart.UseVisualStyleBackColor = True
        '
        'ButtonAbort
        '
        resources.ApplyResources(Me.ButtonAbort, "ButtonAbort")
        Me.ButtonAbort.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonAbort.Name = "ButtonAbort"
        Me.ButtonAbort.UseVisualStyleBackColor = False
        '
        'StatusStrip
        '
        Me.StatusStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg, Me.StatusLabelModel, Me.StatusLabelX, Me.StatusLabelY, Me.StatusLabelZ, Me.StatusLabelYaw, Me.StatusLabelPitch, Me.StatusLabelRoll, Me.StatusLabelClock})
        resources.ApplyResources(Me.StatusStrip, "StatusStrip")
        Me.StatusStrip.Name = "StatusStrip"
        '
        'StatusLabelMsg
        '
        Me.StatusLabelMsg.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        resources.ApplyResources(Me.StatusLabelMsg, "StatusLabelMsg")
        Me.StatusLabelMsg.Spring = True
        '
        'StatusLabelModel
        '
        Me.StatusLabelModel.ActiveLinkColor = System.Drawing.Color.Red
        resources.ApplyResources(Me.StatusLabelModel, "StatusLabelModel")
        Me.StatusLabelModel.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.StatusLabelModel.ForeColor = System.Drawing.Color.Black
        Me.StatusLabelModel.Name = "StatusLabelModel"
        '
        'StatusLabelX
        '
        resources.ApplyResources(Me.StatusLabelX, "StatusLabelX")
        Me.StatusLabelX.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.StatusLabelX.Name = "StatusLabelX"
        '
        'StatusLabelY
        '
        resources.ApplyResources(Me.StatusLabelY, "StatusLabelY")
        Me.StatusLabelY.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.StatusLabelY.Name = "StatusLabelY"
        '
        'StatusLabelZ
        '
        resources.ApplyResources(Me.StatusLabelZ, "StatusLabelZ")
        Me.StatusLabelZ.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.StatusLabelZ.Name = "StatusLabelZ"
        '
        'StatusLabelYaw
        '
        resources.ApplyResources(Me.StatusLabelYaw, "StatusLabelYaw")
        Me.StatusLabelYaw.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.StatusLabelYaw.Name = "StatusLabelYaw"
        '
        'StatusLabelPitch
        '
        resources.ApplyResources(Me.StatusLabelPitch, "StatusLabelPitch")
        Me.StatusLabelPitch.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.StatusLabelPitch.Name = "StatusLabelPitch"
        '
        'StatusLabelRoll
        '
        resources.ApplyResources(Me.StatusLabelRoll, "StatusLabelRoll")
        Me.StatusLabelRoll.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.StatusLabelRoll.Name = "StatusLabelRoll"
        '
        'StatusLabelClock
        '
        resources.ApplyResources(Me.StatusLabelClock, "StatusLabelClock")
        Me.StatusLabelClock.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.StatusLabelClock.Name = "StatusLabelClock"
        '
        'TabControl
        '
        resources.ApplyResources(Me.TabControl, "TabControl")
        Me.TabControl.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TabControl.Controls.Add(Me.TabPageCond1)
        Me.TabControl.Controls.Add(Me.TabPageTest)
        Me.TabControl.Controls.Add(Me.TabPageResult)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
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
        'TabPageCond1
        '
        Me.TabPageCond1.BackColor = System.Drawing.Color.Transparent
        Me.TabPageCond1.Controls.Add(Me.LayoutSa)
        resources.ApplyResources(Me.TabPageCond1, "TabPageCond1")
        Me.TabPageCond1.Name = "TabPageCond1"
        '
        'LayoutSa
        '
        resources.ApplyResources(Me.LayoutSa, "LayoutSa")
        Me.LayoutSa.Controls.Add(Me.LayoutCalibration, 1, 0)
        Me.LayoutSa.Controls.Add(Me.Panel1, 0, 0)
        Me.LayoutSa.Name = "LayoutSa"
        '
        'LayoutCalibration
        '
        resources.ApplyResources(Me.LayoutCalibration, "LayoutCalibration")
        Me.LayoutCalibration.Controls.Add(Me.LabelCondHeightUpper, 0, 3)
        Me.LayoutCalibration.Controls.Add(Me.LabelSurface, 0, 1)
        Me.LayoutCalibration.Controls.Add(Me.LabelCondStepUnit, 2, 2)
        Me.LayoutCalibration.Controls.Add(Me.PictureCalibImage, 0, 0)
        Me.LayoutCalibration.Controls.Add(Me.LabelCondStep, 0, 2)
        Me.LayoutCalibration.Controls.Add(Me.NumericCondStep, 1, 2)
        Me.LayoutCalibration.Controls.Add(Me.ComboSurface, 1, 1)
        Me.LayoutCalibration.Controls.Add(Me.LabelCondHeightLower, 0, 4)
        Me.LayoutCalibration.Controls.Add(Me.NumericCondHeightUpper, 1, 3)
        Me.LayoutCalibration.Controls.Add(Me.NumericCondHeightLower, 1, 4)
        Me.LayoutCalibration.Controls.Add(Me.ButtonCalib, 3, 3)
        Me.LayoutCalibration.Controls.Add(Me.LabelCondHeightUpperUnit, 2, 3)
        Me.LayoutCalibration.Controls.Add(Me.LabelCondHeightLowerUnit, 2, 4)
        Me.LayoutCalibration.Controls.Add(Me.btnExAreaSet, 3, 2)
        Me.LayoutCalibration.Name = "LayoutCalibration"
        '
        'LabelCondHeightUpper
        '
        resources.ApplyResources(Me.LabelCondHeightUpper, "LabelCondHeightUpper")
        Me.LabelCondHeightUpper.Name = "LabelCondHeightUpper"
        '
        'LabelSurface
        '
        resources.ApplyResources(Me.LabelSurface, "LabelSurface")
        Me.LabelSurface.Name = "LabelSurface"
        '
        'LabelCondStepUnit
        '
        resources.ApplyResources(Me.LabelCondStepUnit, "LabelCondStepUnit")
        Me.LabelCondStepUnit.Name = "LabelCondStepUnit"
        '
        'PictureCalibImage
        '
        resources.ApplyResources(Me.PictureCalibImage, "PictureCalibImage")
        Me.PictureCalibImage.BackColor = System.Drawing.SystemColors.Window
        Me.PictureCalibImage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LayoutCalibration.SetColumnSpan(Me.PictureCalibImage, 4)
        Me.PictureCalibImage.Name = "PictureCalibImage"
        Me.PictureCalibImage.TabStop = False
        '
        'LabelCondStep
        '
        resources.ApplyResources(Me.LabelCondStep, "LabelCondStep")
        Me.LabelCondStep.Name = "LabelCondStep"
        '
        'NumericCondStep
        '
        resources.ApplyResources(Me.NumericCondStep, "NumericCondStep")
        Me.NumericCondStep.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericCondStep.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericCondStep.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericCondStep.Name = "NumericCondStep"
        Me.NumericCondStep.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'ComboSurface
        '
        resources.ApplyResources(Me.ComboSurface, "ComboSurface")
        Me.ComboSurface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSurface.FormattingEnabled = True
        Me.ComboSurface.Name = "ComboSurface"
        '
        'LabelCondHeightLower
        '
        resources.ApplyResources(Me.LabelCondHeightLower, "LabelCondHeightLower")
        Me.LabelCondHeightLower.Name = "LabelCondHeightLower"
        '
        'NumericCondHeightUpper
        '
        resources.ApplyResources(Me.NumericCondHeightUpper, "NumericCondHeightUpper")
        Me.NumericCondHeightUpper.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericCondHeightUpper.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericCondHeightUpper.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.NumericCondHeightUpper.Name = "NumericCondHeightUpper"
        Me.NumericCondHeightUpper.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'NumericCondHeightLower
        '
        resources.ApplyResources(Me.NumericCondHeightLower, "NumericCondHeightLower")
        Me.NumericCondHeightLower.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericCondHeightLower.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericCondHeightLower.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.NumericCondHeightLower.Name = "NumericCondHeightLower"
        Me.NumericCondHeightLower.Value = New Decimal(New Integer() {100, 0, 0, -2147483648})
        '
        'ButtonCalib
        '
        resources.ApplyResources(Me.ButtonCalib, "ButtonCalib")
        Me.ButtonCalib.Name = "ButtonCalib"
        Me.LayoutCalibration.SetRowSpan(Me.ButtonCalib, 2)
        Me.ButtonCalib.UseVisualStyleBackColor = True
        '
        'LabelCondHeightUpperUnit
        '
        resources.ApplyResources(Me.LabelCondHeightUpperUnit, "LabelCondHeightUpperUnit")
        Me.LabelCondHeightUpperUnit.Name = "LabelCondHeightUpperUnit"
        '
        'LabelCondHeightLowerUnit
        '
        resources.ApplyResources(Me.LabelCondHeightLowerUnit, "LabelCondHeightLowerUnit")
        Me.LabelCondHeightLowerUnit.Name = "LabelCondHeightLowerUnit"
        '
        'btnExAreaSet
        '
        resources.ApplyResources(Me.btnExAreaSet, "btnExAreaSet")
        Me.btnExAreaSet.Image = My.Resources.Resources._109_AllAnnotations_Default_16x16_72
        Me.btnExAreaSet.Name = "btnExAreaSet"
        Me.btnExAreaSet.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Controls.Add(Me.ButtonMeasureCtrl)
        Me.Panel1.Controls.Add(Me.cbUseLocalSetting)
        Me.Panel1.Controls.Add(Me.gbSaCondSet)
        Me.Panel1.Name = "Panel1"
        '
        'ButtonMeasureCtrl
        '
        resources.ApplyResources(Me.ButtonMeasureCtrl, "ButtonMeasureCtrl")
        Me.ButtonMeasureCtrl.Name = "ButtonMeasureCtrl"
        Me.ButtonMeasureCtrl.UseVisualStyleBackColor = True
        '
        'cbUseLocalSetting
        '
        resources.ApplyResources(Me.cbUseLocalSetting, "cbUseLocalSetting")
        Me.cbUseLocalSetting.Name = "cbUseLocalSetting"
        Me.cbUseLocalSetting.UseVisualStyleBackColor = True
        '
        'gbSaCondSet
        '
        Me.gbSaCondSet.Controls.Add(Me.PanelInstrument)
        resources.ApplyResources(Me.gbSaCondSet, "gbSaCondSet")
        Me.gbSaCondSet.Name = "gbSaCondSet"
        Me.gbSaCondSet.TabStop = False
        '
        'PanelInstrument
        '
        resources.ApplyResources(Me.PanelInstrument, "PanelInstrument")
        Me.PanelInstrument.Name = "PanelInstrument"
        '
        'TabPageTest
        '
        Me.TabPageTest.BackColor = System.Drawing.Color.Transparent
        Me.TabPageTest.Controls.Add(Me.LayoutTestProg)
        Me.TabPageTest.Controls.Add(Me.LayoutTest)
        resources.ApplyResources(Me.TabPageTest, "TabPageTest")
        Me.TabPageTest.Name = "TabPageTest"
        '
        'LayoutTestProg
        '
        resources.ApplyResources(Me.LayoutTestProg, "LayoutTestProg")
        Me.LayoutTestProg.Controls.Add(Me.LabelTrackable, 3, 1)
        Me.LayoutTestProg.Controls.Add(Me.ProgressTest, 0, 0)
        Me.LayoutTestProg.Controls.Add(Me.PanelDio, 2, 1)
        Me.LayoutTestProg.Controls.Add(Me.CheckPeakUpdate, 6, 1)
        Me.LayoutTestProg.Controls.Add(Me.Panel2, 0, 1)
        Me.LayoutTestProg.Controls.Add(Me.RadioTestDispEach, 4, 1)
        Me.LayoutTestProg.Controls.Add(Me.RadioTestDispAll, 5, 1)
        Me.LayoutTestProg.Name = "LayoutTestProg"
        '
        'LabelTrackable
        '
        resources.ApplyResources(Me.LabelTrackable, "LabelTrackable")
        Me.LabelTrackable.BackColor = System.Drawing.Color.Transparent
        Me.LabelTrackable.ImageList = Me.ImageTrackable
        Me.LabelTrackable.Name = "LabelTrackable"
        '
        'ImageTrackable
        '
        Me.ImageTrackable.ImageStream = CType(resources.GetObject("ImageTrackable.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageTrackable.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageTrackable.Images.SetKeyName(0, "Trackable_s.png")
        Me.ImageTrackable.Images.SetKeyName(1, "UnTrackable_s.png")
        '
        'ProgressTest
        '
        resources.ApplyResources(Me.ProgressTest, "ProgressTest")
        Me.LayoutTestProg.SetColumnSpan(Me.ProgressTest, 7)
        Me.ProgressTest.Name = "ProgressTest"
        Me.ProgressTest.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'PanelDio
        '
        Me.PanelDio.Controls.Add(Me.LabelDioStatus)
        Me.PanelDio.Controls.Add(Me.CheckTrigSw)
        resources.ApplyResources(Me.PanelDio, "PanelDio")
        Me.PanelDio.Name = "PanelDio"
        '
        'LabelDioStatus
        '
        resources.ApplyResources(Me.LabelDioStatus, "LabelDioStatus")
        Me.LabelDioStatus.BackColor = System.Drawing.Color.Transparent
        Me.LabelDioStatus.ImageList = Me.ImageDio
        Me.LabelDioStatus.Name = "LabelDioStatus"
        '
        'ImageDio
        '
        Me.ImageDio.ImageStream = CType(resources.GetObject("ImageDio.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageDio.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageDio.Images.SetKeyName(0, "SwitchOn.png")
        Me.ImageDio.Images.SetKeyName(1, "SwitchOff.png")
        '
        'CheckTrigSw
        '
        resources.ApplyResources(Me.CheckTrigSw, "CheckTrigSw")
        Me.CheckTrigSw.Name = "CheckTrigSw"
        Me.CheckTrigSw.UseVisualStyleBackColor = True
        '
        'CheckPeakUpdate
        '
        resources.ApplyResources(Me.CheckPeakUpdate, "CheckPeakUpdate")
        Me.CheckPeakUpdate.Name = "CheckPeakUpdate"
        Me.CheckPeakUpdate.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.LayoutTestProg.SetColumnSpan(Me.Panel2, 2)
        Me.Panel2.Controls.Add(Me.cbSelMethodTHM)
        Me.Panel2.Controls.Add(Me.CbMapDataNrd)
        Me.Panel2.Controls.Add(Me.LabelLedIndicator)
        Me.Panel2.Controls.Add(Me.LabelMeasuringIndicator)
        Me.Panel2.Controls.Add(Me.LabelTestPast)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'cbSelMethodTHM
        '
        resources.ApplyResources(Me.cbSelMethodTHM, "cbSelMethodTHM")
        Me.cbSelMethodTHM.FormattingEnabled = True
        Me.cbSelMethodTHM.Items.AddRange(New Object() {resources.GetString("cbSelMethodTHM.Items"), resources.GetString("cbSelMethodTHM.Items1")})
        Me.cbSelMethodTHM.Name = "cbSelMethodTHM"
        '
        'CbMapDataNrd
        '
        resources.ApplyResources(Me.CbMapDataNrd, "CbMapDataNrd")
        Me.CbMapDataNrd.FormattingEnabled = True
        Me.CbMapDataNrd.Items.AddRange(New Object() {resources.GetString("CbMapDataNrd.Items"), resources.GetString("CbMapDataNrd.Items1")})
        Me.CbMapDataNrd.Name = "CbMapDataNrd"
        '
        'LabelLedIndicator
        '
        resources.ApplyResources(Me.LabelLedIndicator, "LabelLedIndicator")
        Me.LabelLedIndicator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelLedIndicator.Name = "LabelLedIndicator"
        '
        'LabelMeasuringIndicator
        '
        resources.ApplyResources(Me.LabelMeasuringIndicator, "LabelMeasuringIndicator")
        Me.LabelMeasuringIndicator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelMeasuringIndicator.Name = "LabelMeasuringIndicator"
        '
        'LabelTestPast
        '
        resources.ApplyResources(Me.LabelTestPast, "LabelTestPast")
        Me.LabelTestPast.Name = "LabelTestPast"
        '
        'RadioTestDispEach
        '
        resources.ApplyResources(Me.RadioTestDispEach, "RadioTestDispEach")
        Me.RadioTestDispEach.Name = "RadioTestDispEach"
        Me.RadioTestDispEach.UseVisualStyleBackColor = True
        '
        'RadioTestDispAll
        '
        resources.ApplyResources(Me.RadioTestDispAll, "RadioTestDispAll")
        Me.RadioTestDispAll.Name = "RadioTestDispAll"
        Me.RadioTestDispAll.UseVisualStyleBackColor = True
        '
        'LayoutTest
        '
        resources.ApplyResources(Me.LayoutTest, "LayoutTest")
        Me.LayoutTest.Controls.Add(Me.LayoutTestTrace, 0, 0)
        Me.LayoutTest.Controls.Add(Me.LayoutTestNoise, 1, 0)
        Me.LayoutTest.Name = "LayoutTest"
        '
        'LayoutTestTrace
        '
        resources.ApplyResources(Me.LayoutTestTrace, "LayoutTestTrace")
        Me.LayoutTestTrace.BackColor = System.Drawing.Color.Transparent
        Me.LayoutTestTrace.Name = "LayoutTestTrace"
        '
        'LayoutTestNoise
        '
        resources.ApplyResources(Me.LayoutTestNoise, "LayoutTestNoise")
        Me.LayoutTestNoise.Controls.Add(Me.CheckTestDispFix, 3, 11)
        Me.LayoutTestNoise.Controls.Add(Me.ComboTestUnit, 6, 0)
        Me.LayoutTestNoise.Controls.Add(Me.PictureGradientTest, 5, 2)
        Me.LayoutTestNoise.Controls.Add(Me.LabelTestGrad5, 6, 2)
        Me.LayoutTestNoise.Controls.Add(Me.LabelTestGrad4, 6, 4)
        Me.LayoutTestNoise.Controls.Add(Me.LabelTestGrad3, 6, 6)
        Me.LayoutTestNoise.Controls.Add(Me.LabelTestGrad2, 6, 8)
        Me.LayoutTestNoise.Controls.Add(Me.LabelTestGrad1, 6, 10)
        Me.LayoutTestNoise.Controls.Add(Me.TextTestLog, 0, 11)
        Me.LayoutTestNoise.Controls.Add(Me.PictureTestAxis3, 3, 0)
        Me.LayoutTestNoise.Controls.Add(Me.CheckTestAutoGrad, 6, 11)
        Me.LayoutTestNoise.Controls.Add(Me.PictureTestNoise, 0, 0)
        Me.LayoutTestNoise.Controls.Add(Me.ButtonTestMaximum, 3, 12)
        Me.LayoutTestNoise.Name = "LayoutTestNoise"
        '
        'CheckTestDispFix
        '
        resources.ApplyResources(Me.CheckTestDispFix, "CheckTestDispFix")
        Me.LayoutTestNoise.SetColumnSpan(Me.CheckTestDispFix, 3)
        Me.CheckTestDispFix.Name = "CheckTestDispFix"
        Me.CheckTestDispFix.UseVisualStyleBackColor = True
        '
        'ComboTestUnit
        '
        resources.ApplyResources(Me.ComboTestUnit, "ComboTestUnit")
        Me.ComboTestUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTestUnit.FormattingEnabled = True
        Me.ComboTestUnit.Name = "ComboTestUnit"
        '
        'PictureGradientTest
        '
        resources.ApplyResources(Me.PictureGradientTest, "PictureGradientTest")
        Me.PictureGradientTest.Name = "PictureGradientTest"
        Me.LayoutTestNoise.SetRowSpan(Me.PictureGradientTest, 9)
        Me.PictureGradientTest.TabStop = False
        '
        'LabelTestGrad5
        '
        resources.ApplyResources(Me.LabelTestGrad5, "LabelTestGrad5")
        Me.LabelTestGrad5.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTestGrad5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelTestGrad5.Name = "LabelTestGrad5"
        '
        'LabelTestGrad4
        '
        resources.ApplyResources(Me.LabelTestGrad4, "LabelTestGrad4")
        Me.LabelTestGrad4.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTestGrad4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelTestGrad4.Name = "LabelTestGrad4"
        '
        'LabelTestGrad3
        '
        resources.ApplyResources(Me.LabelTestGrad3, "LabelTestGrad3")
        Me.LabelTestGrad3.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTestGrad3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelTestGrad3.Name = "LabelTestGrad3"
        '
        'LabelTestGrad2
        '
        resources.ApplyResources(Me.LabelTestGrad2, "LabelTestGrad2")
        Me.LabelTestGrad2.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTestGrad2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelTestGrad2.Name = "LabelTestGrad2"
        '
        'LabelTestGrad1
        '
        resources.ApplyResources(Me.LabelTestGrad1, "LabelTestGrad1")
        Me.LabelTestGrad1.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTestGrad1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelTestGrad1.Name = "LabelTestGrad1"
        '
        'TextTestLog
        '
        resources.ApplyResources(Me.TextTestLog, "TextTestLog")
        Me.LayoutTestNoise.SetColumnSpan(Me.TextTestLog, 2)
        Me.TextTestLog.Name = "TextTestLog"
        Me.LayoutTestNoise.SetRowSpan(Me.TextTestLog, 2)
        '
        'PictureTestAxis3
        '
        resources.ApplyResources(Me.PictureTestAxis3, "PictureTestAxis3")
        Me.PictureTestAxis3.BackColor = System.Drawing.Color.White
        Me.PictureTestAxis3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureTestAxis3.Name = "PictureTestAxis3"
        Me.LayoutTestNoise.SetRowSpan(Me.PictureTestAxis3, 11)
        Me.PictureTestAxis3.TabStop = False
        '
        'CheckTestAutoGrad
        '
        resources.ApplyResources(Me.CheckTestAutoGrad, "CheckTestAutoGrad")
        Me.CheckTestAutoGrad.Name = "CheckTestAutoGrad"
        Me.CheckTestAutoGrad.UseVisualStyleBackColor = True
        '
        'PictureTestNoise
        '
        resources.ApplyResources(Me.PictureTestNoise, "PictureTestNoise")
        Me.PictureTestNoise.BackColor = System.Drawing.Color.White
        Me.PictureTestNoise.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LayoutTestNoise.SetColumnSpan(Me.PictureTestNoise, 2)
        Me.PictureTestNoise.Name = "PictureTestNoise"
        Me.LayoutTestNoise.SetRowSpan(Me.PictureTestNoise, 11)
        Me.PictureTestNoise.TabStop = False
        '
        'ButtonTestMaximum
        '
        resources.ApplyResources(Me.ButtonTestMaximum, "ButtonTestMaximum")
        Me.LayoutTestNoise.SetColumnSpan(Me.ButtonTestMaximum, 4)
        Me.ButtonTestMaximum.ImageList = Me.ImageMaximize
        Me.ButtonTestMaximum.Name = "ButtonTestMaximum"
        Me.ButtonTestMaximum.UseVisualStyleBackColor = True
        '
        'ImageMaximize
        '
        Me.ImageMaximize.ImageStream = CType(resources.GetObject("ImageMaximize.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageMaximize.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageMaximize.Images.SetKeyName(0, "MonitorMaximize.png")
        Me.ImageMaximize.Images.SetKeyName(1, "MonitorMinimize.png")
        '
        'TabPageResult
        '
        Me.TabPageResult.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.TabPageResult, "TabPageResult")
        Me.TabPageResult.Name = "TabPageResult"
        '
        'GroupTag
        '
        resources.ApplyResources(Me.GroupTag, "GroupTag")
        Me.GroupTag.Controls.Add(Me.LayoutTag)
        Me.GroupTag.Name = "GroupTag"
        Me.GroupTag.TabStop = False
        '
        'LayoutButton
        '
        resources.ApplyResources(Me.LayoutButton, "LayoutButton")
        Me.LayoutButton.Controls.Add(Me.ButtonSave, 0, 2)
        Me.LayoutButton.Controls.Add(Me.ButtonStart, 0, 0)
        Me.LayoutButton.Controls.Add(Me.ButtonAbort, 0, 1)
        Me.LayoutButton.Name = "LayoutButton"
        '
        'ButtonSave
        '
        resources.ApplyResources(Me.ButtonSave, "ButtonSave")
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonRestart
        '
        resources.ApplyResources(Me.ButtonRestart, "ButtonRestart")
        Me.ButtonRestart.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonRestart.Name = "ButtonRestart"
        Me.ButtonRestart.UseVisualStyleBackColor = False
        '
        'TextTestGrad5
        '
        resources.ApplyResources(Me.TextTestGrad5, "TextTestGrad5")
        Me.TextTestGrad5.Name = "TextTestGrad5"
        '
        'TextTestGrad1
        '
        resources.ApplyResources(Me.TextTestGrad1, "TextTestGrad1")
        Me.TextTestGrad1.Name = "TextTestGrad1"
        '
        'FormMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.LayoutButton)
        Me.Controls.Add(Me.GroupTag)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.MenuStrip)
        Me.Controls.Add(Me.TextTestGrad1)
        Me.Controls.Add(Me.TextTestGrad5)
        Me.Controls.Add(Me.ButtonRestart)
        Me.MainMenuStrip = Me.MenuStrip
        Me.Name = "FormMain"
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.LayoutTag.ResumeLayout(False)
        Me.LayoutTag.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.TabControl.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.TabPageCond1.ResumeLayout(False)
        Me.LayoutSa.ResumeLayout(False)
        Me.LayoutCalibration.ResumeLayout(False)
        Me.LayoutCalibration.PerformLayout()
        CType(Me.PictureCalibImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericCondStep, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericCondHeightUpper, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericCondHeightLower, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.gbSaCondSet.ResumeLayout(False)
        Me.TabPageTest.ResumeLayout(False)
        Me.LayoutTestProg.ResumeLayout(False)
        Me.LayoutTestProg.PerformLayout()
        Me.PanelDio.ResumeLayout(False)
        Me.PanelDio.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.LayoutTest.ResumeLayout(False)
        Me.LayoutTestNoise.ResumeLayout(False)
        Me.LayoutTestNoise.PerformLayout()
        CType(Me.PictureGradientTest, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureTestAxis3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureTestNoise, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupTag.ResumeLayout(False)
        Me.LayoutButton.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
