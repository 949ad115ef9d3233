' Loads a bitmap into a managed byte buffer of 32-bit ARGB pixels and runs per-pixel transforms
' between byte arrays laid out the same way. The constructors copy the image through LoadBitmap,
' which records width, height and stride. Callers take copies through ImageData and pass one as
' source and one as destination to ToGrayscale, ToMonocro or FreeDeformation. ToBitmap then turns
' the result back into a Bitmap. All pixel access uses the loaded stride and size for whatever
' array is passed, so a buffer from another image does not fit.
Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

Public Class ImageProcessing
	Implements IDisposable

	Dim ImageWidth As Integer
	Dim ImageHeight As Integer
	Dim Stride As Integer
	Dim ByteSize As Integer
	Dim DataBytes() As Byte
	''' <summary>
	''' Set to true only after a complete copy in LoadBitmap. The constructors swallow errors, so
	''' this flag is how a caller learns whether loading worked.
	''' </summary>
	Dim _IsLoaded As Boolean = False
	' white color constant
	ReadOnly colWhite As Color = Color.White
	ReadOnly colBlack As Color = Color.Black
	ReadOnly colBlank As Color = Color.Transparent

	Public Property IsLoaded() As Boolean
		Get
			Return _IsLoaded
		End Get
		Set(value As Boolean)
			_IsLoaded = value
		End Set
	End Property

	Public ReadOnly Property ImageData() As Byte()
		Get
			' Returns a fresh copy each time, so source and destination arrays from two reads do
			' not share memory.
			Return DirectCast(DataBytes.Clone(), Byte())
		End Get
	End Property

	Public Sub New(ByVal filepath As String)
		IsLoaded = False
		Try
			' The bitmap from the file is disposed once copied, which releases the lock
			' Image.FromFile keeps on the file. The overload taking a Bitmap leaves the caller's
			' bitmap open.
			Dim bmp As Bitmap = CType(Image.FromFile(filepath), Bitmap)
			LoadBitmap(bmp)
			bmp.Dispose()
		Catch ex As Exception
			IsLoaded = False
		End Try
	End Sub

	Public Sub New(ByVal bmp As Bitmap)
		IsLoaded = False
		Try
			LoadBitmap(bmp)
		Catch ex As Exception
			IsLoaded = False
		End Try
	End Sub

	Public Sub LoadBitmap(ByVal bmp As Bitmap)
		Try
			ImageWidth = bmp.Width
			ImageHeight = bmp.Height
			' Locking as Format32bppArgb converts any source format to four bytes per pixel, which
			' every index calculation here assumes. Stride can be larger than width * 4 because of
			' row padding.
			Dim bmpData As BitmapData = bmp.LockBits(New Rectangle(0, 0, ImageWidth, ImageHeight), _
					ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
			Stride = bmpData.Stride
			ByteSize = Stride * ImageHeight
			Array.Resize(DataBytes, ByteSize)
			' Copies the whole locked area, padding included, so ByteSize is Stride * height
			' rather than width * height * 4.
			Marshal.Copy(bmpData.Scan0, DataBytes, 0, ByteSize)
			IsLoaded = True
			bmp.UnlockBits(bmpData)
		Catch ex As Exception
			IsLoaded = False
		End Try
	End Sub

#Region "Private"

	Public Sub Dispose() Implements IDisposable.Dispose
		Try
			' Once Stride and ByteSize are zero, later GetPixel calls return white and SetPixel
			' calls do nothing.
			Array.Clear(DataBytes, 0, ByteSize - 1)
			Array.Resize(DataBytes, 0)
			Stride = 0
			ByteSize = 0
		Catch ex As Exception
		End Try
	End Sub

	Private Function GetPixel(ByVal x As Integer, ByVal y As Integer) As System.Drawing.Color

		' Bytes sit in memory order B, G, R, A. Only the flat index is range checked: reads
		' outside the buffer give white, and an x past the row width is not rejected on its own
		' but lands in the padding or the next row.
		Dim i As Integer = x * 4 + (y * Stride)

		If (i < 0) Or (i + 3 >= ByteSize) Then
			Return colWhite
		End If
		Dim b, g, r, a As Byte

		b = DataBytes(i + 0)
		g = DataBytes(i + 1)
		r = DataBytes(i + 2)
		a = DataBytes(i + 3)

		Return Color.FromArgb(a, r, g, b)
	End Function

	Private Function GetPixel(ByVal bytes As Byte(), ByVal x As Integer, ByVal y As Integer) As System.Drawing.Color

		Dim i As Integer = x * 4 + (y * Stride)

		If (i < 0) Or (i + 3 >= ByteSize) Then
			Return colWhite
		End If
		Dim b, g, r, a As Byte

		b = bytes(i + 0)
		g = bytes(i + 1)
		r = bytes(i + 2)
		a = bytes(i + 3)

		Return Color.FromArgb(a, r, g, b)
	End Function

	Private Sub SetPixel(ByVal x As Integer, ByVal y As Integer, ByVal px As System.Drawing.Color)

		' Writes are dropped when the index falls outside the buffer, matching the read check.
		Dim i As Integer = x * 4 + (y * Stride)

		If (i < 0) Or (i + 3 >= ByteSize) Then
			Exit Sub
		End If

		DataBytes(i + 0) = px.B
		DataBytes(i + 1) = px.G
		DataBytes(i + 2) = px.R
		DataBytes(i + 3) = px.A
	End Sub

	Private Sub SetPixel(ByRef bytes As Byte(), ByVal x As Integer, ByVal y As Integer, ByVal px As System.Drawing.Color)

		Dim i As Integer = x * 4 + (y * Stride)

		If (i < 0) Or (i + 3 >= ByteSize) Then
			Exit Sub
		End If

		bytes(i + 0) = px.B
		bytes(i + 1) = px.G
		bytes(i + 2) = px.R
		bytes(i + 3) = px.A
	End Sub

	' Monochrome
	Private Function GetGrayscale(ByVal a As Byte, ByVal r As Byte, ByVal g As Byte, ByVal b As Byte) As Byte
		' Uses the weights 0.299, 0.587 and 0.114. For example, r 200, g 100, b 50 give 59.8 +
		' 58.7 + 5.7 = 124.2, stored as 124. Fully transparent pixels that come out black count as
		' 255, so empty areas do not turn dark.
		Dim gray As Byte = CByte((0.299R * r) + (0.587R * g) + (0.114R * b))
		If ((gray = 0) And (a = 0)) Then gray = 255
		Return gray
	End Function
#End Region

	Public Function ToBitmap(ByVal src As Byte(), ByRef bmp As Bitmap) As Integer

		Dim rtn As Integer = 0
		' The new bitmap takes the loaded size, and src must hold at least Stride * height bytes
		' in the loaded layout.
		bmp = New Bitmap(ImageWidth, ImageHeight)
		Dim bmpData As BitmapData
		Dim scan0 As IntPtr
		Dim size As Integer
		bmpData = bmp.LockBits(New Rectangle(0, 0, ImageWidth, ImageHeight), _
							   ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
		scan0 = bmpData.Scan0
		size = bmpData.Stride * ImageHeight
		Marshal.Copy(src, 0, scan0, size)
		bmp.UnlockBits(bmpData)
		Return rtn
	End Function

	Public Function ToMonocro(ByVal src As Byte(), ByRef dest As Byte()) As Integer

		Dim rtn As Integer = 0
		For y As Integer = 0 To ImageHeight - 1
			For x As Integer = 0 To ImageWidth - 1

				Dim pt As System.Drawing.Color = Me.GetPixel(src, x, y)
				' The threshold is 127: gray 128 and above becomes white, so the 124 example
				' becomes black. Alpha is replaced by that of the opaque black or white.
				pt = CType( _
						IIf(Me.GetGrayscale(pt.A, pt.R, pt.G, pt.B) > 127, Me.colWhite, Me.colBlack), Color)
				Me.SetPixel(dest, x, y, pt)
			Next
		Next
		Return rtn
	End Function

	' Grayscale
	Public Function ToGrayscale(ByVal src As Byte(), ByRef dest As Byte()) As Integer

		Dim rtn As Integer = 0
		Dim gray As Byte

		Try
			For y As Integer = 0 To ImageHeight - 1
				For x As Integer = 0 To ImageWidth - 1

					Dim pt As Color = GetPixel(src, x, y)
					gray = GetGrayscale(pt.A, pt.R, pt.G, pt.B)
					' Alpha is forced to 255, so transparent areas become opaque, and white where
					' they were transparent black.
					pt = Color.FromArgb(255, gray, gray, gray)
					SetPixel(dest, x, y, pt)
				Next
			Next
		Catch ex As Exception
			rtn = -1
		End Try
		Return rtn
	End Function

	' Free Deformation
	' X = at + b + gs^2 + hst
	' Y = ct + d + is^2 + jst
	' Source
	'   start    target
	' Left-Top(0)  Right-Top(1)
	' Left-Bottom(2)  Right-Bottom(3)
	' s = x-sb(0)
	' t = y-sb(1)
	Public Function FreeDeformation(ByVal src As Byte(), ByRef dest As Byte(), ByVal pt() As Point)

		' Stretches the whole source image into the quadrilateral given by pt. For each
		' destination pixel it solves for fractions s and t between 0 and 1, then reads the source
		' at s * (width - 1), t * (height - 1). By these coefficients, pt(0) receives the source
		' top-left, pt(1) the top-right, pt(2) the bottom-right and pt(3) the bottom-left. Pixels
		' outside the quadrilateral are set transparent.
		Dim rtn As Integer = 0
		Dim ImageWidth As Integer = Me.ImageWidth
		Dim ImageHeight As Integer = Me.ImageHeight

		Dim tx1 As Double = 0
		Dim tx2 As Double = ImageWidth - 1
		Dim ty1 As Double = 0
		Dim ty2 As Double = ImageHeight - 1

		Dim lx1 As Integer = pt(0).X
		Dim ly1 As Integer = pt(0).Y
		Dim lx2 As Integer = pt(1).X
		Dim ly2 As Integer = pt(1).Y
		Dim lx3 As Integer = pt(2).X
		Dim ly3 As Integer = pt(2).Y
		Dim lx4 As Integer = pt(3).X
		Dim ly4 As Integer = pt(3).Y

		' s = x-sb(0)
		' t = y-sb(1)
		Dim ma As Integer = lx3 - lx4 - lx2 + lx1
		Dim mb As Integer = lx2 - lx1
		Dim mc As Integer = lx4 - lx1
		Dim md As Integer = ly3 - ly4 - ly2 + ly1
		Dim me1 As Integer = ly2 - ly1
		Dim mf As Integer = ly4 - ly1

		For yX As Integer = 0 To ImageHeight - 1
			For xX As Integer = 0 To ImageWidth - 1

				Dim x As Integer = xX - lx1
				Dim y As Integer = yX - ly1

				Dim xa As Double
				Dim ya As Double
				Dim xb As Double
				Dim yb As Double

				If Not Me.ResolveEqu(ma, mb, mc, x, y, md, me1, mf, _
					xa, ya, xb, yb) Then
					MessageBox.Show(My.Resources.ResourceCommon.MsgImageProcessing1)
					Return False
				End If

				Dim dx As Double
				Dim dy As Double
				' Either root may be the valid one, so the first pair inside the unit square is
				' used. A pair is rejected when either fraction lies outside 0..1.
				If (xa >= 0 And ya >= 0 And xa <= 1 And ya <= 1) Then
					dx = xa * (tx2 - tx1) + tx1
					dy = ya * (ty2 - ty1) + ty1
				ElseIf (xb >= 0 And yb >= 0 And xb <= 1 And yb <= 1) Then
					dx = xb * (tx2 - tx1) + tx1
					dy = yb * (ty2 - ty1) + ty1
				Else
					Me.SetPixel(dest, xX, yX, Me.colBlank)
					Continue For
				End If
				Dim col As Color
				If (Me.Interpolate(src, dx, dy, col)) Then
					Me.SetPixel(dest, xX, yX, col)
				Else
					Me.SetPixel(dest, xX, yX, col)
				End If

			Next
		Next
		Return rtn
	End Function

	Private Function ResolveEqu(ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal d As Double, ByVal e As Double, _
		ByVal f As Double, ByVal g As Double, ByVal h As Double, ByRef xa As Double, ByRef ya As Double, _
		ByRef xb As Double, ByRef yb As Double)

		' Eliminating s gives the quadratic triple*t^2 + twice*t + equn = 0, and each root then
		' gives s = (d - c*t) / (a*t + b). The value -1000 marks a solution outside 0..1, which
		' the caller rejects.
		Dim triple As Double = (a * h) - (f * c)
		Dim twice As Double = (d * f) - (c * g) + (b * h) - (a * e)
		Dim equn As Double = (d * g) - (b * e)

		' With no squared term the equation is linear, so t = -equn / twice and only the first
		' pair is filled. Double division by zero yields infinity or NaN rather than an error, and
		' such values fail the caller's range test.
		If triple = 0 Then
			ya = ((b * e) - (d * g)) / twice
			xa = (d - (c * ya)) / ((a * ya) + b)
			xb = -1000
			yb = -1000
			Return True
		End If

		If Not Resolve2Equ(triple, twice, equn, ya, yb) Then
			xa = -1000
			xb = -1000
			Return True
		End If

		Dim t As Double = (a * ya) + b
		If t <> 0 Then xa = (d - (c * ya)) / t Else xa = -1000
		t = (a * yb) + b
		If t <> 0 Then xb = (d - (c * yb)) / t Else xb = -1000 : Return True
		Return True
	End Function

	Private Function Resolve2Equ(ByVal a As Double, ByVal b As Double, ByVal c As Double, ByRef x1 As Double, ByRef x2 As Double)

		If a = 0 Then
			If c = 0 Then
				Return False
			Else
				x1 = -b / c
				x2 = -b / c
				Return True
			End If
		End If

		' A negative discriminant means no real root. Both outputs are left at 0 and False is
		' returned, after which ResolveEqu marks both s values invalid.
		Dim d As Double = (b * b) - (4 * a * c)
		x1 = 0
		x2 = 0
		If d < 0 Then Return False
		x1 = (-b + Math.Sqrt(d)) / (2 * a)
		x2 = (-b - Math.Sqrt(d)) / (2 * a)
		Return True
	End Function

	Private Function Interpolate(ByVal src As Byte(), ByVal x1 As Double, ByVal y1 As Double, ByRef col As Color)

		Dim ImageWidth As Integer = Me.ImageWidth
		Dim ImageHeight As Integer = Me.ImageHeight

		' Picks the nearest neighbour: Floor(x + 0.5) rounds halves up, so 3.5 reads column 4 and
		' 3.49 reads column 3. Positions outside the image return False without setting col.
		Dim _x1 As Integer = CInt(Math.Floor(x1 + 0.5))
		Dim _y1 As Integer = CInt(Math.Floor(y1 + 0.5))

		If _x1 < 0 Or _x1 >= ImageWidth Then Return False
		If _y1 < 0 Or _y1 >= ImageHeight Then Return False

		col = Me.GetPixel(src, _x1, _y1)
		Return True
	End Function
End Class
