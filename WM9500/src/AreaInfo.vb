' Describes one measurement region for a three-axis scan and derives its point grid from it. A
' basic range can be overridden axis by axis by the extended area in ExArea. The basic range
' consists of the surface plane, start and stop positions, one step and the height limits.
' Whenever ExAreaEffect is true, the extended area's values are used instead, and the step, bound
' and count properties all check that flag first. SearchDataIndex builds on those derived values
' to turn a position into cell indices. Write and Read exchange the region with a sectioned text
' stream of "key, value, unit" lines, and Read finishes by copying the height limits onto the axis
' normal to the surface, the same axis the count properties count with Floor. Option Compare Text
' makes the Select Case key matching in Read ignore case.
Option Compare Text

Imports System.IO

''' <summary>
''' 測定範囲
''' </summary>
Public Class AreaInfo

    ' 面内
    Public Enum SurfaceType
        XZ
        YZ
        XY
    End Enum

    ''' <summary>
    ''' Display strings are in the same order as SurfaceType (XZ, YZ, XY), so an enum value can be
    ''' used directly as an index.
    ''' </summary>
    Public Shared SurfaceTypeStr() As String = {"X-Z", "Y-Z", "X-Y"}

    ''' <summary>
    ''' Values 0 to 2 are fixed explicitly; the Axis indexer returns these.
    ''' </summary>
    Public Enum AxisType
        X = 0
        Y = 1
        Z = 2
    End Enum


    Private _Surface As SurfaceType

    Private _StartPos As New Position
    Private _StopPos As New Position
    Private _MoveStep As Double
    Private _HeightUpper As Double
    Private _HeightLower As Double

    ''' <summary>
    ''' Created with the instance so ExArea is usable without setup; Clear, CopyFrom and Read change
    ''' this object in place.
    ''' </summary>
    Private _ExArea As New AreaInfoEx

    ' 面内
    Public Property Surface() As SurfaceType
        Get
            Return _Surface
        End Get
        Set(ByVal Value As SurfaceType)
            _Surface = Value
        End Set
    End Property

    ' 測定開始位置
    Public Property StartPos() As Position
        Get
            Return _StartPos
        End Get
        Set(ByVal Value As Position)
            _StartPos = Value
        End Set
    End Property

    ' 測定終了位置
    Public Property StopPos() As Position
        Get
            Return _StopPos
        End Get
        Set(ByVal Value As Position)
            _StopPos = Value
        End Set
    End Property

    ' 測定間隔 [mm/step]
    Public Property MoveStep() As Double
        Get
            Return _MoveStep
        End Get
        Set(ByVal Value As Double)
            _MoveStep = Value
        End Set
    End Property

    ' 垂直測定上限
    Public Property HeightUpper() As Double
        Get
            Return _HeightUpper
        End Get
        Set(ByVal Value As Double)
            _HeightUpper = Value
        End Set
    End Property

    ' 垂直測定下限
    Public Property HeightLower() As Double
        Get
            Return _HeightLower
        End Get
        Set(ByVal Value As Double)
            _HeightLower = Value
        End Set
    End Property

    'X-Y Angle 3Dときのみ
    Public Property ExArea() As AreaInfoEx
        Get
            Return _ExArea
        End Get
        Set(ByVal Value As AreaInfoEx)
            _ExArea = Value
        End Set
    End Property

    ''' <summary>
    ''' Signed step along X. In basic mode the sign follows the direction of travel: StartPos.Xmm
    ''' 10, StopPos.Xmm 0 and MoveStep 2 give -2. When the extended area is active its pitch is
    ''' returned as stored, without that direction sign. MeasStepY and MeasStepZ follow the same
    ''' rule for their axes.
    ''' </summary>
    Public ReadOnly Property MeasStepX() As Double
        Get
            Dim dRet As Double
            dRet = MoveStep
            If Me.StartPos.Xmm > Me.StopPos.Xmm Then dRet = -dRet
            If Me.ExArea.ExAreaEffect Then
                dRet = Me.ExArea.mXPitch
            End If
            Return dRet
        End Get
    End Property
    Public ReadOnly Property MeasStepY() As Double
        Get
            Dim dRet As Double
            dRet = MoveStep
            If Me.StartPos.Ymm > Me.StopPos.Ymm Then dRet = -dRet
            If Me.ExArea.ExAreaEffect Then
                dRet = Me.ExArea.mYPitch
            End If
            Return dRet
        End Get
    End Property
    Public ReadOnly Property MeasStepZ() As Double
        Get
            Dim dRet As Double
            dRet = MoveStep
            If Me.StartPos.Zmm > Me.StopPos.Zmm Then dRet = -dRet
            If Me.ExArea.ExAreaEffect Then
                dRet = Me.ExArea.mZPitch
            End If
            Return dRet
        End Get
    End Property
    ''' <summary>
    ''' First bound of the X grid, taken from the extended area when it is active, otherwise from
    ''' the start position; the Y and Z versions below match.
    ''' </summary>
    Public ReadOnly Property AreaStartX() As Double
        Get
            Dim dStart As Double
            If Me.ExArea.ExAreaEffect Then
                dStart = Me.ExArea.mXStart
            Else
                dStart = Me.StartPos.Xmm
            End If
            Return dStart
        End Get
    End Property
    ''' <summary>
    ''' In basic mode the end is derived from the count, not read from StopPos, so it lands on a
    ''' whole number of steps: start 0, stop 10 and step 3 on the X-Y surface give CountX 4 and an
    ''' end of 12. In extended mode mXStop is returned unchanged.
    ''' </summary>
    Public ReadOnly Property AreaStopX() As Double
        Get
            Dim dStop As Double
            If Me.ExArea.ExAreaEffect Then
                dStop = Me.ExArea.mXStop
            Else
                dStop = Me.StartPos.Xmm + MeasStepX * Me.CountX
            End If
            Return dStop
        End Get
    End Property
    Public ReadOnly Property AreaStartY() As Double
        Get
            Dim dStart As Double
            If Me.ExArea.ExAreaEffect Then
                dStart = Me.ExArea.mYStart
            Else
                dStart = Me.StartPos.Ymm
            End If
            Return dStart
        End Get
    End Property
    Public ReadOnly Property AreaStopY() As Double
        Get
            Dim dStop As Double
            If Me.ExArea.ExAreaEffect Then
                dStop = Me.ExArea.mYStop
            Else
                dStop = Me.StartPos.Ymm + MeasStepY * Me.CountY
            End If
            Return dStop
        End Get
    End Property
    Public ReadOnly Property AreaStartZ() As Double
        Get
            Dim dStart As Double
            If Me.ExArea.ExAreaEffect Then
                dStart = Me.ExArea.mZStart
            Else
                dStart = Me.StartPos.Zmm
            End If
            Return dStart
        End Get
    End Property
    Public ReadOnly Property AreaStopZ() As Double
        Get
            Dim dStop As Double
            If Me.ExArea.ExAreaEffect Then
                dStop = Me.ExArea.mZStop
            Else
                dStop = Me.StartPos.Zmm + MeasStepZ * Me.CountZ
            End If
            Return dStop
        End Get
    End Property

    ' 測定点数
    Public ReadOnly Property CountTotal() As Integer
        Get
            ' Zero if any axis count is zero, for example when the step is zero or when the Floor
            ' rule leaves the normal axis without one full step.
            Return CountX * CountY * CountZ
        End Get
    End Property

    ' 測定列数:Xに直行する方向（X-Yの場合は横方向、X-Zの場合は縦方向）
    Public ReadOnly Property CountX() As Integer
        Get
            ' Distance over step, rounded up for an in-plane axis so a partial last cell still
            ' counts, but rounded down when X is the axis normal to the surface (Y-Z): a distance
            ' of 10 with step 3 gives 4 in-plane and 3 as the normal axis. A zero step or pitch
            ' returns 0 before dividing. CountY and CountZ apply the same rule, using Floor on the
            ' X-Z and X-Y surfaces respectively.
            If ExArea.ExAreaEffect = False Then
                If MoveStep = 0 Then Return 0
                Dim dd As Double = Math.Abs(StartPos.Xmm - StopPos.Xmm)
                Dim n As Integer = Math.Ceiling(dd / MoveStep)
                If Surface = SurfaceType.YZ Then n = Math.Floor(dd / MoveStep)
                Return n
            Else
                If Me.ExArea.mXPitch = 0 Then Return 0
                Dim dd As Double = Math.Abs(ExArea.mXStop - ExArea.mXStart)
                Dim n As Integer = Math.Ceiling(dd / Me.ExArea.mXPitch)
                If Surface = SurfaceType.YZ Then n = Math.Floor(dd / Me.ExArea.mXPitch)
                Return n
            End If
        End Get
    End Property

    ' 測定行数:Yに直行する方向（X-Yの場合は縦方向、Y-Zの場合は横方向）
    Public ReadOnly Property CountY() As Integer
        Get
            If ExArea.ExAreaEffect = False Then
                If MoveStep = 0 Then Return 0
                Dim dd As Double = Math.Abs(StartPos.Ymm - StopPos.Ymm)
                Dim n As Integer = Math.Ceiling(dd / MoveStep)
                If Surface = SurfaceType.XZ Then n = Math.Floor(dd / MoveStep)
                Return n
            Else
                If Me.ExArea.mYPitch = 0 Then Return 0
                Dim dd As Double = Math.Abs(ExArea.mYStop - ExArea.mYStart)
                Dim n As Integer = Math.Ceiling(dd / Me.ExArea.mYPitch)
                If Surface = SurfaceType.XZ Then n = Math.Floor(dd / Me.ExArea.mYPitch)
                Return n
            End If
        End Get
    End Property

    ' 測定高さ数:Zに直行する方向（X-Zの場合は横方向、Y-Zの場合は縦方向）
    Public ReadOnly Property CountZ() As Integer
        Get
            If ExArea.ExAreaEffect = False Then
                If MoveStep = 0 Then Return 0
                Dim dd As Double = Math.Abs(StartPos.Zmm - StopPos.Zmm)
                Dim n As Integer = Math.Ceiling(dd / MoveStep)
                If Surface = SurfaceType.XY Then n = Math.Floor(dd / MoveStep)
                Return n
            Else
                If Me.ExArea.mZPitch = 0 Then Return 0
                Dim dd As Double = Math.Abs(Me.ExArea.mZStop - Me.ExArea.mZStart)
                Dim n As Integer = Math.Ceiling(dd / Me.ExArea.mZPitch)
                If Surface = SurfaceType.XY Then n = Math.Floor(dd / Me.ExArea.mZPitch)
                Return n
            End If
        End Get
    End Property

    ' クリア
    Public Sub Clear()
        ' Resets to the X-Y surface with all values zero; the position and extended-area objects
        ' are cleared in place, not replaced, so references held elsewhere stay attached to this
        ' instance.
        Surface = SurfaceType.XY
        StartPos.Clear()
        StopPos.Clear()
        MoveStep = 0
        HeightUpper = 0
        HeightLower = 0
        ExArea.Clear()
    End Sub

    ''' <summary>
    ''' Copies values into this instance's existing position and extended-area objects through their
    ''' own CopyFrom calls instead of taking Value's references.
    ''' </summary>
    Public Sub CopyFrom(ByVal Value As AreaInfo)
        Surface = Value.Surface
        StartPos.CopyFrom(Value.StartPos)
        StopPos.CopyFrom(Value.StopPos)
        MoveStep = Value.MoveStep
        HeightUpper = Value.HeightUpper
        HeightLower = Value.HeightLower
        ExArea.CopyFrom(Value.ExArea)
    End Sub

    ' --------------------------------------------------
    ' ファイル入出力
    ' --------------------------------------------------
    Public Sub Write(ByVal Strm As StreamWriter)
        ' Writes the header that Read takes as the section "Area". Keys are padded for alignment;
        ' Read trims them, so the padding carries no meaning.
        Strm.WriteLine("[Area]")
        Strm.WriteLine("{0}, {1}, {2}", "Surface         ", Surface.ToString(), "")
        Strm.WriteLine("{0}, {1}, {2}", "XStart          ", StartPos.Xmm, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "XStop           ", StopPos.Xmm, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "YStart          ", StartPos.Ymm, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "YStop           ", StopPos.Ymm, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "ZStart          ", StartPos.Zmm, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "ZStop           ", StopPos.Zmm, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "Step            ", MoveStep, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "HeightUpper     ", HeightUpper, "mm")
        Strm.WriteLine("{0}, {1}, {2}", "HeightLower     ", HeightLower, "mm")
        ' Read recognises the extended-area keys only under a section named AreaEx.
        Me.ExArea.Write(Strm)
        ' The blank line ends the block: Read stops at the first empty line, leaving the rest of
        ' the stream for whoever reads next.
        Strm.WriteLine()
    End Sub

    Public Sub Read(ByVal Strm As StreamReader)
        ' Starting from Clear means any key missing from the stream keeps its cleared value rather
        ' than a value from an earlier read.
        Clear()

        Dim SectionName As String = ""
        While True

            Dim Line As String = Strm.ReadLine
            ' Only a truly empty line or the end of the stream stops the loop; the length test
            ' comes before trimming, so a line of spaces is read on, becomes empty, and is then
            ' skipped as a data line with too few fields.
            If Line Is Nothing OrElse Line.Length = 0 Then Exit While
            Line = Line.Trim

            ' コメント
            If Line.StartsWith("#") Then Continue While

            ' セクション
            If Line.StartsWith("[") And Line.EndsWith("]") Then
                ' Strips the brackets: "[AreaEx]" sets SectionName to "AreaEx". The section tests
                ' below use CompareTo, not Select Case, so unlike the key match they are
                ' case-sensitive.
                SectionName = Line.Substring(1, Line.Length - 2)
                Continue While
            End If

            ' データ
            Dim Result As Boolean = True
            Dim Params() As String = Line.Split(CChar(","))
            ' Lines with fewer than three comma-separated fields are ignored; the third field (the
            ' unit) must be present but is never used. Unknown keys and lines outside the two
            ' known sections are also skipped silently.
            If Params.GetUpperBound(0) < 2 Then Result = False
            If Result Then

                Dim Param0 As String = Params(0).Trim
                Dim Param1 As String = Params(1).Trim
                Dim Param2 As String = Params(2).Trim

                ' 測定範囲
                If SectionName.CompareTo("Area") = 0 Then

                    Select Case Param0
                        ' Enum.Parse takes the member name written by Write, such as "XY"; a value
                        ' matching no member throws, as do malformed values in Double.Parse and
                        ' Boolean.Parse below, so one bad entry ends the whole read with an
                        ' exception.
                        Case "Surface" : Surface = CType([Enum].Parse(GetType(SurfaceType), Param1), AreaInfo.SurfaceType)
                        Case "XStart" : StartPos.Xmm = Double.Parse(Param1)
                        Case "XStop" : StopPos.Xmm = Double.Parse(Param1)
                        Case "YStart" : StartPos.Ymm = Double.Parse(Param1)
                        Case "YStop" : StopPos.Ymm = Double.Parse(Param1)
                        Case "ZStart" : StartPos.Zmm = Double.Parse(Param1)
                        Case "ZStop" : StopPos.Zmm = Double.Parse(Param1)
                        Case "Step" : MoveStep = Double.Parse(Param1)
                        Case "HeightUpper" : HeightUpper = Double.Parse(Param1)
                        Case "HeightLower" : HeightLower = Double.Parse(Param1)
                    End Select

                End If
                ' 測定範囲拡張
                If SectionName.CompareTo("AreaEx") = 0 Then

                    Select Case Param0
                        Case "ExAreaEffect" : ExArea.ExAreaEffect = Boolean.Parse(Param1)
                        Case "mXStart" : ExArea.mXStart = Double.Parse(Param1)
                        Case "mXStop" : ExArea.mXStop = Double.Parse(Param1)
                        Case "mXStep" : ExArea.mXPitch = Double.Parse(Param1)
                        Case "mXCahekRange" : ExArea.mXCheckR = Double.Parse(Param1)
                        Case "mYStart" : ExArea.mYStart = Double.Parse(Param1)
                        Case "mYStop" : ExArea.mYStop = Double.Parse(Param1)
                        Case "mYStep" : ExArea.mYPitch = Double.Parse(Param1)
                        Case "mYCahekRange" : ExArea.mYCheckR = Double.Parse(Param1)
                        Case "mZStart" : ExArea.mZStart = Double.Parse(Param1)
                        Case "mZStop" : ExArea.mZStop = Double.Parse(Param1)
                        Case "mZStep" : ExArea.mZPitch = Double.Parse(Param1)
                        Case "mZCahekRange" : ExArea.mZCheckR = Double.Parse(Param1)
                        Case "AngleCheck" : ExArea.AngleCheck = Boolean.Parse(Param1)
                        ' AngleX/Y/Z are stored as Pitch, Yaw and Roll respectively, as AreaInfoEx.Write writes them.
                        Case "AngleX" : ExArea.Angle.Pitch = Double.Parse(Param1)
                        Case "AgXCheckR" : ExArea.AgCheckR.Pitch = Double.Parse(Param1)
                        Case "AngleY" : ExArea.Angle.Yaw = Double.Parse(Param1)
                        Case "AgYCheckR" : ExArea.AgCheckR.Yaw = Double.Parse(Param1)
                        Case "AngleZ" : ExArea.Angle.Roll = Double.Parse(Param1)
                        Case "AgZCheckR" : ExArea.AgCheckR.Roll = Double.Parse(Param1)
                    End Select

                End If

            End If

        End While

        ' The axis normal to the surface takes its range from the height limits, overwriting
        ' whatever start and stop the file gave that axis: an X-Y area with HeightLower 0 and
        ' HeightUpper 5 ends with Z running from 0 to 5. Only Read does this; setting HeightLower
        ' or HeightUpper through their properties leaves the positions alone.
        Select Case Surface

            Case SurfaceType.XZ
                StartPos.Ymm = HeightLower
                StopPos.Ymm = HeightUpper

            Case SurfaceType.XY
                StartPos.Zmm = HeightLower
                StopPos.Zmm = HeightUpper

            Case SurfaceType.YZ
                StartPos.Xmm = HeightLower
                StopPos.Xmm = HeightUpper

        End Select

    End Sub

    '------------------------------------------------------------------------------
    ' 測定面によって座標軸を取得する
    '------------------------------------------------------------------------------
    Default Public ReadOnly Property Axis(ByVal number As Integer) As AxisType
        Get
            ' Maps 1 and 2 to the in-plane axes and 3 to the normal axis for the current surface;
            ' on X-Z, Axis(3) is Y. Any other number, including 0, yields X.
            Dim ret As AxisType = AxisType.X
            Select Case Me.Surface
                Case SurfaceType.XY
                    If number = 1 Then ret = AxisType.X
                    If number = 2 Then ret = AxisType.Y
                    If number = 3 Then ret = AxisType.Z
                Case SurfaceType.XZ
                    If number = 1 Then ret = AxisType.X
                    If number = 2 Then ret = AxisType.Z
                    If number = 3 Then ret = AxisType.Y
                Case SurfaceType.YZ
                    If number = 1 Then ret = AxisType.Y
                    If number = 2 Then ret = AxisType.Z
                    If number = 3 Then ret = AxisType.X
            End Select
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Shortcut for the axis normal to the current surface.
    ''' </summary>
    Public ReadOnly Property Axis3 As AxisType
        Get
            Return Axis(3)
        End Get
    End Property

    ''''---------------------------------------------------------------------
    ''''   機能：指定位置のデータインデックスを検索する
    ''''   引数：Pos  - 位置
    ''''       ：IndexX - Xインデックス
    ''''       ：IndexY - Yインデックス
    ''''       ：IndexZ - Zインデックス
    ''''   戻値：検索結果 True:成功、False:失敗
    ''''---------------------------------------------------------------------
    Public Function SearchDataIndex(ByVal Pos As Position, ByRef IndexX As Integer, ByRef IndexY As Integer, ByRef IndexZ As Integer) As Boolean

        ' -----------------------------------------------------------------
        ' インデックスを計算する
        ' (※移動間隔は負数の場合があるので各軸は除算後にFloorする)
        ' -----------------------------------------------------------------
        IndexX = CInt(Math.Floor((Pos.Xmm - Me.AreaStartX) / MeasStepX))
        ' Each axis gets a cell index from its offset divided by its signed step. Flooring after
        ' the division keeps decreasing axes correct: start 10, step -2 and position 7 give 1.5
        ' and index 1. A zero step makes the quotient infinite or NaN, and CInt then throws
        ' OverflowException.
        IndexY = CInt(Math.Floor((Pos.Ymm - Me.AreaStartY) / MeasStepY))
        IndexZ = CInt(Math.Floor((Pos.Zmm - Me.AreaStartZ) / MeasStepZ))

        ' -----------------------------------------------------------------
        ' 端数が0になった場合はデータ位置なし
        ' -----------------------------------------------------------------
        If (Pos.Xmm - Me.AreaStartX) Mod MeasStepX = 0 Then IndexX = -1
        ' A remainder of exactly zero means the position lies on a grid line, including the start
        ' itself, and is treated as belonging to no cell: with start 10 and step -2, position 8
        ' gives -2 Mod -2 = 0, so that index becomes -1. The test is an exact comparison on
        ' doubles.
        If (Pos.Ymm - Me.AreaStartY) Mod MeasStepY = 0 Then IndexY = -1
        If (Pos.Zmm - Me.AreaStartZ) Mod MeasStepZ = 0 Then IndexZ = -1

        ' -----------------------------------------------------------------
        ' 計測点数範囲外の場合はデータ位置なし
        ' -----------------------------------------------------------------
        If IndexX < 0 Or IndexX >= CountX Then IndexX = -1
        ' Indices outside 0 to count-1 on any axis also become -1; the counts come from CountX,
        ' CountY and CountZ, so the check follows whichever mode is active.
        If IndexY < 0 Or IndexY >= CountY Then IndexY = -1
        If IndexZ < 0 Or IndexZ >= CountZ Then IndexZ = -1

        Dim ret As Boolean = True
        ' Succeeds only if all three axes found a cell; on failure the ByRef indices still show
        ' which axes did.
        If IndexX = -1 Or IndexY = -1 Or IndexZ = -1 Then ret = False
        Return ret

    End Function

    ''' <summary>
    ''' Seeds the extended area from the basic range so it can be edited starting from the current
    ''' values. ExAreaEffect is left false, so the derived properties keep using the basic range
    ''' until a caller enables it. Each axis gets MoveStep as an unsigned pitch and half of MoveStep
    ''' as its check range.
    ''' </summary>
    Public Sub ExAreaInit()
        Me.ExArea.ExAreaEffect = False
        Me.ExArea.mXStart = Me.StartPos.Xmm
        Me.ExArea.mXStop = Me.StopPos.Xmm
        Me.ExArea.mXPitch = Me.MoveStep
        Me.ExArea.mXCheckR = Me.MoveStep / 2
        Me.ExArea.mYStart = Me.StartPos.Ymm
        Me.ExArea.mYStop = Me.StopPos.Ymm
        Me.ExArea.mYPitch = Me.MoveStep
        Me.ExArea.mYCheckR = Me.MoveStep / 2

        Me.ExArea.mZStart = Me.StartPos.Zmm
        Me.ExArea.mZStop = Me.StopPos.Zmm
        Me.ExArea.mZPitch = Me.MoveStep
        Me.ExArea.mZCheckR = Me.MoveStep / 2

        ' Angle checking starts switched off, with the angle reset to zero and the angle check
        ' ranges set to fixed values.
        Me.ExArea.AngleCheck = False
        Me.ExArea.Angle.dSet(0, 0, 0)
        Me.ExArea.AgCheckR.dSet(100, 180, 100)
    End Sub

End Class
