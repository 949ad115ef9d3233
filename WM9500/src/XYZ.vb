''' <summary>
''' A point (x, y, z) for the coordinate transforms.
''' </summary>
Public Class XYZ
  Public x As Double = 0.0
  Public y As Double = 0.0
  Public z As Double = 0.0

  Public Sub New()
  End Sub
  Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
    Me.x = x : Me.y = y : Me.z = z
  End Sub
End Class
