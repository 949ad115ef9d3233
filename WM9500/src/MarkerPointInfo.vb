''' <summary>
''' Holds one calibration marker: its 1-based Number, an integer pixel position (PosX, PosY) on the
''' background image and the axis position (AxisX, AxisY, AxisZ) it corresponds to. Clear zeroes
''' every field, CopyFrom and Clone copy all six values, and CompareTo reports whether all six
''' match.
''' </summary>
Public Class MarkerPointInfo
    Private _Number As Integer
    Public Property Number As Integer
        Get
            Return _Number
        End Get
        Set(ByVal value As Integer)
            _Number = value
        End Set
    End Property

    Private _PosX As Integer
    Public Property PosX As Integer
        Get
            Return _PosX
        End Get
        Set(ByVal value As Integer)
            _PosX = value
        End Set
    End Property
    Private _PosY As Integer
    Public Property PosY As Integer
        Get
            Return _PosY
        End Get
        Set(ByVal value As Integer)
            _PosY = value
        End Set
    End Property

    Private _AxisX As Double
    Public Property AxisX As Double
        Get
            Return _AxisX
        End Get
        Set(ByVal value As Double)
            _AxisX = value
        End Set
    End Property
    Private _AxisY As Double
    Public Property AxisY As Double
        Get
            Return _AxisY
        End Get
        Set(ByVal value As Double)
            _AxisY = value
        End Set
    End Property
    Private _AxisZ As Double
    Public Property AxisZ As Double
        Get
            Return _AxisZ
        End Get
        Set(ByVal value As Double)
            _AxisZ = value
        End Set
    End Property


    Public Sub New()
        Clear()
    End Sub
    ''' <summary>
    ''' Called from the constructor, so a new marker starts at Number 0, which matches no slot when
    ''' read back.
    ''' </summary>
    Public Sub Clear()
        Me.Number = 0
        Me.PosX = 0
        Me.PosY = 0
        Me.AxisX = 0
        Me.AxisY = 0
        Me.AxisZ = 0
    End Sub

    Public Sub CopyFrom(ByVal obj As MarkerPointInfo)
        Me.Number = obj.Number
        Me.PosX = obj.PosX
        Me.PosY = obj.PosY
        Me.AxisX = obj.AxisX
        Me.AxisY = obj.AxisY
        Me.AxisZ = obj.AxisZ
    End Sub
    ''' <summary>
    ''' Returns an independent instance; later edits to either object do not affect the other.
    ''' </summary>
    Public Function Clone() As MarkerPointInfo
        Dim Info As New MarkerPointInfo
        Info.CopyFrom(Me)
        Return Info
    End Function

    ''' <summary>
    ''' Exact equality on every field, including the Double axis values, so any difference at all
    ''' counts as a change.
    ''' </summary>
    Public Function CompareTo(obj As MarkerPointInfo) As Boolean
        Dim RC As Boolean = True
        If Me.Number <> obj.Number Then RC = False
        If Me.PosX <> obj.PosX Then RC = False
        If Me.PosY <> obj.PosY Then RC = False
        If Me.AxisX <> obj.AxisX Then RC = False
        If Me.AxisY <> obj.AxisY Then RC = False
        If Me.AxisZ <> obj.AxisZ Then RC = False
        Return RC
    End Function

    ''' <summary>
    ''' Sets all six fields at once, in the same order as a marker line in the CSV.
    ''' </summary>
    Public Sub SetValue(num As Integer, px As Integer, py As Integer, ax As Double, ay As Double, az As Double)
        Me.Number = num
        Me.PosX = px
        Me.PosY = py
        Me.AxisX = ax
        Me.AxisY = ay
        Me.AxisZ = az
    End Sub
End Class
