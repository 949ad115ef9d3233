<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CtlSaParameter
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CtlSaParameter))
        Me.CheckSaAutoAtt = New System.Windows.Forms.CheckBox()
        Me.CheckSaAutoRbw = New System.Windows.Forms.CheckBox()
        Me.LabelSaTracePoint = New System.Windows.Forms.Label()
        Me.LabelSaPreAmp = New System.Windows.Forms.Label()
        Me.CheckSaAutoVbw = New System.Windows.Forms.CheckBox()
        Me.LabelSaSweepCount = New System.Windows.Forms.Label()
        Me.LabelSaTraceMode = New System.Windows.Forms.Label()
        Me.CheckSaAutoSweep = New System.Windows.Forms.CheckBox()
        Me.LabelSaDetector = New System.Windows.Forms.Label()
        Me.ComboSaPreAmp = New System.Windows.Forms.ComboBox()
        Me.LabelSaSweepTime = New System.Windows.Forms.Label()
        Me.LabelSaVbw = New System.Windows.Forms.Label()
        Me.LabelSaRbw = New System.Windows.Forms.Label()
        Me.LabelSaAtt = New System.Windows.Forms.Label()
        Me.ComboSaTraceMode = New System.Windows.Forms.ComboBox()
        Me.LabelSaRefLevel = New System.Windows.Forms.Label()
        Me.LabelSaFreqStop = New System.Windows.Forms.Label()
        Me.ComboSaDetector = New System.Windows.Forms.ComboBox()
        Me.LabelSaFreqStart = New System.Windows.Forms.Label()
        Me.LabelSaUnitRef = New System.Windows.Forms.Label()
        Me.LabelSaUnitAtt = New System.Windows.Forms.Label()
        Me.ButtonSendSaParam = New System.Windows.Forms.Button()
        Me.LabelSaUnit = New System.Windows.Forms.Label()
        Me.ComboSaUnit = New System.Windows.Forms.ComboBox()
        Me.cbRbwUnit = New System.Windows.Forms.ComboBox()
        Me.cbVbwUnit = New System.Windows.Forms.ComboBox()
        Me.ComboFreqStartUnit = New System.Windows.Forms.ComboBox()
        Me.ComboFreqStopUnit = New System.Windows.Forms.ComboBox()
        Me.lRefLevelOffset = New System.Windows.Forms.Label()
        Me.lRefLevelOffsetUnit = New System.Windows.Forms.Label()
        Me.ComboSweepTimeUnit = New System.Windows.Forms.ComboBox()
        Me.ButtonInitialize = New System.Windows.Forms.Button()
        Me.cbAntType = New System.Windows.Forms.ComboBox()
        Me.lAntType = New System.Windows.Forms.Label()
        Me.lFreqRange = New System.Windows.Forms.Label()
        Me.cbSweepCount = New System.Windows.Forms.ComboBox()
        Me.btnFreqCheck = New System.Windows.Forms.Button()
        Me.cbRefLevel = New System.Windows.Forms.ComboBox()
        Me.CheckSaDCCouple = New System.Windows.Forms.CheckBox()
        Me.btnGetParam = New System.Windows.Forms.Button()
        Me.NumericTextTracePoints = New WM9500.NumericTextBox()
        Me.NumericTextSweepCount = New WM9500.NumericTextBox()
        Me.NumericTextSaRefLevel = New WM9500.NumericTextBox()
        Me.NumericTextSaAtt = New WM9500.NumericTextBox()
        Me.NumericTextSweepTime = New WM9500.NumericTextBox()
        Me.NumericTextRefLevelOffset = New WM9500.NumericTextBox()
        Me.NumericTextFreqStop = New WM9500.NumericTextBox()
        Me.NumericTextFreqStart = New WM9500.NumericTextBox()
        Me.NumericTextVbw = New WM9500.NumericTextBox()
        Me.NumericTextRbw = New WM9500.NumericTextBox()
        Me.SuspendLayout()
        '
        'CheckSaAutoAtt
        '
        resources.ApplyResources(Me.CheckSaAutoAtt, "CheckSaAutoAtt")
        Me.CheckSaAutoAtt.Name = "CheckSaAutoAtt"
        Me.CheckSaAutoAtt.UseVisualStyleBackColor = True
        '
        'CheckSaAutoRbw
        '
        resources.ApplyResources(Me.CheckSaAutoRbw, "CheckSaAutoRbw")
        Me.CheckSaAutoRbw.Name = "CheckSaAutoRbw"
        Me.CheckSaAutoRbw.UseVisualStyleBackColor = True
        '
        'LabelSaTracePoint
        '
        resources.ApplyResources(Me.LabelSaTracePoint, "LabelSaTracePoint")
        Me.LabelSaTracePoint.Name = "LabelSaTracePoint"
        '
        'LabelSaPreAmp
        '
        resources.ApplyResources(Me.LabelSaPreAmp, "LabelSaPreAmp")
        Me.LabelSaPreAmp.Name = "LabelSaPreAmp"
        '
        'CheckSaAutoVbw
        '
        resources.ApplyResources(Me.CheckSaAutoVbw, "CheckSaAutoVbw")
        Me.CheckSaAutoVbw.Name = "CheckSaAutoVbw"
        Me.CheckSaAutoVbw.UseVisualStyleBackColor = True
        '
        'LabelSaSweepCount
        '
        resources.ApplyResources(Me.LabelSaSweepCount, "LabelSaSweepCount")
        Me.LabelSaSweepCount.Name = "LabelSaSweepCount"
        '
        'LabelSaTraceMode
        '
        resources.ApplyResources(Me.LabelSaTraceMode, "LabelSaTraceMode")
        Me.LabelSaTraceMode.Name = "LabelSaTraceMode"
        '
        'CheckSaAutoSweep
        '
        resources.ApplyResources(Me.CheckSaAutoSweep, "CheckSaAutoSweep")
        Me.CheckSaAutoSweep.Name = "CheckSaAutoSweep"
        Me.CheckSaAutoSweep.UseVisualStyleBackColor = True
        '
        'LabelSaDetector
        '
        resources.ApplyResources(Me.LabelSaDetector, "LabelSaDetector")
        Me.LabelSaDetector.Name = "LabelSaDetector"
        '
        'ComboSaPreAmp
        '
        resources.ApplyResources(Me.ComboSaPreAmp, "ComboSaPreAmp")
        Me.ComboSaPreAmp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSaPreAmp.FormattingEnabled = True
        Me.ComboSaPreAmp.Name = "ComboSaPreAmp"
        '
        'LabelSaSweepTime
        '
        resources.ApplyResources(Me.LabelSaSweepTime, "LabelSaSweepTime")
        Me.LabelSaSweepTime.Name = "LabelSaSweepTime"
        '
        'LabelSaVbw
        '
        resources.ApplyResources(Me.LabelSaVbw, "LabelSaVbw")
        Me.LabelSaVbw.Name = "LabelSaVbw"
        '
        'LabelSaRbw
        '
        resources.ApplyResources(Me.LabelSaRbw, "LabelSaRbw")
        Me.LabelSaRbw.Name = "LabelSaRbw"
        '
        'LabelSaAtt
        '
        resources.ApplyResources(Me.LabelSaAtt, "LabelSaAtt")
        Me.LabelSaAtt.Name = "LabelSaAtt"
        '
        'ComboSaTraceMode
        '
        resources.ApplyResources(Me.ComboSaTraceMode, "ComboSaTraceMode")
        Me.ComboSaTraceMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSaTraceMode.FormattingEnabled = True
        Me.ComboSaTraceMode.Name = "ComboSaTraceMode"
        '
        'LabelSaRefLevel
        '
        resources.ApplyResources(Me.LabelSaRefLevel, "LabelSaRefLevel")
        Me.LabelSaRefLevel.Name = "LabelSaRefLevel"
        '
        'LabelSaFreqStop
        '
        resources.ApplyResources(Me.LabelSaFreqStop, "LabelSaFreqStop")
        Me.LabelSaFreqStop.Name = "LabelSaFreqStop"
        '
        'ComboSaDetector
        '
        resources.ApplyResources(Me.ComboSaDetector, "ComboSaDetector")
        Me.ComboSaDetector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSaDetector.FormattingEnabled = True
        Me.ComboSaDetector.Name = "ComboSaDetector"
        '
        'LabelSaFreqStart
        '
        resources.ApplyResources(Me.LabelSaFreqStart, "LabelSaFreqStart")
        Me.LabelSaFreqStart.Name = "LabelSaFreqStart"
        '
        'LabelSaUnitRef
        '
        resources.ApplyResources(Me.LabelSaUnitRef, "LabelSaUnitRef")
        Me.LabelSaUnitRef.Name = "LabelSaUnitRef"
        '
        'LabelSaUnitAtt
        '
        resources.ApplyResources(Me.LabelSaUnitAtt, "LabelSaUnitAtt")
        Me.LabelSaUnitAtt.Name = "LabelSaUnitAtt"
        '
        'ButtonSendSaParam
        '
        resources.ApplyResources(Me.ButtonSendSaParam, "ButtonSendSaParam")
        Me.ButtonSendSaParam.Name = "ButtonSendSaParam"
        Me.ButtonSendSaParam.UseVisualStyleBackColor = True
        '
        'LabelSaUnit
        '
        resources.ApplyResources(Me.LabelSaUnit, "LabelSaUnit")
        Me.LabelSaUnit.Name = "LabelSaUnit"
        '
        'ComboSaUnit
        '
        resources.ApplyResources(Me.ComboSaUnit, "ComboSaUnit")
        Me.ComboSaUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSaUnit.FormattingEnabled = True
        Me.ComboSaUnit.Name = "ComboSaUnit"
        '
        'cbRbwUnit
        '
        resources.ApplyResources(Me.cbRbwUnit, "cbRbwUnit")
        Me.cbRbwUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbRbwUnit.FormattingEnabled = True
        Me.cbRbwUnit.Name = "cbRbwUnit"
        '
        'cbVbwUnit
        '
        resources.ApplyResources(Me.cbVbwUnit, "cbVbwUnit")
        Me.cbVbwUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbVbwUnit.FormattingEnabled = True
        Me.cbVbwUnit.Name = "cbVbwUnit"
        '
        'ComboFreqStartUnit
        '
        resources.ApplyResources(Me.ComboFreqStartUnit, "ComboFreqStartUnit")
        Me.ComboFreqStartUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboFreqStartUnit.FormattingEnabled = True
        Me.ComboFreqStartUnit.Name = "ComboFreqStartUnit"
        '
        'ComboFreqStopUnit
        '
        resources.ApplyResources(Me.ComboFreqStopUnit, "ComboFreqStopUnit")
        Me.ComboFreqStopUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboFreqStopUnit.FormattingEnabled = True
        Me.ComboFreqStopUnit.Name = "ComboFreqStopUnit"
        '
        'lRefLevelOffset
        '
        resources.ApplyResources(Me.lRefLevelOffset, "lRefLevelOffset")
        Me.lRefLevelOffset.Name = "lRefLevelOffset"
        '
        'lRefLevelOffsetUnit
        '
        resources.ApplyResources(Me.lRefLevelOffsetUnit, "lRefLevelOffsetUnit")
        Me.lRefLevelOffsetUnit.Name = "lRefLevelOffsetUnit"
        '
        'ComboSweepTimeUnit
        '
        resources.ApplyResources(Me.ComboSweepTimeUnit, "ComboSweepTimeUnit")
        Me.ComboSweepTimeUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSweepTimeUnit.FormattingEnabled = True
        Me.ComboSweepTimeUnit.Name = "ComboSweepTimeUnit"
        '
        'ButtonInitialize
        '
        resources.ApplyResources(Me.ButtonInitialize, "ButtonInitialize")
        Me.ButtonInitialize.Name = "ButtonInitialize"
        Me.ButtonInitialize.UseVisualStyleBackColor = True
        '
        'cbAntType
        '
        resources.ApplyResources(Me.cbAntType, "cbAntType")
        Me.cbAntType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAntType.FormattingEnabled = True
        Me.cbAntType.Name = "cbAntType"
        '
        'lAntType
        '
        resources.ApplyResources(Me.lAntType, "lAntType")
        Me.lAntType.Name = "lAntType"
        '
        'lFreqRange
        '
        resources.ApplyResources(Me.lFreqRange, "lFreqRange")
        Me.lFreqRange.Name = "lFreqRange"
        '
        'cbSweepCount
        '
        resources.ApplyResources(Me.cbSweepCount, "cbSweepCount")
        Me.cbSweepCount.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSweepCount.FormattingEnabled = True
        Me.cbSweepCount.Items.AddRange(New Object() {resources.GetString("cbSweepCount.Items"), resources.GetString("cbSweepCount.Items1"), resources.GetString("cbSweepCount.Items2"), resources.GetString("cbSweepCount.Items3"), resources.GetString("cbSweepCount.Items4"), resources.GetString("cbSweepCount.Items5"), resources.GetString("cbSweepCount.Items6")})
        Me.cbSweepCount.Name = "cbSweepCount"
        '
        'btnFreqCheck
        '
        resources.ApplyResources(Me.btnFreqCheck, "btnFreqCheck")
        Me.btnFreqCheck.Name = "btnFreqCheck"
        Me.btnFreqCheck.UseVisualStyleBackColor = True
        '
        'cbRefLevel
        '
        resources.ApplyResources(Me.cbRefLevel, "cbRefLevel")
        Me.cbRefLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbRefLevel.FormattingEnabled = True
        Me.cbRefLevel.Name = "cbRefLevel"
        '
        'CheckSaDCCouple
        '
        resources.ApplyResources(Me.CheckSaDCCouple, "CheckSaDCCouple")
        Me.CheckSaDCCouple.Name = "CheckSaDCCouple"
        Me.CheckSaDCCouple.UseVisualStyleBackColor = True
        '
        'btnGetParam
        '
        resources.ApplyResources(Me.btnGetParam, "btnGetParam")
        Me.btnGetParam.Name = "btnGetParam"
        Me.btnGetParam.UseVisualStyleBackColor = True
        '
        'NumericTextTracePoints
        '
        resources.ApplyResources(Me.NumericTextTracePoints, "NumericTextTracePoints")
        Me.NumericTextTracePoints.DecimalPlaceFix = False
        Me.NumericTextTracePoints.DecimalPlaces = CType(0UI, UInteger)
        Me.NumericTextTracePoints.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NumericTextTracePoints.Increment = 100.0R
        Me.NumericTextTracePoints.Maximum = 2147483647.0R
        Me.NumericTextTracePoints.Minimum = 1.0R
        Me.NumericTextTracePoints.Name = "NumericTextTracePoints"
        Me.NumericTextTracePoints.Value = 1.0R
        '
        'NumericTextSweepCount
        '
        resources.ApplyResources(Me.NumericTextSweepCount, "NumericTextSweepCount")
        Me.NumericTextSweepCount.DecimalPlaceFix = False
        Me.NumericTextSweepCount.DecimalPlaces = CType(0UI, UInteger)
        Me.NumericTextSweepCount.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NumericTextSweepCount.Increment = 1.0R
        Me.NumericTextSweepCount.Maximum = 2147483647.0R
        Me.NumericTextSweepCount.Minimum = 1.0R
        Me.NumericTextSweepCount.Name = "NumericTextSweepCount"
        Me.NumericTextSweepCount.Value = 1.0R
        '
        'NumericTextSaRefLevel
        '
        resources.ApplyResources(Me.NumericTextSaRefLevel, "NumericTextSaRefLevel")
        Me.NumericTextSaRefLevel.DecimalPlaceFix = True
        Me.NumericTextSaRefLevel.DecimalPlaces = CType(2UI, UInteger)
        Me.NumericTextSaRefLevel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NumericTextSaRefLevel.Increment = 1.0R
        Me.NumericTextSaRefLevel.Maximum = Double.MaxValue
        Me.NumericTextSaRefLevel.Minimum = Double.MinValue
        Me.NumericTextSaRefLevel.Name = "NumericTextSaRefLevel"
        Me.NumericTextSaRefLevel.Value = 0.0R
        '
        'NumericTextSaAtt
        '
        resources.ApplyResources(Me.NumericTextSaAtt, "NumericTextSaAtt")
        Me.NumericTextSaAtt.DecimalPlaceFix = False
        Me.NumericTextSaAtt.DecimalPlaces = CType(0UI, UInteger)
        Me.NumericTextSaAtt.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NumericTextSaAtt.Increment = 5.0R
        Me.NumericTextSaAtt.Maximum = 9999.0R
        Me.NumericTextSaAtt.Minimum = 0.0R
        Me.NumericTextSaAtt.Name = "NumericTextSaAtt"
        Me.NumericTextSaAtt.Value = 0.0R
        '
        'NumericTextSweepTime
        '
        resources.ApplyResources(Me.NumericTextSweepTime, "NumericTextSweepTime")
        Me.NumericTextSweepTime.DecimalPlaceFix = False
        Me.NumericTextSweepTime.DecimalPlaces = CType(0UI, UInteger)
        Me.NumericTextSweepTime.Increment = 1.0R
        Me.NumericTextSweepTime.Maximum = Double.MaxValue
        Me.NumericTextSweepTime.Minimum = 0.0R
        Me.NumericTextSweepTime.Name = "NumericTextSweepTime"
        Me.NumericTextSweepTime.Value = 0.0R
        '
        'NumericTextRefLevelOffset
        '
        resources.ApplyResources(Me.NumericTextRefLevelOffset, "NumericTextRefLevelOffset")
        Me.NumericTextRefLevelOffset.DecimalPlaceFix = False
        Me.NumericTextRefLevelOffset.DecimalPlaces = CType(0UI, UInteger)
        Me.NumericTextRefLevelOffset.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NumericTextRefLevelOffset.Increment = 1.0R
        Me.NumericTextRefLevelOffset.Maximum = Double.MaxValue
        Me.NumericTextRefLevelOffset.Minimum = Double.MinValue
        Me.NumericTextRefLevelOffset.Name = "NumericTextRefLevelOffset"
        Me.NumericTextRefLevelOffset.Value = 0.0R
        '
        'NumericTextFreqStop
        '
        resources.ApplyResources(Me.NumericTextFreqStop, "NumericTextFreqStop")
        Me.NumericTextFreqStop.DecimalPlaceFix = False
        Me.NumericTextFreqStop.DecimalPlaces = CType(0UI, UInteger)
        Me.NumericTextFreqStop.Increment = 1.0R
        Me.NumericTextFreqStop.Maximum = Double.MaxValue
        Me.NumericTextFreqStop.Minimum = Double.MinValue
        Me.NumericTextFreqStop.Name = "NumericTextFreqStop"
        Me.NumericTextFreqStop.Value = 0.0R
        '
        'NumericTextFreqStart
        '
        resources.ApplyResources(Me.NumericTextFreqStart, "NumericTextFreqStart")
        Me.NumericTextFreqStart.DecimalPlaceFix = False
        Me.NumericTextFreqStart.DecimalPlaces = CType(0UI, UInteger)
        Me.NumericTextFreqStart.Increment = 1.0R
        Me.NumericTextFreqStart.Maximum = Double.MaxValue
        Me.NumericTextFreqStart.Minimum = Double.MinValue
        Me.NumericTextFreqStart.Name = "NumericTextFreqStart"
        Me.NumericTextFreqStart.Value = 0.0R
        '
        'NumericTextVbw
        '
        resources.ApplyResources(Me.NumericTextVbw, "NumericTextVbw")
        Me.NumericTextVbw.DecimalPlaceFix = False
        Me.NumericTextVbw.DecimalPlaces = CType(0UI, UInteger)
        Me.NumericTextVbw.Increment = 1.0R
        Me.NumericTextVbw.Maximum = Double.MaxValue
        Me.NumericTextVbw.Minimum = 0.0R
        Me.NumericTextVbw.Name = "NumericTextVbw"
        Me.NumericTextVbw.Value = 0.0R
        '
        'NumericTextRbw
        '
        resources.ApplyResources(Me.NumericTextRbw, "NumericTextRbw")
        Me.NumericTextRbw.DecimalPlaceFix = False
        Me.NumericTextRbw.DecimalPlaces = CType(0UI, UInteger)
        Me.NumericTextRbw.Increment = 1.0R
        Me.NumericTextRbw.Maximum = Double.MaxValue
        Me.NumericTextRbw.Minimum = 0.0R
        Me.NumericTextRbw.Name = "NumericTextRbw"
        Me.NumericTextRbw.Value = 0.0R
        '
        'CtlSaParameter
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.btnGetParam)
        Me.Controls.Add(Me.CheckSaDCCouple)
        Me.Controls.Add(Me.cbRefLevel)
        Me.Controls.Add(Me.btnFreqCheck)
        Me.Controls.Add(Me.cbSweepCount)
        Me.Controls.Add(Me.lFreqRange)
        Me.Controls.Add(Me.lAntType)
        Me.Controls.Add(Me.cbAntType)
        Me.Controls.Add(Me.NumericTextTracePoints)
        Me.Controls.Add(Me.NumericTextSweepCount)
        Me.Controls.Add(Me.NumericTextSaRefLevel)
        Me.Controls.Add(Me.NumericTextSaAtt)
        Me.Controls.Add(Me.ButtonInitialize)
        Me.Controls.Add(Me.ComboSweepTimeUnit)
        Me.Controls.Add(Me.NumericTextSweepTime)
        Me.Controls.Add(Me.lRefLevelOffsetUnit)
        Me.Controls.Add(Me.NumericTextRefLevelOffset)
        Me.Controls.Add(Me.lRefLevelOffset)
        Me.Controls.Add(Me.ComboFreqStopUnit)
        Me.Controls.Add(Me.NumericTextFreqStop)
        Me.Controls.Add(Me.ComboFreqStartUnit)
        Me.Controls.Add(Me.NumericTextFreqStart)
        Me.Controls.Add(Me.cbVbwUnit)
        Me.Controls.Add(Me.NumericTextVbw)
        Me.Controls.Add(Me.NumericTextRbw)
        Me.Controls.Add(Me.cbRbwUnit)
        Me.Controls.Add(Me.LabelSaUnit)
        Me.Controls.Add(Me.ComboSaUnit)
        Me.Controls.Add(Me.ButtonSendSaParam)
        Me.Controls.Add(Me.CheckSaAutoAtt)
        Me.Controls.Add(Me.CheckSaAutoRbw)
        Me.Controls.Add(Me.LabelSaTracePoint)
        Me.Controls.Add(Me.LabelSaPreAmp)
        Me.Controls.Add(Me.CheckSaAutoVbw)
        Me.Controls.Add(Me.LabelSaSweepCount)
        Me.Controls.Add(Me.LabelSaTraceMode)
        Me.Controls.Add(Me.CheckSaAutoSweep)
        Me.Controls.Add(Me.LabelSaDetector)
        Me.Controls.Add(Me.ComboSaPreAmp)
        Me.Controls.Add(Me.LabelSaSweepTime)
        Me.Controls.Add(Me.LabelSaVbw)
        Me.Controls.Add(Me.LabelSaRbw)
        Me.Controls.Add(Me.LabelSaAtt)
        Me.Controls.Add(Me.ComboSaTraceMode)
        Me.Controls.Add(Me.LabelSaRefLevel)
        Me.Controls.Add(Me.LabelSaFreqStop)
        Me.Controls.Add(Me.ComboSaDetector)
        Me.Controls.Add(Me.LabelSaFreqStart)
        Me.Controls.Add(Me.LabelSaUnitRef)
        Me.Controls.Add(Me.LabelSaUnitAtt)
        Me.MinimumSize = New System.Drawing.Size(380, 410)
        Me.Name = "CtlSaParameter"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckSaAutoAtt As System.Windows.Forms.CheckBox
    Friend WithEvents CheckSaAutoRbw As System.Windows.Forms.CheckBox
    Friend WithEvents LabelSaTracePoint As System.Windows.Forms.Label
    Friend WithEvents LabelSaPreAmp As System.Windows.Forms.Label
    Friend WithEvents CheckSaAutoVbw As System.Windows.Forms.CheckBox
    Friend WithEvents LabelSaSweepCount As System.Windows.Forms.Label
    Friend WithEvents LabelSaTraceMode As System.Windows.Forms.Label
    Friend WithEvents CheckSaAutoSweep As System.Windows.Forms.CheckBox
    Friend WithEvents LabelSaDetector As System.Windows.Forms.Label
    Friend WithEvents ComboSaPreAmp As System.Windows.Forms.ComboBox
    Friend WithEvents LabelSaSweepTime As System.Windows.Forms.Label
    Friend WithEvents LabelSaVbw As System.Windows.Forms.Label
    Friend WithEvents LabelSaRbw As System.Windows.Forms.Label
    Friend WithEvents LabelSaAtt As System.Windows.Forms.Label
    Friend WithEvents ComboSaTraceMode As System.Windows.Forms.ComboBox
    Friend WithEvents LabelSaRefLevel As System.Windows.Forms.Label
    Friend WithEvents LabelSaFreqStop As System.Windows.Forms.Label
    Friend WithEvents ComboSaDetector As System.Windows.Forms.ComboBox
    Friend WithEvents LabelSaFreqStart As System.Windows.Forms.Label
    Friend WithEvents LabelSaUnitRef As System.Windows.Forms.Label
    Friend WithEvents LabelSaUnitAtt As System.Windows.Forms.Label
    Friend WithEvents ButtonSendSaParam As System.Windows.Forms.Button
    Friend WithEvents LabelSaUnit As System.Windows.Forms.Label
    Friend WithEvents ComboSaUnit As System.Windows.Forms.ComboBox
    Friend WithEvents cbRbwUnit As System.Windows.Forms.ComboBox
    Friend WithEvents NumericTextRbw As WM9500.NumericTextBox
    Friend WithEvents NumericTextVbw As WM9500.NumericTextBox
    Friend WithEvents cbVbwUnit As System.Windows.Forms.ComboBox
    Friend WithEvents NumericTextFreqStart As WM9500.NumericTextBox
    Friend WithEvents ComboFreqStartUnit As System.Windows.Forms.ComboBox
    Friend WithEvents NumericTextFreqStop As WM9500.NumericTextBox
    Friend WithEvents ComboFreqStopUnit As System.Windows.Forms.ComboBox
    Friend WithEvents NumericTextRefLevelOffset As WM9500.NumericTextBox
    Friend WithEvents lRefLevelOffset As System.Windows.Forms.Label
    Friend WithEvents lRefLevelOffsetUnit As System.Windows.Forms.Label
    Friend WithEvents ComboSweepTimeUnit As System.Windows.Forms.ComboBox
    Friend WithEvents NumericTextSweepTime As WM9500.NumericTextBox
    Friend WithEvents ButtonInitialize As System.Windows.Forms.Button
    Friend WithEvents NumericTextSaAtt As WM9500.NumericTextBox
    Friend WithEvents NumericTextSaRefLevel As WM9500.NumericTextBox
    Friend WithEvents NumericTextSweepCount As WM9500.NumericTextBox
    Friend WithEvents NumericTextTracePoints As WM9500.NumericTextBox
    Friend WithEvents cbAntType As System.Windows.Forms.ComboBox
    Friend WithEvents lAntType As System.Windows.Forms.Label
    Friend WithEvents lFreqRange As System.Windows.Forms.Label
    Friend WithEvents cbSweepCount As ComboBox
    Friend WithEvents btnFreqCheck As System.Windows.Forms.Button
    Friend WithEvents cbRefLevel As System.Windows.Forms.ComboBox
    Friend WithEvents CheckSaDCCouple As CheckBox
    Friend WithEvents btnGetParam As Button
End Class
