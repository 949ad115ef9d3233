' Shows one measurement result (AreaData) as a colour gradient, a single-plane map (CtlStdMap) or
' a three-cut view (Ctl3Cuts), a depth indicator and the selected point's trace, with optional
' extended-map, worst-point and 3D windows and image, CSV and PDF output. SetData must run first.
' It builds the trace window and unit list for the device kind, sets the gradient range, sets
' IsLoaded, then creates the map and depth controls. Shared state is the selected point
' (IndexX/Y/Z), the one GradientRes used by every view, and TraceResult's zone indices, which
' every level query reads. Option Compare Text makes string = and <> case-insensitive.
Option Compare Text

Imports Plugin.Driver
Imports WM9500.InstUnit

Public Class FormResult
    ''' <summary>
    ''' Model name of the tester. An empty argument to SetData keeps the earlier value; a non-empty
    ''' one replaces it.
    ''' </summary>
    Private TesterModel As String = ""
    ''' <summary>
    ''' Result being shown. Each SetData call replaces it, and that call may also fill in its
    ''' DevType.
    ''' </summary>
    Private Data As AreaData
    ''' <summary>
    ''' The single colour scale handed to StdMap, Ctl3, CtlDepth, ExtMap and the 3D window. Its
    ''' StartValue and StopValue are kept in the measured unit, while the labels show the display
    ''' unit.
    ''' </summary>
    Private ReadOnly GradientRes As New GradientBar


    ''' <summary>
    ''' Rectangle from FormMain.GetNoiseMapRect for the XZ surface. SetData recomputes it and it is
    ''' passed to each map control.
    ''' </summary>
    Private NoiseMapRect As Rectangle
    ''' <summary>
    ''' Selected measurement point. Map and depth AreaChanged events, GetMaxIndex and GetMaxIndexXZ
    ''' update these; DisplayAreaData, DeleteHere and the THM redraws read them.
    ''' </summary>
    Private IndexX As Integer = 0
    Private IndexY As Integer = 0
    Private IndexZ As Integer = 0
    ''' <summary>
    ''' SetData chooses the concrete type: TraceWindowNardaEHP50F, TraceWindowSa or TraceWindowNrd.
    ''' WithEvents lets its ZoneChanged reach TraceResult_ZoneCanged.
    ''' </summary>
    Private WithEvents TraceResult As ITraceWindow
    Private WithEvents CtlDepth As CtlDepthIndicator = Nothing
    Private WithEvents StdMap As CtlStdMap = Nothing
    Private WithEvents Ctl3 As Ctl3Cuts = Nothing
    ''' <summary>
    ''' False while SetData runs, so selection changes that SetData makes in the combo boxes do not
    ''' reach handlers needing a complete setup. Most handlers return at once while it is False.
    ''' </summary>
    Private IsLoaded As Boolean = False
    ''' <summary>
    ''' Worst-point window. ShowWorst opens a new one only when none exists or the last one is
    ''' disposed.
    ''' </summary>
    Private WithEvents Worst As WorstForm

    ''' <summary>
    ''' True once a point has been deleted. The first deletion asks for confirmation and later ones
    ''' do not, and the delete menu item turns red. SetData and a successful SaveAs clear it.
    ''' </summary>
    Private flgDeleteDone As Boolean = False

    Private _SpecLine As List(Of PointF)
    ''' <summary>
    ''' Declared without a type, so it is Object and every call on it (Close, SetGb, SetData,
    ''' StartDisp, Text) is late-bound. Disp3D fills it with a Form3Ddisp.
    ''' </summary>
    Private f3D
    ''' <summary>
    ''' When True, SetData and the unit handlers use a single "dB" unit and the difference-trace
    ''' setup, so it must be set before SetData.
    ''' </summary>
    Public isDiffreceData As Boolean = False 'アンジュレーター差分トレース表示
    Private _AngleCheck As Boolean = False
    Private _AppInfo As ApplicationInfo
    ''' <summary>
    ''' The extended-map menu creates it on first use and reuses it afterwards; FormClosing closes
    ''' and disposes it.
    ''' </summary>
    Private ExtMap As FormExtendMap = Nothing

    ''' <summary>
    ''' Only SetData's non-Sa branch passes it to the trace window, so set it before calling
    ''' SetData.
    ''' </summary>
    Public Property SpecLine() As List(Of PointF)
        Get
            Return _SpecLine
        End Get
        Set(ByVal value As List(Of PointF))
            _SpecLine = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the AreaData object itself, so callers see later changes made here, such as deleted
    ''' points.
    ''' </summary>
    Public ReadOnly Property Rd As AreaData
        Get
            Return Data
        End Get
    End Property

    ''' <summary>
    ''' When True, DisplayAreaData appends the pitch, yaw and roll of the selected point to the
    ''' position label.
    ''' </summary>
    Public Property AngleCheck() As Boolean
        Get
            Return _AngleCheck
        End Get
        Set(ByVal value As Boolean)
            _AngleCheck = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before SetData, which reads AppInfo.DispYdirction when it builds the depth
    ''' indicator. The extended-map menu reads AppInfo.ExtMapImageFlag.
    ''' </summary>
    Public Property AppInfo() As ApplicationInfo
        Get
            Return _AppInfo
        End Get
        Set(ByVal value As ApplicationInfo)
            _AppInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Binds the gradient bar to PictureGradientResult unless it already has a picture, then
    ''' applies the default control state.
    ''' </summary>
    Public Sub New()
        ' この呼び出しはデザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        If IsNothing(GradientRes.pictureObj) Then
            GradientRes.pictureObj = PictureGradientResult
        End If
        SetFormDefault()
    End Sub
    ''' <summary>
    ''' Resets the display combos, the opacity and the no-data mode. Both the constructor and every
    ''' SetData call it, so it must stay safe to repeat.
    ''' </summary>
    Private Sub SetFormDefault()
        ComboMapKind.SelectedIndex = 0
        NumericResOpacity.Value = 0.7D
        ComboDispType.SelectedIndex = 0

        CbMapDataNrd.SelectedIndex = -1
        cbSelMethodTHM.SelectedIndex = -1

        ' Adding the entry only when exactly two items are present keeps repeated calls from
        ' adding it twice. The added entry sits at index 2, which UpdateMainMap treats as the
        ' request to open the 3D window.
        If ComboDispType.Items.Count = 2 Then
            If mOptionCheck.OptionValid("3D Mapping") Then
                ComboDispType.Items.Add(My.Resources.ResourceCommon.MsgFormResult7)
            End If
        End If

        ' Reads the no-data display mode from the application settings. ToUpper makes the setting
        ' case-insensitive, and a missing or unknown value falls back to Transparent. Setting
        ' cbNoDataMode.SelectedIndex raises CbNoDataMode_SelectedIndexChanged, which copies the
        ' choice into the shared NoDataMode.DispMode.
        Dim Nodata_mode As String = ApplicationInfo.GetValue("Special processing", _
         "NoDataPoint", "").ToUpper
        Select Case Nodata_mode
            Case "MINIMUM"
                cbNoDataMode.SelectedIndex = NoDataMode.DispModeType.Minimum
            Case "AVERAGE"
                cbNoDataMode.SelectedIndex = NoDataMode.DispModeType.Average
            Case Else
                cbNoDataMode.SelectedIndex = NoDataMode.DispModeType.Transparent
        End Select
    End Sub
    ''' <summary>
    ''' Loads a result into the form, and the order of steps matters. It closes any 3D window of the
    ''' previous result and resets the controls with IsLoaded False. It settles the model and device
    ''' type, then builds the trace window and unit list for the device kind. It sets the gradient
    ''' range and puts the initial selection at the overall maximum. Only then does it set IsLoaded
    ''' and build the maps and depth indicator. TraceIndex1 and TraceIndex2 become the trace
    ''' window's zone indices, which every later map and level query uses.
    ''' </summary>
    Public Sub SetData(ByVal TesterModel As String, ByVal Data As AreaData, ByVal TraceIndex1 As Integer,
                       ByVal TraceIndex2 As Integer, Optional ByVal TraceSetting As ITraceWindow = Nothing)
        ' An open 3D window still shows the previous result, so it is closed and dropped.
        If mOptionCheck.OptionValid("3D") Then
            If Not IsNothing(f3D) Then
                f3D.Close()
                f3D.Dispose()
                f3D = Nothing
            End If
        End If
        IsLoaded = False
        SetFormDefault()
        ' Example: a first call with model "A" stores "A" in both places. A later call with ""
        ' keeps "A", and a call with "B" replaces both. InstUnit.Name belongs to the imported
        ' InstUnit module, so other code reading it sees the change.
        If Me.TesterModel = "" Then
            Me.TesterModel = TesterModel
        End If
        If InstUnit.Name = "" Then
            InstUnit.Name = TesterModel
        End If
        If TesterModel = "" = False Then
            Me.TesterModel = TesterModel
            InstUnit.Name = TesterModel
        End If
        ' An unknown device type is resolved from the model argument: a model containing the
        ' tested substring becomes Ts, and anything else, including "", becomes Sa.
        ' String.Contains compares ordinally, so Option Compare Text does not make this test
        ' case-insensitive.
        If Data.DevType = DeviceInfo.DeviceTypeIndex.Unknown Then
            If TesterModel.Contains("7904A") Then
                Data.DevType = DeviceInfo.DeviceTypeIndex.Ts
            Else
                Data.DevType = DeviceInfo.DeviceTypeIndex.Sa
            End If
        End If
        Me.Data = Data
        NoiseMapRect = FormMain.GetNoiseMapRect(AreaInfo.SurfaceType.XZ, Me.Data.CalInfo, Me.Data.CondInfo.Area)
        ' Per-kind controls start hidden and TraceMaster starts empty. Each branch below shows
        ' again only what it needs and sets TraceMaster to its new trace window.
        CbMapDataNrd.Visible = False 'ELT400
        cbSelMethodTHM.Visible = False 'THM1176
        Me.Data.isTHM1176 = False
        ButtonDispMaltipleMarkerWindow.Visible = False
        Me.Data.TraceMaster = Nothing

        ' Under Option Compare Text this match ignores case. This model gets its own trace window
        ' type, a one-entry unit list taken from that window, and no lin/log choice. When
        ' TraceSetting is given it must also be a TraceWindowNardaEHP50F, or the DirectCast
        ' throws.
        If Me.TesterModel = "Narda EHP-50F" Then
            CbLinLog.Visible = False
            'Narda EHPは初期化後のcopy
            Me.Data.CondInfo.SaParam.SaModelName = TesterModel
            TraceResult = New TraceWindowNardaEHP50F(Me.LayoutResTrace)
            Me.LayoutResTrace.Controls.Add(TraceResult)
            TraceResult.SaParam = Me.Data.CondInfo.SaParam
            TraceResult.DispSaParam()
            TraceResult.Clear()
            If Not TraceSetting Is Nothing Then
                DirectCast(TraceResult, TraceWindowNardaEHP50F).CopyDisplaySetting(
                    DirectCast(TraceSetting, TraceWindowNardaEHP50F))
            End If
            ComboResUnit.Items.Clear()
            ComboResUnit.Items.Add(TraceResult.StrUnit)
            ComboResUnit.SelectedIndex = 0
            Me.Data.TraceMaster = TraceResult
            CbLinLog.Visible = False
        ElseIf Me.Data.DevType = DeviceInfo.DeviceTypeIndex.Sa Then
            Dim fstart As Double = Me.Data.CondInfo.SaParam.FreqStartHz
            Dim fstop As Double = Me.Data.CondInfo.SaParam.FreqStopHz
            ' A log frequency axis is offered only for a usable span, with both ends positive and
            ' different. Example: a start of 0 Hz, or start equal to stop, hides CbLinLog. A span
            ' of 1 kHz to 1 MHz shows it with the first entry selected.
            If fstart <= 0 OrElse fstop <= 0 OrElse fstart = fstop Then
                CbLinLog.Visible = False
            Else
                Me.CbLinLog.Visible = True
                Me.CbLinLog.SelectedIndex = 0
            End If
            Me.Data.CondInfo.SaParam.SaModelName = TesterModel
            ' Picks the measured unit and unit series from the parameters of the instrument kind.
            ' A kind not listed here, such as iKind.ELTw7904, keeps whatever InstUnit.MeasUnit and
            ' UnitType already hold.
            Select Case InstUnit.Kind
                Case iKind.NormalSA
                    InstUnit.MeasUnit = Me.Data.CondInfo.SaParam.YaxisUnit
                    InstUnit.UnitType = Me.Data.CondInfo.Sensor.UnitType
                    ButtonDispMaltipleMarkerWindow.Visible = True
                Case iKind.NBM520
                    InstUnit.MeasUnit = Me.Data.CondInfo.SaParam.DefParamValue("Unit")
                    InstUnit.UnitType = NoiseUnit.Series.Vm
                ' THM adds a field-component choice (B, Bx, By, Bz) and a method choice. Both are
                ' selected at the end of SetData, after the maps exist, so their handlers then set
                ' Data.Axis and Data.Method and redraw.
                Case iKind.THM1176
                    InstUnit.MeasUnit = Me.Data.CondInfo.SaParam.DefParamValue("Unit")
                    InstUnit.UnitType = NoiseUnit.Series.THM
                    Me.Data.isTHM1176 = True
                    CbMapDataNrd.Items.Clear()
                    CbMapDataNrd.Items.AddRange(New Object() {"B", "Bx", "By", "Bz"})
                    CbMapDataNrd.Visible = True
                    cbSelMethodTHM.Items.Clear()
                    cbSelMethodTHM.Items.AddRange(New Object() {"Raw", "sDev", "P-P", "AbsPk", "RMS"})
                    cbSelMethodTHM.Visible = True
                Case iKind.NRA_SA
                    InstUnit.MeasUnit = Me.Data.CondInfo.SaParam.NRAUnitStr
                    InstUnit.UnitType = NoiseUnit.Series.NRA
                Case iKind.ELT400
                    ' The last character of the MODE parameter decides the unit: "T" gives tesla
                    ' units and anything else gives percent.
                    If (Me.Data.CondInfo.SaParam.DefParamValue("MODE").Last) = "T"c Then
                        InstUnit.MeasUnit = "T"
                        InstUnit.UnitType = NoiseUnit.Series.Tesla
                    Else
                        InstUnit.MeasUnit = "%"
                        InstUnit.UnitType = NoiseUnit.Series.Percent
                    End If
            End Select
            TraceResult = New TraceWindowSa(Me.LayoutResTrace) With {.IsDiffreceData = isDiffreceData}
            ' Normal result: the unit list comes from the unit series, or is the single NRA unit
            ' string when one is set. The trace window gets its parameters, unit, zone and reject
            ' info before its first draw.
            If isDiffreceData = False Then
                If Me.Data.CondInfo.SaParam.NRAUnitStr = "" Then
                    SetUnitType(InstUnit.UnitType)
                Else
                    SetUnitStr(Me.Data.CondInfo.SaParam.NRAUnitStr)
                End If
                TraceResult.SaParam = Me.Data.CondInfo.SaParam
                TraceResult.StrUnit = InstUnit.MeasUnit
                TraceResult.ZoneIndex1 = TraceIndex1
                TraceResult.ZoneIndex2 = TraceIndex2
                TraceResult.SetRejectInfo(Me.Data.RTI)
                TraceResult.DispSaParam()

                TraceResult.Clear()
            Else
                If ButtonDispMaltipleMarkerWindow.Visible Then
                    ButtonDispMaltipleMarkerWindow.Visible = False
                End If
                If InstUnit.MeasUnit.Contains("dB") Then
                    InstUnit.MeasUnit = "dB"
                    InstUnit.UnitType = NoiseUnit.Series.diff
                End If
                SetUnitStr(InstUnit.MeasUnit)
                TraceResult.StrUnit = InstUnit.MeasUnit
                TraceResult.SaParam = Me.Data.CondInfo.SaParam
                TraceResult.SaParam.ReferenceLevelOffset = 0
                TraceResult.ZoneIndex1 = TraceIndex1
                TraceResult.ZoneIndex2 = TraceIndex2
                If InstUnit.MeasUnit.Contains("dB") Then
                    ' MaxMin returns the zone's maximum at index 0 and its minimum at index 1. The
                    ' reference level is 50 unless the maximum is above 50; in that case it is
                    ' MathEx.RoundUp(maximum, -1).
                    Dim MaxMin As Double() = Me.Data.MaxMin(TraceIndex1, TraceIndex2)
                    If (MaxMin(0) > 50) Then
                        TraceResult.SaParam.ReferenceLevel = Plugin.Common.MathEx.RoundUp(MaxMin(0), -1)
                    Else
                        TraceResult.SaParam.ReferenceLevel = 50
                    End If

                End If
                TraceResult.DispSaParam()
                TraceResult.Clear()
            End If
            Me.Data.TraceMaster = TraceResult
        Else
            ' All other device types use TraceWindowNrd. Exposure in "%" gives the percent unit
            ' list. Otherwise the form uses tesla units, or the single "dB" entry for a difference
            ' result.
            TraceResult = New TraceWindowNrd(Me.LayoutResTrace) With {.IsDiffreceData = isDiffreceData}
            If Me.Data.CondInfo.TesterParam.ExposureUnit = "%" Then
                SetUnitType(NoiseUnit.Series.Percent)
            Else
                If isDiffreceData = False Then
                    SetUnitType(NoiseUnit.Series.Tesla)
                Else
                    SetUnit(-1)
                End If
            End If
            ' Copies the trace window's per-trace display flags into Data. The loop runs over
            ' Data.DispTrace, so the window's array must be at least as long.
            ' TraceResult_ZoneCanged repeats this copy for Ts data.
            For i As Integer = 0 To Data.DispTrace.Length - 1

                Me.Data.DispTrace(i) = Me.TraceResult.DispTrace(i)
            Next

            Dim ModeToString As String = Me.Data.CondInfo.TesterParam.ModeToString
            Dim DetectorToString As String = Me.Data.CondInfo.TesterParam.DetectorToString
            Dim LowCutToString As String = Me.Data.CondInfo.TesterParam.LowCutToString
            Dim RangeToString As String = Me.Data.CondInfo.TesterParam.RangeToString
            ' Shows the tester conditions as text in the trace window.
            TraceResult.DispEltCond(ModeToString, DetectorToString, LowCutToString, RangeToString)
            TraceResult.ZoneIndex1 = TraceIndex1
            TraceResult.ZoneIndex2 = TraceIndex2
            TraceResult.Clear()
            TraceResult.SpecLine = SpecLine
            TraceResult.DrawAxis()
            CbMapDataNrd.SelectedIndex = 0
            CbMapDataNrd.Items.Clear()
            ' In CbMapDataNrd_IndexCanged, index 0 ("Value") sets Data.MapDataExps to True and
            ' index 1 ("Waveform") sets it to False.
            CbMapDataNrd.Items.AddRange(New Object() {"Value", "Waveform"})
            CbMapDataNrd.Visible = True
            CbLinLog.Visible = False
        End If
        ' Sets the first row of TableLayoutPanel5 to 50 when its horizontal scrollbar is visible
        ' and to 30 when it is not.
        Dim tlp As TableLayoutPanel = TableLayoutPanel5
        Dim hScroll As HScrollProperties = tlp?.HorizontalScroll
        Dim tss As RowStyle = IIf(0 < If(tlp?.RowCount, 0), tlp.RowStyles(0), Nothing)
        If Not hScroll Is Nothing AndAlso Not tss Is Nothing Then
            If hScroll.Visible Then
                tss.Height = 50.0F
            Else
                tss.Height = 30.0F
            End If
        End If
        ComboResUnit.Text = InstUnit.MeasUnit
        ' The initial gradient range runs from the zone's minimum to its maximum, with labels
        ' rounded by GetLevelStr.
        Dim MaxMinTd As Double() = Me.Data.MaxMin(TraceResult.ZoneIndex1, TraceResult.ZoneIndex2)
        RefreshGradientRes(MaxMinTd(1), MaxMinTd(0), ComboResUnit.Text)
        ' The initial selection is the point with the highest level over all planes in the zone.
        Me.Data.GetMaxIndex(IndexX, IndexY, IndexZ, TraceResult.ZoneIndex1, TraceResult.ZoneIndex2)
        ' Set before the map and depth controls are built, because their AreaChanged handlers
        ' return early while it is False. UpdateMainMap itself does not check it.
        IsLoaded = True
        Dim SelecType As Integer = ComboDispType.SelectedIndex
        ' Uses the combo's current index, which is 0 after SetFormDefault, so a fresh load shows
        ' the single-plane map.
        UpdateMainMap(SelecType)
        Panel3.Controls.Clear()
        ' The depth indicator is rebuilt for the new data and starts on the plane of the selected
        ' point.
        If Not IsNothing(CtlDepth) Then
            CtlDepth.Dispose()
            CtlDepth = Nothing
        End If
        CtlDepth = New CtlDepthIndicator(Me.Data, GradientRes, TraceResult.ZoneIndex1, TraceResult.ZoneIndex2, AppInfo.DispYdirction) With {
            .Dock = Windows.Forms.DockStyle.Fill}
        Panel3.Controls.Add(CtlDepth)
        CtlDepth.SetArea(IndexY)
        If Me.Data.isTHM1176 Then
            Me.CbMapDataNrd.SelectedIndex = 0
            Me.cbSelMethodTHM.SelectedIndex = 0
        End If
        ' A new result starts with no deletion done, so the next delete asks for confirmation
        ' again.
        flgDeleteDone = False 'Trace delete Control
    End Sub
    ''' <summary>
    ''' Returns the image of whichever map exists, or Nothing when neither does. UpdateMainMap keeps
    ''' at most one of StdMap and Ctl3 alive.
    ''' </summary>
    Public Function GetMapImage() As Bitmap
        Dim rBitmap As Bitmap = Nothing
        If Not IsNothing(Ctl3) Then
            rBitmap = Ctl3.Get3CutsImage
        End If
        If Not IsNothing(StdMap) Then
            rBitmap = StdMap.GetMapImage
        End If
        Return rBitmap
    End Function

    ''' <summary>
    ''' Select Case True runs the first case that holds. Ctl3 has no marker variant, so its plain
    ''' three-cut image is returned.
    ''' </summary>
    Public Function GetMapImageWithMarker() As Bitmap
        Dim rBitmap As Bitmap = Nothing
        Select Case True
            Case Not IsNothing(Ctl3)
                rBitmap = Ctl3.Get3CutsImage
            Case Not IsNothing(StdMap)
                rBitmap = StdMap.GetMapImageWithMarker
        End Select
        Return rBitmap
    End Function
    Public Function GetMapImage(ByVal withMarker As Boolean) As Bitmap
        Dim rBitmap As Bitmap
        If withMarker Then
            rBitmap = GetMapImageWithMarker()
        Else
            rBitmap = GetMapImage()
        End If
        Return rBitmap
    End Function

    ''' <summary>
    ''' Exports every trace as CSV into a new "TraceData" folder under the chosen folder. If a
    ''' "TraceData" folder already exists, the export is refused rather than written into. Does
    ''' nothing before SetData.
    ''' </summary>
    Public Sub ExportTraceCsv()
        If Not IsLoaded Then Exit Sub
        Dim fdlg As New FolderBrowserDialog With {
             .Description = My.Resources.ResourceCommon.MsgFormResult1,
            .RootFolder = Environment.SpecialFolder.Desktop,
            .SelectedPath = "",
            .ShowNewFolderButton = True}

        If fdlg.ShowDialog(Me) = DialogResult.OK Then
            Dim SelectedPath As String = IO.Path.Combine(fdlg.SelectedPath, "TraceData")
            If IO.Directory.Exists(SelectedPath) = True Then
                MsgBox(My.Resources.ResourceCommon.MsgFormResult2, MsgBoxStyle.Exclamation)
            Else
                ' The wait cursor is restored after the Try block, so it is also restored when an
                ' exception is caught and reported.
                Cursor.Current = Cursors.WaitCursor
                Application.UseWaitCursor = True
                Try
                    IO.Directory.CreateDirectory(SelectedPath)
                    ' The traces are written in the current display unit. A True return is
                    ' reported with MsgFormResult3.
                    If Me.Data.ExportAllTracesCsv(SelectedPath, ComboResUnit.Text, Nothing) Then
                        MsgBox(My.Resources.ResourceCommon.MsgFormResult3, MsgBoxStyle.Critical)
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End Try
                Application.UseWaitCursor = False
                Cursor.Current = Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves an image of the part of the form the context menu was opened on. Some source names
    ''' capture a different control: Panel5 captures TableLayoutPanel5, Panel2 captures
    ''' TableLayoutPanel3, Panel1 gives the current map image and LayoutResTrace the trace window's
    ''' own image. An unmatched name, a cancelled file dialog or an error saves nothing and shows no
    ''' message.
    ''' </summary>
    Private Sub CmenuSaveImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmenuSaveImage.Click
        Dim sControl As Control = ContextMenuStrip1.SourceControl
        Dim buf As Bitmap = Nothing

        ' Lets pending window messages, such as repaints after the menu closes, run before the
        ' capture.
        Application.DoEvents()
        Select Case sControl.Name
            Case "TableLayoutPanel1"
                buf = ControlCapture.Capture0(TableLayoutPanel1)
            Case "Panel5"
                buf = ControlCapture.Capture2(TableLayoutPanel5)
            Case "LayoutResTrace"
                buf = TraceResult.GetImage
            Case "Panel2"
                buf = ControlCapture.Capture2(TableLayoutPanel3)
            Case "Panel1"
                buf = GetMapImage()
            Case "TableLayoutPanel4"
                buf = ControlCapture.Capture2(TableLayoutPanel4)
            Case "Panel3"
                buf = ControlCapture.Capture2(CtlDepth)
            Case "TableLayoutPanel2"
                buf = ControlCapture.Capture2(TableLayoutPanel2)
            Case Else
        End Select
        If Not IsNothing(buf) Then
            Try
                Dim MsgImageSave As String = My.Resources.ResourceFormMain.MsgImageSave
                Dim fn As String = SelectFileImageWrite("")
                If fn = "" Then Exit Sub
                buf.Save(fn)
                buf.Dispose()
                MsgBox(MsgImageSave, MsgBoxStyle.Information)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies the same choice of image to the clipboard. Unlike saving, it uses Capture0 for
    ''' TableLayoutPanel4, Panel3 and TableLayoutPanel2. Errors are ignored without a message.
    ''' </summary>
    Private Sub CmenuCopyImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmenuCopyImage.Click
        Dim sControl As Control = ContextMenuStrip1.SourceControl
        Dim buf As Bitmap = Nothing
        Application.DoEvents()
        Select Case sControl.Name
            Case "TableLayoutPanel1"
                buf = ControlCapture.Capture0(TableLayoutPanel1)
            Case "Panel5"
                buf = ControlCapture.Capture2(TableLayoutPanel5)
            Case "LayoutResTrace"
                buf = TraceResult.GetImage
            Case "Panel2"
                buf = ControlCapture.Capture2(TableLayoutPanel3)
            Case "Panel1"
                buf = GetMapImage()
            Case "TableLayoutPanel4"
                buf = ControlCapture.Capture0(TableLayoutPanel4)
            Case "Panel3"
                buf = ControlCapture.Capture0(CtlDepth)
            Case "TableLayoutPanel2"
                buf = ControlCapture.Capture0(TableLayoutPanel2)
            Case Else
        End Select
        If Not IsNothing(buf) Then
            Try
                Dim MsgImageCopy As String = My.Resources.ResourceFormMain.MsgImageCopy
                ' Not disposed: Mono's clipboard keeps the bitmap itself, not a copy.
                Clipboard.SetImage(buf)
                MsgBox(MsgImageCopy, MsgBoxStyle.Information)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the chosen path, or "" on cancel. The filter only sets the extension. Callers save
    ''' with Bitmap.Save(path), which picks the encoder from the bitmap's RawFormat, not from the
    ''' extension.
    ''' </summary>
    Private Function SelectFileImageWrite(ByVal InitDir As String) As String
        Dim fdlg As New SaveFileDialog
        Dim fnRet As String = ""
        Dim InitialDirectory As String = InitDir.Trim
        fdlg.InitialDirectory = InitialDirectory
        fdlg.Filter = "bitmap(*.bmp)|*.bmp|PNG(*.png)|*.png|JPEG(*.jpg)|*.jpg|All files (*.*)|*.*"
        fdlg.FilterIndex = 1
        If fdlg.ShowDialog() = DialogResult.OK Then
            fnRet = fdlg.FileName
        End If
        fdlg.Dispose()
        Return fnRet
    End Function

    ''' <summary>
    ''' -1 replaces the unit list with the single entry "dB". Any other value selects that index in
    ''' the current list and must lie within it.
    ''' </summary>
    Public Sub SetUnit(ByVal unit As Integer)
        If unit = -1 Then
            Me.ComboResUnit.Items.Clear()
            Me.ComboResUnit.Items.Add("dB")
            Me.ComboResUnit.SelectedIndex = 0
        Else
            Me.ComboResUnit.SelectedIndex = unit
        End If
    End Sub

    ''' <summary>
    ''' Replaces the unit list with one entry and selects it.
    ''' </summary>
    Public Sub SetUnitStr(ByVal unit As String)
        Me.ComboResUnit.Items.Clear()
        Me.ComboResUnit.Items.Add(unit)
        Me.ComboResUnit.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' The parameter has no type, so it is passed as Object to NoiseUnit.GetTypeStr, and the first
    ''' unit of the returned list is selected. Selecting raises ComboResUnit_SelectedIndexChanged,
    ''' which does nothing before IsLoaded is set.
    ''' </summary>
    Private Sub SetUnitType(ByVal series)
        Dim MeasUnitList As String() = NoiseUnit.GetTypeStr(series)
        Me.ComboResUnit.Items.Clear()
        Me.ComboResUnit.Items.AddRange(MeasUnitList)
        Me.ComboResUnit.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Converts a level from the measured unit to the display unit. Empty arguments default to
    ''' InstUnit.MeasUnit and the unit combo's text. GetMeasLevel does the reverse, and
    ''' RefreshGradientRes pairs the two so labels show display units while GradientRes keeps
    ''' measured ones.
    ''' </summary>
    Private Function GetDisplayLevel(ByVal level As Double, Optional ByVal DispUnit As String = "", Optional ByVal MeasUnit As String = "") As Double
        Dim BkLevel As Double = 0
        Dim UnitMeas As String = MeasUnit
        Dim UnitDisp As String = DispUnit
        If UnitMeas = "" Then UnitMeas = InstUnit.MeasUnit
        If UnitDisp = "" Then UnitDisp = ComboResUnit.Text
        ' The level is returned unchanged for non-Sa data, a "dB" display unit, a set NRA unit
        ' string, or equal units. Under Option Compare Text these checks ignore case, so "dBm" and
        ' "DBM" count as equal.
        If Data.DevType = DeviceInfo.DeviceTypeIndex.Sa Then
            If UnitDisp = "dB" Then
                Return level
            End If
            If Data.CondInfo.SaParam.NRAUnitStr <> "" Then
                Return level
            End If
            If UnitMeas = UnitDisp Then
                Return level
            End If

            ' iKind.NardaEHP50F passes the level through. iKind.ELTw7904 and any kind not listed
            ' leave BkLevel at its initial 0.
            Select Case InstUnit.Kind
                Case iKind.ELTw7904
                Case iKind.NormalSA
                    BkLevel = NoiseUnit.ConvertPowerUnit(level, UnitMeas, UnitDisp)
                Case iKind.NBM520
                    BkLevel = NoiseUnit.ConvertUnitNBM(level, UnitMeas, UnitDisp)
                Case iKind.THM1176
                    BkLevel = NoiseUnit.ConvertUnitTHM(level, UnitMeas, UnitDisp)
                Case iKind.NardaEHP50F
                    BkLevel = level
            End Select
        Else
            BkLevel = level
        End If
        Return BkLevel
    End Function

    ''' <summary>
    ''' Converts a display-unit level back to the measured unit. It uses the same early returns as
    ''' GetDisplayLevel, with the converter arguments swapped so the display unit comes first.
    ''' </summary>
    Private Function GetMeasLevel(ByVal level As Double, Optional ByVal DispUnit As String = "", Optional ByVal MeasUnit As String = "") As Double
        Dim BkLevel As Double = 0
        Dim UnitMeas As String = MeasUnit
        Dim UnitDisp As String = DispUnit
        If UnitMeas = "" Then UnitMeas = InstUnit.MeasUnit
        If UnitDisp = "" Then UnitDisp = ComboResUnit.Text
        If Data.DevType = DeviceInfo.DeviceTypeIndex.Sa Then
            If UnitDisp = "dB" Then
                Return level
            End If
            If Data.CondInfo.SaParam.NRAUnitStr <> "" Then
                Return level
            End If
            If UnitMeas = UnitDisp Then
                Return level
            End If

            Select Case InstUnit.Kind
                Case iKind.ELTw7904
                Case iKind.NormalSA
                    BkLevel = NoiseUnit.ConvertPowerUnit(level, UnitDisp, UnitMeas)
                Case iKind.NBM520
                    BkLevel = NoiseUnit.ConvertUnitNBM(level, UnitDisp, UnitMeas)
                Case iKind.THM1176
                    BkLevel = NoiseUnit.ConvertUnitTHM(level, UnitDisp, UnitMeas)
                Case iKind.NardaEHP50F
                    BkLevel = level
            End Select
        Else
            BkLevel = level
        End If
        Return BkLevel
    End Function

    Private Function GetUnitType() As Integer
        Return ComboResUnit.SelectedIndex
    End Function

    ''' <summary>
    ''' Re-labels the gradient in the new display unit without moving its range. StartValue and
    ''' StopValue are kept in the measured unit, and marume False keeps GetLevelStr from rounding
    ''' them again. The trace window follows only when the data holds traces.
    ''' </summary>
    Private Sub ChangeUnit()
        Dim StartVal As Double = GradientRes.StartValue
        Dim StopVal As Double = GradientRes.StopValue
        RefreshGradientRes(StartVal, StopVal, ComboResUnit.Text, False)
        If Data.IsTrace AndAlso Not TraceResult Is Nothing Then
            TraceResult.StrUnit = ComboResUnit.Text
            TraceResult.DispSaParam()
            TraceResult.ReDraw()
        End If
    End Sub

    ''' <summary>
    ''' After a unit change, the gradient labels, the trace axis and the selected point's level text
    ''' are redrawn in the new unit.
    ''' </summary>
    Private Sub ComboResUnit_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboResUnit.SelectedIndexChanged
        If Not IsLoaded OrElse TraceResult Is Nothing Then Exit Sub
        ChangeUnit()
        DisplayAreaData(IndexX, IndexY, IndexZ)
    End Sub

    ''' <summary>
    ''' 信号強度表示用の設定を行う。
    ''' </summary>
    Private Sub RefreshGradientRes(ByVal MinValue As Double, ByVal MaxValue As Double, ByVal UnitStr As String, Optional ByVal marume As Boolean = True)
        ' A reversed range clears the five labels and returns before touching GradientRes, so the
        ' bar keeps its old range and colours.
        If MinValue > MaxValue Then
            LabelResGrad2.Text = ""
            LabelResGrad3.Text = ""
            LabelResGrad4.Text = ""
            TextResGradLo.Text = ""
            TextResGradHi.Text = ""
            Exit Sub
        Else
            ' The range is stored first. The linear branch below may replace it with the rounded
            ' label values.
            GradientRes.StartValue = MinValue
            GradientRes.StopValue = MaxValue
            Dim Pow10 As Boolean = False
            ' Logarithmic labels are used for tesla on Ts data and for iKind.NardaEHP50F.
            If UnitStr = "T" AndAlso Data.DevType = DeviceInfo.DeviceTypeIndex.Ts Then Pow10 = True


            If InstUnit.Kind = iKind.NardaEHP50F Then
                Pow10 = True
            End If

            If Pow10 = True Then
                GradientRes.LogScale = True
                ' When either end is not positive, the range defaults to 10^-9 to 10^-2, since
                ' Log10 needs positive input.
                Dim MaxLvl As Double = -2
                Dim MinLvl As Double = -9
                If MaxValue > 0 And MinValue > 0 Then
                    MaxLvl = Math.Log10(MaxValue)
                    MinLvl = Math.Log10(MinValue)
                End If

                ' Splits the decades into four equal steps. Example: MinValue 1E-7 and MaxValue
                ' 1E-3 give MinLvl -7, MaxLvl -3 and a step of 1. The five labels then read 1E-7,
                ' 1E-6, 1E-5, 1E-4 and 1E-3, formatted with sub-units. With the defaults the step
                ' is 1.75 decades.
                Dim DltValue As Double = (MaxLvl - MinLvl) / 4

                LabelResGrad2.Text = Plugin.Common.UnitEx.AddSubUnit(Math.Pow(10, MinLvl + DltValue * 1), "F1")
                LabelResGrad3.Text = Plugin.Common.UnitEx.AddSubUnit(Math.Pow(10, MinLvl + DltValue * 2), "F1")
                LabelResGrad4.Text = Plugin.Common.UnitEx.AddSubUnit(Math.Pow(10, MinLvl + DltValue * 3), "F1")
                TextResGradLo.Text = Plugin.Common.UnitEx.AddSubUnit(Math.Pow(10, MinLvl), "F1")
                TextResGradHi.Text = Plugin.Common.UnitEx.AddSubUnit(Math.Pow(10, MaxLvl), "F1")
            Else
                ' Linear scale: both ends are converted to the display unit, and GetLevelStr
                ' builds five labels, rounded when marume is True. The bar's ends are then set
                ' from the first and last labels, converted back to the measured unit, so the
                ' colours match what the labels say. Any other label count leaves the labels as
                ' they were and keeps the range stored above.
                Dim MaxLvl As Double = GetDisplayLevel(MaxValue, UnitStr, "")
                Dim MinLvl As Double = GetDisplayLevel(MinValue, UnitStr, "")
                Dim levelstr As String() = GradientRes.GetLevelStr(MinLvl, MaxLvl, UnitStr, marume)
                If levelstr.Length = 5 Then
                    TextResGradLo.Text = levelstr(0)
                    LabelResGrad2.Text = levelstr(1)
                    LabelResGrad3.Text = levelstr(2)
                    LabelResGrad4.Text = levelstr(3)
                    TextResGradHi.Text = levelstr(4)
                    GradientRes.StartValue = GetMeasLevel(Plugin.Common.UnitEx.RemoveSubUnit(levelstr(0)), UnitStr, "")
                    GradientRes.StopValue = GetMeasLevel(Plugin.Common.UnitEx.RemoveSubUnit(levelstr(4)), UnitStr, "")
                End If

            End If
        End If
        ' Recolours and repaints the bar. An open 3D window gets the same scale.
        GradientRes.SetGrColor()
        GradientRes.Refresh()
        If mOptionCheck.OptionValid("3D") Then
            f3D?.SetGb(GradientRes)
        End If
    End Sub

    ''' <summary>
    ''' Applies the range typed in the low and high boxes. The text is read in the display unit and
    ''' turned into the measured unit that the gradient keeps. Difference data is used as parsed.
    ''' Text that fails to parse becomes 0.
    ''' </summary>
    Private Sub ButtonResFix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonResFix.Click
        If Not IsLoaded OrElse IsNothing(Data) Then Exit Sub
        Dim StartVal, StopVal As Double
        If Data.DevType = DeviceInfo.DeviceTypeIndex.Sa Then
            Double.TryParse(TextResGradLo.Text, StartVal)
            Double.TryParse(TextResGradHi.Text, StopVal)
            ' For non-difference Sa data, RemoveSubUnit on the same text replaces the TryParse
            ' results. GetMeasLevel then converts them to the measured unit.
            If Not isDiffreceData Then
                StartVal = Plugin.Common.UnitEx.RemoveSubUnit(TextResGradLo.Text)
                StopVal = Plugin.Common.UnitEx.RemoveSubUnit(TextResGradHi.Text)
                StartVal = GetMeasLevel(StartVal)
                StopVal = GetMeasLevel(StopVal)
            End If
        Else
            ' Tesla text is read through RemoveSubUnit; other units use plain TryParse.
            If ComboResUnit.Text = "T" Then
                StartVal = Plugin.Common.UnitEx.RemoveSubUnit(TextResGradLo.Text)
                StopVal = Plugin.Common.UnitEx.RemoveSubUnit(TextResGradHi.Text)
            Else
                Double.TryParse(TextResGradLo.Text, StartVal)
                Double.TryParse(TextResGradHi.Text, StopVal)
            End If

        End If
        ' An impossible range falls back to the current one: a low end above the high end, or a
        ' non-positive end on a log scale. Example: on a log scale, typing 0 for the low end keeps
        ' the old range and just rewrites the labels.
        Dim RestoreFlg As Boolean = False
        If StartVal > StopVal Then
            RestoreFlg = True
        End If
        If GradientRes.LogScale AndAlso (StartVal <= 0 Or StopVal <= 0) Then
            RestoreFlg = True
        End If
        If RestoreFlg Then
            StartVal = GradientRes.StartValue
            StopVal = GradientRes.StopValue
        End If
        RefreshGradientRes(StartVal, StopVal, ComboResUnit.Text, False)

        ' Every existing view gets the new scale. CtlDepth is called without a check because
        ' SetData always creates it.
        If Not IsNothing(Ctl3) Then
            Ctl3.ChangeGradationValue(GradientRes)
        End If
        If Not IsNothing(StdMap) Then
            StdMap.ChangeGradationValue(GradientRes)
        End If
        CtlDepth.ChangeGradationValue(GradientRes)
    End Sub

    ''' <summary>
    ''' Resets the range to the zone's minimum and maximum with rounded labels and pushes it to
    ''' every view.
    ''' </summary>
    Private Sub ButtonResAutoGrad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonResAutoGrad.Click
        If Not IsLoaded OrElse IsNothing(Data) Then Exit Sub
        Dim MaxMin = Data.MaxMin(TraceResult.ZoneIndex1, TraceResult.ZoneIndex2)
        RefreshGradientRes(MaxMin(1), MaxMin(0), ComboResUnit.Text)

        If Not IsNothing(Ctl3) Then
            Ctl3.ChangeGradationValue(GradientRes)
        End If
        If Not IsNothing(StdMap) Then
            StdMap.ChangeGradationValue(GradientRes)
        End If
        CtlDepth.ChangeGradationValue(GradientRes)

    End Sub

    Private Sub PictureGradientResult_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureGradientResult.SizeChanged
        If IsLoaded Then GradientRes.Refresh()
    End Sub

    ''' <summary>
    ''' Runs when the trace window's zone changes, and also from the worst-point window's
    ''' ZoneChanged. It reads the zone from TraceResult, not from its arguments. It refreshes the 3D
    ''' array if that window is open and moves every map to the zone. It then rewrites the selected
    ''' point's texts with FlgDrawTrace False, so the trace is not reloaded.
    ''' </summary>
    Private Sub TraceResult_ZoneCanged(ByVal Index1 As Integer, ByVal Index2 As Integer) Handles TraceResult.ZoneChanged
        If Not IsNothing(Data) Then
            Logging.Write("TraceResult_ZoneCanged-0", Logging.Level.Msg)
            If Data.DevType = DeviceInfo.DeviceTypeIndex.Ts Then
                For i As Integer = 0 To Data.DispTrace.Length - 1

                    Me.Data.DispTrace(i) = Me.TraceResult.DispTrace(i)
                Next
            End If
            Dim UseIndex1 As Integer = TraceResult.ZoneIndex1
            Dim UseIndex2 As Integer = TraceResult.ZoneIndex2
            If mOptionCheck.OptionValid("3D") AndAlso Not f3D Is Nothing Then
                ' The 3D array is ordered X, Z, Y while PeakLevel takes X, Y, Z, so the innermost
                ' call swaps y and z. Disp3D builds the array the same way.
                Dim xs As Integer = Data.CountX - 1
                Dim xy As Integer = Data.CountZ - 1
                Dim xz As Integer = Data.CountY - 1
                Dim arrayTraceData(xs, xy, xz) As Double
                For x As Integer = 0 To xs
                    For y As Integer = 0 To xy
                        For z As Integer = 0 To xz
                            arrayTraceData(x, y, z) = Data.PeakLevel(x, z, y, TraceResult.ZoneIndex1, TraceResult.ZoneIndex2)
                        Next
                    Next
                Next
                f3D.SetData(arrayTraceData)
            End If
            If Not IsNothing(Ctl3) Then
                Ctl3.SetTraceZone(UseIndex1, UseIndex2)
            End If
            If Not IsNothing(StdMap) Then
                StdMap.SetTraceZone(UseIndex1, UseIndex2)
                ' DispExtMap reads StdMap, so it is called only on the StdMap path.
                DispExtMap()
            End If
            CtlDepth.SetTraceZone(UseIndex1, UseIndex2)
            DisplayAreaData(IndexX, IndexY, IndexZ, False)
            Logging.Write("TraceResult_ZoneCanged-1", Logging.Level.Msg)
        End If
    End Sub

    ''' <summary>
    ''' The three-cut view picked a point. The handler stores it, moves the depth indicator to its
    ''' plane and shows the point's position, level and trace.
    ''' </summary>
    Private Sub Ctl3_AreaChanged(ByVal NX As Integer, ByVal NY As Integer, ByVal NZ As Integer) Handles Ctl3.AreaChanged
        If Not IsLoaded Then Exit Sub
        IndexX = NX
        IndexY = NY
        IndexZ = NZ
        If Not IsNothing(CtlDepth) Then
            CtlDepth.SetArea(IndexY)
        End If
        DisplayAreaData(NX, NY, NZ)
    End Sub

    Private Sub StdMap_AreaChanged(ByVal NX As Integer, ByVal NY As Integer, ByVal NZ As Integer) Handles StdMap.AreaChanged
        If Not IsLoaded Then Exit Sub
        IndexX = NX
        IndexY = NY
        IndexZ = NZ
        If Not IsNothing(CtlDepth) Then
            CtlDepth.SetArea(IndexY)
        End If
        DisplayAreaData(NX, NY, NZ)
    End Sub
    ''' <summary>
    ''' Only the plane changes here. The three-cut view keeps X and Z. The single-plane map instead
    ''' moves to that plane's maximum through GetMaxIndexXZ, which receives the index fields before
    ''' StdMap.SetArea reads them. The position and level texts are not rewritten here.
    ''' </summary>
    Private Sub CtlDepth_AreaChanged(ByVal NY As Integer) Handles CtlDepth.AreaChanged
        If Not IsLoaded Then Exit Sub
        IndexY = NY
        If Not IsNothing(Ctl3) Then
            Ctl3.SetArea(IndexX, IndexY, IndexZ)
        End If
        If Not IsNothing(StdMap) Then
            Data.GetMaxIndexXZ(IndexX, IndexY, IndexZ, TraceResult.ZoneIndex1, TraceResult.ZoneIndex2)
            StdMap.SetArea(IndexX, IndexY, IndexZ)
            DispExtMap()
        End If
    End Sub
    ''' <summary>
    ''' Writes the position, the optional angles and the level of one point. Unless FlgDrawTrace is
    ''' False, it then loads the point's trace into the trace window. A point without a trace clears
    ''' the window and ends the method.
    ''' </summary>
    Private Sub DisplayAreaData(NX As Integer, NY As Integer, NZ As Integer, Optional FlgDrawTrace As Boolean = True)
        Dim MeasPos As Position = Data.GetMeasPos(NX, NY, NZ)
        If IsNothing(MeasPos) Then
            LabelResPos.Text = String.Format("X：---, Y：---, Z：---")
        Else
            ' Positions are shown as whole millimetres.
            LabelResPos.Text = String.Format("X：{0}, Y：{1}, Z：{2}mm", MeasPos.Xmm.ToString("0"), MeasPos.Ymm.ToString("0"), MeasPos.Zmm.ToString("0"))
        End If
        If AngleCheck Then
            Dim MeasDirect As Direction = Data.GetMeasDirect(NX, NY, NZ)
            If IsNothing(MeasDirect) Then
                LabelResPos.Text += String.Format("    P：---, Y：---, R：---")
            Else
                ' The format puts a sign on non-zero angles: 5 becomes "+5", -12 stays "-12", and
                ' 0 is "0".
                LabelResPos.Text += "    P：" + String.Format("{0:+##0;-##0;0}", MeasDirect.Pitch) + ", Y：" + String.Format("{0:+##0;-##0;0}", MeasDirect.Yaw) + ", R：" + String.Format("{0:+##0;-##0;0}", MeasDirect.Roll) + "°"
            End If
        End If
        LabelResPos.Refresh()
        Dim PeakLevel As Double = Data.PeakLevel(NX, NY, NZ, TraceResult.ZoneIndex1, TraceResult.ZoneIndex2)

        ' InvalidLevel marks a point without a level.
        If PeakLevel = AreaData.InvalidLevel Then
            LabelResLevel.Text = ""
        Else
            Dim str As String = ComboResUnit.Text
            If Data.DevType = DeviceInfo.DeviceTypeIndex.Sa Then
                ' Sa data: iKind.NBM520 shows no level, and iKind.NardaEHP50F shows the raw level
                ' with the trace window's unit. Other kinds convert to the display unit first.
                ' Percent and dB units get two decimals, so -42.5 in "dBm" reads "-42.50dBm";
                ' other units get sub-unit formatting.
                If InstUnit.Kind = iKind.NBM520 Then
                    LabelResLevel.Text = ""
                ElseIf InstUnit.Kind = iKind.NardaEHP50F Then
                    LabelResLevel.Text = Plugin.Common.UnitEx.RoundValueWithSubStr(PeakLevel, 4) & " " & TraceResult.StrUnit
                Else
                    PeakLevel = GetDisplayLevel(PeakLevel)
                    If str = "%" OrElse str.Contains("dB") Then
                        LabelResLevel.Text = PeakLevel.ToString("0.00") & str
                    Else
                        LabelResLevel.Text = Plugin.Common.UnitEx.RoundValueWithSubStr(PeakLevel, 4) & str
                    End If
                End If
            Else
                If str = "%" Then
                    LabelResLevel.Text = PeakLevel.ToString("F2") & str
                ElseIf str = "dB" Then
                    LabelResLevel.Text = PeakLevel.ToString("0.00") & str
                Else
                    LabelResLevel.Text = Plugin.Common.UnitEx.AddSubUnit(PeakLevel, "F2") & str
                End If
            End If
        End If
        ' The trailing space is added in every case, including an empty level.
        LabelResLevel.Text += " "
        LabelResLevel.Refresh()

        Dim tr1 As TraceData
        Dim trc As Double()
        If FlgDrawTrace Then
            If Data.DevType = DeviceInfo.DeviceTypeIndex.Sa Then
                tr1 = Data.GetTrace(NX, NY, NZ)
                If tr1 Is Nothing OrElse tr1.Count = 0 Then
                    TraceResult.Clear()
                    Exit Sub
                End If
                ' THM shows a one-element trace built from THMValue; other kinds show the whole
                ' trace list.
                If InstUnit.Kind = iKind.THM1176 Then
                    trc = {tr1.THMValue()}
                Else
                    trc = tr1.ListTrace.ToArray
                End If
                TraceResult.TraceData = trc
                TraceResult.ReDraw()
            Else
                ' Other device types carry four traces (X, Y, Z and S). Each is handed to the
                ' window before a single redraw.
                Dim tr As NrdData = Data.GetTraceNrd(NX, NY, NZ)
                If tr Is Nothing Then
                    TraceResult.Clear()
                    Exit Sub
                End If
                TraceResult.TraceDataX = tr.TraceX
                TraceResult.TraceDataY = tr.TraceY
                TraceResult.TraceDataZ = tr.TraceZ
                TraceResult.TraceDataS = tr.TraceS
                TraceResult.ReDraw()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the main view for the chosen display type once a result is loaded.
    ''' </summary>
    Private Sub ComboDispType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboDispType.SelectedIndexChanged
        If Not IsLoaded Then Exit Sub

        Dim MapKind As Integer = ComboDispType.SelectedIndex
        UpdateMainMap(MapKind)
    End Sub
    ''' <summary>
    ''' Replaces the main view. Index 0 builds a single-plane map, index 1 a three-cut view, and
    ''' index 2 opens the 3D window instead. LastMapKind is a Static local, so it is kept per form
    ''' instance between calls.
    ''' </summary>
    Private Sub UpdateMainMap(ByVal MapKind As Integer)
        If IsNothing(Data) Then Exit Sub
        Static LastMapKind As Integer = 0
        ' The 3D entry is not a view kind. The window is opened and the combo is set back to the
        ' last real kind; once loaded, that change raises the handler again, which rebuilds that
        ' view.
        If MapKind = 2 Then
            Disp3D()
            ComboDispType.SelectedIndex = LastMapKind
            Exit Sub
        End If
        LastMapKind = MapKind
        ' Old views are removed and disposed first, so at most one of StdMap and Ctl3 exists.
        Panel1.Controls.Clear()
        If Not IsNothing(Ctl3) Then
            Ctl3.Dispose()
            Ctl3 = Nothing
        End If
        If Not IsNothing(StdMap) Then
            StdMap.Dispose()
            StdMap = Nothing
        End If
        If MapKind = 0 Then
            ' The control is added hidden and shown only after its size, anchors and area are set.
            ' The selection first moves to the maximum of the current plane; the three-cut view
            ' below keeps the selection as it is.
            StdMap = New CtlStdMap(Data, GradientRes, NoiseMapRect, TraceResult.ZoneIndex1, TraceResult.ZoneIndex2, ComboMapKind.SelectedIndex, CDbl(NumericResOpacity.Value)) With {.Visible = False}
            Panel1.Controls.Add(StdMap)
            StdMap.Size = Panel1.ClientSize
            StdMap.Anchor = (((AnchorStyles.Top Or AnchorStyles.Bottom) Or AnchorStyles.Left) Or AnchorStyles.Right)


            Data.GetMaxIndexXZ(IndexX, IndexY, IndexZ, TraceResult.ZoneIndex1, TraceResult.ZoneIndex2)
            StdMap.SetArea(IndexX, IndexY, IndexZ)
            StdMap.Visible = True
            DispExtMap()
        Else
            Ctl3 = New Ctl3Cuts(Data, GradientRes, NoiseMapRect, TraceResult.ZoneIndex1, TraceResult.ZoneIndex2, ComboMapKind.SelectedIndex, CDbl(NumericResOpacity.Value)) With {
                .Visible = False}
            Panel1.Controls.Add(Ctl3)
            Ctl3.Size = Panel1.ClientSize
            Ctl3.Anchor = (((AnchorStyles.Top Or AnchorStyles.Bottom) Or AnchorStyles.Left) Or AnchorStyles.Right)
            Ctl3.SetArea(IndexX, IndexY, IndexZ)
            Ctl3.Visible = True


        End If
    End Sub
    ''' <summary>
    ''' Passes the chosen map kind to whichever view exists, and the extended map is rebuilt to
    ''' match.
    ''' </summary>
    Private Sub ComboMapKind_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboMapKind.SelectedIndexChanged
        If Not IsLoaded Then Exit Sub

        Dim MapKind As Integer = ComboMapKind.SelectedIndex
        If Not IsNothing(Ctl3) Then
            Ctl3.SetMapKind(MapKind)
        End If
        If Not IsNothing(StdMap) Then
            StdMap.SetMapKind(MapKind)
            DispExtMap()
        End If
    End Sub

    ''' <summary>
    ''' Passes the new overlay opacity to whichever view exists, and the extended map is rebuilt to
    ''' match.
    ''' </summary>
    Private Sub NumericResOpacity_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericResOpacity.ValueChanged
        If Not IsLoaded Then Exit Sub

        Dim Opacity As Double = CDbl(NumericResOpacity.Value)
        If Not IsNothing(Ctl3) Then
            Ctl3.SetOpacity(Opacity)
        End If
        If Not IsNothing(StdMap) Then
            StdMap.SetOpacity(Opacity)
            DispExtMap()
        End If
    End Sub

    ''' <summary>
    ''' The dialog gets Cond, filled by CopyFrom, instead of Data.CondInfo itself.
    ''' </summary>
    Private Sub ButtonCondition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCondition.Click
        If Not IsLoaded Then Exit Sub
        Dim Cond As New ConditionInfo
        Cond.CopyFrom(Me.Data.CondInfo)
        Dim fcview As New FormConditionView(Cond, TesterModel) With {
            .StartPosition = FormStartPosition.CenterParent
        }
        fcview.ShowDialog()
    End Sub

    ''' <summary>
    ''' Lets the user replace the background image. After FormCalib.AdaptBmpSize, the new image must
    ''' have exactly the size of the current one, or nothing changes. Cancelling the dialog leaves
    ''' FileName empty and does nothing. Any error shows MsgFormResult6.
    ''' </summary>
    Public Sub ChangeBackgroundImage(ByVal PathOfData As String)
        Dim dlg As New OpenFileDialog With {
             .Filter = "(*.bmp;*.jpg;*.png)|*.bmp;*.jpg;*.png",
            .FilterIndex = 1}
        dlg.ShowDialog()
        If dlg.FileName = "" = False Then
            Try
                Dim BackImage As Bitmap = Bitmap.FromFile(dlg.FileName)
                FormCalib.AdaptBmpSize(BackImage)
                If Not BackImage.Width = Me.Data.CalInfo.BackgroundImage.Width Or
                    Not BackImage.Height = Me.Data.CalInfo.BackgroundImage.Height Then
                    MsgBox(My.Resources.ResourceCommon.MsgFormResult4, MsgBoxStyle.Information)
                    Exit Sub
                End If

                ' The old image is kept so that answering No restores it. Answering Yes writes the
                ' new one as BackgroundImage.jpg where ReadCalInfo reads it: the System subfolder
                ' of PathOfData when there is one, else PathOfData; any file there is replaced.
                Dim WorkImage As Bitmap = CType(Me.Data.CalInfo.BackgroundImage.Clone, Bitmap)
                Me.Data.CalInfo.BackgroundImage = BackImage
                Dim SelectType As Integer = ComboDispType.SelectedIndex
                UpdateMainMap(SelectType)
                Dim ans As MsgBoxResult = MsgBox(My.Resources.ResourceCommon.MsgFormResult5, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2)
                If ans = MsgBoxResult.Yes Then
                    Dim bggFolder As String = $"{PathOfData}\System"
                    If IO.Directory.Exists(bggFolder) = False Then bggFolder = PathOfData
                    Dim bggFileName As String = IO.Path.Combine(bggFolder, "BackgroundImage.jpg")
                    ' The backslash-joined path is converted to the platform separator before the
                    ' image is saved as JPEG.
                    BackImage.Save(bggFileName.Replace("\"c, IO.Path.DirectorySeparatorChar), Imaging.ImageFormat.Jpeg)
                Else
                    Me.Data.CalInfo.BackgroundImage = WorkImage
                    UpdateMainMap(SelectType)
                End If
            Catch ex As Exception
                MsgBox(My.Resources.ResourceCommon.MsgFormResult6, MsgBoxStyle.Information)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Handles the data-choice combo. For THM data, the combo text becomes Data.Axis and every view
    ''' and the trace are redrawn. For other device types, index 0 maps the exposure value, index 1
    ''' maps the waveform, and -1 returns at once. There is no IsLoaded check, so it also runs while
    ''' SetData changes the combo.
    ''' </summary>
    Private Sub CbMapDataNrd_IndexCanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbMapDataNrd.SelectedIndexChanged
        If Data.DevType = DeviceInfo.DeviceTypeIndex.Sa Then
            If InstUnit.Kind = InstUnit.iKind.THM1176 Then
                Data.Axis = CbMapDataNrd.Text
                If Not IsNothing(Ctl3) Then
                    Ctl3.ReDraw()
                End If
                If Not IsNothing(StdMap) Then
                    StdMap.ReDraw()
                    DispExtMap()
                End If
                If Not IsNothing(TraceResult) Then
                    TraceResult.TraceData = {Data(IndexX, IndexY, IndexZ).THMValue()}
                    TraceResult.DataTitle = CbMapDataNrd.Text
                    TraceResult.ReDraw()
                End If
            End If
        Else
            Select Case CbMapDataNrd.SelectedIndex
                Case 0
                    Data.MapDataExps = True
                Case 1
                    Data.MapDataExps = False
                Case -1
                    Exit Sub
            End Select
            ' The trace window shows zones only in waveform mode.
            TraceResult.IsViewZone = Not Data.MapDataExps
            If Data.MapDataExps Then
                ComboResUnit.Items.Clear()
                ' Exposure values use the percent unit list for operating modes up to
                ' ExpsReadyFull and the tesla list above that. Waveforms always use the tesla
                ' list. Difference data uses the single "dB" entry in place of the tesla list.
                If Data.CondInfo.TesterParam.OperatingMode <= FieldTesterParameter.OperatingModeType.ExpsReadyFull Then
                    ComboResUnit.Items.AddRange(NoiseUnit.PercentTypeStr)
                    ComboResUnit.SelectedIndex = 0
                Else
                    If isDiffreceData Then
                        SetUnit(-1)
                    Else
                        ComboResUnit.Items.AddRange(NoiseUnit.TeslaTypeStr)
                        ComboResUnit.SelectedIndex = 0
                    End If
                End If
            Else
                ComboResUnit.Items.Clear()
                If isDiffreceData Then
                    SetUnit(-1)
                Else
                    ComboResUnit.Items.AddRange(NoiseUnit.TeslaTypeStr)
                    ComboResUnit.SelectedIndex = 0
                End If
            End If
            ' Recomputes the colour range for the new quantity and rewrites the selected point.
            ButtonResAutoGrad.PerformClick()
            DisplayAreaData(IndexX, IndexY, IndexZ)
        End If
    End Sub

    ''' <summary>
    ''' Opens the 3D window, or brings an existing one forward. It reuses a window whose title
    ''' matches this data file. Otherwise it builds the level array, composes the background bitmap
    ''' into a temp file, computes the placement values, and shows and starts the window. The title
    ''' is set only after StartDisp.
    ''' </summary>
    Private Sub Disp3D()
        Logging.Write("Disp3D_001", Logging.Level.Errs)
        If IsNothing(Data) Then Exit Sub
        If mOptionCheck.OptionValid("3D") = False Then Exit Sub
        Dim dataname As String = "3D - " & IO.Path.GetFileNameWithoutExtension(FormMain.DataPath)
        Logging.Write("Disp3D_002", Logging.Level.Errs)
        If Not f3D Is Nothing Then
            ' The title holds the data file name, so a window for the same file is reused and a
            ' window for a different file is closed.
            If f3D.Text = dataname Then
                f3D.Activate()
                Exit Sub
            Else
                f3D.Close()
                f3D.Dispose()
                f3D = Nothing
            End If
        End If
        Logging.Write("Disp3D_01", Logging.Level.Errs)
        f3D = New Form3Ddisp()
        Logging.Write("Disp3D_02", Logging.Level.Errs)
        ' Same X, Z, Y order as in TraceResult_ZoneCanged. Example: CountX 3, CountY 2 and CountZ
        ' 4 give a 3×4×2 array whose element (x, y, z) is PeakLevel(x, z, y).
        Dim xs As Integer = Data.CountX - 1
        Dim xy As Integer = Data.CountZ - 1
        Dim xz As Integer = Data.CountY - 1
        Dim arrayTraceData(xs, xy, xz) As Double
        For x As Integer = 0 To xs
            For y As Integer = 0 To xy
                For z As Integer = 0 To xz
                    arrayTraceData(x, y, z) = Data.PeakLevel(x, z, y, TraceResult.ZoneIndex1, TraceResult.ZoneIndex2)
                Next
            Next
        Next

        ' A 2048×1024 bitmap gets the front background scaled into its left 1024×1024 and the back
        ' view into its right half. Without BackViewImage.jpg in the data folder, the back view is
        ' the front image mirrored left to right.
        Dim bkgfilename As String = IO.Path.Combine(FormMain.DataPath, "BackViewImage.jpg")
        Dim bmp2 As New Bitmap(2048, 1024)
        Dim grp2 As Graphics = Graphics.FromImage(bmp2)
        grp2.DrawImage(Data.CalInfo.BackgroundImage, 0, 0, 1024, 1024)
        If IO.File.Exists(bkgfilename) = True Then
            grp2.DrawImage(Bitmap.FromFile(bkgfilename), 1024, 0, 1024, 1024)
        Else
            Dim bk As Bitmap = CType(Data.CalInfo.BackgroundImage.Clone, Bitmap)
            bk.RotateFlip(RotateFlipType.RotateNoneFlipX)
            grp2.DrawImage(bk, 1024, 0, 1024, 1024)
        End If
        Dim strTmp As String = ""
        ' Tries to delete Tmp5.bmp down to Tmp0.bmp in the document folder and keeps the lowest
        ' one whose delete did not throw. File.Delete does not throw for a missing file, so
        ' normally Tmp0.bmp is used.
        For i As Integer = 5 To 0 Step -1
            Try
                Dim wstrTmp As String = IO.Path.Combine(ApplicationInfo.DocFolder, String.Format("Tmp{0}.bmp", i))
                IO.File.Delete(wstrTmp)
                strTmp = wstrTmp
            Catch ex As Exception
            End Try
        Next

        bmp2.Save(strTmp, Imaging.ImageFormat.Bmp)
        grp2.Dispose()
        bmp2.Dispose()
        Dim bkgSize As New Size
        bkgSize.Width = Data.CalInfo.BackgroundImage.Width
        bkgSize.Height = Data.CalInfo.BackgroundImage.Height
        ' posInfo holds placement values as fractions of d. Entries 0 and 1 are the offset of the
        ' first cell's centre from the image centre, horizontally and vertically, with the
        ' vertical counted upward. Entries 2 and 3 come from the Y count and AreaStartY. Entries 4
        ' and 5 are the X and Z steps.
        Dim posInfo(5) As Single
        ' Pixels per axis unit, taken from calibration points 0 and 2. Example: PosX 100 and 500
        ' at AxisX 0 and 200 give pxml 2. pyml has its operands swapped, so it is positive when
        ' PosY falls as AxisZ rises.
        Dim pxml As Double = (Data.CalInfo(2).PosX - Data.CalInfo(0).PosX) / (Data.CalInfo(2).AxisX - Data.CalInfo(0).AxisX)
        Dim pyml As Double = (Data.CalInfo(0).PosY - Data.CalInfo(2).PosY) / (Data.CalInfo(2).AxisZ - Data.CalInfo(0).AxisZ)
        Dim stepXmm As Single = CSng(Math.Abs(Data.CondInfo.Area.MeasStepX))

        ' The two branches differ only in the divisor d: the width when the image is wider than it
        ' is tall, otherwise the height.
        If bkgSize.Width > bkgSize.Height Then
            Dim d As Integer = bkgSize.Width
            Dim daLengthX As Integer = CInt((Data.CondInfo.Area.AreaStopX - Data.CondInfo.Area.AreaStartX) * pxml)
            ' Example: pxml 2, MeasStepX 10 and d 1000 give posInfo(4) = 0.02. With PosX 100 on a
            ' 1000-pixel-wide image, posInfo(0) is (100 - 500) / 1000 + 0.01 = -0.39.
            posInfo(4) = CSng(Data.CondInfo.Area.MeasStepX * pxml / d)
            posInfo(5) = CSng(Data.CondInfo.Area.MeasStepZ * pyml / d)
            posInfo(0) = CSng(((Data.CalInfo(0).PosX - bkgSize.Width / 2)) / d + posInfo(4) / 2)
            ' With an extended area, the first cell starts AreaStartX (or AreaStartZ), converted
            ' to pixels, away from calibration point 0 instead of at the point itself.
            If Data.CondInfo.Area.ExArea.ExAreaEffect Then
                Dim st As Integer = CInt(Data.CalInfo(0).PosX + Data.CondInfo.Area.AreaStartX * pxml)
                posInfo(0) = CSng(((st - bkgSize.Width / 2)) / d + posInfo(4) / 2)
            End If
            posInfo(1) = CSng(((bkgSize.Height / 2) - Data.CalInfo(0).PosY) / d + posInfo(5) / 2)
            If Data.CondInfo.Area.ExArea.ExAreaEffect Then
                Dim st As Integer = CInt(Data.CalInfo(0).PosY - Data.CondInfo.Area.AreaStartZ * pyml)
                posInfo(1) = CSng(((bkgSize.Height / 2) - st) / d + posInfo(5) / 2)
            End If
            ' The / operator always divides in floating point, so an even count gives a half step:
            ' CountY 4 gives xz 3 and posInfo(2) = 1.5 × posInfo(4). For posInfo(3), MeasStepX 10,
            ' AreaStartY 20 and CountY 5 give (10 × 2.5 + 20) / 10 = 4.5 steps.
            posInfo(2) = CSng((xz / 2) * posInfo(4))

            posInfo(3) = CSng((((stepXmm) * ((xz + 1) / 2) + Data.CondInfo.Area.AreaStartY) / stepXmm) * posInfo(4))
        Else
            Dim d As Integer = bkgSize.Height
            Dim daLengthZ As Integer = CInt((Data.CondInfo.Area.AreaStopZ - Data.CondInfo.Area.AreaStartZ) * pyml)
            posInfo(4) = CSng(Data.CondInfo.Area.MeasStepX * pxml / d)
            posInfo(5) = CSng(Data.CondInfo.Area.MeasStepZ * pyml / d)
            posInfo(0) = CSng(((Data.CalInfo(0).PosX - bkgSize.Width / 2)) / d + posInfo(4) / 2)
            If Data.CondInfo.Area.ExArea.ExAreaEffect Then
                Dim st As Integer = CInt(Data.CalInfo(0).PosX + Data.CondInfo.Area.AreaStartX * pxml)
                posInfo(0) = CSng(((st - bkgSize.Width / 2)) / d + posInfo(4) / 2)
            End If
            posInfo(1) = CSng(((bkgSize.Height / 2) - Data.CalInfo(0).PosY) / d + posInfo(5) / 2)
            If Data.CondInfo.Area.ExArea.ExAreaEffect Then
                Dim st As Integer = CInt(Data.CalInfo(0).PosY - Data.CondInfo.Area.AreaStartZ * pyml)
                posInfo(1) = CSng(((bkgSize.Height / 2) - st) / d + posInfo(5) / 2)
            End If
            posInfo(2) = CSng((xz / 2) * posInfo(4))
            posInfo(3) = CSng((((stepXmm) * ((xz + 1) / 2) + Data.CondInfo.Area.AreaStartY) / stepXmm) * posInfo(4))
        End If
        f3D.Show()
        Logging.Write("Disp3D_Show", Logging.Level.Errs)
        f3D.Activate()
        Logging.Write("Disp3D_Activate", Logging.Level.Errs)
        Logging.Write("Disp3D_0", Logging.Level.Errs)
        f3D.StartDisp(arrayTraceData, GradientRes, strTmp, bkgSize, posInfo)
        Logging.Write("Disp3D_StartDisp", Logging.Level.Errs)
        f3D.Text = dataname
    End Sub

    ''' <summary>
    ''' Closes the 3D window before the base disposal. Overloads only hides the base Dispose(), so a
    ''' call made through a Form or IDisposable reference reaches the base directly and does not run
    ''' this.
    ''' </summary>
    Public Overloads Sub Dispose()
        If mOptionCheck.OptionValid("3D") Then
            If Not IsNothing(f3D) Then
                f3D.Close()
                f3D.Dispose()
                f3D = Nothing
            End If
        End If
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Updates the shared NoDataMode.DispMode even before a result is loaded. Re-applying the
    ''' current map kind is what redraws the views in the new mode.
    ''' </summary>
    Private Sub CbNoDataMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbNoDataMode.SelectedIndexChanged
        Try
            NoDataMode.DispMode = CType(cbNoDataMode.SelectedIndex, NoDataMode.DispModeType)
        Catch ex As Exception
            NoDataMode.DispMode = NoDataMode.DispModeType.Transparent
        End Try
        If Not IsLoaded Then Exit Sub

        Dim MapKind As Integer = ComboMapKind.SelectedIndex
        If Not IsNothing(Ctl3) Then
            Ctl3.SetMapKind(MapKind)
        End If
        If Not IsNothing(StdMap) Then
            StdMap.SetMapKind(MapKind)
        End If
    End Sub

    ''' <summary>
    ''' Stores the reject information in the data and in the trace window. It then re-applies the
    ''' range from the gradient text boxes through ButtonResFix, so every view refreshes.
    ''' </summary>
    Public Sub SetRejectInfo(ByVal rti As RejectTraceInfo)
        If Data IsNot Nothing Then
            Data.RTI = rti
        End If
        TraceResult?.SetRejectInfo(rti)
        ButtonResFix.PerformClick()
    End Sub

    ''' <summary>
    ''' Writes a one-page A4 PDF with a tag box, an instrument condition box, area and angle boxes
    ''' side by side, and a capture of TableLayoutPanel1 below. Vertical positions count rows of
    ''' StrLine (6). The condition box starts after ls + 1 rows and the area boxes after ls + ys +
    ''' 2, so each kind branch must set ys, the condition box height. PdfClose runs in Finally, so
    ''' it also runs after an error.
    ''' </summary>
    Public Sub ReportOut(ByVal Tg As TagInfo)
        If Not IsLoaded OrElse Data Is Nothing Then Exit Sub
        Dim fn As String = SelectFilePDFWrite("")
        If fn = "" = True Then Exit Sub
        Wait.Sleep(1000)
        Dim DocOut As New PDFOut
        Dim Item As New PDFOut.dInfo
        Dim StrLine As Single = 6
        Dim buf As String = ""
        Dim FcTitle As iTextSharp.text.BaseColor = iTextSharp.text.BaseColor.BLACK
        Dim FcTable As iTextSharp.text.BaseColor = iTextSharp.text.BaseColor.LightGray
        Dim ft As iTextSharp.text.Font = DocOut.GetFont("MS UI Gothic", 0, 9)
        Dim fTitle As New iTextSharp.text.Font(ft) With {.Color = FcTable}
        Try
            DocOut.PdfDocOpen(fn, "A4", False)
            DocOut.SetMargin(35, 0, 30, 0)
            Dim ls As Single = 7
            ' The tag box is 160 wide and ls (7) rows of StrLine plus 3 high.
            Item.Waku.Init(0, 0, 160, StrLine * ls + 3, 1.1, FcTitle)

            Dim lin As Single = 7
            Dim lc1 As Single = 60
            Dim lc2 As Single = 113
            Dim yoko As Single = 20
            Dim kankaku As Double = 0.5
            Dim y As Single = StrLine + StrLine
            Dim xDate As Single = 45
            Dim xtemp As Single = 45
            Dim xwid As Single = 150


            Dim y1 As Single = StrLine + StrLine
            Dim y2 As Single = y1 + StrLine
            Dim y3 As Single = y2 + StrLine
            lin = 7 : lc1 = 97 : xtemp = 84 : xDate = 60
            Dim xTmp As Single = 28
            xwid = 150
            yoko = 10


            Item.Items = New PDFOut.dItem(11) {}
            With Item
                '1行目
                .Items(0).Init("Tag Info.", "", 3.0!, 5, 30, "", 0, 0, ft, FcTitle)
                .Items(1).Init("Model", Tg.Model, lin, y1, xtemp, ":", yoko, kankaku, ft, FcTitle)
                .Items(2).Init("Lot  ", Tg.Lot, lin, y2, xtemp, ":", yoko, kankaku, ft, FcTitle)
                .Items(3).Init("Serial", Tg.Serial, lin, y3, xtemp, ":", yoko, kankaku, ft, FcTitle)

                Dim liny As Single = 13
                .Items(4).Init("Date", Tg.TestDate, lc1, y1, xDate, ":", liny, kankaku, ft, FcTitle)
                .Items(5).Init("Temp.", Tg.Temperature & " °", lc1, y2, xTmp, ":", liny, kankaku, ft, FcTitle)
                .Items(6).Init("Humi.", Tg.Humidity & " %", lc1 + xDate - xTmp, y2, xTmp, ":", liny, kankaku, ft, FcTitle)
                Dim liny2 As Single = 13
                .Items(7).Init("Operator", Tg.TestOperator, lc1, y3, xDate, ":", liny2, kankaku, ft, FcTitle)

                Dim y4 As Single = y3 + StrLine + 1
                .Items(8).Init("Comment", "", 3.0!, y4, 30, "", 0, 0, ft, FcTitle)
                y = y4 + 4
                lin = 6
                ' Only the first three comment lines fit, into Items(9) to Items(11); further
                ' lines are ignored. For CRLF text, splitting on CR leaves an LF at the start of
                ' the next piece, which Trim removes.
                Dim bils() As String = Tg.Comment.Split(ControlChars.Cr)
                For j As Integer = 0 To bils.Length - 1
                    If j > 2 Then
                        Exit For
                    Else
                        .Items(9 + j).Init("", bils(j).Trim, lin, y, xwid, "", 0, 0, ft, FcTitle)
                        y += 4
                    End If
                Next
                lin = 7 : lc1 = 60 : lc2 = 113 : yoko = 20 : kankaku = 0.5
                xDate = 45
                xtemp = 45
                xwid = 150
            End With
            DocOut.DispItem(Item)

            'SA Condition
            Dim ys As Single
            With Item
                Dim ConD As Plugin.Driver.SaParameter
                ' Each kind fills its own Items array and sets ys. Settings chosen automatically
                ' get a trailing "*" after the value.
                Select Case InstUnit.Kind
                    Case iKind.NormalSA
                        Dim c As New PluginSa
                        Dim Name As String = ""
                        c.CreateObject(InstUnit.Name, "", False, Name)
                        ys = 6.0
                        .Waku.Init(0, StrLine * (ls + 1), 160, StrLine * ys + 3, 1.1, FcTitle)
                        lin = 7 : lc1 = 60 : lc2 = 113
                        y = StrLine + StrLine
                        xDate = 45
                        .Items = New PDFOut.dItem(15) {}
                        ConD = Data.CondInfo.SaParam
                        .Items(0).Init(InstUnit.Name + " Condition", "", 3.0!, 5, 30, "", 0, 0, ft, FcTitle)
                        .Items(1).Init("Start Freq.", Plugin.Common.UnitEx.AddSubUnitWs(ConD.FreqStartHz, "") & "Hz", lin, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        .Items(2).Init("Stop Freq.", Plugin.Common.UnitEx.AddSubUnitWs(ConD.FreqStopHz, "") & "Hz", lc1, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        buf = ""
                        ' The coupling field is filled only when the driver object reports
                        ' DC-coupling support; otherwise it stays empty.
                        If c.DcCoupl() Then
                            If ConD.DcCoupling Then
                                buf = "DC"
                            Else
                                buf = "AC"
                            End If
                        End If
                        .Items(3).Init("Coupling", buf, lc2, y, xDate, ":", yoko, kankaku, ft, FcTitle)

                        y += StrLine
                        .Items(4).Init("Ref Level", ConD.ReferenceLevel & " " & InstUnit.MeasUnit, lin, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        .Items(5).Init("Offset", ConD.ReferenceLevelOffset & " dB", lc1, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        .Items(6).Init("ATT", ConD.AttDb & " dB", lc2, y, xDate, ":", yoko, kankaku, ft, FcTitle)

                        y += StrLine

                        buf = Plugin.Common.UnitEx.AddSubUnitWs(ConD.RbwHz, "") & "Hz"
                        If ConD.RbwAuto Then
                            buf += "*"
                        End If
                        .Items(7).Init("RBW", buf, lin, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        buf = Plugin.Common.UnitEx.AddSubUnitWs(ConD.VbwHz, "") & "Hz"
                        If ConD.VbwAuto Then
                            buf += "*"
                        End If
                        .Items(8).Init("VBW", buf, lc1, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        buf = Plugin.Common.UnitEx.AddSubUnitWs(ConD.SweepTimeS, "") & "s"
                        If ConD.SweepTimeAuto Then
                            buf += "*"
                        End If
                        .Items(9).Init("SweepTime", buf, lc2, y, xDate, ":", yoko, kankaku, ft, FcTitle)

                        y += StrLine
                        .Items(10).Init("Detector", ConD.DetectorShortStr, lin, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        .Items(11).Init("Trace Mode", SaParameter.MemberName(ConD.TraceMode), lc1, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        .Items(12).Init("SweepCount", ConD.SweepCount.ToString, lc2 - 1, y, xDate, ":", 21, kankaku, ft, FcTitle)

                        y += StrLine
                        .Items(13).Init("Pre AMP", ConD.PreAmp, lin, y, xDate, ":", 20, 0.5, ft, FcTitle)
                        .Items(14).Init("TracePoints", ConD.TracePoints.ToString, lc1, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        .Items(15).Init("", "", lc2, y, 0, "", 0, 1, ft, FcTitle)
                        ConD = Nothing
                    Case iKind.ELTw7904
                        ys = 5.0
                        .Waku.Init(0, StrLine * (ls + 1), 160, StrLine * ys + 3, 1.1, FcTitle)
                        lin = 7 : xDate = 150 : yoko = 35
                        y = StrLine + StrLine
                        .Items = New PDFOut.dItem(4) {}
                        Dim cond2 As Plugin.Driver.FieldTesterParameter = Data.CondInfo.TesterParam
                        .Items(0).Init(InstUnit.Name + " Condition", "", 3.0!, 5, 30, "", 0, 0, ft, FcTitle)
                        .Items(1).Init("Operating Mode.", cond2.ModeToString, lin, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        y += StrLine
                        .Items(2).Init("Detector", cond2.DetectorToString & "Hz", lin, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        y += StrLine
                        .Items(3).Init("Low Cut Frequency", cond2.LowCutToString, lin, y, xDate, ":", yoko, kankaku, ft, FcTitle)

                        y += StrLine
                        .Items(4).Init("Range", cond2.RangeToString, lin, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        cond2 = Nothing

                    Case iKind.NBM520
                        ' One row per parameter plus the title row. Example: 4 parameters give ys
                        ' 5, which covers Items(0) to Items(4).
                        ys = Data.CondInfo.SaParam.DefParam.Length + 1
                        .Waku.Init(0, StrLine * (ls + 1), 160, StrLine * ys + 3, 1.1, FcTitle)
                        lin = 7 : xDate = 150 : yoko = 35
                        y = StrLine
                        .Items = New PDFOut.dItem(ys - 1) {}
                        Dim cond2 As SaParameter = Data.CondInfo.SaParam
                        .Items(0).Init(InstUnit.Name + " Condition", "", 3.0!, 5, 30, "", 0, 0, ft, FcTitle)
                        For j As Integer = 1 To ys - 1
                            y += StrLine
                            .Items(j).Init(cond2.DefParam(j - 1).Name, cond2.DefParamVal(j - 1), lin, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        Next
                        cond2 = Nothing
                    Case iKind.NardaEHP50F
                        Dim StrA As String
                        Dim StrB As String
                        ' The stored Input/Range and Span parameters are indices into
                        ' ClassNardaEHP50F's text arrays.
                        Dim chNrd As Integer = CType(Data.CondInfo.SaParam.DefParamValue("Input/Range"), Integer)
                        Dim chSpan As Integer = CType(Data.CondInfo.SaParam.DefParamValue("Span"), Integer)
                        StrA = ClassNardaEHP50F.InputRangeArray(chNrd)
                        StrB = ClassNardaEHP50F.SpanArray(chSpan)
                        ys = 3
                        .Waku.Init(0, StrLine * (ls + 1), 160, StrLine * ys + 3, 1.1, FcTitle)
                        lin = 7 : xDate = 150 : yoko = 25
                        y = StrLine
                        .Items = New PDFOut.dItem(ys - 1) {}
                        .Items(0).Init(InstUnit.Name + " Condition", "", 3.0!, 5, 30, "", 0, 0, ft, FcTitle)
                        y += StrLine
                        .Items(1).Init("Input/Range", StrA, lin, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                        y += StrLine
                        .Items(2).Init("Span", StrB, lin, y, xDate, ":", yoko, kankaku, ft, FcTitle)
                End Select
            End With
            DocOut.DispItem(Item)

            'Measure Area Information
            Dim ysArea As Single = 5
            ' The area box takes the left half (width 79) below the condition box. The angle box
            ' takes the right half, starting at 81.
            Item.Waku.Init(0, StrLine * (ls + ys + 2), 79, StrLine * ysArea + 3, 1.1, FcTitle)
            lin = 7 : lc1 = 45 : y = StrLine : xDate = 35
            Item.Items = New PDFOut.dItem(7) {}
            With Item
                Dim k As AreaInfo = Data.CondInfo.Area
                .Items(0).Init("Area", "", 3.0!, 5, 30, "", 0, 0, ft, FcTitle)
                y += StrLine
                .Items(1).Init("Grid", k.MoveStep.ToString & " mm", lin, y, xDate, ":", 15, 0.5, ft, FcTitle)
                y += StrLine
                Dim d As Double = k.AreaStartX : buf = d.ToString
                ' When the extended area is in effect, its start and stop values replace the plain
                ' area values.
                If k.ExArea.ExAreaEffect Then
                    d = k.ExArea.mXStart : buf = d.ToString
                End If
                .Items(2).Init("X Start", buf & " mm", lin, y, xDate, ":", 15, 0.5, ft, FcTitle)
                d = k.AreaStopX : buf = d.ToString
                If k.ExArea.ExAreaEffect Then
                    d = k.ExArea.mXStop : buf = d.ToString
                End If
                .Items(3).Init("Stop", buf & " mm", lc1, y, xDate, ":", 12, 0.5, ft, FcTitle)
                y += StrLine
                d = k.AreaStartZ : buf = d.ToString
                If k.ExArea.ExAreaEffect Then
                    d = k.ExArea.mZStart : buf = d.ToString
                End If
                .Items(4).Init("Z Start", buf & " mm", lin, y, xDate, ":", 15, 0.5, ft, FcTitle)
                d = k.AreaStopZ : buf = d.ToString
                If k.ExArea.ExAreaEffect Then
                    d = k.ExArea.mZStop : buf = d.ToString
                End If
                .Items(5).Init("Stop", buf & " mm", lc1, y, xDate, ":", 12, 0.5, ft, FcTitle)
                y += StrLine
                d = k.AreaStartY : buf = d.ToString
                If k.ExArea.ExAreaEffect Then
                    d = k.ExArea.mYStart : buf = d.ToString
                End If
                .Items(6).Init("Y Start", buf & " mm", lin, y, xDate, ":", 15, 0.5, ft, FcTitle)
                d = k.AreaStopY : buf = d.ToString
                If k.ExArea.ExAreaEffect Then
                    d = k.ExArea.mYStop : buf = d.ToString
                End If
                .Items(7).Init("Stop", buf & " mm", lc1, y, xDate, ":", 12, 0.5, ft, FcTitle)
            End With
            DocOut.DispItem(Item)

            lin = 7 : lc1 = 45 : y = StrLine : xDate = 35
            Item.Items = New PDFOut.dItem(7) {}
            With Item
                Dim k As AreaInfoEx = Data.CondInfo.Area.ExArea
                ' Angle values are shown only when the extended area and its angle check are both
                ' on. Otherwise the box shows grey labels with empty values.
                If k.ExAreaEffect AndAlso k.AngleCheck Then
                    Item.Waku.Init(81, StrLine * (ls + ys + 2), 79, StrLine * ysArea + 3, 1.1, FcTitle)
                    .Items(0).Init("Angle Range", "", 3.0!, 5, 30, "", 0, 0, ft, FcTitle)
                    y += StrLine + StrLine
                    buf = k.Angle.Pitch.ToString("F0") & "°"
                    .Items(1).Init("Pitch", buf, lin, y, xDate, "Init :", 14, 0.5, ft, FcTitle)
                    buf = k.AgCheckR.Pitch.ToString("F0") & "°"
                    .Items(2).Init("Range", buf, lc1, y, xDate, ": ±", 14, 0.5, ft, FcTitle)
                    y += StrLine
                    buf = k.Angle.Roll.ToString("F0") & "°"
                    .Items(3).Init("Roll", buf, lin, y, xDate, "Init :", 14, 0.5, ft, FcTitle)
                    buf = k.AgCheckR.Roll.ToString("F0") & "°"
                    .Items(4).Init("Range", buf, lc1, y, xDate, ": ±", 14, 0.5, ft, FcTitle)
                    y += StrLine
                    buf = k.Angle.Yaw.ToString("F0") & "°"
                    .Items(5).Init("Yaw", buf, lin, y, xDate, "Init :", 14, 0.5, ft, FcTitle)
                    buf = k.AgCheckR.Yaw.ToString("F0") & "°"
                    .Items(6).Init("Range", buf, lc1, y, xDate, ": ±", 14, 0.5, ft, FcTitle)

                Else
                    Item.Waku.Init(81, StrLine * (ls + ys + 2), 79, StrLine * ysArea + 3, 1.1, FcTitle)
                    .Items(0).Init("Angle Range", "", 3.0!, 5, 30, "", 0, 0, fTitle, FcTable)
                    y += StrLine + StrLine

                    .Items(1).Init("Pitch", "", lin, y, xDate, "", 14, 0.5, fTitle, FcTable)
                    .Items(2).Init("Range", "", lc1, y, xDate, "", 14, 0.5, fTitle, FcTable)
                    y += StrLine
                    .Items(3).Init("Roll", "", lin, y, xDate, "", 14, 0.5, fTitle, FcTable)
                    .Items(4).Init("Range", "", lc1, y, xDate, "", 14, 0.5, fTitle, FcTable)
                    y += StrLine
                    .Items(5).Init("Yaw", "", lin, y, xDate, "", 14, 0.5, fTitle, FcTable)
                    .Items(6).Init("Range", "", lc1, y, xDate, "", 14, 0.5, fTitle, FcTable)
                End If
            End With
            DocOut.DispItem(Item)


            ' Worked example: NormalSA gives ys 6, so losY = 6 × (7 + 6 + 5 + 4) + 72 = 204.
            Dim bmp As Bitmap = ControlCapture.Capture2(TableLayoutPanel1)
            Dim losX As Single = 0
            Dim wid As Single = 154
            Dim lgt As Single = 72
            Dim losY As Single = StrLine * (ls + ys + ysArea + 4) + lgt
            DocOut.DrawSetImage(bmp, losX, losY, wid, lgt)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "エラー")
        Finally
            DocOut.PdfClose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the chosen PDF path, or "" on cancel.
    ''' </summary>
    Private Function SelectFilePDFWrite(ByVal InitDir As String) As String
        Dim fdlg As New SaveFileDialog
        Dim fnRet As String = ""
        Dim InitialDirectory As String = InitDir.Trim
        fdlg.InitialDirectory = InitialDirectory
        fdlg.Filter = "PDF(*.pdf)|*.pdf|All files (*.*)|*.*"
        fdlg.FilterIndex = 1
        If fdlg.ShowDialog() = DialogResult.OK Then
            fnRet = fdlg.FileName
        End If
        fdlg.Dispose()
        Return fnRet
    End Function

    ''' <summary>
    ''' Opens the extended-map window for the single-plane map, reusing an existing one. DoEvents
    ''' lets it finish showing before DispExtMap, which draws only into a visible window.
    ''' </summary>
    Private Sub CmenuExtedMap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmenuExtendMap2.Click
        If Not IsNothing(StdMap) Then
            If ExtMap Is Nothing Then ExtMap = New FormExtendMap
            ExtMap.ExtMapImageFlag = AppInfo.ExtMapImageFlag
            ExtMap.BackgroundImage = Nothing
            ExtMap.Show()
            Application.DoEvents()
            DispExtMap()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the extended map from the current view state when its window is visible. It reads
    ''' StdMap.ResDispEach, so it may be called only while StdMap exists.
    ''' </summary>
    Private Sub DispExtMap()
        If Not ExtMap Is Nothing Then
            If ExtMap.Visible Then
                ExtMap.NewMap(Data, GradientRes, NoiseMapRect, TraceResult.ZoneIndex1, TraceResult.ZoneIndex2,
                              ComboMapKind.SelectedIndex, CDbl(NumericResOpacity.Value), StdMap.ResDispEach, IndexY)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Copies the map image with markers, or the plain image for the three-cut view. Errors are
    ''' ignored.
    ''' </summary>
    Private Sub CmaneCopyImage2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmaneCopyImage2.Click, cmenuCopyImageWithMarker.Click
        Dim buf As Bitmap = GetMapImage(True)
        If Not IsNothing(buf) Then
            Try
                Dim MsgImageCopy As String = My.Resources.ResourceFormMain.MsgImageCopy
                ' Not disposed: Mono's clipboard keeps the bitmap itself, not a copy.
                Clipboard.SetImage(buf)
                MsgBox(MsgImageCopy, MsgBoxStyle.Information)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Saves the map image with markers. A cancelled dialog or an error saves nothing.
    ''' </summary>
    Private Sub CnenuSaveImage2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmenuSaveImageWithMarker.Click, cnenuSaveImage2.Click
        Dim buf As Bitmap = GetMapImage(True)
        If Not IsNothing(buf) Then
            Try
                Dim MsgImageSave As String = My.Resources.ResourceFormMain.MsgImageSave
                Dim fn As String = SelectFileImageWrite("")
                If fn = "" Then Exit Sub
                buf.Save(fn)
                buf.Dispose()
                MsgBox(MsgImageSave, MsgBoxStyle.Information)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub FormResult_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not ExtMap Is Nothing Then
            ExtMap.Close()
            ExtMap.Dispose()
            ExtMap = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Sets the THM method, redraws every view and shows the selected point's single THM value.
    ''' Like the axis combo, it has no IsLoaded check.
    ''' </summary>
    Private Sub CbSelMethodTHM_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSelMethodTHM.SelectedIndexChanged
        Data.Method = cbSelMethodTHM.Text
        If Not IsNothing(Ctl3) Then
            Ctl3.ReDraw()
        End If
        If Not IsNothing(StdMap) Then
            StdMap.ReDraw()
            DispExtMap()
        End If
        If Not IsNothing(TraceResult) Then
            TraceResult.TraceData = {Data(IndexX, IndexY, IndexZ).THMValue()}
            TraceResult.ReDraw()
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation only on the first deletion since the last load or successful save.
    ''' flgDeleteDone makes later deletions immediate.
    ''' </summary>
    Private Sub CmenuDeleteHere_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmenuDeleteHere.Click
        If flgDeleteDone = False Then
            If MsgBox(My.Resources.ResourceCommon.MsgFormResult8, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If
        DeleteHere()
        flgDeleteDone = True
    End Sub

    Private Sub CmenuShowWorst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmenuShowWorst.Click
        ShowWorst()
    End Sub

    ''' <summary>
    ''' Delete and move-to-plane-maximum are enabled only while the single-plane map is in
    ''' ResDispEach mode. The whole menu is disabled when no view exists, and its marker copy and
    ''' save entries are always hidden.
    ''' </summary>
    Private Sub ContextMenuStrip2_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip2.Opening
        cmenuCopyImageWithMarker.Visible = False
        cmenuSaveImageWithMarker.Visible = False
        ContextMenuStrip2.Enabled = Not StdMap Is Nothing Or Not Ctl3 Is Nothing

        Dim DeleteEnable As Boolean = False
        Dim AngleMapEnable As Boolean = False
        If Not StdMap Is Nothing Then
            If StdMap.ResDispEach Then
                DeleteEnable = True
                AngleMapEnable = True
            End If
        End If
        cmenuDeleteHere.Enabled = DeleteEnable
        cMenuMoveToMaxPtSelectedPlane.Enabled = AngleMapEnable
        cmenuExtendMap2.Enabled = Not StdMap Is Nothing
        If flgDeleteDone Then
            cmenuDeleteHere.ForeColor = Color.Red
        Else
            cmenuDeleteHere.ForeColor = SystemColors.ControlText
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected point's data after checking its indices against the bounds of
    ''' ArrayTraceData. The 3D window is closed because its array still holds the deleted point's
    ''' level. The views are redrawn, the trace is cleared, and ButtonResFix re-applies the current
    ''' range.
    ''' </summary>
    Private Sub DeleteHere()
        If Data Is Nothing Then Exit Sub
        If Data.ArrayTraceData Is Nothing Then Exit Sub
        If IndexX < 0 Or IndexX > Data.ArrayTraceData.GetUpperBound(0) Then Exit Sub
        If IndexY < 0 Or IndexY > Data.ArrayTraceData.GetUpperBound(1) Then Exit Sub
        If IndexZ < 0 Or IndexZ > Data.ArrayTraceData.GetUpperBound(2) Then Exit Sub
        Data(IndexX, IndexY, IndexZ) = Nothing
        Dim f3Back As Object = f3D
        If mOptionCheck.OptionValid("3D") AndAlso Not f3Back Is Nothing Then
            f3Back.Close()
            f3Back.Dispose()
            f3D = Nothing
        End If
        If Not StdMap Is Nothing Then
            StdMap.ReDraw()
        End If
        If Not Ctl3 Is Nothing Then
            Ctl3.ReDraw()
        End If
        TraceResult.ClearTrace()
        ButtonResFix.PerformClick()

    End Sub

    ''' <summary>
    ''' Opens at most one worst-point window: c is Nothing when none was ever made and True when the
    ''' last one is disposed. The handlers capture the trace window current at this moment. After a
    ''' later SetData they still drive that earlier window, while TraceResult_ZoneCanged uses the
    ''' new one.
    ''' </summary>
    Private Sub ShowWorst()
        Dim c As Boolean? = Worst?.IsDisposed
        If c Is Nothing OrElse c Then
            Dim wTraceResult As ITraceWindow = TraceResult
            If Not wTraceResult Is Nothing Then
                Dim wWorst As New WorstForm(Me)
                AddHandler wWorst.ZoneChanged,
                       Sub(s As Integer, e As Integer)
                           wTraceResult.ZoneIndex1 = s
                           wTraceResult.ZoneIndex2 = e
                           wTraceResult.ReDraw()
                           TraceResult_ZoneCanged(s, e)
                       End Sub
                AddHandler wWorst.XScaleChanged,
                        Sub(s As Object, e As String)
                            ' The requested item must be in the list; a failing selection is
                            ' ignored.
                            Try
                                CbLinLog.SelectedItem = e
                            Catch ex As Exception
                            End Try
                        End Sub
                AddHandler wWorst.YUnitChanged,
                        Sub(s As Object, e As String)
                            Try
                                ComboResUnit.SelectedItem = e
                            Catch ex As Exception
                            End Try
                        End Sub
                ' The window is shown with this form's Owner as its owner, not with this form.
                wWorst.Show(Owner, Data, wTraceResult.ZoneIndex1, wTraceResult.ZoneIndex2)
                Worst = wWorst
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when both files are written, otherwise -1; the deletion flag is cleared only
    ''' then.
    ''' </summary>
    Public Function SaveAs(ByVal DestName As String) As Integer
        Dim Ret As Integer = 0
        Try
            ' Both files are written even when the first write fails.
            If Data.WriteResult(DestName) <> 0 Then Ret = -1
            If Data.WriteAllTracesData(DestName) <> 0 Then Ret = -1
        Catch ex As Exception
            Ret = -1
        End Try
        If Ret = 0 Then flgDeleteDone = False
        Return Ret
    End Function

    ''' <summary>
    ''' Re-runs the depth handler on the current plane, which moves the single-plane map to that
    ''' plane's maximum.
    ''' </summary>
    Private Sub CMenuMoveToMaxPtSelectedPlane_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cMenuMoveToMaxPtSelectedPlane.Click
        CtlDepth_AreaChanged(IndexY)
    End Sub

    ''' <summary>
    ''' Moves the selection to the highest level over all planes, then syncs the depth indicator and
    ''' the views.
    ''' </summary>
    Private Sub CMenuMoveToMaxPtAllPlane_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cMenuMoveToMaxPtAllPlane.Click
        Data.GetMaxIndex(IndexX, IndexY, IndexZ, TraceResult.ZoneIndex1, TraceResult.ZoneIndex2)
        CtlDepth.SetArea(IndexY)
        CtlDepth_AreaChanged(IndexY)
    End Sub

    Private Sub CbLinLog_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbLinLog.SelectedIndexChanged
        If IsNothing(TraceResult) Then Exit Sub
        ' Under Option Compare Text, "log" in any letter case also selects the log axis.
        TraceResult.IsFreqLogScale = CbLinLog.Text = "Log"
    End Sub

    ''' <summary>
    ''' Only the spectrum-analyser trace window has a multiple-marker window.
    ''' </summary>
    Private Sub ButtonDispMaltipleMarkerWindow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDispMaltipleMarkerWindow.Click
        If TypeOf (TraceResult) Is TraceWindowSa Then
            DirectCast(TraceResult, TraceWindowSa).ShowMultipleMarkerWindow()
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Returns the window built by the last SetData, or Nothing before the first call.
    ''' </summary>
    Public Function GetTraceWindow() As ITraceWindow
        Return TraceResult
    End Function

    ''' <summary>
    ''' Returns a new button that copies the original's anchor, text and width. Clicking it calls
    ''' the original's PerformClick, so the original's own state, such as being hidden by SetData,
    ''' governs whether anything happens.
    ''' </summary>
    Public Function GetMultipleMarkerButton() As System.Windows.Forms.Button
        Dim b1 As Button = ButtonDispMaltipleMarkerWindow
        Dim ret As New Button With {.Anchor = b1.Anchor, .Text = b1.Text, .Width = b1.Width}
        AddHandler ret.Click, Sub(sender As Object, e As EventArgs) ButtonDispMaltipleMarkerWindow.PerformClick()
        Return ret
    End Function
End Class
