' Draws a four-channel field trace (X, Y, Z and total) against frequency on three stacked picture
' boxes: a grid bitmap, a trace bitmap and a shaded zone overlay, and the zone overlay is the
' layer that takes mouse input. Setting SaParam turns the span and input-range indexes into the
' frequency range, the decade scale on the y axis and the default zone, and ReDraw then repaints
' the axis, zone, trace and labels in that order. Trace data is one flat array of four consecutive
' blocks of xDataPoints samples, and the coordinate helpers map between sample index, frequency
' and pixel using the shared display-range fields. The mouse handlers follow the Cursor or Zone
' mode label: they move a readout cursor or drag the zone edges, and they raise ZoneChanged with
' clamped indexes. Option Compare Text makes the unit checks and the MultiObjFunc keys ignore
' case.
Option Compare Text

Imports System.Text.RegularExpressions
Imports Plugin.Common

Public Class TraceWindowNardaEHP50F
    Implements ITraceWindow

#Region "Types"
    ''' <summary>
    ''' Where the pointer sits relative to the zone. The hover hit-test in
    ''' PictureTrace_MouseMove_ZoneAdjust sets it, and MouseDown reads it to decide which edge the
    ''' drag offset is measured from.
    ''' </summary>
    Private Enum EnumPosition
        OutsizeZone = 0
        OnLineL
        OnLineR
        InsideZone
    End Enum

    ''' <summary>
    ''' Mouse behaviour chosen by LabelOpeMode_Click. In Non mode, mouse moves only update the
    ''' coordinate readout.
    ''' </summary>
    Private Enum MouseOpeMode
        Non = 0
        Cursor
        Zone
    End Enum
#End Region

#Region "Private Constants and Vars"
    ' Chart ソースコード開始

#Region "ITraceWindow"
    Public Event ZoneChanged(zoneStart As Integer, zoneEnd As Integer) Implements ITraceWindow.ZoneChanged

    Public Property IsDiffreceData As Boolean = False Implements ITraceWindow.IsDiffreceData

    ''' <summary>
    ''' Returns the unit that yUnitSet chose. UnitStr reads it to build the peak and cursor labels.
    ''' </summary>
    Public Property StrUnit As String Implements ITraceWindow.StrUnit
        Get
            Return yUnit
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty parameter set. The keys "Span", "Input/Range", "yUnitE" and "yUnitM" are
    ''' read from it here, in yUnitSet and in ExportTraceCsv.
    ''' </summary>
    Private SaParamValue As New Plugin.Driver.SaParameter
    Public Property SaParam As Plugin.Driver.SaParameter Implements ITraceWindow.SaParam
        Get
            Return SaParamValue
        End Get
        Set(value As Plugin.Driver.SaParameter)
            SaParamValue = value

            ' A non-zero length converts to True. An empty parameter array leaves every range,
            ' zone and label unchanged.
            If SaParamValue.DefParamVal.Length Then
                ' Both values are indexes. They select label text from the SpanArray and
                ' InputRangeArray tables, and Span also selects the stop frequency from the local
                ' table below.
                Dim Span As Integer = CInt(SaParamValue.DefParamValue("Span"))
                Dim InputRange As Integer = CInt(SaParamValue.DefParamValue("Input/Range"))
                LabelSpan.Text = "Span " & ClassNardaEHP50F.SpanArray(Span)
                LabelInputRange.Text = ClassNardaEHP50F.InputRangeArray(InputRange)

                ' The span index picks the stop frequency, for example index 3 gives xStop = 1000
                ' Hz. An index outside 0..7 throws here before any state is redrawn.
                Dim SpanValue As Double() = {100, 200, 500, 1000, 2000, 10000, 100000, 400000}
                xStart = 0
                xStop = SpanValue(Span)
                xUnit = "Hz"

                yUnitSet()

                ' The default zone starts at 1.2 % of the stop frequency, for example xStop 1000
                ' gives xZoneStart 12. For the two smallest spans (100 or 200 Hz) the start is
                ' fixed at 1 instead.
                xZoneStart = (xStop * 1.2) / 100

                If xStop <= 200 Then xZoneStart = 1

                ' The zone first covers xZoneStart..xStop. ResetZone and GetPeakForResult use
                ' these same default bounds.
                ZoneXValue1 = xZoneStart
                ZoneXValue2 = xStop

                ' Samples per axis. GetAxisValue expects the trace array to hold four blocks of
                ' this length, 1652 values in all.
                xDataPoints = 413

                ' The visible range starts as the whole data range. A middle-button double click
                ' restores it to this.
                xDispStart = xStart
                xDispStop = xStop

                'Update
                If xLogScale = True Then xDispStart = xStop / 100
                ' With log scale on, the display start has just been moved to xStop/100, because
                ' Log10 of a zero start is undefined. ReDraw repaints everything with the new
                ' range, and ResetCursors then clears both cursors, which are in the old units.
                ReDraw()
                ResetCursors()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Chooses the y unit and the decade window from the input-range index. Indexes 0 and 1 give
    ''' the electric unit (V/m by default) and 2 and 3 give the magnetic unit (T by default). yTop
    ''' comes from the table and yRange is fixed at 8 decades. A non-empty setUnit replaces the
    ''' chosen unit. For example, inputRange 2 gives yTop −3, so the grid runs from 10^−3 down to
    ''' 10^−11 T.
    ''' </summary>
    Private Sub yUnitSet(Optional setUnit As String = "")
        ' The guard needs a non-empty parameter array. Without one, the unit and scale keep their
        ' previous values and nothing is redrawn.
        If (SaParamValue IsNot Nothing) AndAlso (SaParamValue.DefParamVal.Length) Then
            Dim strYunit As String() = {"V/m", "V/m", "T", "T"}
            Dim yTopTbl As Integer() = {4, 6, -3, -1}

            Dim inputRange As Integer = CInt(SaParamValue.DefParamValue("Input/Range"))

            Dim e_strng As String = SaParamValue.DefParamValue("yUnitE")
            If e_strng = "" Then e_strng = "V/m"
            Dim m_strng As String = SaParamValue.DefParamValue("yUnitM")
            If m_strng = "" Then m_strng = "T"

            If inputRange <= 1 Then
                yUnit = e_strng
            Else
                yUnit = m_strng
            End If
            yRange = 8
            ' inputRange must be 0..3 because the unit and top tables have four entries.
            yTop = yTopTbl(inputRange)
            If setUnit <> "" Then yUnit = setUnit
            LabelUnit.Text = yUnit
            ' GetAxisValue divides by μ0 ≈ 1.2566e-6 when the unit is A/m, which raises magnitudes
            ' by about six decades. The top of the scale is lifted by the same amount, so
            ' inputRange 2 then spans 10^3 down to 10^−5.
            If yUnit = "A/m" Then yTop += 6

            ReDraw()
        End If
    End Sub

    ''' <summary>
    ''' Setting this only stores the array reference. Callers must call DrawTrace or ReDraw to show
    ''' new data.
    ''' </summary>
    Public Property TraceData As Double() Implements ITraceWindow.TraceData
        Get
            Return TraceDataValue
        End Get
        Set(value As Double())
            TraceDataValue = value
        End Set
    End Property

    ''' <summary>
    ''' Rounds the zone's left frequency up to the next sample so the first index lies inside the
    ''' zone, then clamps it to 0..xDataPoints−1. Example: xStop 1000, 413 points and ZoneXValue1 12
    ''' give 12/1000·412 = 4.944, which becomes 5. Before SaParam sets xDataPoints the clamps still
    ''' return 0.
    ''' </summary>
    Public Property ZoneIndex1 As Integer Implements ITraceWindow.ZoneIndex1
        Get
            Dim zone1 As New Integer
            zone1 = -1
            If SaParamValue Is Nothing Then Return zone1

            Dim xDataPoints As Integer = Me.xDataPoints
            zone1 = CInt(Math.Ceiling(XValueToIndexValue(ZoneXValue1)))

            If zone1 > (xDataPoints - 1) Then zone1 = xDataPoints - 1
            If zone1 < 0 Then zone1 = 0
            Return zone1
        End Get
        Set(value As Integer)
            ' Converts a sample index back to a frequency. It neither redraws nor raises
            ' ZoneChanged.
            ZoneXValue1 = IndexValueToXValue(value)
        End Set
    End Property

    Public Property ZoneIndex2 As Integer Implements ITraceWindow.ZoneIndex2
        Get
            Dim zone2 As New Integer
            zone2 = -1
            If SaParamValue Is Nothing Then Return zone2

            Dim xDataPoints As Integer = Me.xDataPoints
            ' Rounds down so the last index stays inside the zone. With the right edge at xStop
            ' this gives exactly xDataPoints−1, for example 412.
            zone2 = CInt(Math.Floor(XValueToIndexValue(ZoneXValue2)))
            If zone2 > (xDataPoints - 1) Then zone2 = xDataPoints - 1
            If zone2 < 0 Then zone2 = 0
            Return zone2
        End Get
        Set(value As Integer)
            ZoneXValue2 = IndexValueToXValue(value)
        End Set
    End Property

    ''' <summary>
    ''' When False, DrawZone returns without repainting and zone dragging is ignored, but the last
    ''' overlay image stays on screen.
    ''' </summary>
    Private IsViewZoneValue As Boolean = True
    Public Property IsViewZone As Boolean Implements ITraceWindow.IsViewZone
        Get
            Return IsViewZoneValue
        End Get
        Set(value As Boolean)
            IsViewZoneValue = value
        End Set
    End Property

    Private IsFreqLogScaleValue As Boolean
    Public Property IsFreqLogScale As Boolean Implements ITraceWindow.IsFreqLogScale
        Get
            Return IsFreqLogScaleValue
        End Get
        Set(value As Boolean)
            IsFreqLogScaleValue = value
        End Set
    End Property

#End Region

#Region "Public members"
    ''' <summary>
    ''' Flat layout: the X, Y, Z and Total blocks each hold xDataPoints samples, and the element for
    ''' axis a and sample n is at a·xDataPoints + n.
    ''' </summary>
    Private TraceDataValue As Double() = New Double() {}
    ''' <summary>
    ''' Stays 0 until SaParam is set. The index/frequency converters fall back to xStart or 0 when
    ''' it is below 2.
    ''' </summary>
    Private xDataPoints As Integer = 0

    ''' <summary>
    ''' yTop is the log10 exponent of the top grid line, and yRange is the number of decades from
    ''' top to bottom.
    ''' </summary>
    Private yTop As Double = 0
    Private yRange As Double = 100
    Private yUnit As String
    ''' <summary>
    ''' xStart and xStop bound the data, while xDispStart and xDispStop bound what is visible. All
    ''' pixel mapping uses the display pair.
    ''' </summary>
    Private xStart As Double = 0
    Private xStop As Double = 1
    Private xUnit As String = ""

    Private xDispStart As Double
    Private xDispStop As Double
    Private xLogScale As Boolean = False
    ''' <summary>
    ''' xZoneStart is the default left zone edge. ZoneXValue1 and ZoneXValue2 are the current zone
    ''' edges in frequency units, not indexes.
    ''' </summary>
    Private xZoneStart As Double
    Private ZoneXValue1 As Double
    Private ZoneXValue2 As Double

    ''' <summary>
    ''' One colour per axis in the order X, Y, Z, Total. Both the check-box text and the trace lines
    ''' use it, so the legend matches the lines.
    ''' </summary>
    Private ReadOnly AxesColor(3) As Color
    ''' <summary>
    ''' These boxes are created in the constructor. PictureTop refers to the same object as
    ''' PictureZone, the topmost layer, and its Handles clauses receive the mouse events.
    ''' </summary>
    Private WithEvents PictureZone As PictureBox = Nothing
    Private WithEvents PictureTrace As PictureBox = Nothing
    Private WithEvents PictureTop As PictureBox = Nothing

    Private CursorEnabled As Boolean = False
    ''' <summary>
    ''' Double.MinValue means no cursor. XValueToPos then returns −1 and DrawCursors skips the line.
    ''' </summary>
    Private Cursor1XValue As Double
    Private Cursor2XValue As Double
    ''' <summary>
    ''' 0 means no cursor is grabbed, and 1 or 2 names the cursor that a left drag moves. Hovering
    ''' in cursor mode sets it to 1, and leaving the chart sets it back to 0.
    ''' </summary>
    Private SelectCursorNo As Integer = 0

    Private MouseMode As MouseOpeMode = MouseOpeMode.Non
    Private MouseOnLeft As Boolean = False
    Private MouseOnMiddle As Boolean = False
    Private MousePosLast As Point
    ''' <summary>
    ''' Pixel offset between the pointer and the grabbed zone edge, captured on MouseDown. It is
    ''' kept during the drag so the edge does not jump under the pointer.
    ''' </summary>
    Private MouseDistance As Integer
    ''' <summary>
    ''' −1 when the last hover was not over a zone edge or inside the zone. Otherwise it holds the
    ''' zone id found by the scan.
    ''' </summary>
    Private MouseZoneNo As Integer = -1
    Private MouseZonePos As EnumPosition
    ''' <summary>
    ''' Number of pixels on the inner side of a zone edge that still count as being on the edge.
    ''' </summary>
    Private Const MouseTolerance As Integer = 8

    ''' <summary>
    ''' With 0, the zone scan loops run once, for zone 0 only.
    ''' </summary>
    Private ReadOnly ZoneMax As Integer = 0
    Private FlgZoom As Boolean = False

    Private ReadOnly Property UnitStr As String
        Get
            Return StrUnit
        End Get
    End Property
