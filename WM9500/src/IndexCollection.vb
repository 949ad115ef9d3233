''' <summary>
''' Holds X, Y and Z cell indexes compared by value; IndexCollection keeps a list of them, and its
''' three-integer Add skips any index already present.
''' </summary>
Public Structure Index3D
    Public X, Y, Z As Integer
    Public Sub New(x As Integer, y As Integer, z As Integer)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj IsNot Index3D Then Return False
        With DirectCast(obj, Index3D)
            Return X = .X AndAlso Y = .Y AndAlso Z = .Z
        End With
    End Function
End Structure

Public Class IndexCollection
    Inherits List(Of Index3D)
    Public Overloads Sub Add(x As Integer, y As Integer, z As Integer)
        Dim v As New Index3D(x, y, z)
        ' Contains relies on the Equals override.
        If (Me.Contains(v)) Then Exit Sub
        MyBase.Add(New Index3D(x, y, z))
    End Sub

End Class
