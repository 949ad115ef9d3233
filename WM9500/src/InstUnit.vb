Option Compare Text

''' <summary>
''' All state and members are Shared, so one instrument name, kind and unit set holds for the whole
''' program; before Name is first set, Kind is NormalSA, UnitType dBm and MeasUnit "dBm".
''' </summary>
Public Class InstUnit
    Private Shared InstName_ As String = ""
    Private Shared InstKind_ As iKind = iKind.NormalSA

    Public Enum iKind
        NormalSA = 0
        ELTw7904 = 1
        NBM520 = 2
        THM1176 = 3
        NRA_SA = 4
        ELT400 = 5
        RTM2000 = 6
        NardaEHP50F = 7
        RF001 = 8
        HP = 9
        ''' <summary>
        ''' Sa is an alias with the same value 0, so Sa and NormalSA compare equal.
        ''' </summary>
        Sa = NormalSA
    End Enum

    Public Shared Property Name() As String
        Get
            Return InstName_
        End Get
        Set(ByVal Value As String)
            InstName_ = Value
            ' Setting Name also overwrites UnitType and MeasUnit, so any custom UnitType or
            ' MeasUnit must be assigned after Name.
            InstKind_ = SetKind(Value)
        End Set
    End Property

    ''' <summary>
    ''' Kind has no setter; it changes only when Name is assigned.
    ''' </summary>
    Public Shared ReadOnly Property Kind() As iKind
        Get
            Return InstKind_
        End Get
    End Property

    ''' <summary>
    ''' Name must not be Nothing, because Contains would throw. "=" ignores case under Option
    ''' Compare Text, but Contains is case-sensitive, so "nbm-520" falls through to NormalSA.
    ''' </summary>
    Private Shared Function SetKind(ByVal Name As String) As iKind
        UnitType_ = NoiseUnit.Series.dBm
        Dim Rst As iKind

        ' Branch order matters: the exact "Narda ELT-400+7904A" test precedes "Narda ELT-400", and
        ' the Contains tests run in order, so a name holding both "NBM-520" and "THM11" maps to
        ' NBM520.
        If Name = "Narda ELT-400+7904A" Then
            Rst = iKind.ELTw7904
            UnitType_ = NoiseUnit.Series.Tesla
        ElseIf Name.Contains("NBM-520") Then
            Rst = iKind.NBM520
            UnitType_ = NoiseUnit.Series.Vm
        ElseIf Name.Contains("THM11") Then
            Rst = iKind.THM1176
            UnitType_ = NoiseUnit.Series.THM
        ElseIf Name.Contains("NRA") Then
            Rst = iKind.NRA_SA
            UnitType_ = NoiseUnit.Series.THM
        ElseIf Name = "Narda ELT-400" Then
            Rst = iKind.ELT400
            UnitType_ = NoiseUnit.Series.Percent
        ElseIf Name = "Narda EHP-50F" Then
            Rst = iKind.NardaEHP50F
            UnitType_ = NoiseUnit.Series.None
        ElseIf Name = "RFNet RF001" Then
            Rst = iKind.RF001
            UnitType_ = NoiseUnit.Series.dBm
        ElseIf Name = "R&S RTM-2000" OrElse Name.Contains("MXR") Then
            Rst = iKind.RTM2000
            UnitType_ = NoiseUnit.Series.dBm
        Else
            Rst = iKind.NormalSA
            UnitType_ = NoiseUnit.Series.dBm
        End If

        ' MeasUnit follows the series chosen above, so it is recomputed on every Name assignment.
        MeasUnit_ = NoiseUnit.GetUnitStr(UnitType_, 0)
        Return Rst
    End Function

    Private Shared UnitType_ As NoiseUnit.Series = NoiseUnit.Series.dBm
    Public Shared Property UnitType() As NoiseUnit.Series
        Get
            Return UnitType_
        End Get
        Set(ByVal Value As NoiseUnit.Series)
            ' Changing UnitType alone leaves MeasUnit as it was.
            UnitType_ = Value
        End Set
    End Property

    Private Shared MeasUnit_ As String = "dBm"
    ''' <summary>
    ''' Assigning MeasUnit directly leaves UnitType and Kind unchanged; the next Name assignment
    ''' overwrites it.
    ''' </summary>
    Public Shared Property MeasUnit() As String
        Get
            Return MeasUnit_
        End Get
        Set(ByVal Value As String)
            MeasUnit_ = Value
        End Set
    End Property

End Class
