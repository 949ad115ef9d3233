' Wraps CoordinatesTransformXY with y and z swapped on every point going in and coming out, so Pa
' still sets the local x axis but Pb sets the local xz plane, with positive z toward Pb. Po, Pa
' and Pb return the points in the caller's order.
Imports Microsoft.VisualBasic
Imports System
Public Class TransformLeftHandedXZ

  Private ReadOnly CT As CoordinatesTransformXY = Nothing

#Region "Publics"

  Public ReadOnly Property Po() As XYZ
    Get
      Return (New XYZ(CT.Po.x, CT.Po.z, CT.Po.y))
    End Get
  End Property
  Public ReadOnly Property Pa() As XYZ
    Get
      Return (New XYZ(CT.Pa.x, CT.Pa.z, CT.Pa.y))
    End Get
  End Property
  Public ReadOnly Property Pb() As XYZ
    Get
      Return (New XYZ(CT.Pb.x, CT.Pb.z, CT.Pb.y))
    End Get
  End Property

#End Region

  '/******************************************************************************/
  Public Sub New()
    CT = New CoordinatesTransformXY()
    SetDefaults()
  End Sub
  '/******************************************************************************/
  Public Sub New(ByVal TransformXZ As TransformLeftHandedXZ)
    ' Copies the inner transform and keeps its points; SetDefaults is not run.
    CT = New CoordinatesTransformXY(TransformXZ.CT)
  End Sub
  '/******************************************************************************/
  Public Sub SetDefaults()
    Dim Po As XYZ = New XYZ(0, 0, 0)
    Dim Pa As XYZ = New XYZ(1, 0, 0)
    ' After the swap these become (0,0,0), (1,0,0) and (0,1,0), so the inner matrix is the
    ' identity and Transform returns its input unchanged.
    Dim Pb As XYZ = New XYZ(0, 0, 1)
    SetPoPaPb(Po, Pa, Pb)
  End Sub
  '/****************************************************************************/
  Public Function SetPoPaPb(ByVal Po As XYZ, ByVal Pa As XYZ, ByVal Pb As XYZ) As Boolean
    Dim Qo As XYZ = New XYZ(Po.x, Po.z, Po.y)
    Dim Qa As XYZ = New XYZ(Pa.x, Pa.z, Pa.y)
    Dim Qb As XYZ = New XYZ(Pb.x, Pb.z, Pb.y)
    Return (CT.SetPoPaPb(Qo, Qa, Qb))
  End Function
  '/****************************************************************************/
  Public Function Transform(ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As XYZ
    Dim Q0 As XYZ = New XYZ(X, Z, Y)
    Dim Q As XYZ = CT.Transform(Q0)
    Return (New XYZ(Q.x, Q.z, Q.y))
  End Function


End Class
