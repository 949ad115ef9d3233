Option Compare Text

Imports System.Drawing.Drawing2D
Imports Plugin
Imports Plugin.Common
Imports System.Runtime.InteropServices
Imports SpectrumAnalyzerInterfaces

''' <summary>
''' Renders one instrument's reading into the TableLayoutPanel given to the constructor. For
''' spectrum data it stacks three picture boxes (grid, trace, zone) and keeps a draggable zone. The
''' zone edges are stored in x units and turned into trace indices on demand, and the zone drives
''' the peak readout. For the NBM520, THM1176 and ELT400 kinds the panel is rebuilt into a large
''' single-reading layout. Parameter and trace changes are also forwarded to one multi-marker window
''' shared by all instances.
''' </summary>
Public Class TraceWindowSa
    Implements ITraceWindow

    ''' <summary>
    ''' The layout panel handed to the constructor. Each InitializeComponent variant clears and
    ''' refills it. WithEvents lets the Handles clause on PictureZoneOrPanel_Click bind to its Click
    ''' event.
    ''' </summary>
    Private WithEvents Panel As TableLayoutPanel = Nothing
    ''' <summary>
    ''' Bottom layer. DrawAxis puts the frame and grid bitmap here, and its SizeChanged handler
    ''' keeps the two layers above it the same size.
    ''' </summary>
    Private WithEvents PictureGrid As PictureBox = Nothing
    ''' <summary>
    ''' Middle layer. DrawTraceMarker replaces its bitmap with the trace polyline and the optional
    ''' red marker line.
    ''' </summary>
    Private WithEvents PictureTrace As PictureBox = Nothing
    ''' <summary>
    ''' Top layer. It holds the translucent zone and the reject ranges, and it receives the mouse
    ''' events used for dragging the zone and for the right-button cursor.
    ''' </summary>
    Private WithEvents PictureZone As PictureBox = Nothing
    ''' <summary>
    ''' Shows the display unit in the spectrum layout, and the unit next to the reading in the
    ''' single-value layouts.
    ''' </summary>
    Private WithEvents LabelUnit As Label = Nothing
    Private WithEvents LabelAttTitle As Label = Nothing
    Private WithEvents LabelAtt As Label = Nothing
    Private WithEvents LabelRefTitle As Label = Nothing
    Private WithEvents LabelRef As Label = Nothing
    Private WithEvents LabelSwtTitle As Label = Nothing
    Private WithEvents LabelSwt As Label = Nothing
    Private WithEvents LabelDetTitle As Label = Nothing
    Private WithEvents LabelDet As Label = Nothing
    Private WithEvents LabelRbwTitle As Label = Nothing
    Private WithEvents LabelRbw As Label = Nothing
    Private WithEvents LabelVbwTitle As Label = Nothing
    Private WithEvents LabelVbw As Label = Nothing
    Private WithEvents LabelCountTitle As Label = Nothing
    Private WithEvents LabelCount As Label = Nothing
    Private WithEvents LabelTraceTitle As Label = Nothing
    Private WithEvents LabelTrace As Label = Nothing
    Private WithEvents LabelFreqStart As Label = Nothing
    Private WithEvents LabelFreqStop As Label = Nothing
    Private WithEvents LabelFreqCenter As Label = Nothing
    Private WithEvents LabelMarker As Label = Nothing
    ''' <summary>
    ''' In the spectrum layout, LabelLevel1 to LabelLevel6 label the level scale on every second
    ''' grid row. The single-value layouts reuse LabelLevel1 as the title and LabelLevel2 as the
    ''' reading.
    ''' </summary>
    Private WithEvents LabelLevel1 As Label = Nothing
    Private WithEvents LabelLevel2 As Label = Nothing
    Private WithEvents LabelLevel3 As Label = Nothing
    Private WithEvents LabelLevel4 As Label = Nothing
    Private WithEvents LabelLevel5 As Label = Nothing
    Private WithEvents LabelLevel6 As Label = Nothing
    ''' <summary>
    ''' A nested one-row panel under the grid. It holds the start and stop labels and, between them,
    ''' the two zone-edge readouts with their hidden text editors.
    ''' </summary>
    Private WithEvents PanelHorLayout As TableLayoutPanel = Nothing
    Private WithEvents PanelFreq1 As Panel = Nothing
    Private WithEvents LabelFreq1 As Label = Nothing
    ''' <summary>
    ''' Stays hidden until LabelFreq1 is clicked. Pressing Enter in it applies the typed value as
    ''' the zone start.
    ''' </summary>
    Private WithEvents TextBoxFreq1 As TextBox = Nothing
    Private WithEvents PanelFreq2 As Panel = Nothing
    Private WithEvents LabelFreq2 As Label = Nothing
    ''' <summary>
    ''' Counterpart of TextBoxFreq1 for the zone end.
    ''' </summary>
    Private WithEvents TextBoxFreq2 As TextBox = Nothing
    Private WithEvents LabelHyphen As Label = Nothing

    '------------------------------------------------------------------------------------
    'イベントを公開する
    '------------------------------------------------------------------------------------
    Public Event ZoneChanged(ByVal ZoneIndex1 As Integer, ByVal ZoneIndex2 As Integer) Implements ITraceWindow.ZoneChanged

    '------------------------------------------------------------------------------------
    'トレースの線形単位表示を行う場合に設定するプロパティ
    ' ＤＢ変換ではなく線形単位で表示する
    '------------------------------------------------------------------------------------
    Private _IsDiffreceData As Boolean = False
    ''' <summary>
    ''' Read through UnitStr and GetDisplayLevel on every draw and label update. Setting it redraws
    ''' nothing, so DispSaParam and DrawTrace must run afterwards for the change to show.
    ''' </summary>
    Public Property IsDiffreceData As Boolean Implements ITraceWindow.IsDiffreceData
        Get
            Return Me._IsDiffreceData
        End Get
        Set(ByVal value As Boolean)
            Me._IsDiffreceData = value
        End Set
    End Property

    '------------------------------------------------------------------------------------
    '単位が次数、ヌル、レベル、Ｌ相対のいずれかを格納する
    '------------------------------------------------------------------------------------
    Private _StrUnit As String
    ''' <summary>
    ''' Used as the target unit of the level conversions and, when IsDiffreceData is off, as the
    ''' displayed unit. The multi-marker window copies it into its YUnit each time this class shows
    ''' it.
    ''' </summary>
    Public Property StrUnit As String Implements ITraceWindow.StrUnit
        Get
            Return _StrUnit
        End Get
        Set(ByVal value As String)
            _StrUnit = value
        End Set
    End Property

    '------------------------------------------------------------------------------------
    '単位変換してはいけないラインを定義する
    '------------------------------------------------------------------------------------
    Private RTI As New RejectTraceInfo

    '------------------------------------------------------------------------------------
    ' SA parameter properity
    '------------------------------------------------------------------------------------
    Private SaParamValue As New Driver.SaParameter
    ''' <summary>
    ''' Title of the single reading. The SaParam setter fills it for each instrument kind, and
    ''' DataTitle can overwrite it.
    ''' </summary>
    Private strDataTitle As String = ""

    'TraceWindowが持つTraceは１つ
    Private Shared multiMarkerWindow As MultiMarkerSpectrumWindow

    ''' <summary>
    ''' The getter returns the stored object itself. For the three single-value kinds, every
    ''' assignment rebuilds the panel. The spectrum branch only sets xStart, xStop, xUnit and the
    ''' centre label. The caller still has to run DispSaParam and the draw methods, and ResetZone if
    ''' the zone should follow the new span.
    ''' </summary>
    Public Property SaParam As Driver.SaParameter Implements ITraceWindow.SaParam
        Get
            Return (SaParamValue)
        End Get
        Set(ByVal value As Driver.SaParameter)
            SaParamValue = value
            ' Each single-value meter kind rebuilds the panel into a large one-reading layout.
            ' Only the spectrum case sets up the x axis and the multi-marker window.
            If InstUnit.Kind = InstUnit.iKind.NBM520 Then
                ' The NBM520 title is taken from the parameter's FieldType default value.
                strDataTitle = SaParamValue.DefParamValue("FieldType")
                InitializeComponentNBM520()
            ElseIf InstUnit.Kind = InstUnit.iKind.THM1176 Then
                strDataTitle = "B"
                InitializeComponentOneData()
            ElseIf InstUnit.Kind = InstUnit.iKind.ELT400 Then
                strDataTitle = "Measure"
                InitializeComponentOneData()
            Else 'SA
                If Not IsNothing(SaParam.NRAUnitStr) Then
                    If SaParam.NRAUnitStr <> "" Then

                    End If
                End If
                ' Equal start and stop frequencies mean a zero span. The x axis then becomes time
                ' from 0 to the sweep time in seconds, and the fixed frequency is shown as CF.
                If SaParamValue.FreqStartHz = SaParamValue.FreqStopHz Then
                    ' Example: start = stop = 1 GHz with a sweep time of 0.02 s gives an x axis
                    ' from 0 to 0.02 s, and the centre label shows the fixed 1 GHz frequency.
                    xStart = 0
                    xStop = SaParamValue.SweepTimeS
                    xUnit = "s"
                    LabelFreqCenter.Text = "CF " & UnitEx.AddSubUnit(CDbl(SaParamValue.FreqStartHz), "0.0") & "Hz"
                Else
                    ' For a normal sweep the x axis is the frequency span in Hz, and the centre
                    ' label is emptied.
                    xStart = SaParamValue.FreqStartHz
                    xStop = SaParamValue.FreqStopHz
                    xUnit = "Hz"
                    LabelFreqCenter.Text = ""
                End If

                'MultipleMarkerWindowへSaParam値をセット
                Call SetParameterToMultiMarkerWindow(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty array. ClearTrace sets it to Nothing, so readers check for both Nothing
    ''' and length.
    ''' </summary>
    Private TraceDataValue As Double() = New Double() {}
    ''' <summary>
    ''' Setting it stores the array reference as given and draws nothing, so DrawTrace has to
    ''' follow. A live multi-marker window also receives the new data.
    ''' </summary>
    Public Property TraceData As Double() Implements ITraceWindow.TraceData
        Get
            Return (TraceDataValue)
        End Get
        Set(value As Double())
            TraceDataValue = value
            'MultipleMarkerWindowへTraceDataをセット
            Call SetSpectrumToMultiMarkerWindow(value)
        End Set
    End Property

    ''' <summary>
    ''' Zone edges held in x units (Hz, or seconds on a zero span), not as indices or pixels. Mouse
    ''' drags, text edits and the ZoneIndex setters write them. The ZoneIndex getters and
    ''' XValueToPos read them.
    ''' </summary>
    Private ZoneXValue1 As Double
    Private ZoneXValue2 As Double
    ''' <summary>
    ''' True between a left press and its release on the zone layer. While it is set, MouseMove
    ''' drags the zone instead of hit-testing.
    ''' </summary>
    Private MouseOn As Boolean = False
    ''' <summary>
    ''' Pointer position at the last handled press or drag step. Each drag step moves by the
    ''' distance from it.
    ''' </summary>
    Private MousePosLast As Point
    ''' <summary>
    ''' Hit width in pixels on the inner side of each zone edge.
    ''' </summary>
    Private Const MouseTolerance As Integer = 8
    ''' <summary>
    ''' Part of the zone under the pointer. It is set while hovering and read while dragging, and a
    ''' drag can switch it between the two edges.
    ''' </summary>
    Private Position As ITraceWindow.EnumPosition
    ''' <summary>
    ''' When False, DrawZone returns at once and MouseMove does nothing.
    ''' </summary>
    Private IsViewZoneValue As Boolean = True

    ''' <summary>
    ''' Example for both getters: 101 points over 0 to 1000 Hz put one point every 10 Hz. A zone
    ''' from 123 Hz to 987 Hz maps to 12.3 and 98.7, giving ZoneIndex1 = 13 and ZoneIndex2 = 98.
    ''' </summary>
    Public Property ZoneIndex1 As Integer Implements ITraceWindow.ZoneIndex1
        Get
            ' The index is -1 only when there is no parameter object. Otherwise it is clamped to
            ' 0..TracePoints-1.
            Dim ZoneIndexValue1 As Integer = -1
            If Not SaParamValue Is Nothing Then
                Dim TracePoints As Integer = SaParamValue.TracePoints
                ' The start index is rounded up and the end index (ZoneIndex2) is rounded down, so
                ' both indices stay inside the zone. For example, an x that maps to index 3.4
                ' gives a start of 4 and an end of 3. A very narrow zone can therefore report
                ' start > end.
                ZoneIndexValue1 = CInt(Math.Ceiling(XValueToIndexValue(ZoneXValue1)))
                If ZoneIndexValue1 > (TracePoints - 1) Then
                    ZoneIndexValue1 = (TracePoints - 1)
                End If
                If ZoneIndexValue1 < 0 Then
                    ZoneIndexValue1 = 0
                End If
            End If
            Return ZoneIndexValue1
        End Get
        Set(value As Integer)
            ' The setter converts the index to an x value without clamping it and redraws nothing.
            ' The getter and XValueToPos clamp the value later.
            ZoneXValue1 = IndexValueToXValue(value)
        End Set
    End Property

    Public Property ZoneIndex2 As Integer Implements ITraceWindow.ZoneIndex2
        Get
            Dim ZoneIndexValue2 As Integer = -1
            If Not SaParamValue Is Nothing Then
                Dim TracePoints As Integer = SaParamValue.TracePoints
                ZoneIndexValue2 = CInt(Math.Floor(XValueToIndexValue(ZoneXValue2)))
                If ZoneIndexValue2 > (TracePoints - 1) Then
                    ZoneIndexValue2 = (TracePoints - 1)
                End If
                If ZoneIndexValue2 < 0 Then
                    ZoneIndexValue2 = 0
                End If
            End If
            Return ZoneIndexValue2
        End Get
        Set(value As Integer)
            ' Like ZoneIndex1, this stores an x value rather than the index, and it does not
            ' redraw.
            ZoneXValue2 = IndexValueToXValue(value)
        End Set
    End Property

    ''' <summary>
    ''' Changing it does not redraw, so DrawZone must follow.
    ''' </summary>
    Public Property IsViewZone As Boolean Implements ITraceWindow.IsViewZone
        Get
            Return (IsViewZoneValue)
        End Get
        Set(value As Boolean)
            IsViewZoneValue = value
        End Set
    End Property

    Private IsFreqLogScaleValue As Boolean

    ''' <summary>
    ''' Only a real change rebuilds the log helper. It then redraws the axis, the trace with its
    ''' peak, and the zone, in that order.
    ''' </summary>
    Public Property IsFreqLogScale As Boolean Implements ITraceWindow.IsFreqLogScale
        Get
            Return (IsFreqLogScaleValue)
        End Get
        Set(value As Boolean)
            If IsFreqLogScaleValue <> value Then
                ' LogX is created only here, so log-scale drawing and mapping depend on this
                ' setter having switched the scale on.
                LogX = New LogScaleX
                IsFreqLogScaleValue = value
                DrawAxis()
                DrawTrace(True)
                DrawZone()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unit appended to every level this class shows.
    ''' </summary>
    Private ReadOnly Property UnitStr As String
        Get
            ' Difference data is already in dB, so no unit conversion is applied and dB is shown.
            If IsDiffreceData Then
                Return "dB"
            Else
                Return StrUnit
            End If
        End Get
    End Property

    ''' <summary>
    ''' The caller's panel is emptied and filled with the spectrum layout. The zone is set to
    ''' xStart..xStop, which are still 0 here, so it collapses to position 0 until SaParam is set
    ''' and a later ResetZone or edit moves it.
    ''' </summary>
    Public Sub New(ByVal LayoutPanel As TableLayoutPanel)
        Panel = LayoutPanel
        InitializeComponent()

        ' The three picture boxes are stacked grid, trace, zone. Each one is parented to the one
        ' below, so its transparent areas show the lower layers, and the zone layer on top
        ' receives the mouse.
        PictureTrace.Parent = PictureGrid
        ' Setting Parent before Location and Size makes the offsets relative to the layer below,
        ' so all three layers overlap exactly.
        PictureZone.Parent = PictureTrace
        PictureTrace.Location = New Point(0, 0)
        PictureZone.Location = New Point(0, 0)
        PictureTrace.Size = PictureGrid.Size
        PictureZone.Size = PictureGrid.Size
        ' Defaults are set on the initial parameter object so that TracePoints and the other
        ' values read by the zone getters exist before SaParam is first assigned.
        SaParamValue.SetDefaults()
        ResetZone()

        ' A double-click on the panel background opens or re-shows the shared multi-marker window.
        AddHandler Panel.DoubleClick, AddressOf ShowMultipleMarkerWindow
    End Sub

    Private Sub InitializeComponent()
        Panel.Controls.Clear()
        Dim TextFont As New Font("MS UI Gothic", 9, FontStyle.Regular, GraphicsUnit.Point, 128)
        PictureGrid = New PictureBox
        PictureTrace = New PictureBox
        PictureZone = New PictureBox
        LabelUnit = New Label
        LabelAttTitle = New Label
        LabelAtt = New Label
        LabelRefTitle = New Label
        LabelRef = New Label
        LabelSwtTitle = New Label
        LabelSwt = New Label
        LabelDetTitle = New Label
        LabelDet = New Label
        LabelRbwTitle = New Label
        LabelRbw = New Label
        LabelVbwTitle = New Label
        LabelVbw = New Label
        LabelCountTitle = New Label
        LabelCount = New Label
        LabelTraceTitle = New Label
        LabelTrace = New Label
        LabelFreqStart = New Label
        LabelFreqStop = New Label
        LabelFreqCenter = New Label
        LabelMarker = New Label
        LabelLevel1 = New Label
        LabelLevel2 = New Label
        LabelLevel3 = New Label
        LabelLevel4 = New Label
        LabelLevel5 = New Label
        LabelLevel6 = New Label

        Panel.SuspendLayout()

        '******************************************************
        'パネルにラベルを追加
        '******************************************************
        Panel.BackColor = Color.DarkSlateGray


        '******************************************************
        'パネルの列数・列幅・行数・行幅を設定
        '******************************************************
        Panel.ColumnCount = 10
        Panel.ColumnStyles.Clear()
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 50))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 15))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 15))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 15))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 45))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 15))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 8))

        Panel.RowCount = 15
        Panel.RowStyles.Clear()
        Panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Percent, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Percent, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Percent, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Percent, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Percent, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        Panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))


        '******************************************************
        'パネルにラベルを設定する配置を行う
        '******************************************************
        Panel.Controls.Add(LabelUnit, 0, 0)
        Panel.Controls.Add(LabelAttTitle, 1, 0)
        Panel.Controls.Add(LabelAtt, 2, 0)
        Panel.Controls.Add(LabelSwtTitle, 3, 0)
        Panel.Controls.Add(LabelSwt, 4, 0)
        Panel.Controls.Add(LabelRbwTitle, 5, 0)
        Panel.Controls.Add(LabelRbw, 6, 0)
        Panel.Controls.Add(LabelCountTitle, 7, 0)
        Panel.Controls.Add(LabelCount, 8, 0)

        Panel.Controls.Add(LabelRefTitle, 1, 1)
        Panel.Controls.Add(LabelRef, 2, 1)
        Panel.Controls.Add(LabelDetTitle, 3, 1)
        Panel.Controls.Add(LabelDet, 4, 1)
        Panel.Controls.Add(LabelVbwTitle, 5, 1)
        Panel.Controls.Add(LabelVbw, 6, 1)
        Panel.Controls.Add(LabelTraceTitle, 7, 1)
        Panel.Controls.Add(LabelTrace, 8, 1)


        Panel.Controls.Add(LabelLevel1, 0, 2)
        Panel.Controls.Add(LabelLevel2, 0, 4)
        Panel.Controls.Add(LabelLevel3, 0, 6)
        Panel.Controls.Add(LabelLevel4, 0, 8)
        Panel.Controls.Add(LabelLevel5, 0, 10)
        Panel.Controls.Add(LabelLevel6, 0, 12)

        Panel.Controls.Add(PictureGrid, 1, 2)
        Panel.Controls.Add(LabelFreqCenter, 1, 14)
        Panel.Controls.Add(LabelMarker, 4, 14)

        PictureGrid.Name = "PictureGrid"
        Panel.SetColumnSpan(PictureGrid, 8)
        Panel.SetRowSpan(PictureGrid, 11)
        PictureGrid.Margin = New Padding(4, 4, 4, 4)


        PictureTrace.Name = "PictureTrace"
        PictureTrace.TabStop = False

        PictureZone.Name = "PictureZone"
        PictureZone.TabStop = False


        LabelUnit.Name = "LabelUnit"
        If IsNothing(SaParam.NRAUnitStr) OrElse SaParam.NRAUnitStr = "" Then
            Panel.SetRowSpan(LabelUnit, 2)
            Panel.SetColumnSpan(LabelUnit, 1)
        Else
            Panel.SetRowSpan(LabelUnit, 2)
            Panel.SetColumnSpan(LabelUnit, 1)
        End If
        LabelUnit.Text = ""
        LabelUnit.TextAlign = ContentAlignment.MiddleLeft
        LabelUnit.AutoSize = True
        LabelUnit.Padding = New Padding(6, 0, 0, 0)
        LabelAttTitle.Name = "LabelAttTitle"
        LabelAttTitle.Text = "ATT"
        LabelAttTitle.TextAlign = ContentAlignment.MiddleRight
        LabelAtt.Name = "LabelAtt"
        LabelAtt.Text = "0.0"
        LabelAtt.TextAlign = ContentAlignment.MiddleLeft
        LabelRefTitle.Name = "LabelRefTitle"
        LabelRefTitle.Text = "REF"
        LabelRefTitle.TextAlign = ContentAlignment.MiddleRight
        LabelRef.Name = "LabelRef"
        LabelRef.Text = "-20"
        LabelRef.TextAlign = ContentAlignment.MiddleLeft
        LabelSwtTitle.Name = "LabelSwtTitle"
        LabelSwtTitle.Text = "Swt"
        LabelSwtTitle.TextAlign = ContentAlignment.MiddleRight
        LabelSwt.Name = "LabelSwt"
        LabelSwt.Text = "Auto"
        LabelSwt.TextAlign = ContentAlignment.MiddleLeft
        LabelDetTitle.Name = "LabelDetTitle"
        LabelDetTitle.Text = "DET"
        LabelDetTitle.TextAlign = ContentAlignment.MiddleRight
        LabelDet.Name = "LabelDet"
        LabelDet.Text = "Pos"
        LabelDet.TextAlign = ContentAlignment.MiddleLeft
        LabelRbwTitle.Name = "LabelRbwTitle"
        LabelRbwTitle.Text = "RBW"
        LabelRbwTitle.TextAlign = ContentAlignment.MiddleRight
        LabelRbw.Name = "LabelRbw"
        LabelRbw.Text = "Auto"
        LabelRbw.TextAlign = ContentAlignment.MiddleLeft
        LabelVbwTitle.Name = "LabelVbwTitle"
        LabelVbwTitle.Text = "VBW"
        LabelVbwTitle.TextAlign = ContentAlignment.MiddleRight
        LabelVbw.Name = "LabelVbw"
        LabelVbw.Text = "Auto"
        LabelVbw.TextAlign = ContentAlignment.MiddleLeft
        LabelCountTitle.Name = "LabelCountTitle"
        LabelCountTitle.Text = "Count"
        LabelCountTitle.TextAlign = ContentAlignment.MiddleRight
        LabelCount.Name = "LabelCount"
        LabelCount.Text = "1"
        LabelCount.TextAlign = ContentAlignment.MiddleLeft
        LabelTraceTitle.Name = "LabelTraceTitle"
        LabelTraceTitle.Text = "Trace"
        LabelTraceTitle.TextAlign = ContentAlignment.MiddleRight
        LabelTrace.Name = "LabelTrace"
        LabelTrace.Text = "Write"
        LabelTrace.TextAlign = ContentAlignment.MiddleLeft
        LabelFreqCenter.Name = "LabelFreqCenter"
        Panel.SetColumnSpan(LabelFreqCenter, 2)
        LabelFreqCenter.Text = "CF"
        LabelFreqCenter.TextAlign = ContentAlignment.MiddleLeft
        LabelMarker.Name = "LabelMarker"
        Panel.SetColumnSpan(LabelMarker, 6)
        LabelMarker.Text = ""
        LabelMarker.TextAlign = ContentAlignment.MiddleLeft

        LabelLevel1.Name = "LabelLevel1"
        LabelLevel1.Text = "-20"
        LabelLevel1.TextAlign = ContentAlignment.MiddleRight
        LabelLevel2.Name = "LabelLevel2"
        LabelLevel2.Text = "-40"
        LabelLevel2.TextAlign = ContentAlignment.MiddleRight
        LabelLevel3.Name = "LabelLevel3"
        LabelLevel3.Text = "-60"
        LabelLevel3.TextAlign = ContentAlignment.MiddleRight
        LabelLevel4.Name = "LabelLevel4"
        LabelLevel4.Text = "-80"
        LabelLevel4.TextAlign = ContentAlignment.MiddleRight
        LabelLevel5.Name = "LabelLevel5"
        LabelLevel5.Text = "-100"
        LabelLevel5.TextAlign = ContentAlignment.MiddleRight
        LabelLevel6.Name = "LabelLevel6"
        LabelLevel6.Text = "-120"
        LabelLevel6.TextAlign = ContentAlignment.MiddleRight

        For Each ctrl As Control In Panel.Controls
            ctrl.Dock = DockStyle.Fill
            ctrl.BackColor = Color.Transparent
            If TypeOf (ctrl) Is Label Then
                ctrl.Margin = New Padding(2, 0, 0, 0)
                ctrl.ForeColor = Color.White
                ctrl.Font = TextFont
                DirectCast(ctrl, Label).BorderStyle = BorderStyle.None
            End If
        Next ctrl

        PanelHorLayout = New TableLayoutPanel
        PanelFreq1 = New Panel
        LabelFreq1 = New Label
        TextBoxFreq1 = New TextBox
        PanelFreq2 = New Panel
        LabelFreq2 = New Label
        TextBoxFreq2 = New TextBox
        LabelHyphen = New Label

        Panel.Controls.Add(PanelHorLayout, 1, 13)
        Panel.SetColumnSpan(PanelHorLayout, 8)

        PanelHorLayout.Name = "PanelHorLayout"
        PanelHorLayout.Dock = DockStyle.Fill
        PanelHorLayout.Margin = New Padding(0, 0, 0, 0)
        PanelHorLayout.SuspendLayout()

        PanelHorLayout.BackColor = Color.Transparent

        '******************************************************
        'パネルの列数・列幅・行数・行幅を設定
        '******************************************************
        PanelHorLayout.ColumnCount = 5
        PanelHorLayout.ColumnStyles.Clear()
        PanelHorLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 22))
        PanelHorLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 28))
        PanelHorLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 16))
        PanelHorLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 28))
        PanelHorLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 22))

        PanelHorLayout.RowCount = 1
        PanelHorLayout.RowStyles.Clear()
        PanelHorLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        PanelHorLayout.Controls.Add(LabelFreqStart, 0, 0)
        PanelHorLayout.Controls.Add(PanelFreq1, 1, 0)
        PanelHorLayout.Controls.Add(LabelHyphen, 2, 0)
        PanelHorLayout.Controls.Add(PanelFreq2, 3, 0)
        PanelHorLayout.Controls.Add(LabelFreqStop, 4, 0)

        PanelFreq1.Controls.Add(LabelFreq1)
        PanelFreq1.Controls.Add(TextBoxFreq1)

        PanelFreq2.Controls.Add(LabelFreq2)
        PanelFreq2.Controls.Add(TextBoxFreq2)

        LabelFreqStart.Name = "LabelFreqStart"
        LabelFreqStart.Text = "100M" & xUnit
        LabelFreqStart.TextAlign = ContentAlignment.MiddleLeft
        LabelFreqStart.ForeColor = Color.White

        LabelFreqStop.Name = "LabelFreqStop"
        LabelFreqStop.Text = "1000M" & xUnit
        LabelFreqStop.TextAlign = ContentAlignment.MiddleRight
        LabelFreqStop.ForeColor = Color.White

        LabelHyphen.Name = "LabelHyphen"
        LabelHyphen.Text = "-"
        LabelHyphen.TextAlign = ContentAlignment.MiddleCenter
        LabelHyphen.ForeColor = Color.LightBlue

        For Each ctrl As Control In PanelHorLayout.Controls
            ctrl.Dock = DockStyle.Fill
            ctrl.Margin = New Padding(0, 0, 0, 0)
            ctrl.BackColor = Color.Transparent
            ctrl.Font = TextFont
        Next ctrl

        LabelFreq1.Name = "LabelFreq1"
        LabelFreq1.Text = "100M" & xUnit
        LabelFreq1.TextAlign = ContentAlignment.MiddleRight
        LabelFreq1.Dock = DockStyle.Fill
        LabelFreq1.BackColor = Color.Transparent
        LabelFreq1.ForeColor = Color.LightBlue
        LabelFreq1.Font = TextFont

        TextBoxFreq1.Name = "TextBoxFreq1"
        TextBoxFreq1.Dock = DockStyle.Right
        TextBoxFreq1.Font = TextFont
        TextBoxFreq1.Visible = False
        TextBoxFreq1.ImeMode = ImeMode.Disable
        TextBoxFreq1.TextAlign = HorizontalAlignment.Right

        LabelFreq2.Name = "LabelFreq2"
        LabelFreq2.Text = "1000M" & xUnit
        LabelFreq2.TextAlign = ContentAlignment.MiddleLeft
        LabelFreq2.Dock = DockStyle.Fill
        LabelFreq2.BackColor = Color.Transparent
        LabelFreq2.ForeColor = Color.LightBlue
        LabelFreq2.Font = TextFont

        TextBoxFreq2.Name = "TextBoxFreq2"
        TextBoxFreq2.Dock = DockStyle.Left
        TextBoxFreq2.Font = TextFont
        TextBoxFreq2.Visible = False
        TextBoxFreq2.ImeMode = ImeMode.Disable
        TextBoxFreq2.TextAlign = HorizontalAlignment.Left

        PanelHorLayout.ResumeLayout()

        Panel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Refreshes the setting labels from the current SaParam.
    ''' </summary>
    Public Sub DispSaParam() Implements ITraceWindow.DispSaParam
        DispSaParam(SaParam)
    End Sub

    ''' <summary>
    ''' The single-value kinds only set the title and the unit. The spectrum kind fills every
    ''' setting label and the level scale.
    ''' </summary>
    Private Sub DispSaParam(ByVal Param As Driver.SaParameter)
        If InstUnit.Kind = InstUnit.iKind.NBM520 Then
            DispSaParamNBM520(Param)
        ElseIf InstUnit.Kind = InstUnit.iKind.THM1176 Then
            DispSaParamOneData(Param)
        ElseIf InstUnit.Kind = InstUnit.iKind.ELT400 Then
            DispSaParamOneData(Param)
        Else
            ' With On Error Resume Next, a failing label update is skipped and the remaining
            ' labels are still set.
            On Error Resume Next
            LabelUnit.Text = UnitStr
            ' An asterisk after a value marks a setting in auto mode. For example, an attenuation
            ' of 10 with AttAuto on is shown as 10 followed by dB*.
            Dim AutoStr As String = IIf(Param.AttAuto, "*", "")
            LabelAtt.Text = Param.AttDb.ToString & "dB" & AutoStr
            ' The reference level is converted to the display unit and shown with no decimals.
            ' Unlike the scale below, it does not include ReferenceLevelOffset.
            LabelRef.Text = (GetDisplayLevel(Param.ReferenceLevel)).ToString("0") & UnitStr
            AutoStr = IIf(Param.SweepTimeAuto, "*", "")
            LabelSwt.Text = UnitEx.AddSubUnit(Param.SweepTimeS) & "s" & AutoStr
            LabelDet.Text = Param.DetectorShortStr
            AutoStr = IIf(Param.RbwAuto, "*", "")
            LabelRbw.Text = UnitEx.AddSubUnit(CDbl(Param.RbwHz)) & "Hz" & AutoStr
            AutoStr = IIf(Param.VbwAuto, "*", "")
            LabelVbw.Text = UnitEx.AddSubUnit(CDbl(Param.VbwHz)) & "Hz" & AutoStr
            LabelCount.Text = Param.SweepCount.ToString
            LabelTrace.Text = Param.TraceModeShortStr(Param.TraceMode)

            ' Example: a reference that converts to -20, with an offset of 5 and a non-empty
            ' NRAUnitStr, labels the scale -15, -35, -55, -75, -95 and -115.
            Dim Level As Double = GetDisplayLevel(Param.ReferenceLevel)
            If SaParam.NRAUnitStr <> "" Then
                Level = Level + Param.ReferenceLevelOffset
            End If

            LabelLevel1.Text = Level.ToString("0")
            ' The level labels sit on every second grid row, so they step by 20. They must match
            ' the 100-unit height used when plotting.
            LabelLevel2.Text = (Level - 20).ToString("0")
            LabelLevel3.Text = (Level - 40).ToString("0")
            LabelLevel4.Text = (Level - 60).ToString("0")
            LabelLevel5.Text = (Level - 80).ToString("0")
            LabelLevel6.Text = (Level - 100).ToString("0")
            ' The span labels use xStart and xStop from the SaParam setter, so on a zero span they
            ' run from 0 s to the sweep time.
            LabelFreqStart.Text = UnitEx.AddSubUnit(xStart) & xUnit
            LabelFreqStop.Text = UnitEx.AddSubUnit(xStop) & xUnit
        End If
    End Sub

    ''' <summary>
    ''' The x-axis span in Hz, or in seconds on a zero span, as set by the SaParam setter. Every
    ''' pixel and index mapping below reads these two fields.
    ''' </summary>
    Private xStart As Double
    Private xStop As Double
    ''' <summary>
    ''' Unit suffix for every x value shown, either Hz or s.
    ''' </summary>
    Private xUnit As String
    ''' <summary>
    ''' Log-axis helper. It stays Nothing until IsFreqLogScale first changes.
    ''' </summary>
    Private LogX As LogScaleX

    ''' <summary>
    ''' Draws a new frame-and-grid bitmap sized to the grid box. NBM520 and THM1176 are skipped.
    ''' </summary>
    Public Sub DrawAxis() Implements ITraceWindow.DrawAxis
        If InstUnit.Kind <> InstUnit.iKind.NBM520 AndAlso InstUnit.Kind <> InstUnit.iKind.THM1176 Then
            Dim W As Integer = PictureGrid.ClientSize.Width
            Dim H As Integer = PictureGrid.ClientSize.Height
            Dim PictGrid As Image = New Bitmap(W, H)
            Dim g As Graphics = Graphics.FromImage(PictGrid)
            PictureGrid.Image = Nothing
            ' The heavy pen draws the frame and, on the log axis, the marked scale lines. The
            ' dotted pen draws the other grid lines.
            Dim BigPen As New Pen(Color.Yellow, 2)
            BigPen.DashStyle = Drawing2D.DashStyle.Solid
            BigPen.Alignment = Drawing2D.PenAlignment.Inset
            Dim SmallPen As New Pen(Color.Yellow, 1)
            SmallPen.DashStyle = Drawing2D.DashStyle.Dot
            SmallPen.Alignment = Drawing2D.PenAlignment.Center
            '##############################################
            'Draw Frame And Centor
            '##############################################
            g.DrawRectangle(BigPen, New Rectangle(0, 0, W - 1, H - 1))
            ' Linear x axis: i steps by 0.1 and stops after about 0.9, which gives nine dotted
            ' lines. Example: W = 501 places them at x = 50, 100, …, 450.
            If Not IsFreqLogScale Then
                Dim i As Double = 0.1
                Do
                    Dim Pos As Integer = CInt((W - 1) * i)
                    g.DrawLine(SmallPen, Pos, 0, Pos, H - 1)
                    i += 0.1
                Loop While i <= 0.9
            Else
                Dim Scales As Double() = LogX.CalcScales(SaParam.FreqStartHz, SaParam.FreqStopHz)
                Dim ScaleIndex As Integer
                ' Entry 0 is skipped, so only entries from 1 up are drawn.
                For SIndex As Integer = 1 To Scales.Length - 1
                    ' Each scale entry is a fraction of the width. A negative entry marks a line
                    ' drawn with the heavy pen at its absolute position, and a positive entry a
                    ' dotted one.
                    ScaleIndex = CInt(Scales(SIndex) * W)
                    If ScaleIndex > 0 Then
                        g.DrawLine(SmallPen, ScaleIndex, 0, ScaleIndex, H - 1)
                    Else
                        ScaleIndex = Math.Abs(ScaleIndex)
                        g.DrawLine(BigPen, ScaleIndex, 0, ScaleIndex, H - 1)
                    End If
                Next
            End If

            ' The same nine horizontal lines make ten divisions, and DrawTraceMarker treats each
            ' one as 10 level units.
            Dim j As Double = 0.1
            Do
                Dim Pos As Integer = CInt((H - 1) * j)
                g.DrawLine(SmallPen, 0, Pos, W - 1, Pos)
                j += 0.1
            Loop While j <= 0.9
            '##############################################
            SmallPen.Dispose()
            BigPen.Dispose()
            g.Dispose()
            ' The bitmap is assigned only after the pens and the graphics object are released.
            PictureGrid.Image = PictGrid
            PictureGrid.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Blanks the current reading. NBM520 empties its reading label, THM1176 keeps its label, and
    ''' the spectrum kinds drop the data and the trace bitmap. Until new TraceData arrives,
    ''' DrawTrace returns at once.
    ''' </summary>
    Public Sub ClearTrace() Implements ITraceWindow.ClearTrace
        Select Case InstUnit.Kind
            Case InstUnit.iKind.NBM520
                LabelLevel2.Text = ""
            Case InstUnit.iKind.THM1176
            Case Else
                If Not IsNothing(TraceDataValue) Then TraceDataValue = Nothing
                If Not IsNothing(PictureTrace.Image) Then
                    PictureTrace.Image.Dispose()
                    PictureTrace.Image = Nothing
                End If
                LabelMarker.Text = ""
                LabelMarker.Refresh()
        End Select
    End Sub


    ''' <summary>
    ''' Returns the highest value between Index1 and Index2, both inclusive, and puts its absolute
    ''' index in IndexPeak. Example: data {1, 5, 3, 5} with Index1 = 1 and Index2 = 3 searches {5,
    ''' 3, 5}, finds 5 at offset 0 and reports IndexPeak = 1.
    ''' </summary>
    Private Function GetTracePeak(ByRef data() As Double, ByVal Index1 As Integer,
                                  ByVal Index2 As Integer, ByRef IndexPeak As Integer) As Double
        '戻り値
        Dim result As Double
        IndexPeak = -1
        If Not data Is Nothing Then
            ' The peak is only computed when the trace length matches the configured point count.
            ' Otherwise the default 0 is returned with IndexPeak -1.
            If Me.TraceDataValue.Length <> Me.SaParamValue.TracePoints Then Return result
            If Me.TraceDataValue.Length < 1 Then Return result
            ' Ends outside the array are rejected here, not clamped.
            If Index1 < 0 OrElse Index2 > data.Length - 1 Then Return result
            Dim Range As Integer = Index2 - Index1 + 1
            If Range < 1 Then Return result
            ' Max and IndexOf work on the sub-range, so the offset is relative to Index1. IndexOf
            ' returns the first of equal peaks.
            Dim RangeData As List(Of Double) = data.ToList.GetRange(Index1, Range)
            Dim Peak As Double = RangeData.Max
            Dim MaxIndex As Integer = RangeData.IndexOf(Peak)
            '　上の演算結果は範囲（ZOOM）内でのみ有効。
            '　長さは１、ピークインデックスは０ .こんな結果になる
            '　すなわち振り分けが必要だ
            IndexPeak = Index1 + MaxIndex
            result = Peak
        End If
        Return result
    End Function

    ''' <summary>
    ''' Zone-aware peak search used by DrawTrace and the public peak helpers. Points flagged in
    ''' RTI.RejV are skipped, and the strict greater-than keeps the first of equal peaks. Example:
    ''' data {2, 7, 7, 1} with RejV {F, T, F, F} over 0..3 skips index 1 and returns 7 at index 2.
    ''' </summary>
    Private Function GetTracePeakEx(ByRef data() As Double, ByVal Index1 As Integer, ByVal Index2 As Integer,
                                    ByRef IndexPeak As Integer) As Double
        IndexPeak = -1
        ' If no point qualifies, the result stays Double.MinValue and IndexPeak stays -1. Callers
        ' check IndexPeak before using the level.
        Dim Peak As Double = Double.MinValue
        If data Is Nothing Then Return Peak
        ' The data must have exactly TracePoints entries, so an array of another length gives no
        ' peak.
        If data.Length <> SaParamValue.TracePoints Then Return Peak
        If data.Length < 1 Then Return Peak
        ' A reversed range returns at once. Out-of-range ends are clamped to the data instead of
        ' rejected, unlike GetTracePeak.
        If Index1 > Index2 Then Return Peak
        If Index1 < 0 Then Index1 = 0
        If Index2 > data.Length - 1 Then Index2 = data.Length - 1
        ' The reject mask is used only when it has one flag per data point. Otherwise every point
        ' in the range can be the peak.
        Dim hasRejV As Boolean = RTI.RejV.Length = data.Length
        For i As Integer = Index1 To Index2
            If Not hasRejV OrElse Not RTI.RejV(i) Then
                If data(i) > Peak Then
                    Peak = data(i)
                    IndexPeak = i
                End If
            End If
        Next
        Return Peak
    End Function


    ''' <summary>
    ''' For the spectrum kinds, this finds the peak inside the zone, writes the peak readout and
    ''' redraws the trace with a marker at the peak. With DispPeak False, the readout is emptied and
    ''' the trace is drawn without a marker.
    ''' </summary>
    Public Sub DrawTrace(Optional ByVal DispPeak As Boolean = True) Implements ITraceWindow.DrawTrace
        ' The single-value meters use element 0 only. The spectrum path also needs the length to
        ' equal TracePoints (see the check below).
        If TraceDataValue Is Nothing OrElse TraceDataValue.Length < 1 Then Exit Sub
        Select Case InstUnit.Kind
            Case InstUnit.iKind.NBM520
                Dim Unit As String = ""
                ' The first value is converted from the instrument unit to StrUnit and rounded
                ' with 4 as the digit argument. The unit label shows Unit followed by StrUnit.
                Dim Result As Double = NoiseUnit.ConvertUnitNBM(TraceDataValue(0), InstUnit.MeasUnit, StrUnit)
                LabelLevel2.Text = UnitEx.RoundValueWithoutSubStr(Result, 4, Unit)
                LabelUnit.Text = Unit & StrUnit
                Exit Sub
            Case InstUnit.iKind.THM1176
                DrawTraceOneData()
                Exit Sub
            Case InstUnit.iKind.ELT400
                Dim Result As Double = TraceDataValue(0)
                ' ELT400 values are shown without conversion: in tesla when the measuring unit is
                ' T, otherwise with two decimals as a percentage.
                If InstUnit.MeasUnit = "T" Then
                    Dim Unit As String = ""
                    LabelLevel2.Text = UnitEx.RoundValueWithoutSubStr(Result, 4, Unit)
                    LabelUnit.Text = Unit & "T"
                Else
                    LabelLevel2.Text = Result.ToString("F2")
                    LabelUnit.Text = "%"
                End If

                Exit Sub
            Case Else

        End Select

        ' A trace whose length differs from TracePoints leaves the previous picture and marker
        ' text in place.
        If TraceDataValue.Length <> SaParamValue.TracePoints Then Exit Sub

        Dim DoPeak As Boolean = False
        Dim PeakIndex As Integer = -1

        Dim strPeak As String = ""
        If DispPeak Then
            '-----------------------------------------------------------------------
            Dim PeakLevel As Double = GetTracePeakEx(TraceDataValue, ZoneIndex1, ZoneIndex2, PeakIndex)
            If PeakIndex >= 0 And PeakIndex < TraceDataValue.Length Then
                Dim xValue As Double = IndexValueToXValue(PeakIndex)
                ' The readout shows the converted peak level with two decimals, then the peak's x
                ' value with its unit prefix.
                strPeak = "Peak Level " & " " & GetDisplayLevel(PeakLevel).ToString("0.00") & UnitStr & "   ,   "
                strPeak = strPeak & Common.UnitEx.AddSubUnit(xValue, "0.####") & xUnit
                DoPeak = True
            End If
        End If
        LabelMarker.Text = strPeak
        LabelMarker.Refresh()

        ' DoPeak stays False when no peak was found, so the trace is redrawn without a marker.
        DrawTraceMarker(DoPeak, PeakIndex)
    End Sub

    ''' <summary>
    ''' Redraws the whole trace bitmap. When DispMarker is True and xIndex is inside the data, it
    ''' also draws a red vertical line at that point. Both the peak readout and the right-button
    ''' cursor go through here.
    ''' </summary>
    Private Sub DrawTraceMarker(ByVal DispMarker As Boolean, Optional ByVal xIndex As Integer = -1)
        If TraceDataValue Is Nothing Then Exit Sub
        If TraceDataValue.Length <> SaParamValue.TracePoints Then Exit Sub
        If TraceDataValue.Length < 1 Then Exit Sub
        If InstUnit.Kind = InstUnit.iKind.NBM520 Then Exit Sub
        If InstUnit.Kind = InstUnit.iKind.THM1176 Then Exit Sub

        Dim W As Integer = PictureTrace.ClientSize.Width
        Dim H As Integer = PictureTrace.ClientSize.Height
        Dim PictTrace As Image = New Bitmap(W, H)
        Dim g As Graphics = Graphics.FromImage(PictTrace)
        ' The old trace image is released before drawing. If drawing throws, the catch leaves the
        ' trace area empty.
        BitmapEx.SetImage(PictureTrace, Nothing)
        Try
            If DispMarker AndAlso xIndex >= 0 And xIndex < TraceDataValue.Length Then
                Dim Pen As New Pen(Color.Red, 1)
                Pen.DashStyle = Drawing2D.DashStyle.Solid
                Pen.Alignment = Drawing2D.PenAlignment.Center
                Dim Pos As Single
                If Not IsFreqLogScaleValue Then
                    ' Linear axis example: W = 501 and 101 points put index 50 at x = 250.
                    Pos = CSng(((W - 1) * xIndex) / (TraceDataValue.Length - 1))
                Else
                    ' Frequency is the step between points. Example: 100 MHz to 1 GHz over 1001
                    ' points gives 900 kHz, so index 10 lies at 109 MHz.
                    Dim Frequency As Double = (SaParam.FreqStopHz - SaParam.FreqStartHz) / (TraceDataValue.Length - 1)
                    ' On the log axis, the x position comes from the frequency of the point. It is
                    ' not spaced linearly by index.
                    Pos = CSng(LogX.XLog(Frequency * xIndex + SaParam.FreqStartHz) * W)
                End If
                g.DrawLine(Pen, Pos, 0, Pos, H - 1)
                Pen.Dispose()
            End If

            '------------------------------------------------
            Dim Pen9 As New Pen(Color.Yellow, 1)
            Pen9.DashStyle = Drawing2D.DashStyle.Solid
            Pen9.Alignment = Drawing2D.PenAlignment.Center
            '------------------------------------------------
            Dim RefLevel As Double = SaParam.ReferenceLevel

            ' The reference offset is added only when NRAUnitStr is non-empty. The same rule is
            ' used for the level labels, so the trace and the scale stay aligned.
            If SaParam.NRAUnitStr <> "" Then
                RefLevel = RefLevel + SaParam.ReferenceLevelOffset
            End If


            ' One screen point per sample. The drawing below uses either all of them or runs of
            ' them.
            Dim PointsF(TraceDataValue.Length - 1) As PointF
            Dim dx As Double
            Dim vy As Double
            If Not IsFreqLogScaleValue Then
                ' Example: W = 501 and 101 points give dx = 5, so point 20 sits at x = 100.
                dx = CDbl(W - 1) / CDbl(TraceDataValue.Length - 1)
                ' The full height spans 100 level units from the reference level at the top, so
                ' each of the 10 grid divisions is 10 units. For example, H = 201 gives vy = 2,
                ' and a point 30 below the reference is drawn at y = 60.
                vy = (H - 1) / 100.0
                For x As Integer = 0 To TraceDataValue.Length - 1
                    PointsF(x).X = CSng(dx * x)
                    ' Points above the reference level get a negative y and are drawn above the
                    ' visible area.
                    PointsF(x).Y = CSng(((RefLevel - TraceDataValue(x)) * vy))
                Next
            Else
                ' On the log axis, LogX.XLog returns a fraction of the width, so it is multiplied
                ' by W. The y axis uses the same 100-unit scale as the linear case.
                Dim Frequency As Double = (SaParam.FreqStopHz - SaParam.FreqStartHz) / (TraceDataValue.Length - 1)
                Dim vx As Double
                vy = (H - 1) / 100.0
                For x As Integer = 0 To TraceDataValue.Length - 1
                    vx = LogX.XLog((Frequency) * x + SaParam.FreqStartHz)
                    PointsF(x).X = CSng(vx * W)
                    PointsF(x).Y = CSng(((RefLevel - TraceDataValue(x)) * vy))
                Next
            End If
            ' Gaps are drawn only when the reject info hides the trace over its ranges and there
            ' are such ranges.
            If RTI.TraceVisible OrElse RTI.RjIdxList.Count = 0 Then
                g.DrawLines(Pen9, PointsF)
            Else
                '***************************************************
                '　データを連続した配列でグラフへ演出する
                '{0,1,2,3} allowable data length=4 allowable data start=0 Max index=3
                'non allowable zone
                '{Rn_0_Max,Rn_0_min,Rn_1_Max,Rn_1_min,....,Rn_Count_Max,Rn_Count_min}
                '***************************************************
                Dim readSh As Integer = 0
                ' The loop runs one step past the last point on purpose: at x = Length addFlg
                ' stays False, which flushes the final run of kept points. Each rejected point
                ' ends a run, so the trace is drawn as separate polylines with gaps over the
                ' rejected points.
                For x As Integer = 0 To TraceDataValue.Length
                    ' addFlg is True for a kept point. It is False for a rejected point and for
                    ' the extra step past the end.
                    Dim addFlg As Boolean = False
                    If x < TraceDataValue.Length Then
                        addFlg = True
                        ' The reject mask is applied only when it has one flag per point.
                        ' Otherwise every point is kept and the trace is drawn as one run.
                        If RTI.RejV.Length = TraceDataValue.Length Then
                            addFlg = Not RTI.RejV(x)
                        End If
                    End If
                    If addFlg Then
                        readSh += 1
                    End If
                    ' A run is drawn only once a rejected point or the end of the data closes it.
                    ' A single kept point is not drawn as a line.
                    If readSh > 0 And Not addFlg Then
                        Dim pF(readSh - 1) As PointF
                        ' The run just ended covers the readSh points before x. For example, with
                        ' points 0..2 kept and point 3 rejected, x = 3 and readSh = 3, so it
                        ' copies PointsF(0..2).
                        Array.Copy(PointsF, x - readSh, pF, 0, readSh)
                        If readSh > 1 Then g.DrawLines(Pen9, pF)
                        readSh = 0
                    End If
                Next
            End If
            Pen9.Dispose()
            g.Dispose()
            ' The new bitmap replaces the trace layer only after every line has been drawn.
            PictureTrace.Image = PictTrace
            PictureTrace.Refresh()
        Catch ex As Exception
            g.Dispose()
            ' A bitmap that was not yet assigned is released here, and the trace layer keeps the
            ' Nothing set before the Try.
            If PictureTrace.Image IsNot PictTrace Then PictTrace.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Draws the zone as a half-transparent blue band over the full height, lays the reject ranges
    ''' over it, and then refreshes the zone readouts. Any exception is swallowed.
    ''' </summary>
    Public Sub DrawZone() Implements ITraceWindow.DrawZone
        If Not IsViewZoneValue Then Exit Sub
        If InstUnit.Kind = InstUnit.iKind.NBM520 Then Exit Sub
        If InstUnit.Kind = InstUnit.iKind.THM1176 Then Exit Sub
        Try
            Dim W As Integer = PictureZone.ClientSize.Width
            Dim H As Integer = PictureZone.ClientSize.Height

            Dim PictZone As Image = New Bitmap(W, H)
            Dim g As Graphics = Graphics.FromImage(PictZone)
            BitmapEx.SetImage(PictureZone, Nothing)
            Dim br As New SolidBrush(Color.FromArgb(128, Color.Blue))
            Dim xPos1 As Integer = XValueToPos(ZoneXValue1)
            Dim xPos2 As Integer = XValueToPos(ZoneXValue2)
            ' The width is right minus left plus one, so equal edges still draw a band. Example:
            ' edges at 100 and 100 give a 1-pixel band.
            g.FillRectangle(br, xPos1, 0, xPos2 - xPos1 + 1, H)
            br.Dispose()
            '####################################
            DrawRejectZone(g)
            '####################################
            g.Dispose()
            PictureZone.Image = PictZone
            PictureZone.Refresh()
            ' This call also hides any open zone text editor and shows the labels again.
            Call UpdateZoneValueIndicator()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Spans the zone over the whole x axis and redraws it. ZoneChanged is not raised here, and the
    ''' double-click handler raises it itself.
    ''' </summary>
    Public Sub ResetZone() Implements ITraceWindow.ResetZone
        ZoneXValue1 = xStart
        ZoneXValue2 = xStop
        DrawZone()
    End Sub


    ''' <summary>
    ''' Keeps the trace and zone layers the same size as the grid, then redraws all three layers
    ''' from the bottom up.
    ''' </summary>
    Private Sub PictGrid_SizeChanged(sender As Object, e As EventArgs) Handles PictureGrid.SizeChanged
        Dim W As Integer = PictureGrid.ClientSize.Width
        Dim H As Integer = PictureGrid.ClientSize.Height
        ' Below 10 px the layers are not resized or redrawn.
        If W < 10 OrElse H < 10 Then
            Exit Sub
        End If
        PictureTrace.Size = PictureGrid.Size
        PictureZone.Size = PictureGrid.Size
        DrawAxis()
        DrawTrace(True)
        DrawZone()

    End Sub

    ''' <summary>
    ''' A left press arms a zone drag. A right press shows the level and x value at the pointer and
    ''' moves the red marker there.
    ''' </summary>
    Private Sub PictureZoneValue_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureZone.MouseDown
        If e.Button = MouseButtons.Left Then
            ' A repeated left press is ignored until the matching release clears MouseOn.
            If MouseOn Then Exit Sub
            MouseOn = True
            MousePosLast = New Point(e.X, e.Y)
        End If
        If e.Button = MouseButtons.Right Then
            ' Without trace data the right-button cursor is ignored.
            If TraceDataValue Is Nothing Then Exit Sub
            Dim x As Double = PosToXValue(e.X)
            ' The index is fractional, and CInt rounds it to the nearest point, with halves going
            ' to the even index. Example: 12.5 selects point 12 and 13.5 selects point 14.
            Dim Index As Double = XValueToIndexValue(x)

            ' The cursor readout only shows when the clicked x lies inside the displayed span. The
            ' fractional index is rounded to the nearest point.
            If x >= xStart And x <= xStop And Index >= 0 And Index < TraceDataValue.Length Then
                Dim Level As Double = TraceDataValue(CInt(Index))
                LabelMarker.Text = "Level " & " " & GetDisplayLevel(Level).ToString("0.00") & UnitStr & "   ,   "
                LabelMarker.Text = LabelMarker.Text & Common.UnitEx.AddSubUnit(x, "0.####") & xUnit
                LabelMarker.Refresh()
                DrawTraceMarker(True, CInt(Index))
            End If
        End If
    End Sub

    ''' <summary>
    ''' While the left button is held, this drags the part chosen by the last hover. Otherwise it
    ''' hit-tests the pointer against the zone edges and sets the cursor. Holding the right button
    ''' also moves the cursor readout.
    ''' </summary>
    Private Sub PictZone_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureZone.MouseMove
        If IsViewZoneValue Then
            Dim LowerPos As Integer = XValueToPos(ZoneXValue1)
            Dim UpperPos As Integer = XValueToPos(ZoneXValue2)
            If MouseOn Then
                ' Delta is measured from the previous handled position, so each step applies only
                ' the new movement.
                Dim Delta As Integer = e.X - MousePosLast.X
                Dim MaxPos As Integer = PictureZone.ClientSize.Width - 1
                Dim NewLowerPos As Integer = LowerPos
                Dim NewUpperPos As Integer = UpperPos
                Dim v As Integer
                Select Case Me.Position
                    Case ITraceWindow.EnumPosition.OnLineL
                        ' Example: edges at 100 and 120 with a step of +30 give a left edge of
                        ' 130. It is pinned to 120, and later steps move the right edge.
                        NewLowerPos += Delta
                        If NewLowerPos < 0 Then NewLowerPos = 0
                        If NewLowerPos > MaxPos Then NewLowerPos = MaxPos
                        ' Dragging the left edge past the right edge pins it there and hands the
                        ' drag to the right edge, so the zone never inverts.
                        v = Math.Min(NewLowerPos, NewUpperPos)
                        If v <> NewLowerPos Then
                            NewLowerPos = v
                            Me.Position = ITraceWindow.EnumPosition.OnLineR
                        End If
                    Case ITraceWindow.EnumPosition.OnLineR
                        NewUpperPos += Delta
                        If NewUpperPos < 0 Then NewUpperPos = 0
                        If NewUpperPos > MaxPos Then NewUpperPos = MaxPos
                        ' Mirror of the left edge. Pushing the right edge below the left one pins
                        ' it there and hands the drag to the left edge.
                        v = Math.Max(NewLowerPos, NewUpperPos)
                        If v <> NewUpperPos Then
                            NewUpperPos = v
                            Me.Position = ITraceWindow.EnumPosition.OnLineL
                        End If
                    Case ITraceWindow.EnumPosition.InsideZone
                        ' Moving the whole zone keeps its pixel width. At either border it is
                        ' clamped to the edge instead of shrinking.
                        If NewLowerPos + Delta < 0 Then
                            NewUpperPos = NewUpperPos - NewLowerPos
                            NewLowerPos = 0
                        ElseIf NewUpperPos + Delta > MaxPos Then
                            ' Example: MaxPos 499, a zone from 450 to 480 and Delta +30 would end
                            ' at 510, so the zone becomes 469 to 499 and keeps its 30-pixel width.
                            NewLowerPos = MaxPos - (NewUpperPos - NewLowerPos)
                            NewUpperPos = MaxPos
                        Else
                            NewLowerPos += Delta
                            NewUpperPos += Delta
                        End If
                    Case Else
                        Exit Sub
                End Select
                ' Only an edge whose pixel position actually changed is written back. This keeps
                ' the other edge's exact value from drifting through a round trip from pixel to
                ' value.
                If NewLowerPos <> LowerPos Then ZoneXValue1 = PosToXValue(NewLowerPos)
                If NewUpperPos <> UpperPos Then ZoneXValue2 = PosToXValue(NewUpperPos)
                ' The peak is searched again in the new zone before the zone itself is redrawn.
                DrawTrace()
                DrawZone()
                ' Each handled drag step becomes the reference for the next one.
                MousePosLast = New Point(e.X, e.Y)
                ' ZoneChanged is raised on every move while dragging, not only on release.
                RaiseEvent ZoneChanged(ZoneIndex1, ZoneIndex2)
            Else
                ' Example: edges at 100 and 300 give a left hit area from 98 to 108, a right hit
                ' area from 292 to 302, and an inside area from 111 to 289.
                Dim P As ITraceWindow.EnumPosition = ITraceWindow.EnumPosition.OutsizeZone
                ' The hit areas are uneven: 2 px outside an edge and MouseTolerance px inside it.
                ' The right-edge test runs second, so it wins where the two overlap on a narrow
                ' zone.
                If e.X >= LowerPos - 2 AndAlso e.X <= LowerPos + MouseTolerance Then
                    P = ITraceWindow.EnumPosition.OnLineL
                    PictureZone.Cursor = Cursors.VSplit
                End If
                If e.X >= UpperPos - MouseTolerance AndAlso e.X <= UpperPos + 2 Then
                    P = ITraceWindow.EnumPosition.OnLineR
                    PictureZone.Cursor = Cursors.VSplit
                End If
                ' The inside area keeps a margin from both edges. In a zone narrower than about
                ' 2×(MouseTolerance+2) px it cannot be grabbed.
                If e.X > LowerPos + MouseTolerance + 2 AndAlso e.X < UpperPos - MouseTolerance - 2 Then
                    P = ITraceWindow.EnumPosition.InsideZone
                    PictureZone.Cursor = Cursors.NoMoveHoriz
                End If
                If P = ITraceWindow.EnumPosition.OutsizeZone Then
                    PictureZone.Cursor = Cursors.Default
                End If
                ' The hover position chosen here decides which part the next left-button drag
                ' moves.
                Position = P
            End If

            ' Moving with the right button held keeps updating the cursor readout and the marker,
            ' as a right press does.
            If e.Button = MouseButtons.Right Then
                If TraceDataValue Is Nothing Then Exit Sub
                Dim x As Double = PosToXValue(e.X)
                Dim Index As Double = XValueToIndexValue(x)

                If x >= xStart And x <= xStop And Index >= 0 And Index < TraceDataValue.Length Then
                    Dim Level As Double = TraceDataValue(CInt(Index))
                    LabelMarker.Text = "Level " & " " & GetDisplayLevel(Level).ToString("0.00") & UnitStr & "   ,   "
                    LabelMarker.Text = LabelMarker.Text & Common.UnitEx.AddSubUnit(x, "0.####") & xUnit
                    LabelMarker.Refresh()
                    DrawTraceMarker(True, CInt(Index))
                End If
            End If
        End If

    End Sub

    Private Sub PictureZoneValue_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureZone.MouseUp
        ' A left release ends the drag, and a release without an armed drag is ignored.
        If e.Button = MouseButtons.Left Then
            If Not MouseOn Then Exit Sub
            MouseOn = False
        End If

        ' Releasing the right button redraws the trace, so the cursor readout is replaced by the
        ' zone peak again.
        If e.Button = MouseButtons.Right Then
            DrawTrace(True)
        End If


    End Sub

    Private Sub PictureZoneValue_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureZone.MouseDoubleClick
        If e.Button = MouseButtons.Left Then
            ' A double-click resets the zone to the full span and redraws the peak within it.
            ResetZone()
            DrawTrace()
            RaiseEvent ZoneChanged(ZoneIndex1, ZoneIndex2)
        End If
    End Sub

    ''' <summary>
    ''' Redraws the grid, the trace with its peak, and the zone, bottom layer first.
    ''' </summary>
    Public Sub ReDraw() Implements ITraceWindow.ReDraw
        DrawAxis()
        DrawTrace(True)
        DrawZone()
    End Sub

    ''' <summary>
    ''' Redraws the grid and the zone but blanks the trace, leaving no marker text.
    ''' </summary>
    Public Sub Clear() Implements ITraceWindow.Clear
        DrawAxis()
        ClearTrace()
        DrawZone()
    End Sub

    ''' <summary>
    ''' Every level shown goes through here, so the reference, scale, peak and cursor readouts share
    ''' one conversion.
    ''' </summary>
    Private Function GetDisplayLevel(ByVal level As Double) As Double
        ' Difference data is shown as it is, and other levels are converted from the instrument
        ' unit to the display unit.
        If IsDiffreceData Then
            Return level
        Else
            Return CDbl(NoiseUnit.ConvertPowerUnit(level, InstUnit.MeasUnit, UnitStr))
        End If
    End Function

    ''' <summary>
    ''' Maps an x value to a pixel column in the zone layer, clamped to 0..width-1. It returns -1
    ''' only when there is no parameter object. Linear example: a span of 100 MHz to 1 GHz, MaxPos
    ''' 499 and x = 550 MHz give 0.5 × 499 = 249.5, which CInt rounds to 250.
    ''' </summary>
    Private Function XValueToPos(ByVal xValue As Double) As Integer
        XValueToPos = -1
        Dim MaxPos As Integer = PictureZone.ClientSize.Width - 1
        If Not SaParamValue Is Nothing Then
            ' An empty or reversed span maps every value to position 0.
            If xStop > xStart Then
                Select Case xValue
                    Case Is <= xStart
                        XValueToPos = 0
                    Case Is >= xStop
                        XValueToPos = MaxPos
                    Case Else
                        If Not IsFreqLogScale Then
                            XValueToPos = CInt(((xValue - xStart) / (xStop - xStart)) * MaxPos)
                        Else
                            XValueToPos = CInt(LogX.XLog(xValue) * MaxPos)
                        End If
                End Select
            End If
            If XValueToPos > MaxPos Then XValueToPos = MaxPos
            If XValueToPos < 0 Then XValueToPos = 0
        End If
    End Function

    ''' <summary>
    ''' Inverse of XValueToPos, without clamping. Linear example: a span of 0 to 0.5 s with MaxPos
    ''' 499 turns pixel 499 into 0.5 s and pixel 0 into 0 s.
    ''' </summary>
    Private Function PosToXValue(ByVal Pos As Integer) As Double
        Dim MaxPos As Integer = PictureZone.ClientSize.Width - 1
        If Not IsFreqLogScale Then
            Return (xStart + ((xStop - xStart) / MaxPos) * Pos)
        Else
            ' On the log axis the pixel is turned into a fraction of the width and mapped back to
            ' a frequency through LogX.
            Return (LogX.XLin(Pos / MaxPos))
        End If
    End Function


    ''' <summary>
    ''' Maps a point index to its x value linearly, also on the log axis, and without clamping.
    ''' Example: 100 MHz to 1 GHz over 1001 points puts index 10 at 109 MHz.
    ''' </summary>
    Private Function IndexValueToXValue(ByVal IndexValue As Double) As Double
        IndexValueToXValue = xStart
        Dim TracePoints As Integer = SaParam.TracePoints
        ' With a single point, every index maps to xStart.
        If TracePoints > 1 Then
            IndexValueToXValue = xStart + ((xStop - xStart) / (TracePoints - 1)) * IndexValue

        End If
    End Function

    ''' <summary>
    ''' Inverse of IndexValueToXValue, linear in x also on the log axis. Example: 550 MHz in a span
    ''' of 100 MHz to 1 GHz over 1001 points gives index 500.
    ''' </summary>
    Private Function XValueToIndexValue(ByVal xValue As Double) As Double
        Dim IndexValue As Double = 0.0
        Dim TracePoints As Integer = SaParam.TracePoints
        If xStop > xStart Then
            IndexValue = ((xValue - xStart) / (xStop - xStart)) * (TracePoints - 1)
        End If

        ' The result is clamped to 0..TracePoints-1. With an empty or reversed span it is always
        ' 0.
        If IndexValue > (TracePoints - 1) Then
            IndexValue = TracePoints - 1
        End If
        If IndexValue < 0.0 Then
            IndexValue = 0.0
        End If
        Return (IndexValue)
    End Function

    ''' <summary>
    ''' Restores the zone readouts. Both editors are hidden, both labels are shown, and the start
    ''' and end are written between brackets.
    ''' </summary>
    Private Sub UpdateZoneValueIndicator()
        TextBoxFreq1.Visible = False
        TextBoxFreq2.Visible = False
        LabelFreq1.Visible = True
        LabelFreq2.Visible = True
        ' The zone edges are shown rounded to 4 significant digits. For example, 123456789 becomes
        ' 123500000 before the unit prefix is applied.
        Dim ZV1 As Double = Double.Parse(ZoneXValue1.ToString("G4"))
        Dim ZV2 As Double = Double.Parse(ZoneXValue2.ToString("G4"))
        LabelFreq1.Text = "[ " & UnitEx.AddSubUnit(ZV1, "0.###") & xUnit
        LabelFreq2.Text = UnitEx.AddSubUnit(ZV2, "0.###") & xUnit & " ]"
        LabelFreq1.Refresh()
        LabelFreq2.Refresh()
    End Sub

    ''' <summary>
    ''' The label is swapped for a text box holding the same rounded value, ready to edit.
    ''' </summary>
    Private Sub LabelFreq1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelFreq1.Click
        ' Running UpdateZoneValueIndicator first closes the other editor, so at most one editor is
        ' open at a time.
        UpdateZoneValueIndicator()
        LabelFreq1.Visible = False
        TextBoxFreq1.Visible = True
        TextBoxFreq1.Focus()
        Dim ZV1 As Double = Double.Parse(ZoneXValue1.ToString("G4"))
        TextBoxFreq1.Text = UnitEx.AddSubUnit(ZV1, "0.### ")
    End Sub

    Private Sub LabelFreq2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelFreq2.Click
        UpdateZoneValueIndicator()
        LabelFreq2.Visible = False
        TextBoxFreq2.Visible = True
        TextBoxFreq2.Focus()
        Dim Zv2 As Double = Double.Parse(ZoneXValue2.ToString("G4"))
        TextBoxFreq2.Text = UnitEx.AddSubUnit(Zv2, "0.### ")
    End Sub

    ''' <summary>
    ''' Applies the typed start on Enter, and other keys are left to the text box. When the zone is
    ''' shown, the DrawZone below calls UpdateZoneValueIndicator, which closes the editor and shows
    ''' the new value.
    ''' </summary>
    Private Sub TextBoxFreq1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBoxFreq1.KeyDown
        If e.KeyCode <> Keys.Enter Then Exit Sub
        Dim s As String = TextBoxFreq1.Text
        ' Val reads the leading number, and the regex strips digits and dots to leave the prefix.
        ' For example, "150 M" gives the value 150 and the prefix "M".
        Dim xValue As Double = UnitEx.ConvertFromValuePrefix(New ValuePrefix With {.value = Val(s),
           .prefix = Text.RegularExpressions.Regex.Replace(s, "\d|[.]", "").Trim})
        ' The typed value is clamped to the displayed span before it is compared with the zone
        ' end.
        If xValue < xStart Then xValue = xStart
        If xValue > xStop Then xValue = xStop
        ' A typed start is accepted only if it lies below the current end. Otherwise the zone is
        ' left unchanged, but it is still redrawn and ZoneChanged is still raised.
        If xValue < ZoneXValue2 Then
            ZoneXValue1 = xValue
        End If
        DrawTrace()
        DrawZone()
        RaiseEvent ZoneChanged(ZoneIndex1, ZoneIndex2)
    End Sub

    Private Sub TextBoxFreq2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBoxFreq2.KeyDown
        If e.KeyCode <> Keys.Enter Then Exit Sub
        Dim s As String = TextBoxFreq2.Text
        ' The typed end is parsed and clamped in the same way as the start.
        Dim xValue As Double = UnitEx.ConvertFromValuePrefix(New ValuePrefix With {.value = Val(s),
           .prefix = Text.RegularExpressions.Regex.Replace(s, "\d|[.]", "").Trim})
        If xValue < xStart Then xValue = xStart
        If xValue > xStop Then xValue = xStop
        ' A typed end is accepted only if it lies above the current start, which mirrors the start
        ' edit.
        If xValue > ZoneXValue1 Then
            ZoneXValue2 = xValue
        End If
        DrawTrace()
        DrawZone()
        RaiseEvent ZoneChanged(ZoneIndex1, ZoneIndex2)
    End Sub

    ''' <summary>
    ''' A click anywhere else closes any open zone text editor by restoring the labels.
    ''' </summary>
    Private Sub PictureZoneOrPanel_Click(sender As Object, e As System.EventArgs) Handles PictureZone.Click, Panel.Click, LabelFreqStart.Click, LabelFreqStop.Click, LabelFreqCenter.Click, LabelMarker.Click, LabelHyphen.Click
        UpdateZoneValueIndicator()
    End Sub

#Region "NBM520Control"

    ''' <summary>
    ''' Fills the single-value layout's unit and title. On Error Resume Next skips any error.
    ''' </summary>
    Private Sub DispSaParamNBM520(ByVal Param As Driver.SaParameter)
        On Error Resume Next
        Dim TracePoints As Integer = SaParam.TracePoints
        ' The single-value layout shows its title and unit only when the trace has exactly one
        ' point.
        If TracePoints <> 1 Then
            Exit Sub
        End If
        LabelUnit.Text = StrUnit
        LabelLevel1.Text = strDataTitle
    End Sub

    ''' <summary>
    ''' Empties the panel and disposes the removed controls. The collection is copied first because
    ''' Clear changes it. One label's font is disposed afterwards, and within one layout all labels
    ''' were given the same font object.
    ''' </summary>
    Private Sub ClearPanelControls()
        Dim OldControls(Panel.Controls.Count - 1) As Control
        Panel.Controls.CopyTo(OldControls, 0)
        Dim OldFont As Font = Nothing
        For Each ctrl As Control In OldControls
            If TypeOf (ctrl) Is Label Then OldFont = ctrl.Font
        Next ctrl
        Panel.Controls.Clear()
        For Each ctrl As Control In OldControls
            ctrl.Dispose()
        Next ctrl
        ' The font is released only when it is not the panel's own font, which the panel keeps
        ' using.
        If OldFont IsNot Nothing AndAlso OldFont IsNot Panel.Font Then OldFont.Dispose()
    End Sub

    Private Sub InitializeComponentNBM520()
        ClearPanelControls()
        Dim TextFont As New Font("MS UI Gothic", 18, FontStyle.Bold, GraphicsUnit.Point, 128)
        LabelUnit = New Label
        PictureGrid = New PictureBox
        PictureTrace = New PictureBox
        PictureZone = New PictureBox
        LabelAttTitle = New Label
        LabelAtt = New Label
        LabelRefTitle = New Label
        LabelRef = New Label
        LabelSwtTitle = New Label
        LabelSwt = New Label
        LabelDetTitle = New Label
        LabelDet = New Label
        LabelRbwTitle = New Label
        LabelRbw = New Label
        LabelVbwTitle = New Label
        LabelVbw = New Label
        LabelCountTitle = New Label
        LabelCount = New Label
        LabelTraceTitle = New Label
        LabelTrace = New Label
        LabelFreqStart = New Label
        LabelFreqStop = New Label
        LabelFreqCenter = New Label
        LabelMarker = New Label
        LabelLevel1 = New Label
        LabelLevel2 = New Label
        LabelLevel3 = New Label
        LabelLevel4 = New Label
        LabelLevel5 = New Label
        LabelLevel6 = New Label

        Panel.SuspendLayout()

        '******************************************************
        'パネルにラベルを追加
        '******************************************************
        Panel.BackColor = Color.Azure

        '******************************************************
        'パネルの列数・列幅・行数・行幅を設定
        '******************************************************

        Panel.ColumnStyles.Clear()
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30))

        Panel.RowStyles.Clear()
        Dim cnt As Integer = 1
        Panel.RowStyles.Add(New RowStyle(SizeType.Percent, CSng(50 - ((cnt) * 5))))
        For index As Integer = 0 To cnt - 1
            Panel.RowStyles.Add(New RowStyle(SizeType.Percent, 10))
        Next
        Panel.RowStyles.Add(New RowStyle(SizeType.Percent, CSng(50 - ((cnt) * 5))))


        '******************************************************
        'パネルにラベルを設定する配置を行う
        '******************************************************
        Panel.Controls.Add(LabelLevel1, 0, 1)
        LabelLevel1.Name = "LabelLevel1"
        LabelLevel1.BorderStyle = BorderStyle.None
        LabelLevel1.ForeColor = Color.Black
        LabelLevel1.TextAlign = ContentAlignment.MiddleRight

        Panel.Controls.Add(LabelLevel2, 1, 1)
        LabelLevel2.Name = "LabelLevel2"
        LabelLevel2.BorderStyle = BorderStyle.FixedSingle
        LabelLevel2.BackColor = Color.White
        LabelLevel2.ForeColor = Color.Black
        LabelLevel2.TextAlign = ContentAlignment.MiddleRight

        Panel.Controls.Add(LabelUnit, 2, 1)
        LabelUnit.Name = "LabelUnit"
        LabelUnit.ForeColor = Color.Black
        LabelUnit.TextAlign = ContentAlignment.MiddleLeft


        For Each ctrl As Control In Panel.Controls
            ctrl.Dock = DockStyle.Fill
            If TypeOf (ctrl) Is Label Then
                ctrl.Margin = New Padding(2, 0, 0, 0)
                ctrl.Font = TextFont
            End If
        Next ctrl

        PanelHorLayout.ResumeLayout()

        Panel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Returns the image that ControlCapture.Capture2 makes of the whole panel, in whichever layout
    ''' the panel currently has.
    ''' </summary>
    Public Function GetImage() As Bitmap Implements ITraceWindow.GetImage
        Return ControlCapture.Capture2(Panel)
    End Function
