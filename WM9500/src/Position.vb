''' <summary>
''' 位置 [mm]
''' </summary>
Public Class Position
    Public Property Xmm As Double
    Public Property Ymm As Double
    Public Property Zmm As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        Xmm = X
        Ymm = Y
        Zmm = Z
    End Sub

    ''' <summary>
    ''' Copies the three values rather than keeping Pos, so later changes to Pos do not reach this
    ''' instance; Pos must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal Pos As Position)
        CopyFrom(Pos)
    End Sub

    Public Sub CopyFrom(ByVal Pos As Position)
        Xmm = Pos.Xmm
        Ymm = Pos.Ymm
        Zmm = Pos.Zmm
    End Sub

    Public Sub Clear()
        Xmm = 0
        Ymm = 0
        Zmm = 0
    End Sub

    ''' <summary>
    ''' Shifts the position in place by an offset, and Subtract undoes it: (10, 0, 5) after Add(1,
    ''' 2, 3) is (11, 2, 8).
    ''' </summary>
    Public Sub Add(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        Xmm += X
        Ymm += Y
        Zmm += Z
    End Sub

    Public Sub Subtract(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        Xmm -= X
        Ymm -= Y
        Zmm -= Z
    End Sub
End Class
