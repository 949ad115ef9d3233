<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CtlElt400
    Inherits System.Windows.Forms.UserControl

    'UserControl はコントロールの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CtlElt400))
        Me.LayoutParamTester = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelTesterMaxHoldIntervalUnit = New System.Windows.Forms.Label()
        Me.NumericTesterMaxHoldInterval = New System.Windows.Forms.NumericUpDown()
        Me.LabelTesterMaxHoldInterval = New System.Windows.Forms.Label()
        Me.NumericTesterWaitSec = New System.Windows.Forms.NumericUpDown()
        Me.ComboTesterLowCutFreq = New System.Windows.Forms.ComboBox()
        Me.ComboTesterDetector = New System.Windows.Forms.ComboBox()
        Me.LabelTesterOperMode = New System.Windows.Forms.Label()
        Me.ComboTesterOperMode = New System.Windows.Forms.ComboBox()
        Me.LabelTesterDetector = New System.Windows.Forms.Label()
        Me.LabelTesterLowCutFreq = New System.Windows.Forms.Label()
        Me.LabelTesterWaitSec = New System.Windows.Forms.Label()
        Me.LabelTesterWaitSecUnit = New System.Windows.Forms.Label()
        Me.LabelTesterRange = New System.Windows.Forms.Label()
        Me.ComboTesterRange = New System.Windows.Forms.ComboBox()
        Me.LabelTesterMaxHoldCount = New System.Windows.Forms.Label()
        Me.LabelTesterMaxHold = New System.Windows.Forms.Label()
        Me.NumericTesterMaxHoldCount = New System.Windows.Forms.NumericUpDown()
        Me.ComboTesterMaxHold = New System.Windows.Forms.ComboBox()
        Me.LayoutParamTester.SuspendLayout()
        CType(Me.NumericTesterMaxHoldInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericTesterWaitSec, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericTesterMaxHoldCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutParamTester
        '
        resources.ApplyResources(Me.LayoutParamTester, "LayoutParamTester")
        Me.LayoutParamTester.Controls.Add(Me.LabelTesterMaxHoldIntervalUnit, 2, 5)
        Me.LayoutParamTester.Controls.Add(Me.NumericTesterMaxHoldInterval, 1, 5)
        Me.LayoutParamTester.Controls.Add(Me.LabelTesterMaxHoldInterval, 0, 5)
        Me.LayoutParamTester.Controls.Add(Me.NumericTesterWaitSec, 1, 7)
        Me.LayoutParamTester.Controls.Add(Me.ComboTesterLowCutFreq, 1, 2)
        Me.LayoutParamTester.Controls.Add(Me.ComboTesterDetector, 1, 1)
        Me.LayoutParamTester.Controls.Add(Me.LabelTesterOperMode, 0, 0)
        Me.LayoutParamTester.Controls.Add(Me.ComboTesterOperMode, 1, 0)
        Me.LayoutParamTester.Controls.Add(Me.LabelTesterDetector, 0, 1)
        Me.LayoutParamTester.Controls.Add(Me.LabelTesterLowCutFreq, 0, 2)
        Me.LayoutParamTester.Controls.Add(Me.LabelTesterWaitSec, 0, 7)
        Me.LayoutParamTester.Controls.Add(Me.LabelTesterWaitSecUnit, 2, 7)
        Me.LayoutParamTester.Controls.Add(Me.LabelTesterRange, 0, 3)
        Me.LayoutParamTester.Controls.Add(Me.ComboTesterRange, 1, 3)
        Me.LayoutParamTester.Controls.Add(Me.LabelTesterMaxHoldCount, 0, 6)
        Me.LayoutParamTester.Controls.Add(Me.LabelTesterMaxHold, 0, 4)
        Me.LayoutParamTester.Controls.Add(Me.NumericTesterMaxHoldCount, 1, 6)
        Me.LayoutParamTester.Controls.Add(Me.ComboTesterMaxHold, 1, 4)
        Me.LayoutParamTester.Name = "LayoutParamTester"
        '
        'LabelTesterMaxHoldIntervalUnit
        '
        resources.ApplyResources(Me.LabelTesterMaxHoldIntervalUnit, "LabelTesterMaxHoldIntervalUnit")
        Me.LabelTesterMaxHoldIntervalUnit.Name = "LabelTesterMaxHoldIntervalUnit"
        '
        'NumericTesterMaxHoldInterval
        '
        resources.ApplyResources(Me.NumericTesterMaxHoldInterval, "NumericTesterMaxHoldInterval")
        Me.NumericTesterMaxHoldInterval.DecimalPlaces = 1
        Me.NumericTesterMaxHoldInterval.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NumericTesterMaxHoldInterval.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericTesterMaxHoldInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NumericTesterMaxHoldInterval.Name = "NumericTesterMaxHoldInterval"
        Me.NumericTesterMaxHoldInterval.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'LabelTesterMaxHoldInterval
        '
        resources.ApplyResources(Me.LabelTesterMaxHoldInterval, "LabelTesterMaxHoldInterval")
        Me.LabelTesterMaxHoldInterval.Name = "LabelTesterMaxHoldInterval"
        '
        'NumericTesterWaitSec
        '
        resources.ApplyResources(Me.NumericTesterWaitSec, "NumericTesterWaitSec")
        Me.NumericTesterWaitSec.DecimalPlaces = 1
        Me.NumericTesterWaitSec.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericTesterWaitSec.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.NumericTesterWaitSec.Name = "NumericTesterWaitSec"
        '
        'ComboTesterLowCutFreq
        '
        resources.ApplyResources(Me.ComboTesterLowCutFreq, "ComboTesterLowCutFreq")
        Me.ComboTesterLowCutFreq.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTesterLowCutFreq.FormattingEnabled = True
        Me.ComboTesterLowCutFreq.Name = "ComboTesterLowCutFreq"
        '
        'ComboTesterDetector
        '
        resources.ApplyResources(Me.ComboTesterDetector, "ComboTesterDetector")
        Me.ComboTesterDetector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTesterDetector.FormattingEnabled = True
        Me.ComboTesterDetector.Name = "ComboTesterDetector"
        '
        'LabelTesterOperMode
        '
        resources.ApplyResources(Me.LabelTesterOperMode, "LabelTesterOperMode")
        Me.LabelTesterOperMode.Name = "LabelTesterOperMode"
        '
        'ComboTesterOperMode
        '
        resources.ApplyResources(Me.ComboTesterOperMode, "ComboTesterOperMode")
        Me.ComboTesterOperMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTesterOperMode.FormattingEnabled = True
        Me.ComboTesterOperMode.Name = "ComboTesterOperMode"
        '
        'LabelTesterDetector
        '
        resources.ApplyResources(Me.LabelTesterDetector, "LabelTesterDetector")
        Me.LabelTesterDetector.Name = "LabelTesterDetector"
        '
        'LabelTesterLowCutFreq
        '
        resources.ApplyResources(Me.LabelTesterLowCutFreq, "LabelTesterLowCutFreq")
        Me.LabelTesterLowCutFreq.Name = "LabelTesterLowCutFreq"
        '
        'LabelTesterWaitSec
        '
        resources.ApplyResources(Me.LabelTesterWaitSec, "LabelTesterWaitSec")
        Me.LabelTesterWaitSec.Name = "LabelTesterWaitSec"
        '
        'LabelTesterWaitSecUnit
        '
        resources.ApplyResources(Me.LabelTesterWaitSecUnit, "LabelTesterWaitSecUnit")
        Me.LabelTesterWaitSecUnit.Name = "LabelTesterWaitSecUnit"
        '
        'LabelTesterRange
        '
        resources.ApplyResources(Me.LabelTesterRange, "LabelTesterRange")
        Me.LabelTesterRange.Name = "LabelTesterRange"
        '
        'ComboTesterRange
        '
        resources.ApplyResources(Me.ComboTesterRange, "ComboTesterRange")
        Me.ComboTesterRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTesterRange.FormattingEnabled = True
        Me.ComboTesterRange.Name = "ComboTesterRange"
        '
        'LabelTesterMaxHoldCount
        '
        resources.ApplyResources(Me.LabelTesterMaxHoldCount, "LabelTesterMaxHoldCount")
        Me.LabelTesterMaxHoldCount.Name = "LabelTesterMaxHoldCount"
        '
        'LabelTesterMaxHold
        '
        resources.ApplyResources(Me.LabelTesterMaxHold, "LabelTesterMaxHold")
        Me.LabelTesterMaxHold.Name = "LabelTesterMaxHold"
        '
        'NumericTesterMaxHoldCount
        '
        resources.ApplyResources(Me.NumericTesterMaxHoldCount, "NumericTesterMaxHoldCount")
        Me.NumericTesterMaxHoldCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericTesterMaxHoldCount.Name = "NumericTesterMaxHoldCount"
        Me.NumericTesterMaxHoldCount.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'ComboTesterMaxHold
        '
        resources.ApplyResources(Me.ComboTesterMaxHold, "ComboTesterMaxHold")
        Me.ComboTesterMaxHold.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTesterMaxHold.FormattingEnabled = True
        Me.ComboTesterMaxHold.Name = "ComboTesterMaxHold"
        '
        'CtlElt400
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.LayoutParamTester)
        resources.ApplyResources(Me, "$this")
        Me.MinimumSize = New System.Drawing.Size(380, 346)
        Me.Name = "CtlElt400"
        Me.LayoutParamTester.ResumeLayout(False)
        Me.LayoutParamTester.PerformLayout()
        CType(Me.NumericTesterMaxHoldInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericTesterWaitSec, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericTesterMaxHoldCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LayoutParamTester As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelTesterMaxHoldIntervalUnit As System.Windows.Forms.Label
    Friend WithEvents NumericTesterMaxHoldInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericTesterMaxHoldCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelTesterMaxHoldInterval As System.Windows.Forms.Label
    Friend WithEvents LabelTesterMaxHoldCount As System.Windows.Forms.Label
    Friend WithEvents ComboTesterRange As System.Windows.Forms.ComboBox
    Friend WithEvents ComboTesterMaxHold As System.Windows.Forms.ComboBox
    Friend WithEvents NumericTesterWaitSec As System.Windows.Forms.NumericUpDown
    Friend WithEvents ComboTesterLowCutFreq As System.Windows.Forms.ComboBox
    Friend WithEvents ComboTesterDetector As System.Windows.Forms.ComboBox
    Friend WithEvents LabelTesterOperMode As System.Windows.Forms.Label
    Friend WithEvents ComboTesterOperMode As System.Windows.Forms.ComboBox
    Friend WithEvents LabelTesterDetector As System.Windows.Forms.Label
    Friend WithEvents LabelTesterLowCutFreq As System.Windows.Forms.Label
    Friend WithEvents LabelTesterMaxHold As System.Windows.Forms.Label
    Friend WithEvents LabelTesterRange As System.Windows.Forms.Label
    Friend WithEvents LabelTesterWaitSec As System.Windows.Forms.Label
    Friend WithEvents LabelTesterWaitSecUnit As System.Windows.Forms.Label
End Class
