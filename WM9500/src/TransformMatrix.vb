' Provides a 3-by-4 affine matrix and a 3D vector type used to build and apply coordinate frames.
' A TransformMatrix holds a 3-by-3 linear part in columns 1 to 3 and a translation in column 4,
' with an implied bottom row of 0, 0, 0, 1; Transform applies it, GetInverseMatrix undoes it and
' Product chains two of them. Vector_3D supplies the arithmetic, dot and cross products.
Imports Microsoft.VisualBasic
Imports System
Public Class TransformMatrix

  ''' <summary>
  ''' Row r, column c is erc; e14, e24 and e34 form the translation.
  ''' </summary>
  Public e11 As Double = 0.0
  Public e12 As Double = 0.0
  Public e13 As Double = 0.0
  Public e14 As Double = 0.0
  Public e21 As Double = 0.0
  Public e22 As Double = 0.0
  Public e23 As Double = 0.0
  Public e24 As Double = 0.0
  Public e31 As Double = 0.0
  Public e32 As Double = 0.0
  Public e33 As Double = 0.0
  Public e34 As Double = 0.0

  '/******************************************************************************/
  Public Sub New()
  End Sub
  '/******************************************************************************/
  Public Sub New _
   (ByVal e11 As Double, ByVal e12 As Double, ByVal e13 As Double, ByVal e14 As Double, _
    ByVal e21 As Double, ByVal e22 As Double, ByVal e23 As Double, ByVal e24 As Double, _
    ByVal e31 As Double, ByVal e32 As Double, ByVal e33 As Double, ByVal e34 As Double)
    Me.e11 = e11 : Me.e12 = e12 : Me.e13 = e13 : Me.e14 = e14
    Me.e21 = e21 : Me.e22 = e22 : Me.e23 = e23 : Me.e24 = e24
    Me.e31 = e31 : Me.e32 = e32 : Me.e33 = e33 : Me.e34 = e34
  End Sub
  ''' <summary>
  ''' Copies all twelve values, so the new matrix is independent of TM.
  ''' </summary>
  Public Sub New(ByVal TM As TransformMatrix)
    e11 = TM.e11 : e12 = TM.e12 : e13 = TM.e13 : e14 = TM.e14
    e21 = TM.e21 : e22 = TM.e22 : e23 = TM.e23 : e24 = TM.e24
    e31 = TM.e31 : e32 = TM.e32 : e33 = TM.e33 : e34 = TM.e34
  End Sub

  '/******************************************************************************/
  Public Function Transform(ByVal pos As XYZ) As XYZ
    Return (Transform(pos.x, pos.y, pos.z))
  End Function

  '/******************************************************************************/
  Public Function Transform(ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double) As XYZ
    ' Computes the linear part times p plus the translation, e.g. an identity part with e14 = 5
    ' maps (1, 2, 3) to (6, 2, 3).
    Dim x = e11 * pX + e12 * pY + e13 * pZ + e14
    Dim y = e21 * pX + e22 * pY + e23 * pZ + e24
    Dim z = e31 * pX + e32 * pY + e33 * pZ + e34
    Return (New XYZ(x, y, z))
  End Function

  '/******************************************************************************/
  Public Function GetDeterminant() As Double
    ' Determinant of the 3-by-3 part only; the translation never affects whether the matrix can be
    ' inverted.
    Dim det As Double = e11 * e22 * e33 + e12 * e23 * e31 + e13 * e21 * e32 - e11 * e23 * e32 - e12 * e21 * e33 - e13 * e22 * e31
    Return (det)
  End Function

  '/******************************************************************************/
  Public Function GetInverseMatrix() As TransformMatrix
    Dim det As Double = GetDeterminant()
    ' Only an exact zero is rejected; a nearly singular part still inverts, with very large
    ' entries.
    If (det = 0) Then Throw New Exception("Inverse matrix error (det = 0)")
    ' The linear part is the adjugate over det, and e14, e24, e34 expand minus the inverse linear
    ' part times the translation. Example: identity with e14 = 5 gives det = 1 and e14 = (0 + 0 +
    ' 0 - 0 - 0 - 5*1*1)/1 = -5.
    Dim TM As TransformMatrix = New TransformMatrix() With _
     {.e11 = (e22 * e33 - e23 * e32) / det, .e12 = (e13 * e32 - e12 * e33) / det, .e13 = (e12 * e23 - e13 * e22) / det, _
      .e14 = (e12 * e24 * e33 + e13 * e22 * e34 + e14 * e23 * e32 - e12 * e23 * e34 - e13 * e24 * e32 - e14 * e22 * e33) / det, _
      .e21 = (e23 * e31 - e21 * e33) / det, .e22 = (e11 * e33 - e13 * e31) / det, .e23 = (e13 * e21 - e11 * e23) / det, _
      .e24 = (e11 * e23 * e34 + e13 * e24 * e31 + e14 * e21 * e33 - e11 * e24 * e33 - e13 * e21 * e34 - e14 * e23 * e31) / det, _
      .e31 = (e21 * e32 - e22 * e31) / det, .e32 = (e12 * e31 - e11 * e32) / det, .e33 = (e11 * e22 - e12 * e21) / det, _
      .e34 = (e11 * e24 * e32 + e12 * e21 * e34 + e14 * e22 * e31 - e11 * e22 * e34 - e12 * e24 * e31 - e14 * e21 * e32) / det}
    Return (TM)
  End Function

  '/******************************************************************************/
  Public Shared Function Product(ByVal A As TransformMatrix, ByVal B As TransformMatrix) As TransformMatrix
    ' Composes the maps so that C.Transform(p) equals A.Transform(B.Transform(p)): B is applied
    ' first, and the translation is A's linear part times B's translation plus A's. Order matters;
    ' with identity parts, translations (1,0,0) in A and (0,2,0) in B give (1,2,0).
    Dim C As TransformMatrix = New TransformMatrix() With _
     {.e11 = A.e11 * B.e11 + A.e12 * B.e21 + A.e13 * B.e31, .e12 = A.e11 * B.e12 + A.e12 * B.e22 + A.e13 * B.e32, .e13 = A.e11 * B.e13 + A.e12 * B.e23 + A.e13 * B.e33, .e14 = A.e11 * B.e14 + A.e12 * B.e24 + A.e13 * B.e34 + A.e14, _
      .e21 = A.e21 * B.e11 + A.e22 * B.e21 + A.e23 * B.e31, .e22 = A.e21 * B.e12 + A.e22 * B.e22 + A.e23 * B.e32, .e23 = A.e21 * B.e13 + A.e22 * B.e23 + A.e23 * B.e33, .e24 = A.e21 * B.e14 + A.e22 * B.e24 + A.e23 * B.e34 + A.e24, _
      .e31 = A.e31 * B.e11 + A.e32 * B.e21 + A.e33 * B.e31, .e32 = A.e31 * B.e12 + A.e32 * B.e22 + A.e33 * B.e32, .e33 = A.e31 * B.e13 + A.e32 * B.e23 + A.e33 * B.e33, .e34 = A.e31 * B.e14 + A.e32 * B.e24 + A.e33 * B.e34 + A.e34}
    Return (C)
  End Function