#End Region
#End Region

    ''' <summary>
    ''' Empties the host panel and makes it a single cell, but does not add this control to it. The
    ''' caller does that.
    ''' </summary>
    Public Sub New(ByVal LayoutPanel As TableLayoutPanel)
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        Me.Font = New Font("MS UI Gothic", 9.0F, FontStyle.Regular, GraphicsUnit.Point, CType(128, Byte))
        LayoutPanel.Controls.Clear()
        LayoutPanel.ColumnCount = 1
        LayoutPanel.RowCount = 1
        Me.Dock = DockStyle.Fill
        Me.BackColor = Color.Black

        ' Restyles only direct children, plus one level inside each TableLayoutPanel and
        ' PanelHorLayout. Deeper controls keep their designer colours.
        For Each ctrl As Control In Me.Controls
            If Not TypeOf ctrl Is TextBox Then ctrl.BackColor = Color.Transparent
            If TypeOf ctrl Is Label Then ctrl.ForeColor = Color.White
            If TypeOf ctrl Is CheckBox Then ctrl.ForeColor = Color.White
            If TypeOf ctrl Is TableLayoutPanel Then
                For Each child As Control In ctrl.Controls
                    child.Dock = DockStyle.Fill
                    child.BackColor = Color.Transparent
                    If TypeOf child Is Label Then
                        child.Margin = New Padding(2, 0, 0, 0)
                        child.ForeColor = Color.White
                    End If
                Next
            End If
            If ctrl Is PanelHorLayout Then
                For Each child As Control In ctrl.Controls
                    If Not TypeOf child Is TextBox Then child.BackColor = Color.Transparent
                    If TypeOf child Is Label Then
                        child.ForeColor = Color.LightBlue
                        CType(child, Label).BorderStyle = BorderStyle.None
                    End If
                Next
            End If
        Next

        ' Layering: PictureTrace is a child of PictureGrid and PictureZone is a child of
        ' PictureTrace. With transparent backgrounds, each lower layer's image shows through the
        ' one above it. All three share PictureGrid's size, and PictGrid_SizeChanged keeps them in
        ' step.
        PictureZone = New PictureBox
        PictureTrace = New PictureBox
        PictureZone.BackColor = Color.Transparent
        PictureTrace.BackColor = Color.Transparent
        PictureTrace.Parent = PictureGrid
        PictureZone.Parent = PictureTrace
        ' Assigning the WithEvents field PictureTop attaches all its Handles PictureTop.* handlers
        ' to the zone overlay.
        PictureTop = PictureZone
        PictureTrace.Location = New Point(0, 0)
        PictureZone.Location = New Point(0, 0)
        PictureTrace.Size = PictureGrid.Size
        PictureZone.Size = PictureGrid.Size

        LabelCursor1.Visible = True

        AxesColor(0) = Color.LightGreen
        AxesColor(1) = Color.LightBlue
        AxesColor(2) = Color.LightPink
        AxesColor(3) = Color.Yellow
        CheckBoxX.ForeColor = AxesColor(0)
        CheckBoxY.ForeColor = AxesColor(1)
        CheckBoxZ.ForeColor = AxesColor(2)
        CheckBoxTotal.ForeColor = AxesColor(3)
    End Sub

