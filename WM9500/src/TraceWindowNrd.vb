' Draws a frequency-versus-level plot for a fixed 10 Hz to 400 kHz span inside a caller-supplied
' TableLayoutPanel, using three stacked PictureBoxes: PictureGrid holds the axis bitmap,
' PictureTrace holds the trace curves and peak marker, and PictureZone holds a translucent
' frequency zone that receives the mouse. The level axis is logarithmic over whole decades, kept
' as exponents in LevelMin_ and LevelMax_; when IsDiffreceData is set it is instead a fixed linear
' scale running down from Ref. DrawAxis, DrawTrace and DrawZone each repaint one layer and are
' usually called in that order. DrawTrace depends on PointD_X, which is filled only when
' PictureGrid is resized. The zone can be dragged, retyped in the text boxes or reset by
' double-click, and each such change reruns the peak search and raises ZoneChanged.
Option Compare Text
Option Strict On
Option Explicit On

Imports WM9500.My.Resources
Imports WM9500.FreqList
Imports Plugin
Imports Plugin.Common
Imports Plugin.Driver
Imports System.Math
Imports System.Text.RegularExpressions

''' <summary>
''' Members in the region at the end satisfy ITraceWindow with empty bodies or Nothing.
''' </summary>
Public Class TraceWindowNrd
    Implements ITraceWindow

    ''' <summary>ゾーン変更が発生したときに発生するイベント</summary>
    Public Event ZoneChanged(ByVal ZoneIndex1 As Integer, ByVal ZoneIndex2 As Integer) Implements ITraceWindow.ZoneChanged

    ''' <summary>
    ''' The caller's layout panel; InitializeComponent clears its controls and rebuilds the whole
    ''' view inside it.
    ''' </summary>
    Private WithEvents Panel As TableLayoutPanel = Nothing
    ''' <summary>
    ''' Bottom layer: DrawAxis paints the grid, frame and spec line into its image, and its size
    ''' changes drive PictGrid_SizeChanged.
    ''' </summary>
    Private WithEvents PictureGrid As PictureBox = Nothing
    ''' <summary>
    ''' Middle layer, parented to PictureGrid and kept at its size; DrawTrace replaces its image and
    ''' ClearTrace disposes it.
    ''' </summary>
    Private WithEvents PictureTrace As PictureBox = Nothing
    ''' <summary>
    ''' Top layer, parented to PictureTrace; it paints the zone band and receives every mouse event
    ''' used to drag the zone.
    ''' </summary>
    Private WithEvents PictureZone As PictureBox = Nothing
    Private WithEvents LabelUnit As Label = Nothing '単位
    Private WithEvents LabelModeTitle As Label = Nothing '項目名：MODE
    Private WithEvents LabelMode As Label = Nothing '項目：MODE
    Private WithEvents LabelDetTitle As Label = Nothing '項目名：DETECTOR
    Private WithEvents LabelDet As Label = Nothing '項目：DETECTOR
    Private WithEvents LabelLowCutTitle As Label = Nothing '項目名：LOWCUT
    Private WithEvents LabelLowCut As Label = Nothing '項目：LOWCUT
    Private WithEvents LabelRangeTitle As Label = Nothing '項目名：RANGE
    Private WithEvents LabelRange As Label = Nothing '項目：RANGE
    Private WithEvents LabelFreqStart As Label = Nothing
    Private WithEvents LabelFreqStop As Label = Nothing
    Private WithEvents LabelLevel1 As Label = Nothing
    Private WithEvents LabelLevel2 As Label = Nothing
    Private WithEvents LabelLevel3 As Label = Nothing
    Private WithEvents LabelLevel4 As Label = Nothing
    Private WithEvents LabelLevel5 As Label = Nothing
    Private WithEvents LabelLevel6 As Label = Nothing
    Private WithEvents LabelMarker As Label = Nothing
    Private WithEvents PanelHorLayout As TableLayoutPanel = Nothing 'パネル
    Private WithEvents PanelZoneStartFreq As Panel = Nothing 'パネル
    Private WithEvents LabelZoneStartFreq As Label = Nothing '周波数文字表示（テキストから変更可）
    Private WithEvents TextBoxZoneStartFreq As TextBox = Nothing 'この文字枠でENTERすれば値をかえられる
    Private WithEvents PanelZoneStopFreq As Panel = Nothing 'パネル
    Private WithEvents LabelZoneStopFreq As Label = Nothing '周波数文字表示（テキストから変更可）
    Private WithEvents TextBoxZoneStopFreq As TextBox = Nothing 'この文字枠でENTERすれば値をかえられる
    Private WithEvents LabelHyphen As Label = Nothing
    Private WithEvents PanelCheckBox As TableLayoutPanel = Nothing ' CheckBox表示用パネル枠
    Private WithEvents CheckBoxS As CheckBox = Nothing 'Trace Dispalyセレクト
    Private WithEvents CheckBoxX As CheckBox = Nothing 'Trace Dispalyセレクト
    Private WithEvents CheckBoxY As CheckBox = Nothing 'Trace Dispalyセレクト
    Private WithEvents CheckBoxZ As CheckBox = Nothing 'Trace Dispalyセレクト
    Private WithEvents CTMenuStrip As ContextMenuStrip
    Private WithEvents menuUpScl As ToolStripMenuItem
    Private WithEvents menuDownScl As ToolStripMenuItem

    Private Mode_ As String
    Private Det_ As String
    Private LCut_ As String
    Private Range_ As String

    Public Enum EnumPosition
        OutsizeZone = 0
        OnLineL = 1
        OnLineR = 2
        InsideZone = 3
    End Enum

    Public Enum EnumZoneMode
        Hide
        Part
        All
    End Enum

    ''' <summary>
    ''' True between a left MouseDown and the matching left MouseUp; while it is set, MouseMove
    ''' drags the zone instead of classifying the hover position.
    ''' </summary>
    Private MouseOn As Boolean = False
    ''' <summary>
    ''' Last mouse point handled during a drag; each move applies only the horizontal difference
    ''' from this point and then stores the new point.
    ''' </summary>
    Private MousePosLast As Point
    ''' <summary>
    ''' Zone edges in hertz; pixel positions are always recomputed from these values, so the zone
    ''' keeps its frequencies across resizes.
    ''' </summary>
    Private ZoneStartFreq As Double
    Private ZoneStopFreq As Double

    ''' <summary>
    ''' Pixel width on the inner side of each zone edge that still counts as grabbing that edge.
    ''' </summary>
    Private Const MouseTolerance As Integer = 8

    ''' <summary>
    ''' Set while hovering, not when the button is pressed, so the classification from the last
    ''' MouseMove before MouseDown decides what a drag moves.
    ''' </summary>
    Private Position As EnumPosition
    ''' <summary>
    ''' When False, DrawZone paints nothing, DrawTrace skips the peak search and clears LabelMarker,
    ''' and mouse moves only reset the cursor.
    ''' </summary>
    Private IsViewZoneValue As Boolean = True
    ''' <summary>
    ''' Per-trace level arrays indexed by FreqList index; DrawTrace reads entries 0 to 7590 and
    ''' stops drawing when an array is shorter than FreqList.Points.
    ''' </summary>
    Private TraceDataValueS() As Double = New Double() {}
    Private TraceDataValueX() As Double = New Double() {}
    Private TraceDataValueY() As Double = New Double() {}
    Private TraceDataValueZ() As Double = New Double() {}
    Private ReadOnly xStart As Double 'X軸開始の表示位置周波数(Hz)
    Private ReadOnly xStop As Double 'X軸終了の表示位置周波数(Hz)
    Private ReadOnly xUnit As String 'X軸単位(X-Y-Z)
    Private ReadOnly Visible_ As Boolean = True 'Form見え状態
    ''' <summary>
    ''' X pixel for each of the 7591 frequency indices; PictGrid_SizeChanged fills it and every
    ''' DrawTrace reuses it until the next resize.
    ''' </summary>
    Private PointD_X() As Single = New Single() {}
    Private ZoneMode As EnumZoneMode = EnumZoneMode.All
    Private ReadOnly ZoneStartFreq_Last As Double
    Private ReadOnly ZoneStopFreq_Last As Double
    ''' <summary>
    ''' Top of the linear scale: DrawTrace maps Ref to the top edge and Ref-100 to the bottom edge,
    ''' and DrawAxis labels the same values.
    ''' </summary>
    Private ReadOnly Ref As Double = 50 ' Ref Level
    Public Property IsDiffreceData As Boolean = False Implements ITraceWindow.IsDiffreceData
    ''' <summary>
    ''' Visibility of traces X, Y, Z and S, in that order; the defaults match the initial check
    ''' boxes, where only S is checked.
    ''' </summary>
    Public Property DispTrace() As Boolean() = {False, False, False, True} Implements ITraceWindow.DispTrace

    'Drawing Scale
    Private LevelMin_ As Integer = -11
    ''' <summary>
    ''' LevelMin_ and LevelMax_ are base-10 exponents of the log axis limits; the initial -11 and -1
    ''' give 1e-11 to 1e-1, a span of ten decades.
    ''' </summary>
    Private LevelMax_ As Integer = -1

    ''' <summary>
    ''' The setter takes the value's decade from Expo, clamps it to -12..-6 and, if it changed,
    ''' moves LevelMax_ so the span stays between 5 and 10 decades, then repaints grid and traces.
    ''' Example: with LevelMax_ = -1, setting 3e-12 gives Lvl = -12 and a span of 11, so LevelMax_
    ''' becomes -2.
    ''' </summary>
    Public Property LevelMin As Double Implements ITraceWindow.LevelMin
        Get
            Return 1.0 * (10 ^ LevelMin_)
        End Get
        Set(value As Double)
            Dim Lvl As Integer
            Lvl = Expo(value)
            If (Lvl < -12) Then Lvl = -12
            If (Lvl > -6) Then Lvl = -6
            ' An unchanged decade skips the redraw, so repeated clicks at a clamp limit do
            ' nothing.
            If (Lvl <> LevelMin_) Then
                LevelMin_ = Lvl
                Dim Step_ As Integer
                Step_ = LevelMax_ - LevelMin_
                ' Because the span always stays within 5 to 10 decades, DispYLabel's cases 5 to 10
                ' cover every span.
                If (Step_ > 10) Then
                    LevelMax_ = Lvl + 10
                ElseIf (Step_ < 5) Then
                    LevelMax_ = Lvl + 5
                End If
                DrawAxis()
                DrawTrace()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mirror of LevelMin with a clamp of -7..-1, adjusting LevelMin_ instead. Example: with
    ''' LevelMin_ = -7, setting 1e-4 gives Lvl = -4 and a span of 3, so LevelMin_ becomes -9.
    ''' </summary>
    Public Property LevelMax As Double Implements ITraceWindow.LevelMax
        Get
            Return 1.0 * (10 ^ LevelMax_)
        End Get
        Set(value As Double)
            Dim Lvl As Integer
            Lvl = Expo(value)
            If (Lvl < -7) Then Lvl = -7
            If (Lvl > -1) Then Lvl = -1
            If (Lvl <> LevelMax_) Then
                LevelMax_ = Lvl
                Dim Step_ As Integer
                Step_ = LevelMax_ - LevelMin_
                If (Step_ > 10) Then
                    LevelMin_ = Lvl - 10
                ElseIf (Step_ < 5) Then
                    LevelMin_ = Lvl - 5
                End If
                DrawAxis()
                DrawTrace()
            End If
        End Set
    End Property


    '【追加 2023.8.9】
    Public Property ColorX As Color = Color.Chartreuse Implements ITraceWindow.ColorX
    Public Property ColorY As Color = Color.LemonChiffon Implements ITraceWindow.ColorY
    Public Property ColorZ As Color = Color.LightPink Implements ITraceWindow.ColorZ
    Public Property ColorS As Color = Color.Yellow Implements ITraceWindow.ColorS
    ''' <summary>
    ''' DrawZone fills the band with this color at alpha 128, so the traces underneath stay visible.
    ''' </summary>
    Public Property ColorZone As Color = Color.RoyalBlue Implements ITraceWindow.ColorZone
    Public Property ColorSpec As Color = Color.Red Implements ITraceWindow.ColorSpec
    Public Property ColorGrid As Color = Color.SkyBlue Implements ITraceWindow.ColorGrid
    Public Property ColorWaku As Color = Color.SkyBlue Implements ITraceWindow.ColorWaku
    ''' <summary>
    ''' Spec polyline as (frequency in hertz, level) points; DrawAxis draws it in log mode only, and
    ''' only when it holds more than two points.
    ''' </summary>
    Public Property SpecLine As List(Of PointF) Implements ITraceWindow.SpecLine

    ''' <summary>
    ''' The trace setters store the caller's array reference; nothing is redrawn until DrawTrace
    ''' runs.
    ''' </summary>
    Public Property TraceDataX() As Double() Implements ITraceWindow.TraceDataX
        Get
            Return TraceDataValueX
        End Get
        Set(d() As Double)
            TraceDataValueX = d
        End Set
    End Property
    Public Property TraceDataY() As Double() Implements ITraceWindow.TraceDataY
        Get
            Return TraceDataValueY
        End Get
        Set(d() As Double)
            TraceDataValueY = d
        End Set
    End Property
    Public Property TraceDataZ() As Double() Implements ITraceWindow.TraceDataZ
        Get
            Return TraceDataValueZ
        End Get
        Set(d() As Double)
            TraceDataValueZ = d
        End Set
    End Property
    Public Property TraceDataS() As Double() Implements ITraceWindow.TraceDataS
        Get
            Return TraceDataValueS
        End Get
        Set(d() As Double)
            TraceDataValueS = d
        End Set
    End Property

    ''' <summary>
    ''' This class never assigns ZoneIndex1 or ZoneIndex2. Every ZoneChanged event uses whatever
    ''' value these properties last held, while dragging or typing only changes ZoneStartFreq and
    ''' ZoneStopFreq.
    ''' </summary>
    Public Property ZoneIndex1 As Integer Implements ITraceWindow.ZoneIndex1
    Public Property ZoneIndex2 As Integer Implements ITraceWindow.ZoneIndex2

    Public Property IsViewZone() As Boolean Implements ITraceWindow.IsViewZone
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

    Public Property StrUnit As String Implements ITraceWindow.StrUnit
        Get
            Return _StrUnit
        End Get
        Set(ByVal Value As String)
            _StrUnit = Value
        End Set
    End Property
    Dim _StrUnit As String


    ''' <summary>
    ''' Builds the controls inside LayoutPanel, stacks the three picture boxes and sets the fixed
    ''' span before ResetZone draws the first zone.
    ''' </summary>
    Public Sub New(ByVal LayoutPanel As TableLayoutPanel)
        ' Runs first, ahead of control creation and the first DrawZone.
        FreqList.Init()
        'パネルセット
        Panel = LayoutPanel
        'デザイナーで作成した部品を初期化
        InitializeComponent()
        'PictureZOneの上にPictureZoneのゾーン表示を描くので
        'PictureTraceの子にしておく
        PictureTrace.Parent = PictureGrid
        ' Parenting each layer to the one below lets the transparent upper picture boxes show the
        ' lower images, and gives all three layers the same client coordinates.
        PictureZone.Parent = PictureTrace
        'PictureZOneはPictureTraceに合わせるので原点は0,0とする
        PictureTrace.Location = New Point(0, 0)
        PictureZone.Location = New Point(0, 0)
        ' Sizes are copied here and again on every resize; FreqHzToXPos uses PictureZone's width
        ' while DrawAxis uses PictureGrid's, so the two must match.
        PictureTrace.Size = PictureGrid.Size
        PictureZone.Size = PictureGrid.Size
        '開始終了周波数→インデクスをセット 値変更の場合はPropertyで行抜き
        xStart = 10.0 'Hz
        ' xStart and xStop are ReadOnly, so they can only be set here; ResetZone, the text-box
        ' clamps, FreqHzToXPos's clamp and the decade count in DrawAxis all assume 10 Hz and 400
        ' kHz.
        xStop = 400000.0 'Hz
        xUnit = "Hz"

        ' Has to come after xStart and xStop are set, because it copies them into the zone edges.
        ResetZone()
    End Sub

    ''' <summary>
    ''' Shows the four condition strings in the header labels; On Error Resume Next ignores any
    ''' error raised while setting the label texts.
    ''' </summary>
    Public Sub DispEltCond(ByVal Mode As String,
                           ByVal Det As String,
                           ByVal LCut As String,
                           ByVal Range As String) Implements ITraceWindow.DispEltCond

        Mode_ = Mode
        Det_ = Det
        LCut_ = LCut
        Range_ = Range

        On Error Resume Next

        LabelMode.Text = Mode
        LabelDet.Text = Det ' Det & Avg
        LabelLowCut.Text = LCut
        LabelRange.Text = Range

    End Sub

    ''' <summary>
    ''' Paints a new grid bitmap for the current scale and puts it into PictureGrid; in log mode it
    ''' also rewrites the level labels through DispYLabel and draws the spec line.
    ''' </summary>
    Public Sub DrawAxis() Implements ITraceWindow.DrawAxis
        Dim Wc, Hc As Integer
        Dim bm As Bitmap
        Dim g As Graphics
        Wc = PictureGrid.ClientSize.Width
        Hc = PictureGrid.ClientSize.Height
        bm = New Bitmap(Wc, Hc)
        g = Graphics.FromImage(bm)
        BitmapEx.SetImage(PictureGrid, Nothing)
        Dim pnWaku, pnGridDot, pnGrid As Pen
        pnWaku = New Pen(Me.ColorWaku, 2)
        pnWaku.DashStyle = Drawing2D.DashStyle.Solid
        pnWaku.Alignment = Drawing2D.PenAlignment.Inset
        pnGridDot = New Pen(Me.ColorGrid, 1)
        pnGridDot.DashStyle = Drawing2D.DashStyle.Dot
        pnGridDot.Alignment = Drawing2D.PenAlignment.Center
        pnGrid = New Pen(Me.ColorGrid, 1)
        pnGrid.DashStyle = Drawing2D.DashStyle.Solid
        pnGrid.Alignment = Drawing2D.PenAlignment.Center
        Dim X, Y As Integer
        Dim XI, YI As Double
        Dim XX, YI1 As Integer
        Dim YJ As Integer
        Dim XJ, YJ1 As Integer
        Dim DeltaCnt As Integer
        Dim YXRate As Double
        'X軸
        YXRate = 4.0 + Log10(4.0)
        ' The four full decades (10 Hz to 100 kHz) each get a solid line at the decade start and
        ' dotted lines at 2x to 9x.
        For XJ = 0 To 3
            X = CInt(Wc * (XJ / YXRate))
            For XI = 1 To 9.0
                XX = CInt(Log10(XI) * (Wc / YXRate))
                If (XI = 1.0) Then
                    g.DrawLine(pnGrid, (X + XX), 0, (X + XX), (Hc - 1))
                Else
                    g.DrawLine(pnGridDot, (X + XX), 0, (X + XX), (Hc - 1))
                End If
            Next
        Next
        ' The last partial decade, 100 kHz to 400 kHz, gets lines only at 1x to 4x; the 4x line
        ' works out to exactly Wc, the right edge.
        X = CInt(Wc * 4 / YXRate)
        For XI = 1 To 4.0
            XX = CInt(Log10(XI) * (Wc / YXRate))
            If (XI = 1.0) Then
                g.DrawLine(pnGrid, (X + XX), 0, (X + XX), (Hc - 1))
            Else
                g.DrawLine(pnGridDot, (X + XX), 0, (X + XX), (Hc - 1))
            End If
        Next
        If IsDiffreceData Then 'LIN
            ' Linear mode: solid lines at tenths of the height, so each band covers 10 of the 100
            ' units between Ref and Ref-100.
            For YI = 0.1 To 0.9 Step 0.1
                Y = CInt((Hc - 1) * YI)
                g.DrawLine(pnGrid, 0, Y, (Wc - 1), Y)
            Next
            ' The labels run from Ref down to Ref-100 in steps of 20, matching the linear mapping
            ' in DrawTrace.
            LabelLevel1.Text = Ref.ToString("0")
            LabelLevel2.Text = (Ref - 20.0).ToString("0")
            LabelLevel3.Text = (Ref - 40.0).ToString("0")
            LabelLevel4.Text = (Ref - 60.0).ToString("0")
            LabelLevel5.Text = (Ref - 80.0).ToString("0")
            LabelLevel6.Text = (Ref - 100.0).ToString("0")

        Else 'Log 
            'Y軸
            Dim FreqArray2() As Double = New Double() {1, 2, 3, 4, 5, 6, 7, 8, 9}
            DispYLabel()
            ' Each decade gets a band Hc/DeltaCnt high, counted from the top; in each band there
            ' is a solid line at the decade boundary and dotted lines log10(k) of a band above it
            ' for k = 2..9. Example: Hc = 300 with 10 decades gives 30 px bands, and k = 2 sits 9
            ' px above the boundary.
            DeltaCnt = LevelMax_ - LevelMin_
            For YJ = 1 To DeltaCnt
                Y = CInt(Hc * (YJ / DeltaCnt))
                For YJ1 = 0 To (FreqArray2.Length - 1)
                    YI1 = CInt(Log10(FreqArray2(YJ1)) * (CDbl(Hc) / CDbl(DeltaCnt)))
                    If (YJ1 = 0) Then
                        g.DrawLine(pnGrid, 0, (Y - YI1), (Wc - 1), (Y - YI1))
                    Else
                        g.DrawLine(pnGridDot, 0, (Y - YI1), (Wc - 1), (Y - YI1))
                    End If
                Next
            Next
            'Specライン
            If Not IsNothing(SpecLine) AndAlso SpecLine.Count > 2 Then
                ' A level v maps to (log10(LevelMax) - log10(v)) / decades * Hc from the top.
                ' Example: with limits 1e-1 and 1e-11, v = 1e-6 gives (-1 + 6) / 10 = 0.5, the
                ' middle of the plot.
                Dim LogMax As Double = Log10(LevelMax)
                Dim LogDeno As Double = Log10(LevelMax) - Log10(LevelMin)
                Dim pnSpec As Pen
                pnSpec = New Pen(ColorSpec, 3)
                pnSpec.DashStyle = Drawing2D.DashStyle.Solid
                pnSpec.Alignment = Drawing2D.PenAlignment.Center
                Dim x1, y1, x2, y2 As Integer
                ' Spec x positions go from frequency to index to display fraction, the same path
                ' PointD_X uses, so the spec line lines up with the traces.
                x1 = CInt(FreqList.Idx2DispPx(FreqList.FreqHz2Idx(SpecLine(0).X)) * (Wc - 1))
                y1 = CInt(((LogMax - Log10(CDbl(SpecLine(0).Y))) / LogDeno) * Hc)
                For i As Integer = 1 To SpecLine.Count - 1
                    x2 = CInt(FreqList.Idx2DispPx(FreqList.FreqHz2Idx(SpecLine(i).X)) * (Wc - 1))
                    y2 = CInt(((LogMax - Log10(CDbl(SpecLine(i).Y))) / LogDeno) * Hc)
                    g.DrawLine(pnSpec, x1, y1, x2, y2)
                    x1 = x2
                    y1 = y2
                Next
                pnSpec.Dispose()
            End If

        End If
        '枠
        g.DrawRectangle(pnWaku, New Rectangle(0, 0, Wc - 1, Hc - 1))
        pnGridDot.Dispose()
        pnGrid.Dispose()
        pnWaku.Dispose()
        g.Dispose()
        PictureGrid.Image = bm
        PictureGrid.Refresh()
    End Sub

    ''' <summary>
    ''' Sets all four arrays to Nothing and disposes the trace image; afterwards the trace getters
    ''' return Nothing, DrawTrace draws no curve and GetPeak returns early because the S array is
    ''' missing.
    ''' </summary>
    Public Sub ClearTrace() Implements ITraceWindow.ClearTrace
        'Z軸なしでお願いします
        'Z軸なしという意味はBitmapイメージを持つと思います
        'それを単に消去してください
        If Not IsNothing(TraceDataValueX) Then
            TraceDataValueX = Nothing
        End If
        If Not IsNothing(TraceDataValueY) Then
            TraceDataValueY = Nothing
        End If
        If Not IsNothing(TraceDataValueZ) Then
            TraceDataValueZ = Nothing
        End If
        If Not IsNothing(TraceDataValueS) Then
            TraceDataValueS = Nothing
        End If
        If Not IsNothing(PictureTrace.Image) Then
            PictureTrace.Image.Dispose()
            PictureTrace.Image = Nothing
        End If
        LabelMarker.Text = ""
        LabelMarker.Refresh()
    End Sub
    ''' <summary>
    ''' Repaints PictureTrace. When the zone is shown, it finds the highest visible level inside the
    ''' zone, writes it to LabelMarker and draws a red vertical line there. It then draws each
    ''' visible trace as one polyline through all 7591 points.
    ''' </summary>
    Public Sub DrawTrace(Optional ByVal DispPeak As Boolean = True) Implements ITraceWindow.DrawTrace
        BitmapEx.SetImage(PictureTrace, Nothing)

        ' With every trace hidden, the layer stays empty and LabelMarker keeps its previous text.
        If Not DispTrace.Contains(True) Then
            'すべてTRACEが非表示(X,Y,Z,S)の場合はここで終了
            Return
        End If

        Dim PcW, PcH As Integer
        PcW = PictureTrace.ClientSize.Width - 1
        PcH = PictureTrace.ClientSize.Height - 1
        ' The bitmap is one pixel narrower and shorter than the client area, matching PcW and PcH
        ' above.
        Dim bm As Image = New Bitmap(PcW, PcH)
        Dim g As Graphics = Graphics.FromImage(bm)

        Dim Y As Integer = -1

        If IsViewZoneValue Then
            ' The peak is searched only over visible traces between the indices of ZoneStartFreq
            ' and ZoneStopFreq. Y comes back as -1 when nothing is found, and the marker is skipped.
            Dim y2 As Double = GetPeak(FreqHztoIndX(ZoneStartFreq), FreqHztoIndX(ZoneStopFreq), Y)
            If (Y >= 0) And (Y < FreqList.Points) Then
                Dim F As Double = IndXtoFreqHz(Y)
                Dim Mes As String
                ' Difference data is labelled in dB and other data in T, both after formatting by
                ' UnitEx.AddSubUnit.
                If IsDiffreceData Then
                    Mes = ("Peak Level  " &
                           UnitEx.AddSubUnit(y2, "0.##") & "dB" & " ," &
                           "   " &
                           UnitEx.AddSubUnit(F, "0.##") & xUnit)
                Else
                    Mes = ("Peak Level  " &
                           UnitEx.AddSubUnit(y2, "0.##") & "T" & " ," &
                           "   " &
                           UnitEx.AddSubUnit(F, "0.##") & xUnit)
                End If
                LabelMarker.Text = Mes
                LabelMarker.Refresh()

                Dim pn As Pen
                pn = New Pen(Color.Red, 1)
                pn.DashStyle = Drawing2D.DashStyle.Solid
                pn.Alignment = Drawing2D.PenAlignment.Center
                Dim XX As Single
                ' The marker's x position uses the same index-to-display fraction as PointD_X,
                ' scaled by PcW-1.
                XX = CSng((PcW - 1) * FreqList.Idx2DispPx(Y))
                g.DrawLine(pn, XX, 2, XX, PcH - 4)
                pn.Dispose()
            End If
        Else
            LabelMarker.Text = ""
            LabelMarker.Refresh()
        End If

        'Trace
        Dim J As Integer
        ' Any exception inside this block, such as indexing PointD_X before the first resize has
        ' filled it, skips the image assignment, so the trace layer stays blank.
        Try
            ' DP is the last index; pnt, PointD_X and the level arrays are all read at indices
            ' 0..7590.
            Dim DP As Integer = 7590
            Dim LogMax As Double = Log10(LevelMax)
            Dim LogDeno As Double = Log10(LevelMax) - Log10(LevelMin)
            Dim vary() As Double = New Double() {}
            Dim pnt(DP) As PointF

            ' Runs from S (3) down to X (0), so S is drawn first and X is drawn last, on top.
            For J = 3 To 0 Step -1
                If DispTrace(J) = True Then
                    Dim pn As Pen 'グラフ線は2ドット幅にする
                    Dim ClrTr As Color = New Color
                    Select Case J
                        Case 0
                            ClrTr = ColorX
                            vary = TraceDataValueX
                        Case 1
                            ClrTr = ColorY
                            vary = TraceDataValueY
                        Case 2
                            ClrTr = ColorZ
                            vary = TraceDataValueZ
                        Case 3
                            ClrTr = ColorS
                            vary = TraceDataValueS
                    End Select
                    ' Exit For leaves the loop, so a missing or short array also prevents every
                    ' trace with a lower index from being drawn.
                    If vary Is Nothing OrElse vary.Length < FreqList.Points Then
                        'TraceDisp記録領域が未確保の場合アウト
                        Exit For
                    End If
                    pn = New Pen(ClrTr, 1)
                    pn.DashStyle = Drawing2D.DashStyle.Solid
                    pn.Alignment = Drawing2D.PenAlignment.Center
                    If IsDiffreceData Then 'LIN

                        ' Linear mapping: y = (Ref - v) * (PcH-1)/100, so Ref lands at the top and
                        ' Ref-100 at the bottom. Example: v = 0 with Ref = 50 lands at half
                        ' height.
                        Dim YY As Double = (PcH - 1) / 100.0
                        For JJ As Integer = 0 To DP
                            pnt(JJ).X = PointD_X(JJ)
                            pnt(JJ).Y = CSng((Ref - vary(JJ)) * YY)

                        Next

                    Else 'Log
                        For JJ As Integer = 0 To DP
                            pnt(JJ).X = PointD_X(JJ)

                            ' Same log mapping as the spec line: a value equal to LevelMax lands
                            ' at the top and one equal to LevelMin lands at PcH.
                            Dim Y2 As Double = Log10(vary(JJ))
                            pnt(JJ).Y = CSng(((LogMax - Y2) / LogDeno) * PcH)
                        Next
                    End If
                    g.DrawLines(pn, pnt)
                    pn.Dispose()
                End If
            Next

            g.Dispose()
            PictureTrace.Image = bm
            PictureTrace.Refresh()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Restores the zone to the full span and repaints only the zone layer; callers that need a new
    ''' peak also call DrawTrace.
    ''' </summary>
    Public Sub ResetZone() Implements ITraceWindow.ResetZone
        ZoneStartFreq = xStart '10.0
        ZoneStopFreq = xStop '400kHz
        DrawZone()
    End Sub

    ''' <summary>
    ''' Repaints all three layers, bottom to top.
    ''' </summary>
    Public Sub ReDraw() Implements ITraceWindow.ReDraw
        DrawAxis()
        DrawTrace()
        DrawZone()
    End Sub

    ''' <summary>
    ''' Like ReDraw, but discards the trace data instead of drawing it.
    ''' </summary>
    Public Sub Clear() Implements ITraceWindow.Clear
        DrawAxis()
        ClearTrace()
        DrawZone()
    End Sub

    ''' <summary>
    ''' Refreshes the zone labels and, when the zone is shown, paints the band from the start edge
    ''' to the stop edge, inset 2 px at top and bottom.
    ''' </summary>
    Public Sub DrawZone() Implements ITraceWindow.DrawZone
        BitmapEx.SetImage(PictureZone, Nothing)

        UpdateZoneValueIndicator()
        If IsViewZoneValue Then
            Try
                Dim PcW, PcH As Integer
                PcW = PictureZone.ClientSize.Width
                PcH = PictureZone.ClientSize.Height
                Dim bm As Image = New Bitmap(PcW, PcH)
                Dim g As Graphics = Graphics.FromImage(bm)

                Dim br As New SolidBrush(Color.FromArgb(128, Me.ColorZone))

                Dim X0 As Integer = FreqHzToXPos(ZoneStartFreq)
                ' The +1 keeps a one-pixel band when both edges fall on the same pixel.
                Dim PCW0 As Integer = FreqHzToXPos(ZoneStopFreq) - X0 + 1
                g.FillRectangle(br, X0, 2, PCW0, PcH - 4)

                br.Dispose()
                g.Dispose()

                PictureZone.Image = bm
                PictureZone.Refresh()
            Catch ex As Exception
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Keeps the upper layers at PictureGrid's size, rebuilds PointD_X for the new width and
    ''' repaints all layers.
    ''' </summary>
    Private Sub PictGrid_SizeChanged(sender As Object, e As EventArgs) Handles PictureGrid.SizeChanged

        Dim Wc As Integer
        Dim Hc As Integer
        Wc = PictureGrid.ClientSize.Width
        Hc = PictureGrid.ClientSize.Height
        ' If either dimension is under 10 px, the handler returns without resizing or redrawing.
        If (Wc < 10) OrElse (Hc < 10) Then Exit Sub
        PictureTrace.Size = PictureGrid.Size
        PictureZone.Size = PictureGrid.Size

        Dim maxW As Integer
        maxW = PictureTrace.ClientSize.Width - 1

        ' ReDim without Preserve allocates 7591 new entries, one per frequency index.
        ReDim PointD_X(7590)

        For idx As Integer = 0 To 7590
            PointD_X(idx) = CSng(FreqList.Idx2DispPx(idx) * maxW)
        Next
        DrawAxis()
        DrawTrace()
        DrawZone()
    End Sub

    ''' <summary>
    ''' Only the left button starts a drag, and a second press during an active drag is ignored.
    ''' </summary>
    Private Sub PictureZoneValue_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureZone.MouseDown

        If e.Button = MouseButtons.Left Then
            If MouseOn Then Exit Sub
            MouseOn = True
            MousePosLast = New Point(e.X, e.Y)
        End If

    End Sub

    '【変更 2023.9.18】
    Private Sub PictZone_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureZone.MouseMove

        ' While hovering, it classifies the pointer against the zone edges and sets the cursor;
        ' while dragging, it moves one edge or the whole zone, redraws trace and zone, and raises
        ' ZoneChanged.
        If Not IsViewZoneValue Then
            PictureZone.Cursor = Cursors.Default
            Exit Sub
        End If

        Dim X0 As Integer = FreqHzToXPos(ZoneStartFreq)
        Dim X1 As Integer = FreqHzToXPos(ZoneStopFreq)

        If MouseOn Then

            ' Only horizontal movement counts, so a move with no change in x returns before any
            ' redraw.
            Dim XC As Integer = e.X - MousePosLast.X : If XC = 0 Then Exit Sub
            Dim maxW As Integer = PictureZone.ClientSize.Width - 1
            Dim newX0 As Integer = X0
            Dim newX1 As Integer = X1

            ZoneMode = EnumZoneMode.Part
            Select Case CType(Me.Position, EnumPosition)

                ' Dragging the left edge past the right edge pins it at the right edge and hands
                ' the drag over to the right edge. Example: X0 = 100, X1 = 105 and XC = 10 give
                ' 110, Min reduces it to 105, and Position becomes OnLineR, so later moves push
                ' the right edge.
                Case EnumPosition.OnLineL
                    newX0 = newX0 + XC
                    If newX0 < 0 Then newX0 = 0
                    If newX0 > maxW Then newX0 = maxW
                    Dim newX0_ As Integer = Min(newX0, newX1)
                    If newX0_ <> newX0 Then
                        newX0 = newX0_
                        Me.Position = EnumPosition.OnLineR
                    End If
                ' Mirror case: the right edge dragged left of the left edge stops there, and
                ' Position becomes OnLineL.
                Case EnumPosition.OnLineR
                    newX1 = newX1 + XC
                    If newX1 < 0 Then newX1 = 0
                    If newX1 > maxW Then newX1 = maxW
                    Dim newX1_ As Integer = Max(newX0, newX1)
                    If newX1_ <> newX1 Then
                        newX1 = newX1_
                        Me.Position = EnumPosition.OnLineL
                    End If
                ' Moving the whole zone keeps its pixel width and stops at either border. Example:
                ' X0 = 20, X1 = 80 and XC = -30 give X0 = 0 and X1 = 60.
                Case EnumPosition.InsideZone
                    If newX0 + XC < 0 Then
                        newX1 = newX1 - newX0
                        newX0 = 0
                    ElseIf newX1 + XC > maxW Then
                        newX0 = maxW - (newX1 - newX0)
                        newX1 = maxW
                    Else
                        newX0 = newX0 + XC
                        newX1 = newX1 + XC
                    End If
                Case Else
                    Exit Sub
            End Select
            ' Only edges whose pixel position changed are converted back to hertz, so an untouched
            ' edge keeps its exact frequency instead of drifting through pixel rounding.
            If newX0 <> X0 Then
                ZoneStartFreq = XPosToFreqHz(newX0)
            End If
            If newX1 <> X1 Then
                ZoneStopFreq = XPosToFreqHz(newX1)
            End If

            DrawTrace()
            DrawZone()
            ' Storing the point after each applied move makes XC the step since the last handled
            ' event rather than since MouseDown.
            MousePosLast = New Point(e.X, e.Y)
            ' ゾーン変更メッセージ通知
            RaiseEvent ZoneChanged(Me.ZoneIndex1, Me.ZoneIndex2)
        Else
            ' The three tests run in order and a later match wins: the left band spans X0-2 to
            ' X0+8, the right band spans X1-8 to X1+2, and inside requires more than 10 px from
            ' each edge. Example: with X0 = 100 and X1 = 105, e.X = 103 matches both edge bands,
            ' so OnLineR wins.
            Position = EnumPosition.OutsizeZone
            If (e.X >= X0 - 2) AndAlso ((e.X <= X0 + MouseTolerance)) Then
                Position = EnumPosition.OnLineL
                PictureZone.Cursor = Cursors.VSplit
            End If
            If (e.X >= X1 - MouseTolerance) AndAlso ((e.X <= X1 + 2)) Then
                Position = EnumPosition.OnLineR
                PictureZone.Cursor = Cursors.VSplit
            End If
            If (e.X > X0 + MouseTolerance + 2) AndAlso (e.X < X1 - MouseTolerance - 2) Then
                Position = EnumPosition.InsideZone
                PictureZone.Cursor = Cursors.NoMoveHoriz
            End If
            If Position = EnumPosition.OutsizeZone Then PictureZone.Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Releasing the left button ends the drag; releasing the right button repaints the trace
    ''' layer.
    ''' </summary>
    Private Sub PictureZoneValue_MouseUp(sender As Object, e As MouseEventArgs) Handles PictureZone.MouseUp
        If e.Button = MouseButtons.Left Then
            If MouseOn = False Then Exit Sub
            MouseOn = False
        End If
        '右クリックの時にWatefall,TraceをRefreshする⇒右メニューでWatefall,TraceのON/OFF処理が発生する
        If e.Button = MouseButtons.Right Then
            DrawTrace()
        End If
    End Sub

    ''' <summary>
    ''' A left double-click restores the full span, reruns the peak search and notifies listeners.
    ''' </summary>
    Private Sub PictureZoneValue_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles PictureZone.MouseDoubleClick
        If IsViewZoneValue AndAlso (e.Button = MouseButtons.Left) Then
            ResetZone()
            DrawTrace()
            ' ゾーン変更メッセージ通知
            RaiseEvent ZoneChanged(Me.ZoneIndex1, Me.ZoneIndex2)
        End If
    End Sub

    ''' <summary>デザイナーの画面を初期化</summary>
    Private Sub InitializeComponent()

        Panel.Controls.Clear()

        Dim FontEx As Font = New Font("MS UI Gothic", 9.0F, FontStyle.Regular, GraphicsUnit.Point, CType(128, Byte))

        PictureGrid = New PictureBox
        PictureTrace = New PictureBox
        PictureZone = New PictureBox
        LabelUnit = New Label()
        LabelModeTitle = New Label()
        LabelMode = New Label()
        LabelDetTitle = New Label()
        LabelDet = New Label()
        LabelLowCutTitle = New Label()
        LabelLowCut = New Label()
        LabelRangeTitle = New Label()
        LabelRange = New Label()
        LabelFreqStart = New Label()
        LabelFreqStop = New Label()
        LabelLevel1 = New Label()
        LabelLevel2 = New Label()
        LabelLevel3 = New Label()
        LabelLevel4 = New Label()
        LabelLevel5 = New Label()
        LabelLevel6 = New Label()
        '外枠更新停止
        Panel.SuspendLayout()
        '背景
        Panel.BackColor = Color.DarkSlateGray
        '列数
        Panel.ColumnCount = 10
        '列幅指定
        Panel.ColumnStyles.Clear()
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40)) 'LEVEL1
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 44)) 'Mode
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 26))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 36)) 'Det
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 14))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 60)) 'Low Cut
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 10))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 48)) 'RANGE
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 10))
        Panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 4)) '余白
        '行数
        Panel.RowCount = 15
        '行幅指定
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
        Panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 50)) 'グラフ画像の下に程よいスペースを入れておかないと左右のスケールラベルの位置がずれてしまう
        '部品追加(単位)
        Panel.Controls.Add(Me.LabelUnit, 0, 0)
        LabelUnit.Name = "LabelUnit"
        Panel.SetRowSpan(LabelUnit, 2)
        LabelUnit.Text = "[T]"
        LabelUnit.TextAlign = ContentAlignment.MiddleCenter
        '部品追加(項目名：MODE)
        Panel.Controls.Add(Me.LabelModeTitle, 1, 1)
        LabelModeTitle.Name = "LabelModeTitle"
        LabelModeTitle.Text = "Mode"
        LabelModeTitle.TextAlign = ContentAlignment.MiddleRight
        '部品追加(項目：MODE)
        Panel.Controls.Add(Me.LabelMode, 2, 1)
        LabelMode.Name = "LabelMode"
        LabelMode.Text = ""
        LabelMode.TextAlign = ContentAlignment.MiddleLeft
        '部品追加(項目名：Detector)
        Panel.Controls.Add(Me.LabelDetTitle, 3, 1)
        LabelDetTitle.Name = "LabelDetTitle"
        LabelDetTitle.Text = "Det"
        LabelDetTitle.TextAlign = ContentAlignment.MiddleRight
        '部品追加(項目：Detector)
        Panel.Controls.Add(Me.LabelDet, 4, 1)
        LabelDet.Name = "LabelDet"
        LabelDet.Text = "Stnd"
        LabelDet.TextAlign = ContentAlignment.MiddleLeft
        '部品追加(項目名：LOW CUT)
        Panel.Controls.Add(Me.LabelLowCutTitle, 5, 1)
        LabelLowCutTitle.Name = "LabelLowCutTitle"
        LabelLowCutTitle.Text = "LowCut"
        LabelLowCutTitle.TextAlign = ContentAlignment.MiddleRight
        '部品追加(項目：LOW CUT)
        Panel.Controls.Add(Me.LabelLowCut, 6, 1)
        LabelLowCut.Name = "LabelLowCut"
        LabelLowCut.Text = ""
        LabelLowCut.TextAlign = ContentAlignment.MiddleLeft
        '部品追加(項目名：RANGE)
        Panel.Controls.Add(Me.LabelRangeTitle, 7, 1)
        LabelRangeTitle.Name = "LabelRangeTitle"
        LabelRangeTitle.Text = "Range"
        LabelRangeTitle.TextAlign = ContentAlignment.MiddleRight
        '部品追加(項目：Range)
        Panel.Controls.Add(Me.LabelRange, 8, 1)
        LabelRange.Name = "LabelRange"
        LabelRange.Text = ""
        LabelRange.TextAlign = ContentAlignment.MiddleLeft
        '部品追加(レベル)
        Panel.Controls.Add(Me.LabelLevel1, 0, 2)
        LabelLevel1.Name = "LabelLevel1"
        LabelLevel1.TextAlign = ContentAlignment.MiddleRight
        Panel.Controls.Add(Me.LabelLevel2, 0, 4)
        LabelLevel2.Name = "LabelLevel2"
        LabelLevel2.TextAlign = ContentAlignment.MiddleRight
        Panel.Controls.Add(Me.LabelLevel3, 0, 6)
        LabelLevel3.Name = "LabelLevel3"
        LabelLevel3.TextAlign = ContentAlignment.MiddleRight
        Panel.Controls.Add(Me.LabelLevel4, 0, 8)
        LabelLevel4.Name = "LabelLevel4"
        LabelLevel4.TextAlign = ContentAlignment.MiddleRight
        Panel.Controls.Add(Me.LabelLevel5, 0, 10)
        LabelLevel5.Name = "LabelLevel5"
        LabelLevel5.TextAlign = ContentAlignment.MiddleRight
        Panel.Controls.Add(Me.LabelLevel6, 0, 12)
        LabelLevel6.Name = "LabelLevel6"
        LabelLevel6.TextAlign = ContentAlignment.MiddleRight

        '部品追加(グラフ)
        Panel.Controls.Add(Me.PictureGrid, 1, 2)
        PictureGrid.Name = "PictureGrid"
        Panel.SetColumnSpan(PictureGrid, 8)
        Panel.SetRowSpan(PictureGrid, 11)
        PictureGrid.Margin = New Padding(4, 4, 4, 4)
        PictureTrace.Name = "PictureTrace"
        PictureTrace.TabStop = False
        PictureZone.Name = "PictureZone"
        PictureZone.TabStop = False

        '部品の設定まとめ
        For Each c As Control In Panel.Controls
            Try
                c.Dock = DockStyle.Fill
                c.BackColor = Color.Transparent
                If TypeOf c Is Label Then
                    c.Margin = New Padding(2, 3, 0, 0)
                    c.ForeColor = Color.White
                    c.Font = FontEx
                    With CType(c, Label)
                        .Dock = DockStyle.None
                        .Height = 16 ' a whole line of the font (Mono draws no line cut off)
                        .BorderStyle = BorderStyle.None
                        .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
                    End With
                End If
            Catch ex As Exception
                Debugger.Break()
            End Try
        Next

        'パネル(Mode/Det/LowCut/Range)
        PanelHorLayout = New TableLayoutPanel
        PanelZoneStartFreq = New Panel

        LabelZoneStartFreq = New Label
        TextBoxZoneStartFreq = New TextBox
        PanelZoneStopFreq = New Panel

        LabelZoneStopFreq = New Label
        TextBoxZoneStopFreq = New TextBox

        LabelHyphen = New Label

        Panel.Controls.Add(PanelHorLayout, 1, 13)
        Panel.SetColumnSpan(PanelHorLayout, 8)
        PanelHorLayout.Name = "PanelHorLayout"
        PanelHorLayout.Dock = DockStyle.Fill
        PanelHorLayout.Margin = New Padding(0, 0, 0, 0)

        PanelHorLayout.SuspendLayout()

        PanelHorLayout.BackColor = Color.Transparent
        PanelHorLayout.ColumnCount = 5

        PanelHorLayout.ColumnStyles.Clear()
        PanelHorLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 22))
        PanelHorLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 28))
        PanelHorLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 16))
        PanelHorLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 28))
        PanelHorLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 22))

        PanelHorLayout.RowCount = 3
        PanelHorLayout.RowStyles.Clear()
        PanelHorLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        PanelHorLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        PanelHorLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        '部品追加(パネル)
        PanelHorLayout.Controls.Add(LabelFreqStart, 0, 0)
        PanelHorLayout.Controls.Add(PanelZoneStartFreq, 1, 0)
        PanelZoneStartFreq.Controls.Add(LabelZoneStartFreq)
        PanelZoneStartFreq.Controls.Add(TextBoxZoneStartFreq)
        PanelHorLayout.Controls.Add(LabelHyphen, 2, 0)
        PanelHorLayout.Controls.Add(PanelZoneStopFreq, 3, 0)
        PanelZoneStopFreq.Controls.Add(LabelZoneStopFreq)
        PanelZoneStopFreq.Controls.Add(TextBoxZoneStopFreq)

        PanelHorLayout.Controls.Add(LabelFreqStop, 4, 0)
        LabelMarker = New Label With {.Name = "LabelMarker", .Text = "", .TextAlign = ContentAlignment.MiddleLeft,
                                      .ForeColor = Color.White, .BorderStyle = BorderStyle.None}
        PanelHorLayout.Controls.Add(LabelMarker, 1, 1)
        PanelHorLayout.SetColumnSpan(LabelMarker, 4)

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

        '追加したパネル内部の設定
        For Each c As Control In PanelHorLayout.Controls
            c.Dock = DockStyle.Fill
            c.Margin = New Padding(0, 0, 0, 0)
            c.BackColor = Color.Transparent
            c.Font = FontEx
        Next

        'Freq1表示ラベル
        LabelZoneStartFreq.Name = "LabelFreq1"
        LabelZoneStartFreq.TextAlign = ContentAlignment.MiddleRight
        LabelZoneStartFreq.Dock = DockStyle.Fill
        LabelZoneStartFreq.BackColor = Color.Transparent
        LabelZoneStartFreq.ForeColor = Color.LightBlue
        LabelZoneStartFreq.Font = FontEx

        'Freq1テキスト枠
        TextBoxZoneStartFreq.Name = "TextBoxFreq1"
        TextBoxZoneStartFreq.Dock = DockStyle.Right
        TextBoxZoneStartFreq.Font = FontEx
        TextBoxZoneStartFreq.Visible = False
        TextBoxZoneStartFreq.ImeMode = Windows.Forms.ImeMode.Disable
        TextBoxZoneStartFreq.TextAlign = HorizontalAlignment.Right

        'Freq2表示ラベル
        LabelZoneStopFreq.Name = "LabelFreq2"
        LabelZoneStopFreq.TextAlign = ContentAlignment.MiddleLeft
        LabelZoneStopFreq.Dock = DockStyle.Fill
        LabelZoneStopFreq.BackColor = Color.Transparent
        LabelZoneStopFreq.ForeColor = Color.LightBlue
        LabelZoneStopFreq.Font = FontEx

        'Freq2テキスト枠
        TextBoxZoneStopFreq.Name = "TextBoxFreq2"
        TextBoxZoneStopFreq.Dock = DockStyle.Left
        TextBoxZoneStopFreq.Font = FontEx
        TextBoxZoneStopFreq.Visible = False
        TextBoxZoneStopFreq.ImeMode = Windows.Forms.ImeMode.Disable
        TextBoxZoneStopFreq.TextAlign = HorizontalAlignment.Left


        LabelFreqStart.Text = "10Hz"
        LabelFreqStop.Text = "400kHz"
        'Trace Display スイッチ表示枠パネル
        PanelCheckBox = New TableLayoutPanel
        Panel.Controls.Add(Me.PanelCheckBox, 1, 0)
        Panel.SetColumnSpan(PanelCheckBox, 8)
        PanelCheckBox.Name = "PanelHorLayout"
        PanelCheckBox.Dock = DockStyle.Fill
        PanelCheckBox.Margin = New Padding(0, 0, 0, 0)
        PanelCheckBox.SuspendLayout()
        PanelCheckBox.BackColor = Color.Transparent
        PanelCheckBox.ColumnCount = 4
        PanelCheckBox.RowCount = 1
        PanelCheckBox.ColumnStyles.Clear()
        PanelCheckBox.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40))
        PanelCheckBox.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40))
        PanelCheckBox.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40))
        PanelCheckBox.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40))
        PanelCheckBox.RowStyles.Clear()
        PanelCheckBox.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        CheckBoxX = New CheckBox
        CheckBoxY = New CheckBox
        CheckBoxZ = New CheckBox
        CheckBoxS = New CheckBox
        PanelCheckBox.Controls.Add(CheckBoxX, 0, 0)
        PanelCheckBox.Controls.Add(CheckBoxY, 1, 0)
        PanelCheckBox.Controls.Add(CheckBoxZ, 2, 0)
        PanelCheckBox.Controls.Add(CheckBoxS, 3, 0)
        CheckBoxX.Text = "X"
        CheckBoxX.Checked = False
        CheckBoxX.ForeColor = ColorX
        CheckBoxY.Text = "Y"
        CheckBoxY.Checked = False
        CheckBoxY.ForeColor = ColorY
        CheckBoxZ.Text = "Z"
        CheckBoxZ.Checked = False
        CheckBoxZ.ForeColor = ColorZ
        CheckBoxS.Text = ResourceCommon.TraceWindowNrd1
        CheckBoxS.Checked = True
        CheckBoxS.ForeColor = ColorS

        '部品の設定まとめ
        For Each c As Control In PanelCheckBox.Controls
            c.Dock = DockStyle.Fill
            c.Margin = New Padding(0, 0, 0, 0)
            c.BackColor = Color.Transparent
            c.Font = FontEx
        Next

        PanelCheckBox.ResumeLayout()

        'コンテキストメニュー
        Me.CTMenuStrip = New ContextMenuStrip
        Me.menuUpScl = New ToolStripMenuItem With {.Name = "menuUp", .Text = "Up"}
        Me.menuDownScl = New ToolStripMenuItem With {.Name = "menuDown", .Text = "Down"}
        CTMenuStrip.Items.Add(menuUpScl)
        CTMenuStrip.Items.Add(menuDownScl)
        Me.LabelLevel1.ContextMenuStrip = CTMenuStrip
        Me.LabelLevel6.ContextMenuStrip = CTMenuStrip

        AddHandler menuUpScl.Click, AddressOf menuUp_Click
        AddHandler menuDownScl.Click, AddressOf menuDownScl_Click

        PanelHorLayout.ResumeLayout()

        Panel.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Writes the six level labels for the current span and reshapes layout rows 7 to 10, which
    ''' hold LabelLevel4 (row 8) and LabelLevel5 (row 10), so those labels are spaced or collapsed
    ''' to match how many decades get a label.
    ''' </summary>
    Private Sub DispYLabel()
        LabelUnit.Text = "[T]"
        Dim Step_ As Integer
        Step_ = LevelMax_ - LevelMin_
        Dim HeightUnit As Integer = 2
        Select Case Step_
            ' Spans of 5 and 10 label every 1 or 2 decades using all six labels. Example:
            ' LevelMax_ = -1 and LevelMin_ = -11 give 100m, 1m, 10u, 100n, 1n and 10p.
            Case 5, 10
                Panel.RowStyles(7) = New RowStyle(SizeType.Percent, 20)
                Panel.RowStyles(8) = New RowStyle(SizeType.Absolute, 20)
                Panel.RowStyles(9) = New RowStyle(SizeType.Percent, 20)
                Panel.RowStyles(10) = New RowStyle(SizeType.Absolute, 20)
                If Step_ = 5 Then HeightUnit = 1
                LabelLevel1.Text = Exp2Val(LevelMax_)
                LabelLevel2.Text = Exp2Val(LevelMax_ - HeightUnit * 1)
                LabelLevel3.Text = Exp2Val(LevelMax_ - HeightUnit * 2)
                LabelLevel4.Text = Exp2Val(LevelMax_ - HeightUnit * 3)
                LabelLevel5.Text = Exp2Val(LevelMax_ - HeightUnit * 4)
                LabelLevel6.Text = Exp2Val(LevelMin_)
            ' Spans of 6 and 9 use a step of 2 or 3 decades and give the rows of the fourth and
            ' fifth labels zero height, leaving four labels.
            Case 6, 9
                Panel.RowStyles(7) = New RowStyle(SizeType.Absolute, 0)
                Panel.RowStyles(8) = New RowStyle(SizeType.Absolute, 0)
                Panel.RowStyles(9) = New RowStyle(SizeType.Absolute, 0)
                Panel.RowStyles(10) = New RowStyle(SizeType.Absolute, 0)
                If Step_ = 9 Then HeightUnit = 3
                LabelLevel1.Text = Exp2Val(LevelMax_)
                LabelLevel2.Text = Exp2Val(LevelMax_ - HeightUnit * 1)
                LabelLevel3.Text = Exp2Val(LevelMax_ - HeightUnit * 2)
                LabelLevel4.Text = ""
                LabelLevel5.Text = ""
                LabelLevel6.Text = Exp2Val(LevelMin_)
            ' A span of 8 labels every 2 decades, and the rows of the fifth label are collapsed.
            Case 8
                Panel.RowStyles(7) = New RowStyle(SizeType.Percent, 20)
                Panel.RowStyles(8) = New RowStyle(SizeType.Absolute, 20)
                Panel.RowStyles(9) = New RowStyle(SizeType.Percent, 0)
                Panel.RowStyles(10) = New RowStyle(SizeType.Absolute, 0)
                LabelLevel1.Text = Exp2Val(LevelMax_)
                LabelLevel2.Text = Exp2Val(LevelMax_ - 2)
                LabelLevel3.Text = Exp2Val(LevelMax_ - 4)
                LabelLevel4.Text = Exp2Val(LevelMax_ - 6)
                LabelLevel5.Text = ""
                LabelLevel6.Text = Exp2Val(LevelMin_)
            ' A span of 7 labels LevelMax_, LevelMax_-2, LevelMax_-5 and LevelMin_, and row 7 gets
            ' a 10 percent share instead of 20.
            Case 7
                Panel.RowStyles(7) = New RowStyle(SizeType.Percent, 10)
                Panel.RowStyles(8) = New RowStyle(SizeType.Absolute, 20)
                Panel.RowStyles(9) = New RowStyle(SizeType.Percent, 0)
                Panel.RowStyles(10) = New RowStyle(SizeType.Absolute, 0)
                LabelLevel1.Text = Exp2Val(LevelMax_)
                LabelLevel2.Text = Exp2Val(LevelMax_ - 2)
                LabelLevel3.Text = ""
                LabelLevel4.Text = Exp2Val(LevelMax_ - 5)
                LabelLevel5.Text = ""
                LabelLevel6.Text = Exp2Val(LevelMin_)
        End Select
    End Sub


    ''' <summary>
    '''   振幅ピーク値を求める
    ''' </summary>
    '''<param name="StartIdx">判定開始インデックス</param>
    '''<param name="StopIdx">判定終了インデックス</param>
    '''<param name="IndexPeak">ピーク値インデックス</param>
    '''<returns>ピーク位置周波数振幅値</returns>
    Private Function GetPeak(ByVal StartIdx As Integer,
                             ByVal StopIdx As Integer,
                             ByRef IndexPeak As Integer) As Double

        ' Scans the index range in every visible trace and returns the largest value, with its
        ' absolute index in IndexPeak; on ties the earlier trace and the first position win.
        ' Example: the range 100..199 with its maximum at list position 37 gives IndexPeak = 137.
        IndexPeak = -1

        '最小値再下限
        Dim PeakMaxValue As Double = Double.MinValue
        Dim PeakMaxValue1 As Double = Double.MinValue
        Dim PeakMaxIdx As Integer = -1
        Dim DataAry() As Double

        ' Every early return passes back Double.MinValue with IndexPeak still -1.
        If Not DispTrace.Contains(True) Then
            'すべてTRACEが非表示(X,Y,Z,S)の場合はここで終了
            Return PeakMaxValue
        End If
        ' The S array gates the search even when S is hidden.
        If IsNothing(TraceDataValueS) Then Return PeakMaxValue
        If TraceDataValueS.Length <= 0 Then Return PeakMaxValue
        If StartIdx < 0 Then Return PeakMaxValue
        ' 7590 is the last valid index, the same bound DrawTrace uses.
        If StopIdx > 7590 Then Return PeakMaxValue
        Dim DataCount As Integer = (StopIdx - StartIdx) + 1
        If DataCount < 1 Then Return PeakMaxValue

        For i As Integer = 0 To 3
            If DispTrace(i) Then
                DataAry = New Double() {}
                Select Case i
                    Case 0
                        DataAry = TraceDataValueX
                    Case 1
                        DataAry = TraceDataValueY
                    Case 2
                        DataAry = TraceDataValueZ
                    Case 3
                        DataAry = TraceDataValueS
                End Select
                If DataAry.Length > 0 Then
                    Dim L1 As List(Of Double) = (DataAry.ToList).GetRange(StartIdx, DataCount)
                    PeakMaxValue1 = L1.Max
                    If PeakMaxValue1 > PeakMaxValue Then
                        PeakMaxValue = PeakMaxValue1
                        PeakMaxIdx = L1.IndexOf(PeakMaxValue)
                    End If
                End If
            End If
        Next i
        IndexPeak = StartIdx + PeakMaxIdx
        Return PeakMaxValue

    End Function

    ''' <summary>
    ''' Peak search over a single array: invalid arguments leave IndexPeak at -1 and return the
    ''' Double default of 0; otherwise it returns the maximum of DataAry(StartIdx..StopIdx) together
    ''' with its absolute index.
    ''' </summary>
    Private Function GetPeak1(ByRef DataAry() As Double,
                             ByVal StartIdx As Integer,
                             ByVal StopIdx As Integer,
                             ByRef IndexPeak As Integer) As Double

        IndexPeak = -1
        If DataAry Is Nothing OrElse DataAry.Length < 1 OrElse StartIdx < 0 OrElse StopIdx > (DataAry.Length - 1) Then Exit Function
        Dim DataCount As Integer = (StopIdx - StartIdx) + 1
        If DataCount < 1 Then Exit Function

        Dim L1 As List(Of Double) = (DataAry.ToList).GetRange(StartIdx, DataCount)
        Dim PeakMaxValue As Double = L1.Max
        Dim PeakMaxIdx As Integer = L1.IndexOf(PeakMaxValue)
        IndexPeak = StartIdx + PeakMaxIdx
        Return PeakMaxValue
    End Function


    ''' <summary>
    ''' Maps a frequency, clamped to 10 Hz..400 kHz, to a PictureZone pixel by placing its log10
    ''' linearly between XposMin and XposMin + XposDeno across maxW.
    ''' </summary>
    Private Function FreqHzToXPos(ByVal FreqHz As Double) As Integer

        Dim maxW As Integer = PictureZone.ClientSize.Width - 1
        If FreqHz < 10.0 Then FreqHz = 10.0
        If FreqHz > 400000.0 Then FreqHz = 400000.0

        Return CInt(((Log10(FreqHz) - XposMin) / XposDeno) * maxW)
    End Function


    ''' <summary>
    ''' Inverse of FreqHzToXPos apart from that function's rounding; the pixel is first clamped to
    ''' 0..maxW.
    ''' </summary>
    Private Function XPosToFreqHz(ByVal Pos As Integer) As Double
        Dim maxW As Integer = PictureZone.ClientSize.Width - 1
        If Pos < 0 Then Pos = 0
        If Pos > maxW Then Pos = maxW
        Return 10 ^ ((Pos / maxW) * XposDeno + XposMin)

    End Function

    '【追加 2023.9.15】
    Private Function IndXtoFreqHz(ByVal IndexValue As Integer) As Double
        Return FreqList.Idx2FreqHz(IndexValue)
    End Function

    '【追加 2023.9.15】
    Private Function FreqHztoIndX(ByVal FreqHz As Double) As Integer
        Return FreqList.FreqHz2Idx(FreqHz)
    End Function

    ''' <summary>
    ''' Always hides both edit boxes, so every call ends a pending text edit. It then shows or hides
    ''' the zone labels and writes the edges rounded to four significant digits. Example: 12345.6 Hz
    ''' gives the G4 text 1.235E+04, which parses back as 12350.
    ''' </summary>
    Private Sub UpdateZoneValueIndicator()

        TextBoxZoneStartFreq.Visible = False
        TextBoxZoneStopFreq.Visible = False

        If IsViewZoneValue Then
            LabelZoneStartFreq.Visible = True
            LabelZoneStopFreq.Visible = True
            LabelHyphen.Visible = True
        Else
            LabelZoneStartFreq.Visible = False
            LabelZoneStopFreq.Visible = False
            LabelHyphen.Visible = False
            Return
        End If

        Dim ZSta As Double = Double.Parse(ZoneStartFreq.ToString("G4"))
        Dim ZSto As Double = Double.Parse(ZoneStopFreq.ToString("G4"))

        LabelZoneStartFreq.Text = "[ " & UnitEx.AddSubUnit(ZSta, "0.###") & xUnit
        LabelZoneStopFreq.Text = UnitEx.AddSubUnit(ZSto, "0.###") & xUnit & " ]"

        LabelZoneStartFreq.Refresh()
        LabelZoneStopFreq.Refresh()

    End Sub

    ''' <summary>
    ''' Swaps the start label for its text box, filled in with the rounded value; calling
    ''' UpdateZoneValueIndicator first closes the other box.
    ''' </summary>
    Private Sub LabelFreq1_Click(sender As Object, e As EventArgs) Handles LabelZoneStartFreq.Click
        UpdateZoneValueIndicator()
        LabelZoneStartFreq.Visible = False
        TextBoxZoneStartFreq.Visible = True
        TextBoxZoneStartFreq.Focus()
        Dim P1 As Double = Double.Parse(ZoneStartFreq.ToString("G4"))
        TextBoxZoneStartFreq.Text = UnitEx.AddSubUnit(P1, "0.### ")
    End Sub

    ''' <summary>
    ''' Same as LabelFreq1_Click, for the stop edge.
    ''' </summary>
    Private Sub LabelFreq2_Click(sender As Object, e As EventArgs) Handles LabelZoneStopFreq.Click
        UpdateZoneValueIndicator()
        LabelZoneStopFreq.Visible = False
        TextBoxZoneStopFreq.Visible = True
        TextBoxZoneStopFreq.Focus()
        Dim P1 As Double = Double.Parse(ZoneStopFreq.ToString("G4"))
        TextBoxZoneStopFreq.Text = UnitEx.AddSubUnit(P1, "0.### ")
    End Sub


    ''' <summary>
    ''' On Enter, Val takes the leading number and the prefix is whatever text remains after
    ''' removing digits and dots, so "12.5 k" gives 12.5 and "k". UnitEx.ConvertFromValuePrefix
    ''' combines the two, the result is clamped to the span, and it is accepted only if it is below
    ''' the stop edge.
    ''' </summary>
    Private Sub TextBoxFreq1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxZoneStartFreq.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            Dim sFreq As String
            Dim sfVal As Double

            sFreq = TextBoxZoneStartFreq.Text
            sfVal = UnitEx.ConvertFromValuePrefix(New ValuePrefix With {.value = Val(sFreq), .prefix = Regex.Replace(sFreq, "\d|[.]", "").Trim})
            If (sfVal < xStart) Then sfVal = xStart
            If (sfVal > xStop) Then sfVal = xStop
            If sfVal < ZoneStopFreq Then ZoneStartFreq = sfVal
            ' The redraw and the event happen even when the value was rejected; DrawZone also
            ' hides the text box again.
            DrawTrace()
            DrawZone()
            ' ゾーン変更メッセージ通知
            RaiseEvent ZoneChanged(Me.ZoneIndex1, Me.ZoneIndex2)
        End If
    End Sub


    Private Sub TextBoxFreq2_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxZoneStopFreq.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            Dim sFreq As String
            Dim sfVal As Double

            sFreq = TextBoxZoneStopFreq.Text
            sfVal = UnitEx.ConvertFromValuePrefix(New ValuePrefix With {.value = Val(sFreq), .prefix = Regex.Replace(sFreq, "\d|[.]", "").Trim})
            If (sfVal < xStart) Then sfVal = xStart
            If (sfVal > xStop) Then sfVal = xStop
            ' The stop edge is accepted only if it is strictly above the start edge, so the zone
            ' keeps a positive width.
            If (sfVal > ZoneStartFreq) Then ZoneStopFreq = sfVal
            DrawTrace()
            DrawZone()
            ' ゾーン変更メッセージ通知
            RaiseEvent ZoneChanged(Me.ZoneIndex1, Me.ZoneIndex2)

        End If
    End Sub

    ''' <summary>
    ''' Clicking elsewhere in the view refreshes the indicator, which hides an open edit box without
    ''' applying its text.
    ''' </summary>
    Private Sub PictureZoneOrPanel_Click(sender As Object, e As EventArgs) Handles PictureZone.Click, LabelHyphen.Click, Panel.Click, LabelMarker.Click, LabelFreqStart.Click, LabelFreqStop.Click
        UpdateZoneValueIndicator()
    End Sub


    ''' <summary>
    ''' Captures the whole panel, labels included, as the controls draw themselves.
    ''' </summary>
    Public Function GetImage() As Bitmap Implements ITraceWindow.GetImage
        Dim img As New Bitmap(Panel.Width, Panel.Height)
        Panel.DrawToBitmap(img, New Rectangle(Point.Empty, img.Size))
        Return img
    End Function

    ''' <summary>
    ''' A right click raises the top limit by one decade and any other button lowers it; the
    ''' LevelMax setter clamps the value and keeps the span. Example: at LevelMax_ = -1 a right
    ''' click requests 1, whose exponent 0 is clamped back to -1, so nothing changes.
    ''' </summary>
    Private Sub LabelLevel1_Click(sender As Object, e As MouseEventArgs) Handles LabelLevel1.MouseClick
        If IsDiffreceData Then Return
        If e.Button = MouseButtons.Right Then
            LevelMax = (10 ^ (LevelMax_ + 1))
        Else
            LevelMax = (10 ^ (LevelMax_ - 1))
        End If
    End Sub

    ''' <summary>
    ''' The same for the bottom limit, through LevelMin with its -12..-6 clamp.
    ''' </summary>
    Private Sub LabelLevel6_Click(sender As Object, e As MouseEventArgs) Handles LabelLevel6.MouseClick
        If IsDiffreceData Then Return
        If e.Button = MouseButtons.Right Then
            LevelMin = (10 ^ (LevelMin_ + 1))
        Else
            LevelMin = (10 ^ (LevelMin_ - 1))
        End If
    End Sub

    ''' <summary>
    ''' Shows a vertical-resize cursor over the two scale-end labels, in log mode only.
    ''' </summary>
    Private Sub LbelLevel16_mousemove(sender As Object, e As EventArgs) Handles LabelLevel1.MouseMove, LabelLevel6.MouseMove
        If IsDiffreceData Then Return
        Panel.Cursor = Cursors.SizeNS
    End Sub

    Private Sub LbelLevel16_mouseLeave(sender As Object, e As EventArgs) Handles LabelLevel1.MouseLeave, LabelLevel6.MouseLeave
        If IsDiffreceData Then Return
        Panel.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The equality guard skips redundant redraws; it also absorbs the CheckedChanged raised when
    ''' InitializeComponent checks CheckBoxS, because DispTrace(3) already starts True.
    ''' </summary>
    Private Sub CheckBoxX_canged(sender As Object, e As EventArgs) Handles CheckBoxX.CheckedChanged
        If (DispTrace(0) = Me.CheckBoxX.Checked) Then Return
        DispTrace(0) = Me.CheckBoxX.Checked
        DrawTrace()
        ' ゾーン変更メッセージ通知
        RaiseEvent ZoneChanged(Me.ZoneIndex1, Me.ZoneIndex2)
    End Sub

    Private Sub CheckBoxY_canged(sender As Object, e As EventArgs) Handles CheckBoxY.CheckedChanged
        If (DispTrace(1) = Me.CheckBoxY.Checked) Then Return
        DispTrace(1) = Me.CheckBoxY.Checked
        DrawTrace()
        ' ゾーン変更メッセージ通知
        RaiseEvent ZoneChanged(Me.ZoneIndex1, Me.ZoneIndex2)
    End Sub

    Private Sub CheckBoxZ_canged(sender As Object, e As EventArgs) Handles CheckBoxZ.CheckedChanged
        If (DispTrace(2) = Me.CheckBoxZ.Checked) Then Return
        DispTrace(2) = Me.CheckBoxZ.Checked
        DrawTrace()
        ' ゾーン変更メッセージ通知
        RaiseEvent ZoneChanged(Me.ZoneIndex1, Me.ZoneIndex2)
    End Sub

    Private Sub CheckBoxS_canged(sender As Object, e As EventArgs) Handles CheckBoxS.CheckedChanged
        If (DispTrace(3) = Me.CheckBoxS.Checked) Then Return
        DispTrace(3) = Me.CheckBoxS.Checked
        DrawTrace()
        ' ゾーン変更メッセージ通知
        RaiseEvent ZoneChanged(Me.ZoneIndex1, Me.ZoneIndex2)
    End Sub

    Private Sub SetSpec(ByVal Mode As String)

    End Sub

    ''' <summary>
    ''' Floor of log10 of the magnitude, so 3e-9 gives -9 and 0.5 gives -1; 0 maps to 0.
    ''' </summary>
    Private Function Expo(Val As Double) As Integer
        If Val = 0 Then
            Expo = 0
        Else
            Expo = CInt(Int(Log10(Abs(Val))))
        End If
    End Function


    ''' <summary>
    ''' Formats 10^Exp with an SI prefix letter chosen by range: -1 gives 100m, -7 gives 100n and
    ''' -12 gives 1p, while exponents below -12 get "?".
    ''' </summary>
    Private Function Exp2Val(ByVal Exp As Integer) As String

        Dim WordU As String
        Dim ExpBase As Integer
        Select Case Exp
            Case Is >= 0
                WordU = ""
                ExpBase = 0
            Case Is >= -3
                WordU = "m"
                ExpBase = -3
            Case Is >= -6
                WordU = "u"
                ExpBase = -6
            Case Is >= -9
                WordU = "n"
                ExpBase = -9
            Case Is >= -12
                WordU = "p"
                ExpBase = -12
            Case Else
                WordU = "?"
                ExpBase = 0
        End Select
        Return ((10.0 ^ (Exp - ExpBase)).ToString & WordU)

    End Function

    ''' <summary>
    ''' Context-menu version of the label clicks: SourceControl tells which label opened the menu,
    ''' and any label other than LabelLevel1 changes the bottom limit.
    ''' </summary>
    Private Sub menuUp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If IsDiffreceData Then Return
        If CTMenuStrip.SourceControl.Name = "LabelLevel1" Then
            LevelMax = (10 ^ (LevelMax_ + 1))
        Else
            LevelMin = (10 ^ (LevelMin_ + 1))
        End If
    End Sub

    Private Sub menuDownScl_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If IsDiffreceData Then Return
        If CTMenuStrip.SourceControl.Name = "LabelLevel1" Then
            LevelMax = (10 ^ (LevelMax_ - 1))
        Else
            LevelMin = (10 ^ (LevelMin_ - 1))
        End If
    End Sub
#Region "ITraceWindow使用しないメソッド"
    ''' <summary>
    ''' Interface members from here on are not used by this window: getters return Nothing, and the
    ''' setters and subs do nothing.
    ''' </summary>
    Public Property TraceData() As Double() Implements ITraceWindow.TraceData
        Get
            Return Nothing
        End Get
        Set(value As Double())
        End Set
    End Property

    Public Property SaParam As SaParameter Implements ITraceWindow.SaParam
        Get
            Return Nothing
        End Get
        Set(value As SaParameter)

        End Set
    End Property

    Public Sub DispSaParam() Implements ITraceWindow.DispSaParam
    End Sub

    Public Sub SetRejectInfo(rti As RejectTraceInfo) Implements ITraceWindow.SetRejectInfo
    End Sub


    Public WriteOnly Property DataTitle As String Implements ITraceWindow.DataTitle
        Set(value As String)
        End Set
    End Property

#End Region

End Class
