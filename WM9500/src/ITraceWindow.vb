''' <summary>
''' Declares the contract for a window that draws trace data as a plot. Callers feed it an
''' acquisition parameter object, a main trace array, optional X/Y/Z/S traces and a spectrum line,
''' along with level limits and colours. It is then drawn through axis, trace and zone calls, or
''' through ReDraw. A zone is bounded by two indices and can be shown or reset, and ZoneChanged
''' reports a new index pair. The result can be taken as a bitmap.
''' </summary>
Public Interface ITraceWindow
    Event ZoneChanged(ByVal Index1 As Integer, ByVal Index2 As Integer)

    ''' <summary>
    ''' Classifies a point against the zone: outside it, on its left or right boundary line, or
    ''' inside it; OutsizeZone is 0, so an unset value reads as outside.
    ''' </summary>
    Enum EnumPosition
        OutsizeZone = 0
        OnLineL
        OnLineR
        InsideZone
    End Enum

#Region "プロパティ"

    '基底パラメータタイプ
    Property SaParam() As Plugin.Driver.SaParameter

    'データ配列
    Property TraceData() As Double()

    'ゾーン重時インデックス
    Property ZoneIndex1() As Integer
    Property ZoneIndex2() As Integer

    Property IsViewZone() As Boolean

    Property IsFreqLogScale() As Boolean

#End Region

#Region "メソッド"

    '表示パラメータ再表示
    Sub DispSaParam()

    Sub DrawAxis()
    Sub ClearTrace()
    ''' <summary>
    ''' Callers that omit the argument get DispPeak True.
    ''' </summary>
    Sub DrawTrace(Optional ByVal DispPeak As Boolean = True)

    Sub DrawZone()

    Sub ResetZone()

    Sub ReDraw()

    Sub Clear()

    Property DispTrace As Boolean()

    '描画サイズなどを追加
    Property LevelMin As Double
    Property LevelMax As Double

    'ColorTable
    Property ColorX As System.Drawing.Color
    Property ColorY As System.Drawing.Color
    Property ColorZ As System.Drawing.Color
    Property ColorS As System.Drawing.Color
    Property ColorZone As System.Drawing.Color
    Property ColorSpec As System.Drawing.Color
    Property ColorGrid As System.Drawing.Color
    Property ColorWaku As System.Drawing.Color


    Property SpecLine As List(Of System.Drawing.PointF)

    Property TraceDataX As Double()
    Property TraceDataY As Double()
    Property TraceDataZ As Double()
    Property TraceDataS As Double()

    Sub DispEltCond(ByVal Mode As String, ByVal Det As String, ByVal LCut As String, ByVal Range As String)

    Property IsDiffreceData As Boolean

    Property StrUnit As String

    Function GetImage() As System.Drawing.Bitmap

    Sub SetRejectInfo(ByVal rti As RejectTraceInfo)

    ''' <summary>
    ''' Implementers supply only a setter, so callers cannot read the title back.
    ''' </summary>
    WriteOnly Property DataTitle() As String

#End Region

End Interface