#Region "Public methods"
    ''' <summary>
    ''' Only refreshes the axis and frequency labels. It does not re-read SaParam.
    ''' </summary>
    Public Sub DispSaParam() Implements ITraceWindow.DispSaParam
        DispAxisInfo()
    End Sub

    Private Sub DispSaParam(ByVal Param As Plugin.Driver.SaParameter)
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets the remaining labels update even if one formatting call fails.
    ''' Level label k shows 10^(yTop−(k−1)), and the first label is left blank. For example, yTop 4
    ''' gives 10^3 on LabelLevel2 and 10^−4 on LabelLevel9, one label per horizontal grid line.
    ''' </summary>
    Private Sub DispAxisInfo()
        On Error Resume Next
        LabelUnit.Text = yUnit

        Dim d = 1.0R
        LabelLevel1.Text = ""
        LabelLevel2.Text = UnitEx.AddSubUnit(10 ^ (yTop - d * (1)), "")
        LabelLevel3.Text = UnitEx.AddSubUnit(10 ^ (yTop - d * (2)), "")
        LabelLevel4.Text = UnitEx.AddSubUnit(10 ^ (yTop - d * (3)), "")
        LabelLevel5.Text = UnitEx.AddSubUnit(10 ^ (yTop - d * (4)), "")
        LabelLevel6.Text = UnitEx.AddSubUnit(10 ^ (yTop - d * (5)), "")
        LabelLevel7.Text = UnitEx.AddSubUnit(10 ^ (yTop - d * (6)), "")
        LabelLevel8.Text = UnitEx.AddSubUnit(10 ^ (yTop - d * (7)), "")
        LabelLevel9.Text = UnitEx.AddSubUnit(10 ^ (yTop - d * (8)), "")

        ' These labels show the visible range, so they change with log scale and zoom while the
        ' data range stays the same.
        LabelFreqStart.Text = UnitEx.AddSubUnit(xDispStart, "") & xUnit
        LabelFreqStop.Text = UnitEx.AddSubUnit(xDispStop, "") & xUnit
    End Sub
#End Region