#End Region

#Region "RejectZone"

    '------------------------------------------------------------------------------------
    '単位変換してはいけないラインを設定する
    '------------------------------------------------------------------------------------
    Public Sub SetRejectInfo(ByVal rejectInfo As RejectTraceInfo) Implements ITraceWindow.SetRejectInfo

        ' Nothing gives an empty RejectTraceInfo. Otherwise a new instance is built from the
        ' argument, so MakeIndexData below works on the window's own object.
        If rejectInfo Is Nothing Then
            RTI = New RejectTraceInfo
        Else
            RTI = New RejectTraceInfo(rejectInfo)
        End If
        ' The reject ranges are turned into indices using the current xStart, xStop and
        ' TracePoints. SaParam must therefore be set before this call, and these values are not
        ' recomputed later.
        RTI.MakeIndexData(xStart, xStop, SaParam.TracePoints)
        DrawTrace()
        DrawZone()
    End Sub

    ''' <summary>
    ''' Lays each reject range over the zone bitmap as a faint white band with alpha 51, converting
    ''' its start and stop frequencies through XValueToPos. Errors are swallowed, and the zone band
    ''' stays as drawn.
    ''' </summary>
    Private Sub DrawRejectZone(ByVal g As Graphics)
        If RTI.RjIdxList.Count = 0 Then Return
        Try
            Dim H As Integer = PictureZone.ClientSize.Height
            Dim br As New SolidBrush(Color.FromArgb(51, Color.White))
            For index As Integer = 0 To RTI.RjIdxList.Count - 1
                Dim xPos1 As Integer = XValueToPos(RTI.RjRngArray(index).StartFreq)
                Dim xPos2 As Integer = XValueToPos(RTI.RjRngArray(index).StopFreq)
                g.FillRectangle(br, xPos1, 0, xPos2 - xPos1 + 1, H)
            Next
            br.Dispose()
        Catch ex As Exception
        End Try
    End Sub

#End Region


#Region "ELT400,THM1176Control"

    ''' <summary>
    ''' Same as DispSaParamNBM520, used by THM1176 and ELT400.
    ''' </summary>
    Private Sub DispSaParamOneData(ByVal Param As Driver.SaParameter)
        On Error Resume Next
        Dim TracePoints As Integer = SaParam.TracePoints
        If TracePoints <> 1 Then
            Exit Sub
        End If
        LabelUnit.Text = StrUnit
        LabelLevel1.Text = strDataTitle
    End Sub

    Private Sub InitializeComponentOneData()
        ClearPanelControls()
        Dim TextFont As New Font("MS UI Gothic", 18, FontStyle.Bold, GraphicsUnit.Point, 128)
        LabelUnit = New Label
        PictureGrid = New PictureBox
        PictureTrace = New PictureBox
        PictureZone = New PictureBox
        LabelAttTitle = New Label
        LabelAtt = New Label
        LabelRefTitle = New Label
        LabelRef = New Label
        LabelSwtTitle = New Label
        LabelSwt = New Label
        LabelDetTitle = New Label
        LabelDet = New Label
        LabelRbwTitle = New Label
        LabelRbw = New Label
        LabelVbwTitle = New Label
        LabelVbw = New Label
        LabelCountTitle = New Label
        LabelCount = New Label
        LabelTraceTitle = New Label
        LabelTrace = New Label
        LabelFreqStart = New Label
        LabelFreqStop = New Label
        LabelFreqCenter = New Label
        LabelMarker = New Label
        LabelLevel1 = New Label
        LabelLevel2 = New Label
        LabelLevel3 = New Label
        LabelLevel4 = New Label
        LabelLevel5 = New Label
        LabelLevel6 = New Label

        Panel.SuspendLayout()

        '******************************************************
        'パネルにラベルを追加
        '******************************************************
        Panel.BackColor = Color.Azure

        '******************************************************
        'パネルの列数・列幅・行数・行幅を設定
        '******************************************************

        Panel.ColumnStyles.Clear()
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30))

        Panel.RowStyles.Clear()

        Dim cnt As Integer = 1
        Panel.RowStyles.Add(New RowStyle(SizeType.Percent, CSng(50 - ((cnt) * 5))))
        For index As Integer = 0 To cnt - 1
            Panel.RowStyles.Add(New RowStyle(SizeType.Percent, 10))
        Next
        Panel.RowStyles.Add(New RowStyle(SizeType.Percent, CSng(50 - ((cnt) * 5))))

        '******************************************************
        'パネルにラベルを設定する配置を行う
        '******************************************************
        Panel.Controls.Add(LabelLevel1, 0, 1)
        LabelLevel1.Name = "LabelLevel1"
        LabelLevel1.BorderStyle = BorderStyle.None
        LabelLevel1.ForeColor = Color.Black
        LabelLevel1.TextAlign = ContentAlignment.MiddleRight

        Panel.Controls.Add(LabelLevel2, 1, 1)
        LabelLevel2.Name = "LabelLevel2"
        LabelLevel2.BorderStyle = BorderStyle.FixedSingle
        LabelLevel2.BackColor = Color.White
        LabelLevel2.ForeColor = Color.Black
        LabelLevel2.TextAlign = ContentAlignment.MiddleRight

        Panel.Controls.Add(LabelUnit, 2, 1)
        LabelUnit.Name = "LabelUnit"
        LabelUnit.ForeColor = Color.Black
        LabelUnit.TextAlign = ContentAlignment.MiddleLeft


        For Each ctrl As Control In Panel.Controls
            ctrl.Dock = DockStyle.Fill
            If TypeOf (ctrl) Is Label Then
                ctrl.Margin = New Padding(2, 0, 0, 0)
                ctrl.Font = TextFont
            End If
        Next ctrl

        PanelHorLayout.ResumeLayout()

        Panel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' THM1176 reading: the first value goes through the THM conversion into StrUnit before
    ''' rounding.
    ''' </summary>
    Private Sub DrawTraceOneData()
        Dim Unit As String = ""
        Dim Result As Double = NoiseUnit.ConvertUnitTHM(TraceDataValue(0), InstUnit.MeasUnit, StrUnit)
        LabelLevel2.Text = UnitEx.RoundValueWithoutSubStr(Result, 4, Unit)
        LabelUnit.Text = Unit & StrUnit
    End Sub