End Class

''' <summary>
''' Plain 3D vector; each operator returns a new vector and leaves its operands alone.
''' </summary>
Public Class Vector_3D

  Public x As Double = 0.0
  Public y As Double = 0.0
  Public z As Double = 0.0

  '/******************************************************************************/
  Public Sub New()
  End Sub
  '/******************************************************************************/
  Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
    Me.x = x : Me.y = y : Me.z = z
  End Sub

  '/******************************************************************************/
  Public ReadOnly Property Magnitude() As Double
    Get
      ' Euclidean length; zero only for the zero vector, which Cross returns for parallel inputs.
      Dim mgni As Double = Math.Sqrt(Math.Pow(x, 2.0) + Math.Pow(y, 2.0) + Math.Pow(z, 2.0))
      Return (mgni)
    End Get
  End Property

  '/******************************************************************************/
  Public Shared Operator +(ByVal a As Vector_3D, ByVal b As Vector_3D) As Vector_3D
    Dim c As Vector_3D = New Vector_3D(a.x + b.x, a.y + b.y, a.z + b.z)
    Return (c)
  End Operator
  '/******************************************************************************/
  Public Shared Operator -(ByVal a As Vector_3D, ByVal b As Vector_3D) As Vector_3D
    Dim c As Vector_3D = New Vector_3D(a.x - b.x, a.y - b.y, a.z - b.z)
    Return (c)
  End Operator
  '/******************************************************************************/
  Public Shared Operator *(ByVal a As Vector_3D, ByVal k As Double) As Vector_3D
    Dim c As Vector_3D = New Vector_3D(k * a.x, k * a.y, k * a.z)
    Return (c)
  End Operator
  '/******************************************************************************/
  Public Shared Operator *(ByVal k As Double, ByVal a As Vector_3D) As Vector_3D
    ' Lets the scalar appear on either side of *.
    Dim c As Vector_3D = New Vector_3D(k * a.x, k * a.y, k * a.z)
    Return (c)
  End Operator
  '/******************************************************************************/
  Public Shared Operator /(ByVal a As Vector_3D, ByVal k As Double) As Vector_3D
    ' Division by zero follows Double rules and gives infinities or NaN rather than throwing.
    Dim c As Vector_3D = New Vector_3D(a.x / k, a.y / k, a.z / k)
    Return (c)
  End Operator

  '/******************************************************************************/
  Public Shared Function Dot(ByVal a As Vector_3D, ByVal b As Vector_3D) As Double
    Dim c = a.x * b.x + a.y * b.y + a.z * b.z
    Return (c)
  End Function
  '/******************************************************************************/
  Public Shared Function Cross(ByVal a As Vector_3D, ByVal b As Vector_3D) As Vector_3D
    ' Right-handed cross product whose length is |a|*|b|*sin of the angle between them, e.g.
    ' (1,0,0) x (0,1,0) = (0,0,1); parallel vectors give zero.
    Dim x = (a.y * b.z - a.z * b.y)
    Dim y = (a.z * b.x - a.x * b.z)
    Dim z = (a.x * b.y - a.y * b.x)
    Dim c As Vector_3D = New Vector_3D(x, y, z)
    Return (c)
  End Function
End Class
