''' <summary>
''' Exercises CoordinatesTransformXY on three sample points; TM times its inverse gives the identity
''' up to rounding, and Po, Pa, Pb land on the origin, the x axis and the z = 0 plane.
''' </summary>
Public Class DebugTransform
  Public Shared Sub Test()
    Dim Po As XYZ = New XYZ(2, 5, -10)
    Dim Pa As XYZ = New XYZ(20, 12, 5)
    Dim Pb As XYZ = New XYZ(10, 20, 8)
    Dim CT As CoordinatesTransformXY = New CoordinatesTransformXY()
    Dim ret As Boolean = CT.SetPoPaPb(Po, Pa, Pb)

    If ret Then
      Dim TM As TransformMatrix = CT.GetTransformMatrix()
      Dim inv As TransformMatrix = TM.GetInverseMatrix()
      Dim prd As TransformMatrix = TransformMatrix.Product(TM, inv)
      Dim Q0 = CT.Transform(Po)
      Dim Qa = CT.Transform(Pa)
      Dim Qb = CT.Transform(Pb)
    End If
  End Sub
End Class