#Region "Graph area processing"

    ''' <summary>
    ''' Repaints the grid into a new bitmap the size of PictureGrid. It draws a solid border, dotted
    ''' vertical lines at each tenth of the data range placed through the display mapping, and
    ''' dotted horizontal lines, one per decade.
    ''' </summary>
    Public Sub DrawAxis() Implements ITraceWindow.DrawAxis
        Dim w, h As Integer
        Dim PicSize As Size = PictureGrid.ClientSize
        w = PicSize.Width
        h = PicSize.Height

        Dim newImage As Image = New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(newImage)

        BitmapEx.SetImage(PictureGrid, Nothing)

        Dim pgrid1 As New Pen(Color.LightGray, 1.0F)
        pgrid1.DashStyle = Drawing2D.DashStyle.Solid
        pgrid1.Alignment = Drawing2D.PenAlignment.Inset

        Dim pgrid2 As New Pen(Color.LightGray, 1.0F)
        pgrid2.DashStyle = Drawing2D.DashStyle.Dot
        pgrid2.Alignment = Drawing2D.PenAlignment.Center

        g.DrawRectangle(pgrid1, New Rectangle(0, 0, w - 1, h - 1))

        Dim f As Double = 0
        ' f steps 0, 0.1, … so the line positions follow xStart..xStop. Under log scale or zoom
        ' they are mapped non-uniformly, and any line outside the visible range lands off the
        ' bitmap.
        Do
            Dim frq As Double = xStart + (xStop - xStart) * (f)
            Dim pos As Integer = XValueToPos(frq)
            g.DrawLine(pgrid2, pos, 0, pos, h - 1)
            f = f + 0.1
        Loop While f <= 1.0

        For lineNo = 1 To yRange - 1
            Dim pos As Integer = CInt((h - 1) * lineNo / yRange)
            g.DrawLine(pgrid2, 0, pos, w - 1, pos)
        Next
        pgrid2.Dispose()
        pgrid1.Dispose()

        g.Dispose()

        PictureGrid.Image = newImage
        PictureGrid.Refresh()

    End Sub

    ''' <summary>
    ''' Drops the trace data. In cursor mode the trace layer is redrawn so the cursor line and label
    ''' stay visible. In other modes the trace image is disposed and removed. The peak and pointer
    ''' readouts are blanked either way.
    ''' </summary>
    Public Sub ClearTrace() Implements ITraceWindow.ClearTrace
        If IsNothing(TraceDataValue) = False Then
            TraceDataValue = Nothing
        End If

        If MouseMode = MouseOpeMode.Cursor Then
            DrawTrace()
        Else
            If Not IsNothing(PictureTrace.Image) Then
                PictureTrace.Image.Dispose()
                PictureTrace.Image = Nothing
            End If
        End If
        LabelPtMarker.Text = ""
        LabelPtMarker.Refresh()
        LabelMarker.Text = ""
        LabelMarker.Refresh()
    End Sub

    ''' <summary>
    ''' Builds a fresh bitmap in layers: peak marker first so the traces cover it, then the cursor
    ''' line, then the trace lines. The second DrawMeasuredValues call repeats the peak search and
    ''' refreshes the label. Any exception is swallowed, so a failed draw simply leaves the layer as
    ''' it was at the failure.
    ''' </summary>
    Public Sub DrawTrace(Optional ByVal DispPeak As Boolean = True) Implements ITraceWindow.DrawTrace
        If PictureTrace Is Nothing Then Exit Sub

        Try
            Dim w As Integer = PictureTrace.ClientSize.Width
            Dim h As Integer = PictureTrace.ClientSize.Height
            Dim newImage As Image = New Bitmap(w, h)
            BitmapEx.SetImage(PictureTrace, Nothing)

            If CheckBoxMeasureData.Checked = True Then
                DrawMeasuredValues(newImage, True, False)
            End If
            DrawCursors(newImage)

            DrawTraceLine(newImage)

            If CheckBoxMeasureData.Checked = True Then
                DrawMeasuredValues(newImage, False, True)
            End If


            PictureTrace.Image = newImage
            PictureTrace.Refresh()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' For each checked axis, draws a polyline with one point per sample. x comes from the sample's
    ''' frequency and y from log10 of its value. The array must hold (axis+1)·xDataPoints values; a
    ''' shorter one throws, the Catch swallows it, and the axes already drawn remain.
    ''' </summary>
    Private Sub DrawTraceLine(Bmp As Image)
        If TraceDataValue Is Nothing Then Exit Sub
        If TraceDataValue.Length < 1 Then Exit Sub

        Try
            Dim w As Integer = Bmp.Width
            Dim h As Integer = Bmp.Height
            Dim g As Graphics = Graphics.FromImage(Bmp)

            Dim CheckBoxEnabled() As Boolean = {CheckBoxX.Checked, CheckBoxY.Checked, CheckBoxZ.Checked, CheckBoxTotal.Checked}
            Dim AxesColor() As Color = Me.AxesColor

            For axis = 0 To 3
                If CheckBoxEnabled(axis) = True Then
                    Dim pen As New Pen(AxesColor(axis), 1.0F)
                    pen.DashStyle = Drawing2D.DashStyle.Solid
                    pen.Alignment = Drawing2D.PenAlignment.Center

                    Dim xy(xDataPoints - 1) As PointF

                    For no = 0 To xDataPoints - 1
                        Dim xValue = IndexValueToXValue(no)
                        xy(no).X = XValueToPos(xValue)
                        Dim yValue = GetAxisValue(TraceDataValue, axis, no)
                        Dim yValueLog As Double
                        ' Non-positive values have no logarithm, so they are pinned to the bottom
                        ' of the scale, for example exponent −4 when yTop is 4 and yRange is 8.
                        yValueLog = yTop - yRange
                        If yValue > 0 Then yValueLog = Math.Log10(yValue)
                        ' YValueToPos turns the exponent into a pixel. A value of 10 with yTop 4
                        ' and h 401 lands at (4−1)/8·400 = 150.
                        xy(no).Y = YValueToPos(yValueLog)
                    Next

                    g.DrawLines(pen, xy)
                    pen.Dispose()

                End If
            Next

            g.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds the peak of the checked axes within the zone and writes its level and frequency to
    ''' LabelMarker. When DispMarker is set, it also draws a red vertical line at the peak with
    ''' 5-pixel-wide tabs at the top and bottom.
    ''' </summary>
    Private Sub DrawMeasuredValues(ByVal Bmp As Image, ByVal DispMarker As Boolean, ByVal DispValues As Boolean)
        If TraceDataValue Is Nothing Then Exit Sub
        If TraceDataValue.Length < 1 Then Exit Sub

        ' If no axis is checked, GetPeak leaves these start values unchanged. The marker is then
        ' skipped because n = −1 fails the range test below.
        Dim PeakLevel As Double = Double.MinValue
        Dim IndexPeak As Integer = -1
        GetPeak(TraceDataValue, PeakLevel, IndexPeak)
        Dim xPeak As Double = IndexValueToXValue(IndexPeak)

        LabelMarker.Visible = True
        LabelMarker.Text = "Peak Level  " & _
            UnitEx.AddSubUnit(PeakLevel, "0.##") & UnitStr & "  ,  " & _
            UnitEx.AddSubUnit(xPeak, "0.##") & xUnit
        LabelMarker.Refresh()

        Try
            Dim w As Integer = Bmp.Width
            Dim h As Integer = Bmp.Height
            Dim g As Graphics = Graphics.FromImage(Bmp)

            If DispMarker Then
                'Marker display of Peak
                Dim n As Integer = IndexPeak
                If n >= 0 And n < TraceDataValue.Length Then
                    Dim pen As New Pen(Color.Red, 1.0F)
                    pen.DashStyle = Drawing2D.DashStyle.Solid
                    pen.Alignment = Drawing2D.PenAlignment.Center
                    Dim xValue = IndexValueToXValue(n)
                    Dim p As Single = XValueToPos(xValue)
                    g.DrawLine(pen, p, 0, p, h - 1)
                    ' c from −2 to 2 draws five adjacent columns, making a tab 5 px wide and 6
                    ' rows high at each end of the line.
                    For c = -2 To 2
                        g.DrawLine(pen, p - c, 0, p - c, 5)
                        g.DrawLine(pen, p - c, h - 1 - 5, p - c, h - 1)
                    Next
                    pen.Dispose()
                End If
            End If

            g.Dispose()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Draws cursor 1 as a magenta line and sets LabelCursor1. In cursor mode the label reads
    ''' "(Level ---)" until a level is found, and in other modes it is blank. The level is the
    ''' largest value among the checked axes at the sample nearest the cursor; CInt rounds half to
    ''' even, so 500 Hz on a 1000 Hz, 413-point span gives index 206.
    ''' </summary>
    Public Sub DrawCursors(Bmp As Image)
        Try
            Dim h As Integer = Bmp.Height
            Dim g As Graphics = Graphics.FromImage(Bmp)


            Dim LabelText = ""
            If CursorEnabled = True Then
                LabelText = "(Level  ---)"
            End If
            ' Double.MinValue is the value ResetCursors assigns when no cursor is placed.
            If Cursor1XValue <> Double.MinValue Then
                Dim xValue = Cursor1XValue
                Dim index As Integer = CInt(XValueToIndexValue(xValue))
                If (index >= 0) And (index < xDataPoints) AndAlso TraceDataValue IsNot Nothing Then
                    Dim CheckBoxEnabled() As Boolean = {CheckBoxX.Checked, CheckBoxY.Checked, CheckBoxZ.Checked, CheckBoxTotal.Checked}

                    Dim axisLevelMax As Double = Double.MinValue
                    For axis = 0 To 3
                        If CheckBoxEnabled(axis) = True Then
                            Dim Level = GetAxisValue(TraceDataValue, axis, index)
                            If Level > axisLevelMax Then axisLevelMax = Level
                        End If
                    Next

                    ' The maximum stays at Double.MinValue when no axis is checked, in which case
                    ' the placeholder text is kept.
                    If axisLevelMax > Double.MinValue Then
                        LabelText = "(Level  " & _
                        UnitEx.AddSubUnit(axisLevelMax, "0.##") & UnitStr & "  ,  " & _
                        UnitEx.AddSubUnit(xValue, "0.##") & xUnit & ")"
                    End If
                End If

                Dim p As Integer = XValueToPos(Cursor1XValue)

                Dim pen As New Pen(Color.Magenta, 1.0F)
                pen.DashStyle = Drawing2D.DashStyle.Solid
                pen.Alignment = Drawing2D.PenAlignment.Center
                g.DrawLine(pen, p, 0, p, h - 1)

                pen.Dispose()
            End If
            LabelCursor1.Text = LabelText
            LabelCursor1.Refresh()

            g.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the whole overlay with a 100-alpha tint, then paints the zone rectangle fully
    ''' transparent so the zone looks clear and the area outside it looks shaded. SourceCopy is
    ''' required because blending a transparent brush with SourceOver would leave the tint in place.
    ''' </summary>
    Public Sub DrawZone() Implements ITraceWindow.DrawZone
        If Me.IsViewZoneValue = False Then Exit Sub

        Try
            Dim w As Integer   'PictureZone Area
            Dim h As Integer

            Dim PicSize As Size = PictureZone.ClientSize
            w = PicSize.Width
            h = PicSize.Height

            Dim newImage As Image = New Bitmap(w, h)
            Dim g As Graphics = Graphics.FromImage(newImage)
            g.CompositingMode = Drawing2D.CompositingMode.SourceCopy

            BitmapEx.SetImage(PictureZone, Nothing)

            Dim brush As New SolidBrush(Color.FromArgb(100, Color.AliceBlue))
            g.FillRectangle(brush, 0, 0, w, h)
            brush.Dispose()


            Dim brush2 As New SolidBrush(Color.Transparent)
            Dim p1 As Integer = XValueToPos(ZoneXValue1)
            ' This is a width, not a right edge: both edge columns are included. For example,
            ' edges at 10 and 300 give a width of 291.
            Dim p2 As Integer = XValueToPos(ZoneXValue2) - p1 + 1

            g.FillRectangle(brush2, p1, 0, p2, h)

            brush2.Dispose()

            g.Dispose()

            PictureZone.Image = newImage
            PictureZone.Refresh()

            ' Refreshing the indicator also hides both frequency text boxes, which ends any edit
            ' in progress.
            UpdateZoneValueIndicator()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Restores the default zone and redraws, but does not raise ZoneChanged.
    ''' </summary>
    Public Sub ResetZone() Implements ITraceWindow.ResetZone
        ZoneXValue1 = xZoneStart
        ZoneXValue2 = xStop

        DrawZone()
        DrawTrace()
    End Sub
    ''' <summary>
    ''' Sets both cursors back to the no-cursor sentinel and redraws, which also resets the cursor
    ''' label.
    ''' </summary>
    Private Sub ResetCursors()
        Cursor1XValue = Double.MinValue
        Cursor2XValue = Double.MinValue
        DrawTrace()
    End Sub

    ''' <summary>
    ''' Keeps the overlay boxes the same size as the grid and repaints all layers. It does nothing
    ''' before the constructor creates the boxes and nothing while either client dimension is below
    ''' 10 px.
    ''' </summary>
    Private Sub PictGrid_SizeChanged(sender As Object, e As EventArgs) Handles PictureGrid.SizeChanged
        If PictureZone Is Nothing Then Exit Sub
        If PictureTrace Is Nothing Then Exit Sub

        Dim w As Integer = PictureGrid.ClientSize.Width
        Dim h As Integer = PictureGrid.ClientSize.Height
        If w < 10 Or h < 10 Then Exit Sub

        PictureTrace.Size = PictureGrid.Size
        PictureZone.Size = PictureGrid.Size

        DrawAxis()
        DrawZone()
        DrawTrace()
    End Sub

    ''' <summary>
    ''' In zone mode, records how far the pointer is from the grabbed edge; for a drag inside the
    ''' zone that is the left edge, so the zone moves while keeping its width. In cursor mode the
    ''' press is passed to the cursor handler with the left button down, which moves the hovered
    ''' cursor to the click.
    ''' </summary>
    Private Sub PictureTop_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureTop.MouseDown
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                MouseOnLeft = True

                If MouseMode = MouseOpeMode.Zone Then
                    If MouseZoneNo >= 0 Then
                        Dim p1 As Integer = XValueToPos(ZoneXValue1)
                        Dim p2 As Integer = XValueToPos(ZoneXValue2)
                        Select Case MouseZonePos
                            Case EnumPosition.OnLineL
                                MouseDistance = p1 - e.X
                            Case EnumPosition.OnLineR
                                MouseDistance = p2 - e.X
                            Case EnumPosition.InsideZone
                                MouseDistance = p1 - e.X
                        End Select
                    End If
                End If

                If MouseMode = MouseOpeMode.Cursor Then
                    PictureTop_MouseMove_CursorMode(sender, e)
                End If

            End If

            If e.Button = Windows.Forms.MouseButtons.Middle Then
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Updates the pointer readout. X is a frequency through the display mapping, while Y is the
    ''' log10 exponent from PosToYValue rather than a linear level, so the top row shows yTop.
    ''' </summary>
    Private Sub PictureTop_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureTop.MouseMove
        Try
            Dim XValue = PosToXValue(e.X)
            Dim YValue = PosToYValue(e.Y)

            LabelPtMarker.Text = String.Format("X : {0:0.0}Hz,  Y : {1:0.000}", XValue, YValue)
            LabelPtMarker.Refresh()

            ' Focus is taken only when neither frequency text box is open, so moving over the
            ' chart does not pull focus out of an edit.
            If TextBoxFreq1.Visible = False And TextBoxFreq2.Visible = False Then
                If PictureTop.Focused = False Then PictureTop.Focus()
            End If

            If MouseOnMiddle = True Then
                PictureTop_MouseMove_DispShift(sender, e)
                Return
            End If
            Select Case MouseMode
                Case MouseOpeMode.Cursor
                    PictureTop_MouseMove_CursorMode(sender, e)
                Case MouseOpeMode.Zone
                    PictureTrace_MouseMove_ZoneAdjust(sender, e)
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Releasing the left button ends a zone drag, because the next move goes back to hover
    ''' hit-testing. Releasing the middle button restores the arrow pointer.
    ''' </summary>
    Private Sub PictureTop_MouseUp(sender As Object, e As MouseEventArgs) Handles PictureTop.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            MouseOnLeft = False
        End If

        If e.Button = Windows.Forms.MouseButtons.Middle Then
            MouseOnMiddle = False
            sender.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' A left double click resets cursors or the zone, depending on the mode. A middle double click
    ''' restores the full data range as the visible range.
    ''' </summary>
    Private Sub PictureTop_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles PictureTop.MouseDoubleClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Select Case MouseMode
                Case MouseOpeMode.Cursor
                    ResetCursors()
                Case MouseOpeMode.Zone
                    ResetZone()
            End Select
        End If

        If e.Button = Windows.Forms.MouseButtons.Middle Then
            FlgZoom = False
            xDispStart = xStart
            xDispStop = xStop
            ReDraw()
        End If
    End Sub

    ''' <summary>
    ''' Clears the readout, deselects the cursor so a later left drag does not move it, redraws, and
    ''' returns focus to the grid unless a frequency box is being edited.
    ''' </summary>
    Private Sub PictureTop_MouseLeave(sender As Object, e As System.EventArgs) Handles PictureTop.MouseLeave
        LabelPtMarker.Text = ""

        SelectCursorNo = 0

        DrawTrace()

        PictureTop.Cursor = Cursors.Default
        If TextBoxFreq1.Visible = False And TextBoxFreq2.Visible = False Then
            PictureGrid.Select()
        End If
    End Sub

    ''' <summary>
    ''' Works in two phases. While the left button is held over a grabbed edge or zone, the edge or
    ''' zone follows the pointer, clamped to the pixels of the data range. Otherwise the pointer is
    ''' hit-tested against the zone to set MouseZonePos and the pointer shape.
    ''' </summary>
    Private Sub PictureTrace_MouseMove_ZoneAdjust(sender As Object, e As MouseEventArgs)
        If IsViewZoneValue = False Then Exit Sub

        If MouseOnLeft Then
            If MouseZoneNo >= 0 Then
                Dim p1Orig As Integer = XValueToPos(ZoneXValue1)
                Dim p2Orig As Integer = XValueToPos(ZoneXValue2)

                Dim p1New As Integer = p1Orig
                Dim p2New As Integer = p2Orig


                ' These limits are the pixel positions of the full data range. Under zoom they can
                ' lie outside the visible bitmap.
                Dim posXLimitL As Integer = XValueToPos(xStart)
                Dim posXLimitR As Integer = XValueToPos(xStop)

                'Software Limit
                Select Case MouseZonePos
                    Case EnumPosition.OnLineL
                        p1New = e.X + MouseDistance
                        If p1New < posXLimitL Then p1New = posXLimitL
                        If p1New > posXLimitR Then p1New = posXLimitR
                        ' The left edge cannot pass the right edge. When it reaches it, the grab
                        ' becomes the right edge and the following moves drive that edge instead.
                        If p1New > p2New Then
                            p1New = p2New
                            MouseZonePos = EnumPosition.OnLineR
                        End If

                    Case EnumPosition.OnLineR
                        p2New = e.X + MouseDistance
                        If p2New < posXLimitL Then p2New = posXLimitL
                        If p2New > posXLimitR Then p2New = posXLimitR
                        If p2New < p1New Then
                            p2New = p1New
                            MouseZonePos = EnumPosition.OnLineL
                        End If

                    Case EnumPosition.InsideZone
                        p1New = e.X + MouseDistance
                        ' Moving the whole zone keeps its pixel width and shifts it back inside
                        ' the limits. Example: limits 0..400, width 100, and a pointer that would
                        ' give p1New −20 result in 0..100.
                        p2New = p1New + (p2Orig - p1Orig)
                        If p1New < posXLimitL Then
                            p2New = posXLimitL + (p2New - p1New)
                            p1New = posXLimitL
                        End If
                        If p2New > posXLimitR Then
                            p1New = posXLimitR - (p2New - p1New)
                            p2New = posXLimitR
                        End If

                End Select


                'Update Zone with software limit
                If p1New <> p1Orig Then ZoneXValue1 = PosToXValue(p1New)
                ' Only edges that moved are converted back from pixels, so an untouched edge keeps
                ' its exact frequency instead of a pixel-rounded one.
                If p2New <> p2Orig Then ZoneXValue2 = PosToXValue(p2New)

                ' Redraws and notifies only when an edge moved. Listeners receive the clamped
                ' sample indexes, not frequencies.
                If (p1New <> p1Orig) Or (p2New <> p2Orig) Then
                    DrawZone()
                    DrawTrace()
                    RaiseEvent ZoneChanged(ZoneIndex1, ZoneIndex2)
                End If

            End If
        Else  'Mouse on left Up
            ' Each edge counts from 2 px outside it to MouseTolerance px inside it, and the left
            ' edge is tested first. Example with edges at 100 and 300: 98..108 is the left edge,
            ' 292..302 is the right edge and 111..289 is inside; 109, 110, 290 and 291 count as
            ' outside.
            Dim ZonePos As EnumPosition = EnumPosition.OutsizeZone
            MouseZoneNo = -1 'Reset
            For zoneId = ZoneMax To 0 Step -1
                Dim p1 As Integer = XValueToPos(ZoneXValue1)
                Dim p2 As Integer = XValueToPos(ZoneXValue2)

                If (e.X >= (p1 - 2)) AndAlso (e.X <= (p1 + MouseTolerance)) Then
                    ZonePos = EnumPosition.OnLineL
                    MouseZoneNo = zoneId
                    Exit For
                ElseIf (e.X >= (p2 - MouseTolerance)) AndAlso (e.X <= (p2 + 2)) Then
                    ZonePos = EnumPosition.OnLineR
                    MouseZoneNo = zoneId
                    Exit For
                End If
            Next

            If MouseZoneNo = -1 Then
                For zoneId = ZoneMax To 0 Step -1
                    Dim p1 As Integer = XValueToPos(ZoneXValue1)
                    Dim p2 As Integer = XValueToPos(ZoneXValue2)

                    If (e.X > (p1 + MouseTolerance + 2)) AndAlso (e.X < (p2 - MouseTolerance - 2)) Then
                        ZonePos = EnumPosition.InsideZone
                        MouseZoneNo = zoneId
                        Exit For
                    End If
                Next
            End If

            ' MouseDown reads this value to choose which edge the drag offset is measured from.
            MouseZonePos = ZonePos

            Select Case MouseZonePos
                Case EnumPosition.OnLineL, EnumPosition.OnLineR
                    sender.Cursor = Cursors.VSplit
                Case EnumPosition.InsideZone
                    sender.Cursor = Cursors.SizeWE
                Case EnumPosition.OutsizeZone
                    sender.Cursor = Cursors.Default
            End Select
        End If 'Mouse on Left Down/Up

    End Sub

    ''' <summary>
    ''' With no button held, hovering selects cursor 1 and shows a cross. With the left button held,
    ''' the selected cursor jumps to the pointer clamped to 0..w−1; after MouseLeave cleared the
    ''' selection, the drag only shows the default pointer. The trace is redrawn every time so the
    ''' cursor line and level label follow.
    ''' </summary>
    Private Sub PictureTop_MouseMove_CursorMode(sender As Object, e As MouseEventArgs)
        Dim w As Integer
        w = sender.ClientSize.Width

        Dim cursorShape As System.Windows.Forms.Cursor = Cursors.VSplit

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If SelectCursorNo = 0 Then
                cursorShape = Cursors.Default
            Else
                Dim x As Integer = e.X
                If x < 0 Then x = 0
                If x > w - 1 Then x = w - 1

                Select Case SelectCursorNo
                    Case 1
                        Cursor1XValue = PosToXValue(x)
                    Case 2
                        Cursor2XValue = PosToXValue(x)
                End Select
            End If
        Else
            SelectCursorNo = 1
            cursorShape = Cursors.Cross
        End If

        sender.Cursor = cursorShape

        DrawTrace()
    End Sub


    Private Sub PictureTop_MouseMove_DispShift(sender As Object, e As MouseEventArgs)

    End Sub

    Private Sub PictureTop_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PictureTop.MouseWheel
    End Sub

    ''' <summary>
    ''' Repaints the grid, zone and trace layers, then the labels. Each layer is independent, so
    ''' this order only decides when each one appears.
    ''' </summary>
    Public Sub ReDraw() Implements ITraceWindow.ReDraw
        DrawAxis()
        DrawZone()
        DrawTrace()
        DispAxisInfo()
    End Sub

    ''' <summary>
    ''' Like ReDraw, but it discards the trace data and does not refresh the axis labels.
    ''' </summary>
    Public Sub Clear() Implements ITraceWindow.Clear
        DrawAxis()
        DrawZone()
        ClearTrace()
    End Sub

#Region "Coordinate convert"
    ''' <summary>
    ''' Linear interpolation of the display range onto pixels 0..w−1, done in log10 space when log
    ''' scale is on. It returns −1 for the cursor sentinel, for non-positive values in log mode, or
    ''' when the display range is empty. Results are not clamped. Example: display 0..1000 and w 401
    ''' put 250 at 100; log display 10..1000 puts 100 at 200.
    ''' </summary>
    Private Function XValueToPos(ByVal xValue As Double) As Integer
        Dim p = -1
        Dim w As Integer = PictureTop.ClientSize.Width

        If xValue = Double.MinValue Then Return p
        If xLogScale = True Then
            If xValue <= 0 Then Return p
        End If

        'Log
        Dim xStartDisp As Double = xDispStart
        Dim xStopDisp As Double = xDispStop
        If xLogScale = True Then
            xValue = System.Math.Log10(xValue)
            xStartDisp = System.Math.Log10(xStartDisp)
            xStopDisp = System.Math.Log10(xStopDisp)
        End If

        ' The guard compares the linear display bounds, before any logarithm is applied.
        If xDispStop > xDispStart Then
            p = CInt(((xValue - xStartDisp) / (xStopDisp - xStartDisp)) * (w - 1))
        End If

        Return p
    End Function

    ''' <summary>
    ''' Inverse of XValueToPos. Example: display 0..1000, w 401 and pos 100 give 250; in log mode
    ''' the value is interpolated as an exponent and then raised to the power of 10.
    ''' </summary>
    Private Function PosToXValue(ByVal Pos As Integer) As Double
        Dim w As Integer = PictureTop.ClientSize.Width
        Dim v As Double
        Dim xStartDisp As Double = xDispStart
        Dim xStopDisp As Double = xDispStop

        If xLogScale = True Then
            xStartDisp = System.Math.Log10(xStartDisp)
            xStopDisp = System.Math.Log10(xStopDisp)
        End If

        v = xStartDisp + ((xStopDisp - xStartDisp) / (w - 1)) * Pos

        If xLogScale = True Then v = 10 ^ v

        Return v
    End Function

    ''' <summary>
    ''' Maps a log10 exponent to a pixel row: yTop goes to 0 and yTop−yRange goes to h−1. It returns
    ''' a Double so the polylines keep sub-pixel precision.
    ''' </summary>
    Private Function YValueToPos(ByVal yValue As Double) As Double
        Dim p As Double = -1
        If yRange = 0 Then Return p
        Dim h As Integer = PictureTop.ClientSize.Height
        p = ((yTop - yValue) / yRange) * (h - 1)
        Return p
    End Function

    ''' <summary>
    ''' Samples are evenly spaced from xStart to xStop inclusive. With 1000 Hz and 413 points the
    ''' step is 1000/412 ≈ 2.427 Hz, so index 3 is about 7.28 Hz. With fewer than 2 points every
    ''' index maps to xStart.
    ''' </summary>
    Private Function IndexValueToXValue(ByVal IndexValue As Double) As Double
        Dim p As Double
        Dim n As Integer = xDataPoints
        p = xStart
        If n > 1 Then
            p = xStart + ((xStop - xStart) / (n - 1)) * IndexValue
        End If
        Return p
    End Function

    ''' <summary>
    ''' Returns a fractional, unclamped index, which callers round and clamp. It returns 0 when
    ''' there are fewer than 2 points or the data range is empty.
    ''' </summary>
    Private Function XValueToIndexValue(ByVal xValue As Double) As Double
        Dim IndexValue As Double
        Dim n As Integer = xDataPoints
        IndexValue = 0
        If (n > 1) AndAlso (xStop > xStart) Then
            IndexValue = ((xValue - xStart) / (xStop - xStart)) * (n - 1)
        End If
        Return IndexValue
    End Function


    ''' <summary>
    ''' Inverse of YValueToPos and it returns an exponent. The height is held at 2 or more so the
    ''' divisor never reaches zero.
    ''' </summary>
    Private Function PosToYValue(ByVal Pos As Integer) As Double
        Dim h As Integer = PictureTop.ClientSize.Height
        If h < 2 Then h = 2
        Return yTop - (Pos / (h - 1)) * yRange
    End Function