#End Region

    ''' <summary>
    ''' Write-only. It updates strDataTitle and LabelLevel1 at once, in whichever layout is active.
    ''' </summary>
    Public WriteOnly Property DataTitle As String Implements ITraceWindow.DataTitle
        Set(value As String)
            strDataTitle = value

            ' In the single-value layouts, LabelLevel1 is used as the reading's title.
            LabelLevel1.Text = strDataTitle
        End Set
    End Property

    Public Property DispTrace As Boolean() = New Boolean(3) {} Implements ITraceWindow.DispTrace

    Public Property LevelMax As Double Implements ITraceWindow.LevelMax

    Public Property LevelMin As Double Implements ITraceWindow.LevelMin

    Public Property ColorGrid As Color = Color.SkyBlue Implements ITraceWindow.ColorGrid

    Public Property ColorS As System.Drawing.Color = Color.Yellow Implements ITraceWindow.ColorS

    Public Property ColorSpec As Color = Color.Red Implements ITraceWindow.ColorSpec

    Public Property ColorWaku As Color = Color.SkyBlue Implements ITraceWindow.ColorWaku

    Public Property ColorX As Color = Color.Chartreuse Implements ITraceWindow.ColorX

    Public Property ColorY As Color = Color.LemonChiffon Implements ITraceWindow.ColorY

    Public Property ColorZ As Color = Color.LightPink Implements ITraceWindow.ColorZ

    Public Property ColorZone As Color = Color.RoyalBlue Implements ITraceWindow.ColorZone

    Public Property SpecLine As List(Of PointF) Implements ITraceWindow.SpecLine

    Public Property TraceDataS As Double() Implements ITraceWindow.TraceDataS

    Public Property TraceDataX As Double() Implements ITraceWindow.TraceDataX

    Public Property TraceDataY As Double() Implements ITraceWindow.TraceDataY

    Public Property TraceDataZ As Double() Implements ITraceWindow.TraceDataZ

    Public Sub DispEltCond(ByVal Mode As String, ByVal Det As String, ByVal LCut As String, ByVal Range As String) Implements ITraceWindow.DispEltCond

    End Sub

    ''' <summary>
    ''' Peak of Trace within the current zone, with rejected points skipped. It returns
    ''' Double.MinValue when there is no data or no qualifying point, and the index is not returned.
    ''' </summary>
    Public Function GetPeakValue(ByRef Trace() As Double) As Double

        'ZONEポインタ設定
        Dim PeakValue As Double = Double.MinValue
        Dim PeakIndex As Integer = -1

        If Trace Is Nothing Then Return PeakValue
        If Trace.Length = 0 Then Return PeakValue

        PeakValue = GetTracePeakEx(Trace, ZoneIndex1, ZoneIndex2, PeakIndex)

        Return PeakValue
    End Function

    ''' <summary>
    ''' With a Nothing or empty Trace, the ByRef outputs keep their incoming values.
    ''' </summary>
    Public Sub GetPeakForResult(ByVal Trace() As Double, ByRef PeakLevel As Double, ByRef xValue As Double)

        If Trace Is Nothing Then Exit Sub
        If Trace.Length < 1 Then Exit Sub

        ' Unlike GetPeakValue, this searches the whole trace and ignores the zone.
        Dim ZoneIndex1 As Integer = 0
        Dim ZoneIndex2 As Integer = Trace.Length - 1

        Dim PeakIndex As Integer = -1

        PeakLevel = GetTracePeakEx(Trace, ZoneIndex1, ZoneIndex2, PeakIndex)

        ' When no peak is found, PeakIndex is -1, so the x value is extrapolated one step below
        ' xStart.
        xValue = IndexValueToXValue(PeakIndex)
    End Sub

    ''' <summary>
    ''' MultiMarkerTraceを表示させる
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowMultipleMarkerWindow()

        ' The window field is Shared, so all trace windows open and feed the same window.
        Dim mWin As MultiMarkerSpectrumWindow = multiMarkerWindow

        ' A new window is made when none exists or the last one was closed.
        If mWin Is Nothing OrElse mWin.IsDisposed Then
            Dim fm As FormMain = FormMain.MyInstance
            Dim mw As New MultiMarkerSpectrumWindow With {
                .Icon = fm.Icon}
            mw.Text = String.Format("{0} Multiple Marker Window", Application.ProductName)
            mw.MaximumTraces = 1
            mw.Background = True
            mw.IsLogScale = Me.IsFreqLogScale
            mw.InitialDirectory = ApplicationInfo.SystemFolder

            ' The shared field is set before the parameter and trace are pushed, because both go
            ' through MultiMarkerWindowAccesser, which reads this field.
            multiMarkerWindow = mw

            Call SetParameterToMultiMarkerWindow(SaParam)
            Call SetSpectrumToMultiMarkerWindow(Me.TraceData)

            mWin = multiMarkerWindow
            mWin.YUnit = Me.StrUnit
            mWin.Show(fm)
        ElseIf mWin.Background Then
            If Not mWin.Visible Then
                mWin.IsLogScale = Me.IsFreqLogScale
                mWin.YUnit = Me.StrUnit
                mWin.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' This walks up the parents to the nearest TabPage and returns its text, or an empty string
    ''' when there is none.
    ''' </summary>
    Private Function GetTabPageName(ByVal source As Control) As String
        Dim c As Control = source
        Do While c IsNot Nothing
            Dim parent As Control = c.Parent
            If parent Is Nothing Then
                Exit Do
            End If
            If TypeOf parent Is TabPage Then
                Return DirectCast(parent, TabPage).Text
            End If
            c = parent
        Loop
        Return String.Empty
    End Function

    ''' <summary>
    ''' This returns Nothing when no live window exists. The action runs only on a live window.
    ''' </summary>
    Private Function MultiMarkerWindowAccesser(Optional ByVal action As Action(Of MultiMarkerSpectrumWindow) = Nothing) As MultiMarkerSpectrumWindow

        Dim mWin As MultiMarkerSpectrumWindow = multiMarkerWindow
        Dim result As MultiMarkerSpectrumWindow = Nothing

        If mWin Is Nothing Then Return result

        ' A window closed by the user is forgotten here, so the next show creates a new one.
        If mWin.IsDisposed Then
            multiMarkerWindow = Nothing
            Return result
        End If

        If action IsNot Nothing Then
            action(mWin)
        End If

        result = mWin

        Return result

    End Function

    ''' <summary>
    ''' The parameters are converted through the adapter on each call, and only a live window
    ''' receives them.
    ''' </summary>
    Private Sub SetParameterToMultiMarkerWindow(ByVal value As Driver.SaParameter)
        If value IsNot Nothing Then
            MultiMarkerWindowAccesser(Sub(obj) obj.Graph.Param = SpectrumAnalyzerInterfacesAdapter.SpectrumAnalyzerParameter.Convert(value))
        End If
    End Sub

    Private Sub SetSpectrumToMultiMarkerWindow(ByVal value As Double())
        ' Called from the TraceData setter and when the window is first made.
        Dim spParam As TraceParam = SpectrumAnalyzerInterfacesAdapter.SpectrumAnalyzerParameter.CreateTraceParam(Me.SaParam, value)
        ' Nothing is pushed when no trace parameter can be built from the current settings and
        ' data.
        If spParam Is Nothing Then Return

        ' The null-conditional operator yields Nothing here when no live window exists.
        Dim g As TraceGraph = MultiMarkerWindowAccesser()?.Graph
        If g Is Nothing Then Return
        ' The graph is cleared before the add, so it keeps exactly one trace, matching
        ' MaximumTraces = 1.
        g.Clear()
        g.Add(spParam)
        g.Refresh()
        g.RaiseMarkerChanged()
    End Sub

End Class
