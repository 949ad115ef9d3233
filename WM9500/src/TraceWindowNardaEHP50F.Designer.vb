<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TraceWindowNardaEHP50F
    Inherits System.Windows.Forms.UserControl

    'UserControl は、コンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
        Me.PictureGrid = New System.Windows.Forms.PictureBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelLevel9 = New System.Windows.Forms.Label()
        Me.LabelLevel6 = New System.Windows.Forms.Label()
        Me.LabelLevel1 = New System.Windows.Forms.Label()
        Me.LabelLevel2 = New System.Windows.Forms.Label()
        Me.LabelLevel3 = New System.Windows.Forms.Label()
        Me.LabelLevel4 = New System.Windows.Forms.Label()
        Me.LabelLevel5 = New System.Windows.Forms.Label()
        Me.LabelLevel7 = New System.Windows.Forms.Label()
        Me.LabelLevel8 = New System.Windows.Forms.Label()
        Me.LabelFreqStart = New System.Windows.Forms.Label()
        Me.LabelFreqStop = New System.Windows.Forms.Label()
        Me.LabelUnit = New System.Windows.Forms.Label()
        Me.LabelPtMarker = New System.Windows.Forms.Label()
        Me.LabelMarker = New System.Windows.Forms.Label()
        Me.LabelFreq2 = New System.Windows.Forms.Label()
        Me.LabelFreq1 = New System.Windows.Forms.Label()
        Me.LabelCursor1 = New System.Windows.Forms.Label()
        Me.CheckBoxMeasureData = New System.Windows.Forms.CheckBox()
        Me.LabelCursor = New System.Windows.Forms.Label()
        Me.LabelZone = New System.Windows.Forms.Label()
        Me.CheckBoxX = New System.Windows.Forms.CheckBox()
        Me.CheckBoxY = New System.Windows.Forms.CheckBox()
        Me.CheckBoxZ = New System.Windows.Forms.CheckBox()
        Me.CheckBoxTotal = New System.Windows.Forms.CheckBox()
        Me.CheckBoxXLogScale = New System.Windows.Forms.CheckBox()
        Me.TextBoxFreq1 = New System.Windows.Forms.TextBox()
        Me.TextBoxFreq2 = New System.Windows.Forms.TextBox()
        Me.PanelHorLayout = New System.Windows.Forms.Panel()
        Me.LabelHyphen = New System.Windows.Forms.Label()
        Me.LabelSpan = New System.Windows.Forms.Label()
        Me.LabelInputRange = New System.Windows.Forms.Label()
        CType(Me.PictureGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.PanelHorLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureGrid
        '
        Me.PictureGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureGrid.BackColor = System.Drawing.Color.Black
        Me.PictureGrid.Location = New System.Drawing.Point(55, 44)
        Me.PictureGrid.Name = "PictureGrid"
        Me.PictureGrid.Size = New System.Drawing.Size(368, 352)
        Me.PictureGrid.TabIndex = 0
        Me.PictureGrid.TabStop = False
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.LabelLevel9, 0, 16)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelLevel6, 0, 10)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelLevel1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelLevel2, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelLevel3, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelLevel4, 0, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelLevel5, 0, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelLevel7, 0, 12)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelLevel8, 0, 14)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 36)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 17
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(54, 370)
        Me.TableLayoutPanel2.TabIndex = 2
        '
        'LabelLevel9
        '
        Me.LabelLevel9.AutoSize = True
        Me.LabelLevel9.BackColor = System.Drawing.Color.Transparent
        Me.LabelLevel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelLevel9.Location = New System.Drawing.Point(2, 344)
        Me.LabelLevel9.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.LabelLevel9.Name = "LabelLevel9"
        Me.LabelLevel9.Size = New System.Drawing.Size(52, 26)
        Me.LabelLevel9.TabIndex = 28
        Me.LabelLevel9.Text = "-180"
        Me.LabelLevel9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelLevel6
        '
        Me.LabelLevel6.AutoSize = True
        Me.LabelLevel6.BackColor = System.Drawing.Color.Transparent
        Me.LabelLevel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelLevel6.Location = New System.Drawing.Point(2, 215)
        Me.LabelLevel6.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.LabelLevel6.Name = "LabelLevel6"
        Me.LabelLevel6.Size = New System.Drawing.Size(52, 20)
        Me.LabelLevel6.TabIndex = 6
        Me.LabelLevel6.Text = "-120"
        Me.LabelLevel6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelLevel1
        '
        Me.LabelLevel1.AutoSize = True
        Me.LabelLevel1.BackColor = System.Drawing.Color.Transparent
        Me.LabelLevel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelLevel1.Location = New System.Drawing.Point(2, 0)
        Me.LabelLevel1.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.LabelLevel1.Name = "LabelLevel1"
        Me.LabelLevel1.Size = New System.Drawing.Size(52, 20)
        Me.LabelLevel1.TabIndex = 1
        Me.LabelLevel1.Text = "-20"
        Me.LabelLevel1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelLevel2
        '
        Me.LabelLevel2.AutoSize = True
        Me.LabelLevel2.BackColor = System.Drawing.Color.Transparent
        Me.LabelLevel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelLevel2.Location = New System.Drawing.Point(2, 43)
        Me.LabelLevel2.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.LabelLevel2.Name = "LabelLevel2"
        Me.LabelLevel2.Size = New System.Drawing.Size(52, 20)
        Me.LabelLevel2.TabIndex = 2
        Me.LabelLevel2.Text = "-40"
        Me.LabelLevel2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelLevel3
        '
        Me.LabelLevel3.AutoSize = True
        Me.LabelLevel3.BackColor = System.Drawing.Color.Transparent
        Me.LabelLevel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelLevel3.Location = New System.Drawing.Point(2, 86)
        Me.LabelLevel3.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.LabelLevel3.Name = "LabelLevel3"
        Me.LabelLevel3.Size = New System.Drawing.Size(52, 20)
        Me.LabelLevel3.TabIndex = 3
        Me.LabelLevel3.Text = "-60"
        Me.LabelLevel3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelLevel4
        '
        Me.LabelLevel4.AutoSize = True
        Me.LabelLevel4.BackColor = System.Drawing.Color.Transparent
        Me.LabelLevel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelLevel4.Location = New System.Drawing.Point(2, 129)
        Me.LabelLevel4.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.LabelLevel4.Name = "LabelLevel4"
        Me.LabelLevel4.Size = New System.Drawing.Size(52, 20)
        Me.LabelLevel4.TabIndex = 4
        Me.LabelLevel4.Text = "-80"
        Me.LabelLevel4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelLevel5
        '
        Me.LabelLevel5.AutoSize = True
        Me.LabelLevel5.BackColor = System.Drawing.Color.Transparent
        Me.LabelLevel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelLevel5.Location = New System.Drawing.Point(2, 172)
        Me.LabelLevel5.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.LabelLevel5.Name = "LabelLevel5"
        Me.LabelLevel5.Size = New System.Drawing.Size(52, 20)
        Me.LabelLevel5.TabIndex = 5
        Me.LabelLevel5.Text = "-100"
        Me.LabelLevel5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelLevel7
        '
        Me.LabelLevel7.AutoSize = True
        Me.LabelLevel7.BackColor = System.Drawing.Color.Transparent
        Me.LabelLevel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelLevel7.Location = New System.Drawing.Point(2, 258)
        Me.LabelLevel7.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.LabelLevel7.Name = "LabelLevel7"
        Me.LabelLevel7.Size = New System.Drawing.Size(52, 20)
        Me.LabelLevel7.TabIndex = 26
        Me.LabelLevel7.Text = "-140"
        Me.LabelLevel7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelLevel8
        '
        Me.LabelLevel8.AutoSize = True
        Me.LabelLevel8.BackColor = System.Drawing.Color.Transparent
        Me.LabelLevel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelLevel8.Location = New System.Drawing.Point(2, 301)
        Me.LabelLevel8.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.LabelLevel8.Name = "LabelLevel8"
        Me.LabelLevel8.Size = New System.Drawing.Size(52, 20)
        Me.LabelLevel8.TabIndex = 27
        Me.LabelLevel8.Text = "-160"
        Me.LabelLevel8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelFreqStart
        '
        Me.LabelFreqStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelFreqStart.AutoSize = True
        Me.LabelFreqStart.BackColor = System.Drawing.Color.Transparent
        Me.LabelFreqStart.Location = New System.Drawing.Point(54, 399)
        Me.LabelFreqStart.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelFreqStart.Name = "LabelFreqStart"
        Me.LabelFreqStart.Size = New System.Drawing.Size(32, 12)
        Me.LabelFreqStart.TabIndex = 3
        Me.LabelFreqStart.Text = "100M"
        Me.LabelFreqStart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelFreqStop
        '
        Me.LabelFreqStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelFreqStop.BackColor = System.Drawing.Color.Transparent
        Me.LabelFreqStop.Location = New System.Drawing.Point(357, 399)
        Me.LabelFreqStop.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelFreqStop.Name = "LabelFreqStop"
        Me.LabelFreqStop.Size = New System.Drawing.Size(70, 12)
        Me.LabelFreqStop.TabIndex = 4
        Me.LabelFreqStop.Text = "1000M"
        Me.LabelFreqStop.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelUnit
        '
        Me.LabelUnit.BackColor = System.Drawing.Color.Transparent
        Me.LabelUnit.Location = New System.Drawing.Point(14, 14)
        Me.LabelUnit.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelUnit.Name = "LabelUnit"
        Me.LabelUnit.Size = New System.Drawing.Size(38, 20)
        Me.LabelUnit.TabIndex = 6
        Me.LabelUnit.Text = "V"
        Me.LabelUnit.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelPtMarker
        '
        Me.LabelPtMarker.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelPtMarker.AutoSize = True
        Me.LabelPtMarker.BackColor = System.Drawing.Color.Transparent
        Me.LabelPtMarker.Location = New System.Drawing.Point(36, 412)
        Me.LabelPtMarker.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelPtMarker.Name = "LabelPtMarker"
        Me.LabelPtMarker.Size = New System.Drawing.Size(51, 12)
        Me.LabelPtMarker.TabIndex = 8
        Me.LabelPtMarker.Text = "PtMarker"
        Me.LabelPtMarker.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelPtMarker.Visible = False
        '
        'LabelMarker
        '
        Me.LabelMarker.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.LabelMarker.BackColor = System.Drawing.Color.Transparent
        Me.LabelMarker.Location = New System.Drawing.Point(137, 424)
        Me.LabelMarker.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelMarker.Name = "LabelMarker"
        Me.LabelMarker.Size = New System.Drawing.Size(220, 12)
        Me.LabelMarker.TabIndex = 9
        Me.LabelMarker.Text = "Peak Level"
        Me.LabelMarker.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelFreq2
        '
        Me.LabelFreq2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelFreq2.BackColor = System.Drawing.Color.Transparent
        Me.LabelFreq2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelFreq2.Location = New System.Drawing.Point(119, 3)
        Me.LabelFreq2.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelFreq2.Name = "LabelFreq2"
        Me.LabelFreq2.Size = New System.Drawing.Size(90, 14)
        Me.LabelFreq2.TabIndex = 11
        Me.LabelFreq2.Text = "(12.3mm)"
        Me.LabelFreq2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelFreq1
        '
        Me.LabelFreq1.BackColor = System.Drawing.Color.Transparent
        Me.LabelFreq1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelFreq1.Location = New System.Drawing.Point(10, 3)
        Me.LabelFreq1.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelFreq1.Name = "LabelFreq1"
        Me.LabelFreq1.Size = New System.Drawing.Size(90, 14)
        Me.LabelFreq1.TabIndex = 12
        Me.LabelFreq1.Text = "(0.0mm)"
        Me.LabelFreq1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelCursor1
        '
        Me.LabelCursor1.BackColor = System.Drawing.Color.Transparent
        Me.LabelCursor1.Location = New System.Drawing.Point(132, 27)
        Me.LabelCursor1.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelCursor1.Name = "LabelCursor1"
        Me.LabelCursor1.Size = New System.Drawing.Size(200, 12)
        Me.LabelCursor1.TabIndex = 13
        Me.LabelCursor1.Text = "(Level  ---)"
        Me.LabelCursor1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CheckBoxMeasureData
        '
        Me.CheckBoxMeasureData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxMeasureData.AutoSize = True
        Me.CheckBoxMeasureData.Checked = True
        Me.CheckBoxMeasureData.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxMeasureData.Location = New System.Drawing.Point(4, 420)
        Me.CheckBoxMeasureData.Name = "CheckBoxMeasureData"
        Me.CheckBoxMeasureData.Size = New System.Drawing.Size(104, 16)
        Me.CheckBoxMeasureData.TabIndex = 16
        Me.CheckBoxMeasureData.Text = "Measured value"
        Me.CheckBoxMeasureData.UseVisualStyleBackColor = True
        Me.CheckBoxMeasureData.Visible = False
        '
        'LabelCursor
        '
        Me.LabelCursor.AutoSize = True
        Me.LabelCursor.BackColor = System.Drawing.Color.Transparent
        Me.LabelCursor.Location = New System.Drawing.Point(93, 27)
        Me.LabelCursor.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelCursor.Name = "LabelCursor"
        Me.LabelCursor.Size = New System.Drawing.Size(39, 12)
        Me.LabelCursor.TabIndex = 18
        Me.LabelCursor.Text = "Cursor"
        Me.LabelCursor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelZone
        '
        Me.LabelZone.AutoSize = True
        Me.LabelZone.BackColor = System.Drawing.Color.Transparent
        Me.LabelZone.Location = New System.Drawing.Point(59, 27)
        Me.LabelZone.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelZone.Name = "LabelZone"
        Me.LabelZone.Size = New System.Drawing.Size(30, 12)
        Me.LabelZone.TabIndex = 20
        Me.LabelZone.Text = "Zone"
        Me.LabelZone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CheckBoxX
        '
        Me.CheckBoxX.AutoSize = True
        Me.CheckBoxX.Checked = True
        Me.CheckBoxX.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxX.Location = New System.Drawing.Point(58, 3)
        Me.CheckBoxX.Name = "CheckBoxX"
        Me.CheckBoxX.Size = New System.Drawing.Size(31, 16)
        Me.CheckBoxX.TabIndex = 21
        Me.CheckBoxX.Text = "X"
        Me.CheckBoxX.UseVisualStyleBackColor = True
        '
        'CheckBoxY
        '
        Me.CheckBoxY.AutoSize = True
        Me.CheckBoxY.Checked = True
        Me.CheckBoxY.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxY.Location = New System.Drawing.Point(92, 3)
        Me.CheckBoxY.Name = "CheckBoxY"
        Me.CheckBoxY.Size = New System.Drawing.Size(31, 16)
        Me.CheckBoxY.TabIndex = 22
        Me.CheckBoxY.Text = "Y"
        Me.CheckBoxY.UseVisualStyleBackColor = True
        '
        'CheckBoxZ
        '
        Me.CheckBoxZ.AutoSize = True
        Me.CheckBoxZ.Checked = True
        Me.CheckBoxZ.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxZ.Location = New System.Drawing.Point(126, 3)
        Me.CheckBoxZ.Name = "CheckBoxZ"
        Me.CheckBoxZ.Size = New System.Drawing.Size(31, 16)
        Me.CheckBoxZ.TabIndex = 23
        Me.CheckBoxZ.Text = "Z"
        Me.CheckBoxZ.UseVisualStyleBackColor = True
        '
        'CheckBoxTotal
        '
        Me.CheckBoxTotal.AutoSize = True
        Me.CheckBoxTotal.Checked = True
        Me.CheckBoxTotal.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxTotal.Location = New System.Drawing.Point(162, 3)
        Me.CheckBoxTotal.Name = "CheckBoxTotal"
        Me.CheckBoxTotal.Size = New System.Drawing.Size(50, 16)
        Me.CheckBoxTotal.TabIndex = 24
        Me.CheckBoxTotal.Text = "Total"
        Me.CheckBoxTotal.UseVisualStyleBackColor = True
        '
        'CheckBoxXLogScale
        '
        Me.CheckBoxXLogScale.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxXLogScale.AutoSize = True
        Me.CheckBoxXLogScale.Location = New System.Drawing.Point(361, 423)
        Me.CheckBoxXLogScale.Name = "CheckBoxXLogScale"
        Me.CheckBoxXLogScale.Size = New System.Drawing.Size(81, 16)
        Me.CheckBoxXLogScale.TabIndex = 25
        Me.CheckBoxXLogScale.Text = "X LogScale"
        Me.CheckBoxXLogScale.UseVisualStyleBackColor = True
        '
        'TextBoxFreq1
        '
        Me.TextBoxFreq1.Location = New System.Drawing.Point(0, 0)
        Me.TextBoxFreq1.Name = "TextBoxFreq1"
        Me.TextBoxFreq1.Size = New System.Drawing.Size(100, 19)
        Me.TextBoxFreq1.TabIndex = 26
        Me.TextBoxFreq1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TextBoxFreq1.Visible = False
        '
        'TextBoxFreq2
        '
        Me.TextBoxFreq2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxFreq2.Location = New System.Drawing.Point(117, 0)
        Me.TextBoxFreq2.Name = "TextBoxFreq2"
        Me.TextBoxFreq2.Size = New System.Drawing.Size(100, 19)
        Me.TextBoxFreq2.TabIndex = 27
        Me.TextBoxFreq2.Visible = False
        '
        'PanelHorLayout
        '
        Me.PanelHorLayout.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.PanelHorLayout.Controls.Add(Me.LabelHyphen)
        Me.PanelHorLayout.Controls.Add(Me.LabelFreq2)
        Me.PanelHorLayout.Controls.Add(Me.LabelFreq1)
        Me.PanelHorLayout.Controls.Add(Me.TextBoxFreq1)
        Me.PanelHorLayout.Controls.Add(Me.TextBoxFreq2)
        Me.PanelHorLayout.Location = New System.Drawing.Point(130, 396)
        Me.PanelHorLayout.Name = "PanelHorLayout"
        Me.PanelHorLayout.Size = New System.Drawing.Size(218, 21)
        Me.PanelHorLayout.TabIndex = 28
        '
        'LabelHyphen
        '
        Me.LabelHyphen.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.LabelHyphen.BackColor = System.Drawing.Color.Transparent
        Me.LabelHyphen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelHyphen.Location = New System.Drawing.Point(102, 3)
        Me.LabelHyphen.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelHyphen.Name = "LabelHyphen"
        Me.LabelHyphen.Size = New System.Drawing.Size(15, 14)
        Me.LabelHyphen.TabIndex = 28
        Me.LabelHyphen.Text = "-"
        Me.LabelHyphen.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelSpan
        '
        Me.LabelSpan.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelSpan.Location = New System.Drawing.Point(343, 27)
        Me.LabelSpan.Name = "LabelSpan"
        Me.LabelSpan.Size = New System.Drawing.Size(80, 12)
        Me.LabelSpan.TabIndex = 29
        Me.LabelSpan.Text = "Span 400kHz"
        Me.LabelSpan.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelInputRange
        '
        Me.LabelInputRange.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelInputRange.Location = New System.Drawing.Point(293, 4)
        Me.LabelInputRange.Name = "LabelInputRange"
        Me.LabelInputRange.Size = New System.Drawing.Size(130, 12)
        Me.LabelInputRange.TabIndex = 30
        Me.LabelInputRange.Text = "Electric Field 100kV/m"
        Me.LabelInputRange.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TraceWindowNardaEHP50F
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LabelInputRange)
        Me.Controls.Add(Me.LabelSpan)
        Me.Controls.Add(Me.LabelCursor1)
        Me.Controls.Add(Me.PanelHorLayout)
        Me.Controls.Add(Me.CheckBoxXLogScale)
        Me.Controls.Add(Me.CheckBoxTotal)
        Me.Controls.Add(Me.CheckBoxZ)
        Me.Controls.Add(Me.CheckBoxY)
        Me.Controls.Add(Me.CheckBoxX)
        Me.Controls.Add(Me.LabelZone)
        Me.Controls.Add(Me.LabelCursor)
        Me.Controls.Add(Me.CheckBoxMeasureData)
        Me.Controls.Add(Me.LabelMarker)
        Me.Controls.Add(Me.LabelPtMarker)
        Me.Controls.Add(Me.LabelUnit)
        Me.Controls.Add(Me.LabelFreqStop)
        Me.Controls.Add(Me.LabelFreqStart)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.PictureGrid)
        Me.Name = "TraceWindowNardaEHP50F"
        Me.Size = New System.Drawing.Size(440, 440)
        CType(Me.PictureGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.PanelHorLayout.ResumeLayout(False)
        Me.PanelHorLayout.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PictureGrid As System.Windows.Forms.PictureBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelLevel6 As System.Windows.Forms.Label
    Friend WithEvents LabelLevel1 As System.Windows.Forms.Label
    Friend WithEvents LabelLevel2 As System.Windows.Forms.Label
    Friend WithEvents LabelLevel3 As System.Windows.Forms.Label
    Friend WithEvents LabelLevel4 As System.Windows.Forms.Label
    Friend WithEvents LabelLevel5 As System.Windows.Forms.Label
    Friend WithEvents LabelFreqStart As System.Windows.Forms.Label
    Friend WithEvents LabelFreqStop As System.Windows.Forms.Label
    Friend WithEvents LabelUnit As System.Windows.Forms.Label
    Friend WithEvents LabelPtMarker As System.Windows.Forms.Label
    Friend WithEvents LabelMarker As System.Windows.Forms.Label
    Friend WithEvents LabelFreq2 As System.Windows.Forms.Label
    Friend WithEvents LabelFreq1 As System.Windows.Forms.Label
    Friend WithEvents LabelCursor1 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxMeasureData As System.Windows.Forms.CheckBox
    Friend WithEvents LabelCursor As System.Windows.Forms.Label
    Friend WithEvents LabelZone As System.Windows.Forms.Label
    Friend WithEvents CheckBoxX As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxY As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxZ As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxTotal As System.Windows.Forms.CheckBox
    Friend WithEvents LabelLevel9 As System.Windows.Forms.Label
    Friend WithEvents LabelLevel7 As System.Windows.Forms.Label
    Friend WithEvents LabelLevel8 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxXLogScale As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxFreq1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxFreq2 As System.Windows.Forms.TextBox
    Friend WithEvents PanelHorLayout As System.Windows.Forms.Panel
    Friend WithEvents LabelHyphen As System.Windows.Forms.Label
    Friend WithEvents LabelSpan As System.Windows.Forms.Label
    Friend WithEvents LabelInputRange As System.Windows.Forms.Label
End Class
