' Builds a local frame from three points and maps world coordinates into it: Po goes to the
' origin, Pa onto the positive x axis and Pb into the xy plane with positive y.
' CalculateInverseMatrix builds the local-to-world matrix, CalculateTransformMatrix inverts it,
' and SetPoPaPb stores that in TM for both Transform overloads.
Imports Microsoft.VisualBasic
Imports System
Public Class CoordinatesTransformXY

  Private mPo As XYZ = Nothing
  Private mPa As XYZ = Nothing
  Private mPb As XYZ = Nothing

  Dim TM As TransformMatrix = Nothing

#Region "Publics"

  Public ReadOnly Property Po() As XYZ
    Get
      Return (mPo)
    End Get
  End Property
  Public ReadOnly Property Pa() As XYZ
    Get
      Return (mPa)
    End Get
  End Property
  Public ReadOnly Property Pb() As XYZ
    Get
      Return (mPb)
    End Get
  End Property

#End Region


  '/******************************************************************************/
  Public Sub New()
    TM = New TransformMatrix(1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0, 0.0)
  End Sub
  Public Sub New(ByVal CT As CoordinatesTransformXY)
    mPo = CT.mPo
    mPa = CT.mPa
    mPb = CT.mPb
    ' The matrix is copied into a new TransformMatrix, so the two objects do not share it.
    TM = New TransformMatrix(CT.TM)
  End Sub

  '/****************************************************************************/
  Public Function SetPoPaPb(ByVal Po As XYZ, ByVal Pa As XYZ, ByVal Pb As XYZ) As Boolean
    Dim retCode As Boolean
    ' A degenerate point set throws before TM is assigned, so on False the matrix and the stored
    ' points stay as they were.
    Try
      TM = CalculateTransformMatrix(Po, Pa, Pb)
      retCode = True
    Catch
      retCode = False
    End Try
    If retCode Then
      mPo = Po
      mPa = Pa
      mPb = Pb
    End If
    Return retCode
  End Function
  '/****************************************************************************/
  Public Function Transform(ByVal pos As XYZ) As XYZ
    Return (TM.Transform(pos.x, pos.y, pos.z))
  End Function
  '/****************************************************************************/
  Public Function Transform(ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As XYZ
    Return (TM.Transform(X, Y, Z))
  End Function
  '/****************************************************************************/
  Public Function GetTransformMatrix() As TransformMatrix
    Return (TM)
  End Function

  '/****************************************************************************/
  '/******************************************************************************/
  '/******************************************************************************/
  Public Function CalculateTransformMatrix(ByVal Po As XYZ, ByVal Pa As XYZ, ByVal Pb As XYZ) As TransformMatrix
    Return (CalculateInverseMatrix(Po, Pa, Pb).GetInverseMatrix)
  End Function

  '/******************************************************************************/
  Private Function CalculateInverseMatrix(ByVal Po As XYZ, ByVal Pa As XYZ, ByVal Pb As XYZ) As TransformMatrix
    Dim Qo As XYZ = New XYZ(0.0, 0.0, 0.0)
    Dim a11, a12, a13, a14, a21, a22, a23, a24, a31, a32, a33, a34 As Double
    Dim b11, b12, b13, b14, b21, b22, b23, b24, b31, b32, b33, b34 As Double

    ' Columns are the local x, y and z axes in world terms, with Po as the translation, so this
    ' matrix maps local to world. Example: Po=(0,0,0), Pa=(2,0,0), Pb=(1,3,0) give Qa.x=2,
    ' Qb=(1,3,0) and the identity matrix.
    b11 = Po.x : b21 = Po.y : b31 = Po.z
    Dim Oa As Vector_3D = New Vector_3D(Pa.x - Po.x, Pa.y - Po.y, Pa.z - Po.z)
    Dim Qa As XYZ = New XYZ(Oa.Magnitude, 0.0, 0.0)
    If Qa.x = 0 Then Throw New Exception("CoordinateTransformation is impossible. (Qa.x = 0)")
    a11 = (Pa.x - b11) / Qa.x : a21 = (Pa.y - b21) / Qa.x : a31 = (Pa.z - b31) / Qa.x
    Dim OPb As Vector_3D = New Vector_3D(Pb.x - Po.x, Pb.y - Po.y, Pb.z - Po.z)
    Dim lxb As Double = Vector_3D.Dot(Oa, OPb)
    Dim Qb As XYZ = New XYZ()
    ' Qb.x is OPb's projection onto Oa; Qb.y, by Pythagoras, is the length of OPb's part
    ' perpendicular to Oa.
    Qb.x = lxb / Oa.Magnitude
    Qb.y = Math.Sqrt(Math.Pow(OPb.Magnitude, 2.0) - Math.Pow(Qb.x, 2.0))
    Qb.z = 0.0
    ' Trips when Pb is on the line through Po and Pa; the negated test also catches NaN from a
    ' slightly negative root.
    If Not (Qb.y > 0) Then Throw New Exception("CoordinateTransformation is impossible. (Qb.y = 0)")
    a12 = (Pb.x - a11 * Qb.x - b11) / Qb.y : a22 = (Pb.y - a21 * Qb.x - b21) / Qb.y : a32 = (Pb.z - a31 * Qb.x - b31) / Qb.y
    Dim vc As Vector_3D = Vector_3D.Cross(Oa, OPb)
    ' The normalised cross product completes a right-handed set of unit axes.
    Dim v_c As Vector_3D = vc / vc.Magnitude
    a13 = v_c.x : a23 = v_c.y : a33 = v_c.z
    Return (New TransformMatrix(a11, a12, a13, b11, a21, a22, a23, b21, a31, a32, a33, b31))
  End Function

End Class