#End Region

#Region "ZoneValues Indicator setting"
    ''' <summary>
    ''' Shows the zone edges as labels and hides the edit boxes. Formatting with G4 and parsing back
    ''' rounds each edge to four significant digits before display, for example 12.3456 becomes
    ''' 12.35.
    ''' </summary>
    Private Sub UpdateZoneValueIndicator()
        TextBoxFreq1.Visible = False
        TextBoxFreq2.Visible = False

        LabelFreq1.Visible = True
        LabelFreq2.Visible = True

        Dim freq1 As Double = Double.Parse(ZoneXValue1.ToString("G4"))
        Dim freq2 As Double = Double.Parse(ZoneXValue2.ToString("G4"))

        LabelFreq1.Text = "[ " & UnitEx.AddSubUnit(freq1, "0.###") & xUnit
        LabelFreq2.Text = UnitEx.AddSubUnit(freq2, "0.###") & xUnit & " ]"

        LabelFreq1.Refresh()
        LabelFreq2.Refresh()

    End Sub

    ''' <summary>
    ''' Closes any open editor through the indicator refresh, then swaps this label for its text
    ''' box, pre-filled with the rounded left edge.
    ''' </summary>
    Private Sub LabelFreq1_Click(sender As System.Object, e As System.EventArgs) Handles LabelFreq1.Click
        Call UpdateZoneValueIndicator()

        LabelFreq1.Visible = False
        TextBoxFreq1.Visible = True

        TextBoxFreq1.Focus()

        Dim freq1 As Double = Double.Parse(ZoneXValue1.ToString("G4"))
        TextBoxFreq1.Text = UnitEx.AddSubUnit(freq1, "0.### ")
    End Sub

    Private Sub LabelFreq2_Click(sender As System.Object, e As System.EventArgs) Handles LabelFreq2.Click
        Call UpdateZoneValueIndicator()

        LabelFreq2.Visible = False
        TextBoxFreq2.Visible = True

        TextBoxFreq2.Focus()

        Dim freq2 As Double = Double.Parse(ZoneXValue2.ToString("G4"))
        TextBoxFreq2.Text = UnitEx.AddSubUnit(freq2, "0.### ")
    End Sub

    ''' <summary>
    ''' On Enter, Val reads the leading number and the prefix is the text left after digits and dots
    ''' are removed, so "12.5 k" gives 12.5 and "k". The result is clamped to the data range and
    ''' accepted only if it stays left of the right edge. DrawZone then closes the editor, and
    ''' ZoneChanged is raised even when the value was rejected.
    ''' </summary>
    Private Sub TextBoxFreq1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBoxFreq1.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            Dim str As String = TextBoxFreq1.Text
            Dim freq1 As Double
            freq1 = UnitEx.ConvertFromValuePrefix(New ValuePrefix With {.value = Val(str), .prefix = Regex.Replace(str, "\d|[.]", "").Trim()})
            If freq1 < xStart Then freq1 = xStart
            If freq1 > xStop Then freq1 = xStop
            If freq1 < ZoneXValue2 Then
                ZoneXValue1 = freq1
            End If

            DrawTrace()
            DrawZone()
            RaiseEvent ZoneChanged(ZoneIndex1, ZoneIndex2)
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the left-edge editor: the value is accepted only if it stays right of the left
    ''' edge.
    ''' </summary>
    Private Sub TextBoxFreq2_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBoxFreq2.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            Dim str As String = TextBoxFreq2.Text
            Dim freq2 As Double
            freq2 = UnitEx.ConvertFromValuePrefix(New ValuePrefix With {.value = Val(str), .prefix = Regex.Replace(str, "\d|[.]", "").Trim()})
            If freq2 < xStart Then freq2 = xStart
            If freq2 > xStop Then freq2 = xStop
            If freq2 > ZoneXValue1 Then
                ZoneXValue2 = freq2
            End If

            DrawTrace()
            DrawZone()
            RaiseEvent ZoneChanged(ZoneIndex1, ZoneIndex2)
        End If
    End Sub

    ''' <summary>
    ''' Clicking elsewhere restores the labels and closes any open editor without applying its text.
    ''' </summary>
    Private Sub PictureZoneOrPanel_Click(sender As System.Object, e As System.EventArgs) Handles MyBase.Click, PictureTop.Click, _
