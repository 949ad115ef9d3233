Partial Class FormMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ButtonMeasureCtrl As System.Windows.Forms.Button
    Friend WithEvents MenuChangeBackGroundImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSetOffset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFileOpenDiff As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbUseLocalSetting As System.Windows.Forms.CheckBox
    Friend WithEvents btnExAreaSet As System.Windows.Forms.Button
    Friend WithEvents StatusLabelPitch As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusLabelRoll As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusLabelYaw As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents menuNRInfoEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmenuSaveImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmenuCopyImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LabelDioStatus As System.Windows.Forms.Label
    Friend WithEvents menuPdfOut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CbMapDataNrd As System.Windows.Forms.ComboBox
    Friend WithEvents cbSelMethodTHM As System.Windows.Forms.ComboBox
    Friend WithEvents MenuFileSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFileDataTool As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFileSave As System.Windows.Forms.ToolStripMenuItem

    Private Enum MeasureState As Integer
        Disabled = 0
        Initialized = 1
        OnMeasure = 2
        HavingData = 3
    End Enum

End Class
