''' <summary>
''' Holds three angles as plain doubles, set through the constructors, CopyFrom and dSet; a Nothing
''' source resets all three to zero. Diff subtracts another direction axis by axis and passes each
''' difference through Angl180 to bring it back near the -180..180 range.
''' </summary>
Public Class Direction
    Public Pitch As Double, Yaw As Double, Roll As Double

    Public Sub New()
        Me.Pitch = 0
        Me.Roll = 0
        Me.Yaw = 0
    End Sub
    Public Sub New(ByVal pitch As Double, ByVal yaw As Double, ByVal roll As Double)
        Me.Pitch = pitch
        Me.Roll = roll
        Me.Yaw = yaw
    End Sub
    Public Sub New(ByVal Direct As Direction)
        If Not Direct Is Nothing Then
            With Direct
                Me.Pitch = .Pitch
                Me.Roll = .Roll
                Me.Yaw = .Yaw
            End With
        Else
            Me.Pitch = 0
            Me.Roll = 0
            Me.Yaw = 0
        End If
    End Sub

    Public Sub CopyFrom(ByVal Direct As Direction)
        If Not Direct Is Nothing Then
            With Direct
                Me.Pitch = .Pitch
                Me.Roll = .Roll
                Me.Yaw = .Yaw
            End With
        Else
            Me.Pitch = 0
            Me.Roll = 0
            Me.Yaw = 0
        End If
    End Sub

    ''' <summary>
    ''' Arguments come as pitch, roll, yaw, which differs from the three-argument constructor's
    ''' pitch, yaw, roll order.
    ''' </summary>
    Public Sub dSet(ByVal pitch As Double, ByVal roll As Double, ByVal yaw As Double)
        Me.Pitch = pitch
        Me.Roll = roll
        Me.Yaw = yaw
    End Sub

    ''' <summary>
    ''' Returns a new Direction holding this minus Direct on each axis; with Direct Nothing all
    ''' three results stay zero.
    ''' </summary>
    Public Function Diff(ByVal Direct As Direction) As Direction
        Diff = New Direction
        If Not Direct Is Nothing Then
            With Direct
                Diff.Pitch = Angl180(Me.Pitch - .Pitch)
                Diff.Roll = Angl180(Me.Roll - .Roll)
                Diff.Yaw = Angl180(Me.Yaw - .Yaw)
            End With
        End If
    End Function

    ''' <summary>
    ''' Wraps only once by 360, so inputs inside -540..540 land in -180..180; e.g. yaw 170 minus yaw
    ''' -170 gives 340, returned as -20.
    ''' </summary>
    Private Function Angl180(ByVal Val As Double) As Double
        If -180 > Val Then
            Angl180 = Val + 360
        ElseIf Val > 180 Then
            Angl180 = Val - 360
        Else
            Angl180 = Val
        End If
    End Function
End Class
