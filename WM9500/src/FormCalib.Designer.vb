<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCalib
    Inherits System.Windows.Forms.Form

    'Form は、コンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormCalib))
        Me.PictureImage = New System.Windows.Forms.PictureBox()
        Me.LayoutCalib = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelMarkerPos4 = New System.Windows.Forms.Label()
        Me.ButtonLoadImage = New System.Windows.Forms.Button()
        Me.LabelMarkerPos1 = New System.Windows.Forms.Label()
        Me.LabelMarkerPos2 = New System.Windows.Forms.Label()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.LabelTitleMonitor = New System.Windows.Forms.Label()
        Me.LabelTitleCalData = New System.Windows.Forms.Label()
        Me.LabelMarkerPos3 = New System.Windows.Forms.Label()
        Me.LabelTrackable = New System.Windows.Forms.Label()
        Me.ImageTrackable = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonSetGroundPlane = New System.Windows.Forms.Button()
        Me.ButtonLoadProject = New System.Windows.Forms.Button()
        Me.LabelGP = New System.Windows.Forms.Label()
        Me.PanelCamera = New System.Windows.Forms.Panel()
        Me.PictureCamera = New System.Windows.Forms.PictureBox()
        Me.LabelTTPFile = New System.Windows.Forms.Label()
        Me.BtnZoomMon = New System.Windows.Forms.Button()
        Me.BtnCapture = New System.Windows.Forms.Button()
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.MenuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSaveLiveImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSaveBackgroundImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusLabelMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelX = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelY = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelZ = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelClock = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TimerClock = New System.Windows.Forms.Timer(Me.components)
        Me.TimerMeasure = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStripTrimA = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemStartTrim = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemResetBackgroundImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStripTrimB = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemTrimArea = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemTrimCancel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ButtonCalibPos = New System.Windows.Forms.Button()
        CType(Me.PictureImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutCalib.SuspendLayout()
        Me.PanelCamera.SuspendLayout()
        CType(Me.PictureCamera, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.ContextMenuStripTrimA.SuspendLayout()
        Me.ContextMenuStripTrimB.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureImage
        '
        resources.ApplyResources(Me.PictureImage, "PictureImage")
        Me.PictureImage.BackColor = System.Drawing.SystemColors.Window
        Me.PictureImage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LayoutCalib.SetColumnSpan(Me.PictureImage, 4)
        Me.PictureImage.Name = "PictureImage"
        Me.LayoutCalib.SetRowSpan(Me.PictureImage, 5)
        Me.PictureImage.TabStop = False
        '
        'LayoutCalib
        '
        resources.ApplyResources(Me.LayoutCalib, "LayoutCalib")
        Me.LayoutCalib.Controls.Add(Me.LabelMarkerPos4, 6, 4)
        Me.LayoutCalib.Controls.Add(Me.ButtonLoadImage, 2, 7)
        Me.LayoutCalib.Controls.Add(Me.LabelMarkerPos1, 6, 1)
        Me.LayoutCalib.Controls.Add(Me.LabelMarkerPos2, 6, 2)
        Me.LayoutCalib.Controls.Add(Me.PictureImage, 2, 1)
        Me.LayoutCalib.Controls.Add(Me.ButtonClose, 6, 7)
        Me.LayoutCalib.Controls.Add(Me.LabelTitleMonitor, 0, 0)
        Me.LayoutCalib.Controls.Add(Me.LabelTitleCalData, 2, 0)
        Me.LayoutCalib.Controls.Add(Me.LabelMarkerPos3, 6, 3)
        Me.LayoutCalib.Controls.Add(Me.LabelTrackable, 5, 6)
        Me.LayoutCalib.Controls.Add(Me.ButtonSetGroundPlane, 4, 7)
        Me.LayoutCalib.Controls.Add(Me.ButtonLoadProject, 3, 7)
        Me.LayoutCalib.Controls.Add(Me.LabelGP, 4, 6)
        Me.LayoutCalib.Controls.Add(Me.PanelCamera, 0, 1)
        Me.LayoutCalib.Controls.Add(Me.LabelTTPFile, 3, 6)
        Me.LayoutCalib.Controls.Add(Me.BtnZoomMon, 1, 7)
        Me.LayoutCalib.Controls.Add(Me.BtnCapture, 0, 7)
        Me.LayoutCalib.Controls.Add(Me.ButtonCalibPos, 5, 7)
        Me.LayoutCalib.Name = "LayoutCalib"
        '
        'LabelMarkerPos4
        '
        resources.ApplyResources(Me.LabelMarkerPos4, "LabelMarkerPos4")
        Me.LabelMarkerPos4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelMarkerPos4.Name = "LabelMarkerPos4"
        Me.LayoutCalib.SetRowSpan(Me.LabelMarkerPos4, 2)
        '
        'ButtonLoadImage
        '
        resources.ApplyResources(Me.ButtonLoadImage, "ButtonLoadImage")
        Me.ButtonLoadImage.Name = "ButtonLoadImage"
        Me.ButtonLoadImage.UseVisualStyleBackColor = True
        '
        'LabelMarkerPos1
        '
        resources.ApplyResources(Me.LabelMarkerPos1, "LabelMarkerPos1")
        Me.LabelMarkerPos1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelMarkerPos1.Name = "LabelMarkerPos1"
        '
        'LabelMarkerPos2
        '
        resources.ApplyResources(Me.LabelMarkerPos2, "LabelMarkerPos2")
        Me.LabelMarkerPos2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelMarkerPos2.Name = "LabelMarkerPos2"
        '
        'ButtonClose
        '
        resources.ApplyResources(Me.ButtonClose, "ButtonClose")
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'LabelTitleMonitor
        '
        resources.ApplyResources(Me.LabelTitleMonitor, "LabelTitleMonitor")
        Me.LabelTitleMonitor.BackColor = System.Drawing.Color.Lavender
        Me.LabelTitleMonitor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LayoutCalib.SetColumnSpan(Me.LabelTitleMonitor, 2)
        Me.LabelTitleMonitor.Name = "LabelTitleMonitor"
        '
        'LabelTitleCalData
        '
        resources.ApplyResources(Me.LabelTitleCalData, "LabelTitleCalData")
        Me.LabelTitleCalData.BackColor = System.Drawing.Color.Lavender
        Me.LabelTitleCalData.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LayoutCalib.SetColumnSpan(Me.LabelTitleCalData, 5)
        Me.LabelTitleCalData.Name = "LabelTitleCalData"
        '
        'LabelMarkerPos3
        '
        resources.ApplyResources(Me.LabelMarkerPos3, "LabelMarkerPos3")
        Me.LabelMarkerPos3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelMarkerPos3.Name = "LabelMarkerPos3"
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
        'ButtonSetGroundPlane
        '
        resources.ApplyResources(Me.ButtonSetGroundPlane, "ButtonSetGroundPlane")
        Me.ButtonSetGroundPlane.Name = "ButtonSetGroundPlane"
        Me.ButtonSetGroundPlane.UseVisualStyleBackColor = True
        '
        'ButtonLoadProject
        '
        resources.ApplyResources(Me.ButtonLoadProject, "ButtonLoadProject")
        Me.ButtonLoadProject.Name = "ButtonLoadProject"
        Me.ButtonLoadProject.UseVisualStyleBackColor = True
        '
        'LabelGP
        '
        resources.ApplyResources(Me.LabelGP, "LabelGP")
        Me.LabelGP.Name = "LabelGP"
        '
        'PanelCamera
        '
        Me.PanelCamera.BackColor = System.Drawing.Color.Black
        Me.PanelCamera.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LayoutCalib.SetColumnSpan(Me.PanelCamera, 2)
        Me.PanelCamera.Controls.Add(Me.PictureCamera)
        resources.ApplyResources(Me.PanelCamera, "PanelCamera")
        Me.PanelCamera.Name = "PanelCamera"
        Me.LayoutCalib.SetRowSpan(Me.PanelCamera, 5)
        '
        'PictureCamera
        '
        resources.ApplyResources(Me.PictureCamera, "PictureCamera")
        Me.PictureCamera.BackColor = System.Drawing.SystemColors.Window
        Me.PictureCamera.Name = "PictureCamera"
        Me.PictureCamera.TabStop = False
        '
        'LabelTTPFile
        '
        resources.ApplyResources(Me.LabelTTPFile, "LabelTTPFile")
        Me.LabelTTPFile.Name = "LabelTTPFile"
        '
        'BtnZoomMon
        '
        resources.ApplyResources(Me.BtnZoomMon, "BtnZoomMon")
        Me.BtnZoomMon.Name = "BtnZoomMon"
        Me.BtnZoomMon.UseVisualStyleBackColor = True
        '
        'BtnCapture
        '
        resources.ApplyResources(Me.BtnCapture, "BtnCapture")
        Me.BtnCapture.Name = "BtnCapture"
        Me.BtnCapture.UseVisualStyleBackColor = True
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFile})
        resources.ApplyResources(Me.MenuStrip, "MenuStrip")
        Me.MenuStrip.Name = "MenuStrip"
        '
        'MenuFile
        '
        Me.MenuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuSaveLiveImage, Me.MenuSaveBackgroundImage, Me.MenuFileExit})
        Me.MenuFile.Name = "MenuFile"
        resources.ApplyResources(Me.MenuFile, "MenuFile")
        '
        'MenuSaveLiveImage
        '
        Me.MenuSaveLiveImage.Name = "MenuSaveLiveImage"
        resources.ApplyResources(Me.MenuSaveLiveImage, "MenuSaveLiveImage")
        '
        'MenuSaveBackgroundImage
        '
        Me.MenuSaveBackgroundImage.Name = "MenuSaveBackgroundImage"
        resources.ApplyResources(Me.MenuSaveBackgroundImage, "MenuSaveBackgroundImage")
        '
        'MenuFileExit
        '
        Me.MenuFileExit.Name = "MenuFileExit"
        resources.ApplyResources(Me.MenuFileExit, "MenuFileExit")
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelMsg, Me.StatusLabelX, Me.StatusLabelY, Me.StatusLabelZ, Me.StatusLabelClock})
        resources.ApplyResources(Me.StatusStrip, "StatusStrip")
        Me.StatusStrip.Name = "StatusStrip"
        '
        'StatusLabelMsg
        '
        Me.StatusLabelMsg.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.StatusLabelMsg.Name = "StatusLabelMsg"
        resources.ApplyResources(Me.StatusLabelMsg, "StatusLabelMsg")
        Me.StatusLabelMsg.Spring = True
        '
        'StatusLabelX
        '
        resources.ApplyResources(Me.StatusLabelX, "StatusLabelX")
        Me.StatusLabelX.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.StatusLabelX.Name = "StatusLabelX"
        '
        'StatusLabelY
        '
        resources.ApplyResources(Me.StatusLabelY, "StatusLabelY")
        Me.StatusLabelY.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.StatusLabelY.Name = "StatusLabelY"
        '
        'StatusLabelZ
        '
        resources.ApplyResources(Me.StatusLabelZ, "StatusLabelZ")
        Me.StatusLabelZ.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.StatusLabelZ.Name = "StatusLabelZ"
        '
        'StatusLabelClock
        '
        resources.ApplyResources(Me.StatusLabelClock, "StatusLabelClock")
        Me.StatusLabelClock.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.StatusLabelClock.Name = "StatusLabelClock"
        '
        'TimerClock
        '
        '
        'TimerMeasure
        '
        '
        'ContextMenuStripTrimA
        '
        Me.ContextMenuStripTrimA.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemStartTrim, Me.ToolStripMenuItemResetBackgroundImage})
        Me.ContextMenuStripTrimA.Name = "ContextMenuStripTrimA"
        Me.ContextMenuStripTrimA.ShowImageMargin = False
        resources.ApplyResources(Me.ContextMenuStripTrimA, "ContextMenuStripTrimA")
        '
        'ToolStripMenuItemStartTrim
        '
        Me.ToolStripMenuItemStartTrim.Name = "ToolStripMenuItemStartTrim"
        resources.ApplyResources(Me.ToolStripMenuItemStartTrim, "ToolStripMenuItemStartTrim")
        '
        'ToolStripMenuItemResetBackgroundImage
        '
        resources.ApplyResources(Me.ToolStripMenuItemResetBackgroundImage, "ToolStripMenuItemResetBackgroundImage")
        Me.ToolStripMenuItemResetBackgroundImage.Name = "ToolStripMenuItemResetBackgroundImage"
        '
        'ContextMenuStripTrimB
        '
        Me.ContextMenuStripTrimB.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemTrimArea, Me.ToolStripMenuItemTrimCancel})
        Me.ContextMenuStripTrimB.Name = "ContextMenuStripTrimA"
        Me.ContextMenuStripTrimB.ShowImageMargin = False
        resources.ApplyResources(Me.ContextMenuStripTrimB, "ContextMenuStripTrimB")
        '
        'ToolStripMenuItemTrimArea
        '
        Me.ToolStripMenuItemTrimArea.Name = "ToolStripMenuItemTrimArea"
        resources.ApplyResources(Me.ToolStripMenuItemTrimArea, "ToolStripMenuItemTrimArea")
        '
        'ToolStripMenuItemTrimCancel
        '
        Me.ToolStripMenuItemTrimCancel.Name = "ToolStripMenuItemTrimCancel"
        resources.ApplyResources(Me.ToolStripMenuItemTrimCancel, "ToolStripMenuItemTrimCancel")
        '
        'ButtonCalibPos
        '
        resources.ApplyResources(Me.ButtonCalibPos, "ButtonCalibPos")
        Me.ButtonCalibPos.Name = "ButtonCalibPos"
        Me.ButtonCalibPos.UseVisualStyleBackColor = True
        '
        'FormCalib
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.MenuStrip)
        Me.Controls.Add(Me.LayoutCalib)
        Me.Name = "FormCalib"
        CType(Me.PictureImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutCalib.ResumeLayout(False)
        Me.LayoutCalib.PerformLayout()
        Me.PanelCamera.ResumeLayout(False)
        CType(Me.PictureCamera, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ContextMenuStripTrimA.ResumeLayout(False)
        Me.ContextMenuStripTrimB.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureImage As System.Windows.Forms.PictureBox
    Friend WithEvents LayoutCalib As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelMarkerPos1 As System.Windows.Forms.Label
    Friend WithEvents LabelMarkerPos3 As System.Windows.Forms.Label
    Friend WithEvents LabelMarkerPos2 As System.Windows.Forms.Label
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents BtnCapture As System.Windows.Forms.Button
    Friend WithEvents PictureCamera As System.Windows.Forms.PictureBox
    Friend WithEvents LabelTitleMonitor As System.Windows.Forms.Label
    Friend WithEvents LabelTitleCalData As System.Windows.Forms.Label
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents MenuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ButtonLoadImage As System.Windows.Forms.Button
    Friend WithEvents ButtonLoadProject As System.Windows.Forms.Button
    Friend WithEvents LabelMarkerPos4 As System.Windows.Forms.Label
    Friend WithEvents ButtonSetGroundPlane As System.Windows.Forms.Button
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabelMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusLabelX As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusLabelY As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusLabelZ As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusLabelClock As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TimerClock As System.Windows.Forms.Timer
    Friend WithEvents TimerMeasure As System.Windows.Forms.Timer
    Friend WithEvents LabelTrackable As System.Windows.Forms.Label
    Friend WithEvents ImageTrackable As System.Windows.Forms.ImageList
    Friend WithEvents ContextMenuStripTrimA As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemStartTrim As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemResetBackgroundImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStripTrimB As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemTrimArea As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemTrimCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LabelGP As System.Windows.Forms.Label
    Friend WithEvents PanelCamera As System.Windows.Forms.Panel
    Friend WithEvents LabelTTPFile As System.Windows.Forms.Label
    Friend WithEvents MenuSaveLiveImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSaveBackgroundImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnZoomMon As System.Windows.Forms.Button
    Friend WithEvents ButtonCalibPos As System.Windows.Forms.Button
End Class
