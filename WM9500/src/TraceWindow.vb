''' <summary>
''' Declares the contract for a trace display that holds a parameter set, several Double arrays of
''' trace data and a zone bounded by two integer indices, and offers drawing, clearing and
''' image-capture routines with colour and level settings. Its only notification is ZoneChanged,
''' which carries two indices.
''' </summary>
Public Interface TraceWindow
    ''' <summary>
    ''' Classifies a position relative to the zone: outside it, on its left or right boundary line,
    ''' or inside it.
    ''' </summary>
    Enum EnumPosition
        OutsizeZone
        OnLineL
        OnLineR
        InsideZone
    End Enum

    Event ZoneChanged(ByVal Index1 As Integer, ByVal Index2 As Integer)

    Property SaParam() As Plugin.Driver.SaParameter
    Property TraceData() As Double()
    Property TraceDataX() As Double()
    Property TraceDataY() As Double()
    Property TraceDataZ() As Double()
    Property TraceDataS() As Double()
    Property ZoneIndex1() As Integer
    Property ZoneIndex2() As Integer
    Property IsViewZone() As Boolean

    Sub DispSaParam()
    Sub DrawAxis()
    Sub ClearTrace()
    ''' <summary>
    ''' DispPeak is True when a caller omits it.
    ''' </summary>
    Sub DrawTrace(Optional ByVal DispPeak As Boolean = True)
    Sub DrawZone()
    Sub ResetZone()
    Sub ReDraw()
    Sub Clear()

    Property DispTrace() As Boolean()
    Property LevelMin() As Double
    Property LevelMax() As Double
    Property ColorX() As Color
    Property ColorY() As Color
    Property ColorZ() As Color
    Property ColorS() As Color
    Property ColorZone() As Color
    Property ColorSpec() As Color
    Property ColorGrid() As Color
    Property ColorWaku() As Color

    Property SpecLine() As List(Of PointF)

    Sub DispEltCond(ByVal Mode As String, ByVal Det As String, ByVal LCut As String, ByVal Range As String)

    Property isDiffreceData() As Boolean
    Property strUnit() As String
    WriteOnly Property DataTitle() As String

    Function GetImage() As Bitmap

    Sub SetRejectInfo(rti As RejectTraceInfo)
End Interface