LabelMarker.Click, LabelFreqStart.Click, LabelFreqStop.Click, LabelHyphen.Click
        Call UpdateZoneValueIndicator()
    End Sub
#End Region
#End Region

    Public Function GetImage() As Bitmap Implements ITraceWindow.GetImage
        Return ControlCapture.Capture2(Me)
    End Function

    Public Sub SetRejectInfo(rti As RejectTraceInfo) Implements ITraceWindow.SetRejectInfo
    End Sub

    Public WriteOnly Property DataTitle As String Implements ITraceWindow.DataTitle
        Set(value As String)

        End Set
    End Property

    Public Property DispTrace() As Boolean() = New Boolean(3) {} Implements ITraceWindow.DispTrace

    Public Property LevelMin As Double Implements ITraceWindow.LevelMin

    Public Property LevelMax As Double Implements ITraceWindow.LevelMax

    Public Property ColorX As Color = Color.Chartreuse Implements ITraceWindow.ColorX

    Public Property ColorY As Color = Color.LemonChiffon Implements ITraceWindow.ColorY

    Public Property ColorZ As Color = Color.LightPink Implements ITraceWindow.ColorZ

    Public Property ColorS As Color = Color.Yellow Implements ITraceWindow.ColorS

    Public Property ColorZone As Color = Color.RoyalBlue Implements ITraceWindow.ColorZone

    Public Property ColorSpec As Color = Color.Red Implements ITraceWindow.ColorSpec

    Public Property ColorGrid As Color = Color.SkyBlue Implements ITraceWindow.ColorGrid

    Public Property ColorWaku As Color = Color.SkyBlue Implements ITraceWindow.ColorWaku

    Public Property SpecLine As System.Collections.Generic.List(Of PointF) Implements ITraceWindow.SpecLine

    Public Property TraceDataX As Double() Implements ITraceWindow.TraceDataX

    Public Property TraceDataY As Double() Implements ITraceWindow.TraceDataY

    Public Property TraceDataZ As Double() Implements ITraceWindow.TraceDataZ

    Public Property TraceDataS As Double() Implements ITraceWindow.TraceDataS

    Public Sub DispEltCond(Mode As String, Det As String, LCut As String, Range As String) Implements ITraceWindow.DispEltCond

    End Sub

    ''' <summary>
    ''' DrawTrace draws the peak marker only while this is checked. DrawMeasuredValues makes the
    ''' label visible again whenever it runs.
    ''' </summary>
    Private Sub CheckBoxMeasureData_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxMeasureData.CheckedChanged
        LabelMarker.Visible = CheckBoxMeasureData.Checked

        DrawTrace()
    End Sub

    ''' <summary>
    ''' Both labels are reset to white first, and then the active mode is highlighted in aqua.
    ''' Clicking the active mode's label turns it off; clicking the other label switches to that
    ''' mode. Leaving cursor mode through its own label clears both cursors.
    ''' </summary>
    Private Sub LabelOpeMode_Click(sender As Object, e As EventArgs) Handles LabelZone.Click, LabelCursor.Click
        LabelCursor.ForeColor = Color.White
        LabelZone.ForeColor = Color.White

        If (sender Is LabelCursor) Then
            If MouseMode = MouseOpeMode.Cursor Then
                MouseMode = MouseOpeMode.Non
                CursorEnabled = False
                ResetCursors()
            Else
                MouseMode = MouseOpeMode.Cursor
                CursorEnabled = True
                LabelCursor.ForeColor = Color.Aqua
            End If
            DrawTrace()
        End If

        If (sender Is LabelZone) Then
            If MouseMode = MouseOpeMode.Zone Then
                MouseMode = MouseOpeMode.Non
            Else
                MouseMode = MouseOpeMode.Zone
                LabelZone.ForeColor = Color.Aqua
            End If
        End If
    End Sub

#Region "Analysis"
    ''' <summary>
    ''' Reads sample no of the given axis from the flat array, for example axis 2 and sample 10 with
    ''' 413 points gives element 836. When the unit is A/m the value is divided by μ0 = 4π·10^−7, so
    ''' 1e-6 T becomes about 0.796 A/m.
    ''' </summary>
    Private Function GetAxisValue(ByVal Trace As Double(), ByVal axis As Integer, ByVal no As Integer) As Double
        Dim n As Integer = axis * xDataPoints + no
        Dim value As Double
        value = Trace(n)
        If (yUnit = "A/m") Then
            Dim miu As Double = 4 * System.Math.PI * (10 ^ -7)
            value = value / miu
        End If
        Return value
    End Function

    ''' <summary>
    ''' Scans the checked axes in the order X, Y, Z, Total over Index1..Index2 inclusive, which
    ''' defaults to the current zone. The first strict maximum wins. Samples below index 3 are
    ''' skipped, which are the same rows ExportTraceCsv writes as N/A. With no checked axis or an
    ''' empty range it returns Double.MinValue and −1, and with a null or empty trace the ByRef
    ''' outputs are left untouched.
    ''' </summary>
    Private Sub GetPeak(ByVal Trace As Double(), ByRef PeakLevel As Double, ByRef IndexPeak As Integer, Optional ByVal Index1 As Integer = -1, Optional ByVal Index2 As Integer = -1)
        If Trace Is Nothing Then Exit Sub
        If Trace.Length < 1 Then Exit Sub
        If Index1 = -1 Then Index1 = ZoneIndex1
        If Index2 = -1 Then Index2 = ZoneIndex2

        Dim CheckBoxEnabled() As Boolean = {CheckBoxX.Checked, CheckBoxY.Checked, CheckBoxZ.Checked, CheckBoxTotal.Checked}

        Dim LevelMax As Double = Double.MinValue
        Dim IndexMax As Integer = -1
        For axis = 0 To 3
            If CheckBoxEnabled(axis) = True Then
                For index = Index1 To Index2
                    If index >= 3 Then
                        Dim Level = GetAxisValue(Trace, axis, index)
                        If Level > LevelMax Then LevelMax = Level : IndexMax = index
                    End If
                Next
            End If
        Next

        PeakLevel = LevelMax
        IndexPeak = IndexMax
    End Sub

    ''' <summary>
    ''' These handlers are wired to Click rather than CheckedChanged, so a Checked change made in
    ''' code, as in CopyDisplaySetting, neither redraws nor notifies. A user click redraws and
    ''' re-raises ZoneChanged so listeners recompute with the new axis selection.
    ''' </summary>
    Private Sub CheckBoxX_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxX.Click
        DrawTrace()
        RaiseEvent ZoneChanged(ZoneIndex1, ZoneIndex2)
    End Sub

    Private Sub CheckBoxY_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxY.Click
        DrawTrace()
        RaiseEvent ZoneChanged(ZoneIndex1, ZoneIndex2)
    End Sub

    Private Sub CheckBoxZ_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxZ.Click
        DrawTrace()
        RaiseEvent ZoneChanged(ZoneIndex1, ZoneIndex2)
    End Sub

    Private Sub CheckBoxTotal_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxTotal.Click
        DrawTrace()
        RaiseEvent ZoneChanged(ZoneIndex1, ZoneIndex2)
    End Sub

    ''' <summary>
    ''' Log scale shows two decades below the stop frequency, for example 10..1000 for a 1000 Hz
    ''' span. Turning it off restores xStart but keeps the current xDispStop.
    ''' </summary>
    Private Sub CheckBoxXLogScale_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxXLogScale.CheckedChanged
        Me.xLogScale = CheckBoxXLogScale.Checked

        If Me.xLogScale = True Then
            xDispStart = xStop / 100
        Else
            xDispStart = xStart
        End If
        ReDraw()
    End Sub

    ''' <summary>
    ''' Returns axis settings by key. Select Case follows Option Compare Text, so the keys match
    ''' regardless of case. An unknown key returns Nothing.
    ''' </summary>
    Public Function MultiObjFunc(ByVal strArg As String, Optional ByVal objArg As Object = Nothing) As Object
        Dim objResult As Object
        Select Case strArg
            Case "xStart"
                objResult = xStart
            Case "xStop"
                objResult = xStop
            Case "xUnit"
                objResult = xUnit
            Case "yUnit"
                objResult = yUnit
            Case "xStartTitle"
                objResult = "xStart"
            Case "xStopTitle"
                objResult = "xStop"
            Case Else
                objResult = Nothing
        End Select
        Return objResult
    End Function

    ''' <summary>
    ''' Returns the peak within the current zone over the checked axes. It returns 0 for a null or
    ''' empty trace and Double.MinValue when no axis is checked.
    ''' </summary>
    Public Function GetPeakValue(ByVal Trace As Double()) As Double
        If Trace Is Nothing Then Return 0
        If Trace.Length < 1 Then Return 0
        Dim PeakLevel As Double = Double.MinValue
        Dim IndexPeak As Integer = -1
        GetPeak(Trace, PeakLevel, IndexPeak)
        Return PeakLevel
    End Function

    ''' <summary>
    ''' Uses the default zone from xZoneStart to xStop rather than the dragged zone, so the result
    ''' does not depend on where the user left the zone. Example: xZoneStart 12, 1000 Hz and 413
    ''' points give indexes 5..412. With no checked axis, IndexPeak −1 maps to xStart minus one
    ''' sample step.
    ''' </summary>
    Public Sub GetPeakForResult(ByVal Trace As Double(), ByRef PeakLevel As Double, ByRef xValue As Double)
        If Trace Is Nothing Then Exit Sub
        If Trace.Length < 1 Then Exit Sub

        Dim Index1 As Integer = CInt(Math.Ceiling(XValueToIndexValue(xZoneStart)))
        Dim Index2 As Integer = CInt(Math.Ceiling(XValueToIndexValue(xStop)))
        Dim IndexPeak As Integer = -1

        GetPeak(Trace, PeakLevel, IndexPeak, Index1, Index2)
        xValue = IndexValueToXValue(IndexPeak)
    End Sub

    ''' <summary>
    ''' Writes the range and span names, the start and stop frequencies, a blank line and a column
    ''' header. Then it writes one row per sample: frequency and the four axis values in G6 format,
    ''' in the current unit because GetAxisValue applies the A/m conversion. Zero values are written
    ''' as 1e-20, and the first three rows show N/A. It returns 0 on success or for a null trace,
    ''' otherwise the error number.
    ''' </summary>
    Public Function ExportTraceCsv(ByVal filepath As String, ByVal Trace As Double()) As Object
        Dim filestatus As Integer = 0
        Dim outstream As System.IO.StreamWriter = Nothing

        If IsNothing(Trace) Then Return filestatus

        Try
            outstream = New System.IO.StreamWriter(filepath, False, System.Text.Encoding.Default)
            Dim strInputRange As String() = ClassNardaEHP50F.InputRangeArray
            Dim InputRange As Integer = CInt(SaParamValue.DefParamValue("Input/Range"))
            Dim strSpan As String() = ClassNardaEHP50F.SpanArray
            Dim Span As Integer = CInt(SaParamValue.DefParamValue("Span"))
            outstream.WriteLine("Input/Range,{0}", strInputRange(InputRange))
            outstream.WriteLine("Span,{0}", strSpan(Span))
            outstream.WriteLine("{0},{1},{2}", "xStartFreq", xStart, xUnit)
            outstream.WriteLine("{0},{1},{2}", "xStopFreq", xStop, xUnit)
            outstream.WriteLine()
            outstream.WriteLine("Freq[{0}],X[{1}],Y[{1}],Z[{1}],Total[{1}]", xUnit, yUnit)
            For n = 0 To xDataPoints - 1
                Dim xValue As Double = IndexValueToXValue(n)
                Dim XExportX As Double = GetAxisValue(Trace, 0, n)
                If XExportX = 0 Then XExportX = 0.00000000000000000001
                Dim XExportY As Double = GetAxisValue(Trace, 1, n)
                If XExportY = 0 Then XExportY = 0.00000000000000000001
                Dim XExportZ As Double = GetAxisValue(Trace, 2, n)
                If XExportZ = 0 Then XExportZ = 0.00000000000000000001
                Dim XExportT As Double = GetAxisValue(Trace, 3, n)
                If XExportT = 0 Then XExportT = 0.00000000000000000001

                If n < 3 Then
                    outstream.WriteLine("{0:G6},{1},{2},{3},{4}", xValue, "N/A", "N/A", "N/A", "N/A")
                Else
                    outstream.WriteLine("{0:G6},{1:G6},{2:G6},{3:G6},{4:G6}", xValue, XExportX, XExportY, XExportZ, XExportT)
                End If
            Next

            ' Setting the writer to Nothing after closing it keeps Finally from closing it again.
            ' On an exception, Finally closes the partly written file.
            outstream.Close()
            outstream = Nothing
        Catch ex As Exception
            ' Inside a Catch block VB fills the Err object from the caught exception, so
            ' Err.Number identifies this failure.
            filestatus = Err.Number
        Finally
            If outstream IsNot Nothing Then outstream.Close()
        End Try

        Return filestatus
    End Function

    Private Sub LabelUnit_Click(sender As Object, e As EventArgs) Handles LabelUnit.Click

    End Sub

    ''' <summary>
    ''' Converts a value from the current y unit to UnitNext. Identical units return the value
    ''' unchanged. T to A/m divides by μ0 and A/m to T multiplies by it, so 1e-6 T gives about 0.796
    ''' A/m. Any other pair is returned unchanged.
    ''' </summary>
    Public Function ChangeValueByUnit(ByVal UnitNext As String, ByVal ValueNow As Double) As Double
        Dim ReturnValue As Double
        Select Case yUnit
            Case UnitNext
                ReturnValue = ValueNow
            Case Else
                Dim miu As Double = 4 * System.Math.PI * (10 ^ -7)
                Dim DeltaValue As Double = ValueNow
                Select Case yUnit
                    Case "T"
                        If UnitNext = "A/m" Then
                            DeltaValue = ValueNow / miu
                        End If
                    Case "A/m"
                        If UnitNext = "T" Then
                            DeltaValue = ValueNow * miu
                        End If
                End Select
                ReturnValue = DeltaValue
        End Select

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Copies the zone edges and check states from another window. The edges are copied as
    ''' frequencies, so they only line up when both windows share a span. Setting Checked does not
    ''' fire the axis Click handlers, but a changed log-scale state fires CheckedChanged and
    ''' redraws. Otherwise the caller must call ReDraw.
    ''' </summary>
    Public Sub CopyDisplaySetting(source As TraceWindowNardaEHP50F)
        Me.ZoneXValue1 = source.ZoneXValue1
        Me.ZoneXValue2 = source.ZoneXValue2

        Me.CheckBoxX.Checked = source.CheckBoxX.Checked
        Me.CheckBoxY.Checked = source.CheckBoxY.Checked
        Me.CheckBoxZ.Checked = source.CheckBoxZ.Checked
        Me.CheckBoxTotal.Checked = source.CheckBoxTotal.Checked

        Me.CheckBoxXLogScale.Checked = source.CheckBoxXLogScale.Checked

    End Sub

#End Region
End Class
