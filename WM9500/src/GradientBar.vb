' Keeps the settings of a colour scale and draws that scale as a gradient bar, so that measured
' values can be turned into colours. GradientScaleInfo holds an auto flag and a max/min range, and
' saves or loads them as a small sectioned text file in Path. GradientBar renders a vertical or
' horizontal blend from the stop colour to the start colour into a bitmap sized to its PictureBox.
' It samples 101 colours from that bitmap into a lookup table, then maps a value to one entry by
' its position between StartValue and StopValue, either linearly or on a log10 scale. GetLevelStr
' separately builds five evenly spaced label strings for the scale.
Option Compare Text

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Text
Imports System
Imports System.IO
Imports System.Windows.Forms

Public Class GradientScaleInfo

	''' <summary>
	''' The file is written and read in the folder held by Path, which starts as
	''' ApplicationInfo.SystemFolder.
	''' </summary>
	Public Const FileName As String = "GradientScaleInfo.cnf"
	Private PathValue As String = ApplicationInfo.SystemFolder
	Private AutoValue As Boolean = True
	Private MaxValue As Double
	Private MinValue As Double

	Public Property Path() As String
		Get
			Return PathValue
		End Get
		Set(ByVal value As String)
			PathValue = value
		End Set
	End Property
	Public ReadOnly Property FileFullName() As String
		Get
			Return String.Format("{0}\{1}", PathValue, FileName)
		End Get
	End Property

	Public Property Auto() As Boolean
		Get
			Return AutoValue
		End Get
		Set(ByVal value As Boolean)
			AutoValue = value
		End Set
	End Property
	Public Property Max() As Double
		Get
			Return MaxValue
		End Get
		Set(ByVal value As Double)
			MaxValue = value
		End Set
	End Property
	Public Property Min() As Double
		Get
			Return MinValue
		End Get
		Set(ByVal value As Double)
			MinValue = value
		End Set
	End Property

	''' <summary>
	''' Read calls this first. Any key missing from the file, or every key when the file cannot be
	''' opened, falls back to auto on with the range 37.0 to 67.0.
	''' </summary>
	Public Sub SetDefault()
		AutoValue = True
		MaxValue = 67.0R
		MinValue = 37.0R
	End Sub

	''' <summary>
	''' Overwrites the file with a [Scale] section of three lines such as "Auto   , True, ". It
	''' returns 0 on success, otherwise the VB error number of the failure. The stream is closed in
	''' Finally even when writing fails.
	''' </summary>
	Public Function Write() As Integer

		Dim ret As Integer = 0
		Dim writer As StreamWriter = Nothing
		Try
			writer = New StreamWriter(FileFullName, False, System.Text.Encoding.Default)

			writer.WriteLine("[Scale]")
			' The empty third field matters: Read skips any line that splits into fewer than three
			' comma fields.
			writer.WriteLine("{0}, {1}, {2}", "Auto   ", AutoValue, "")
			writer.WriteLine("{0}, {1:0.0}, {2}", "Max    ", MaxValue, "")
			writer.WriteLine("{0}, {1:0.0}, {2}", "Min    ", MinValue, "")

		Catch ex As Exception
			ret = Err.Number
		Finally
			If writer IsNot Nothing Then
				writer.Close()
			End If
		End Try

		Return ret
	End Function

	''' <summary>
	''' Returns 0 when the whole file was parsed, otherwise the VB error number, after showing the
	''' message when DispError is set. Values parsed before a failing line are kept, and the rest
	''' stay at their defaults.
	''' </summary>
	Public Function Read(ByVal DispError As Boolean) As Integer

		Dim ret As Integer = 0
		Dim reader As StreamReader = Nothing

		Try
			SetDefault()
			Dim fsection As String = ""
			reader = New StreamReader(FileFullName, System.Text.Encoding.Default)
			While True
				Dim lineStr As String = reader.ReadLine()
				If lineStr Is Nothing Then Exit While
				lineStr = lineStr.Trim()
				' Blank lines and lines starting with # are ignored. A line wrapped in brackets
				' only switches the current section.
				If (lineStr.Length = 0) Then Continue While
				If (lineStr.StartsWith("#")) Then Continue While
				If (lineStr.StartsWith("[") And lineStr.EndsWith("]")) Then
					fsection = lineStr.Substring(1, lineStr.Length - 2)
					Continue While
				End If
				Dim fok As Boolean = True
				Dim itm() As String = lineStr.Split(","c)
				' GetUpperBound(0) is the last index, so a line with fewer than three fields
				' (bound below 2) is left unused.
				If (itm.GetUpperBound(0) < 2) Then
					fok = False
				End If
				If (fok) Then
					Dim fname As String = itm(0).Trim()
					Dim fstr As String = itm(1).Trim()
					Dim fcmnt As String = itm(2).Trim()
					If (fsection.CompareTo("Scale") = 0) Then
						' Names are trimmed first, so the padding Write adds after "Auto" and the
						' other keys does not block a match. Option Compare Text also makes this
						' Select Case ignore case.
						Select Case fname
							Case "Auto"
								' Boolean.Parse throws on text other than True or False, which
								' ends the whole read through the Catch.
								AutoValue = Boolean.Parse(fstr)
							Case "Max"
								' Val reads the leading number and yields 0 when the field has
								' none, so a bad number raises no error.
								MaxValue = Val(fstr)
							Case "Min"
								MinValue = Val(fstr)
						End Select
					End If
				End If
			End While

		Catch ex As Exception
			If DispError Then MsgBox(ex.Message, MsgBoxStyle.Exclamation)
			ret = Err.Number
		Finally
			If reader IsNot Nothing Then reader.Close()
		End Try

		Return ret
	End Function

End Class

''' <summary>
''' Every property setter that changes the colours, the range or the colour count rebuilds the
''' private bitmap bm. The bitmap is only shown in the PictureBox through Refresh. GetColor reads
''' the 101-entry GrColor table, which SetGrColor fills from bm.
''' </summary>
Public Class GradientBar

	Public Property pictureObj() As PictureBox
		Get
			Return _pictureObj
		End Get
		Set(ByVal value As PictureBox)
			_pictureObj = value
		End Set
	End Property

	Dim _pictureObj As PictureBox = Nothing		' color scale display image
	Dim pStartValue As Double = 0			' color table start value
	Dim pStopValue As Double = 100			' color table end value
	Dim pStartColor As Color = Color.Blue	' color for start value
	Dim pMidColor1 As Color = Color.Aqua	' 3/8
	Dim pMidColor2 As Color = Color.Yellow	' 2/4
	Dim pMidColor3 As Color = Color.Orange	' 1/8
	Dim pStopColor As Color = Color.Red		' color for end value
	Dim pGradientColors As Integer = 4		' number of color scale colors, 2 to 5
	''' <summary>
	''' Indexes run from 0 to 100: entry 0 is the start-colour end of the bar and entry 100 the stop
	''' colour. Entries are Color.Empty until SetGrColor fills them.
	''' </summary>
	ReadOnly GrColor(100) As Color			' color scale for conversion
	Dim bm As Image							' Image for the colors
	Dim _LogScale As Boolean = False		' log scale

	''' <summary>
	''' These hold the log10 of the start and stop values, cached by the setters for log-scale
	''' lookups.
	''' </summary>
	Dim pStartValueLog As Double = 0			' color table start value
	Dim pStopValueLog As Double = 100			' color table end value

	Public Property LogScale() As Boolean
		Get
			Return _LogScale
		End Get
		Set(ByVal value As Boolean)
			_LogScale = value
		End Set
	End Property
	Public ReadOnly Property Height() As Integer
		Get
			Dim pback As Integer = 0
			If Not IsNothing(pictureObj) Then
				pback = _pictureObj.Height
			End If
			Return pback
		End Get
	End Property

	Public ReadOnly Property Width() As Integer
		Get
			Dim pback As Integer = 0
			If Not IsNothing(pictureObj) Then
				pback = _pictureObj.Width
			End If
			Return pback
		End Get
	End Property

	Public Property StartValue() As Double
		Get
			Return pStartValue
		End Get
		Set(ByVal value As Double)
			pStartValue = value
			' Log10 is only defined for positive values. A start of zero or below stores 1.0 as
			' its log instead, while a non-positive stop stores 0.0.
			If value > 0.0# Then
				pStartValueLog = Math.Log10(value)
			Else
				pStartValueLog = 1.0#
			End If
			DrawGraph()
		End Set
	End Property
	Public Property StopValue() As Double
		Get
			Return pStopValue
		End Get
		Set(ByVal value As Double)
			pStopValue = value
			If value > 0.0# Then
				pStopValueLog = Math.Log10(value)
			Else
				pStopValueLog = 0.0#
			End If
			DrawGraph()
		End Set
	End Property
	Public Property GradientColors() As Integer		' number of colors in scale
		Get
			Return pGradientColors
		End Get
		Set(ByVal value As Integer)
			pGradientColors = value
			DrawGraph()
		End Set
	End Property
	Public Property StartColor() As Color
		Get
			Return pStartColor
		End Get
		Set(ByVal value As Color)
			pStartColor = value
			DrawGraph()
		End Set
	End Property
	Public Property MidColor1() As Color
		Get
			Return pMidColor1
		End Get
		Set(ByVal value As Color)
			pMidColor1 = value
			DrawGraph()
		End Set
	End Property
	Public Property MidColor2() As Color
		Get
			Return pMidColor2
		End Get
		Set(ByVal value As Color)
			pMidColor2 = value
			DrawGraph()
		End Set
	End Property
	Public Property MidColor3() As Color
		Get
			Return pMidColor3
		End Get
		Set(ByVal value As Color)
			pMidColor3 = value
			DrawGraph()
		End Set
	End Property
	Public Property StopColor() As Color
		Get
			Return pStopColor
		End Get
		Set(ByVal value As Color)
			pStopColor = value
			DrawGraph()
		End Set
	End Property

	' re-draw gradient bar
	Public Sub ReDraw()
		DrawGraph()
	End Sub

	' get the color for a value
	Public Function GetColor(ByVal Value As Double) As System.Drawing.Color
		' Maps Value to a percent level between start and stop, clamped to 0..100. For example,
		' start 0, stop 100 and value 37 give entry 37. With LogScale, start 1 and stop 1000 (logs
		' 0 and 3) and value 10 give (1-0)/3*100 = 33.3, which CInt rounds to 33. A zero-width
		' range, or a non-positive value in log mode, keeps the middle level 50.
		Dim colorLevel As Integer = 50		' default color level

		If (pStopValue <> pStartValue) Then
			If LogScale Then
				If Value > 0 AndAlso pStopValueLog <> pStartValueLog Then
					Dim tmp As Double = Math.Log10(Value)
					colorLevel = CInt(((tmp - pStartValueLog) / (pStopValueLog - pStartValueLog)) * 100.0#)
				End If
			Else
				colorLevel = CInt(((Value - pStartValue) / (pStopValue - pStartValue)) * 100.0#)
			End If
		End If
		If (colorLevel < 0) Then colorLevel = 0
		If (colorLevel > 100) Then colorLevel = 100
		' The table is filled lazily on first use. Only an empty entry triggers a refill, so
		' colours drawn later are not picked up until SetGrColor is called again.
		If (GrColor(colorLevel).IsEmpty) Then
			SetGrColor()
		End If
		Return GrColor(colorLevel)
	End Function

	'create a color array for direct conversion
	Public Sub SetGrColor()

		' Without a PictureBox there is nothing to size the bitmap, so the table stays as it is.
		If Not IsNothing(pictureObj) Then
			If IsNothing(bm) Then
				DrawGraph()
			End If
			Try
				'color set
				If Me.Height > Me.Width Then
					For i As Integer = 0 To 100
						GrColor(100 - i) = CType(bm, Bitmap).GetPixel(1, CInt((Me.Height - 1) * (i / 100)))
					Next
				Else
					For i As Integer = 0 To 100
						GrColor(100 - i) = CType(bm, Bitmap).GetPixel(CInt((Me.Width - 1) * (i / 100)), 1)
					Next
				End If
			Catch ex As Exception
			End Try
			' Set after sampling so that the top level always matches StopColor exactly, even when
			' the loop above failed part way.
			GrColor(100) = StopColor
		End If
	End Sub

	' refresh gradient bar
	Public Sub Refresh()
		' Redraws bm, then hands the PictureBox a copy with a Gainsboro outline through
		' BitmapEx.SetImage. The temporary bitmap is disposed here, so only its clone is handed
		' over.
		If Not IsNothing(pictureObj) Then
			DrawGraph()

			Dim TmpBitmap As Bitmap
			TmpBitmap = New Bitmap(Me.Width, Me.Height)

			Dim g As Graphics = Graphics.FromImage(TmpBitmap)
			g.DrawImage(bm, 0, 0, Me.Width, Me.Height)
			g.DrawRectangle(Pens.Gainsboro, 0, 0, Me.Width, Me.Height)
			g.Dispose()

			BitmapEx.SetImage(pictureObj, DirectCast(TmpBitmap.Clone(), Image))
			TmpBitmap.Dispose()
		End If
	End Sub

	' draw gradient bar
	Private Sub DrawGraph()
		' The bitmap is sized to the PictureBox, so the box needs a non-zero width and height
		' because the Bitmap constructor rejects zero sizes. The previous bitmap is disposed
		' before it is replaced.
		If Not IsNothing(pictureObj) Then
			' Make the color blend
			If bm IsNot Nothing Then bm.Dispose()
			bm = Nothing
			bm = New Bitmap(Me.Width, Me.Height)
			Dim g As Graphics = Graphics.FromImage(bm)
			Dim cb As New ColorBlend()
			' Each blend lists the colours from stop to start at evenly spaced positions, which
			' puts the stop colour at the brush's origin. With 4 colours, MidColor2 sits at 0.33
			' and MidColor1 at 0.66.
			Select Case pGradientColors
				Case 2
					cb.Colors = New Color() {pStopColor, pStartColor}
					cb.Positions = New Single() {0.0F, 1.0F}
				Case 3
					cb.Colors = New Color() {pStopColor, pMidColor1, pStartColor}
					cb.Positions = New Single() {0.0F, 0.5F, 1.0F}
				Case 4
					cb.Colors = New Color() {pStopColor, pMidColor2, pMidColor1, pStartColor}
					cb.Positions = New Single() {0.0F, 0.33F, 0.66F, 1.0F}
				Case 5
					cb.Colors = New Color() {pStopColor, pMidColor3, pMidColor2, pMidColor1, pStartColor}
					cb.Positions = New Single() {0.0F, 0.25F, 0.5F, 0.75F, 1.0F}
			End Select
			' Create the brush
			Dim lgBrush As LinearGradientBrush
			' A bar taller than it is wide is filled top to bottom, otherwise left to right.
			' SetGrColor uses the same test to choose how it samples.
			If (Me.Height > Me.Width) Then
				lgBrush = New LinearGradientBrush(New Point(0, 0), New Point(0, Me.Height), pStopColor, pStartColor) With {
					.InterpolationColors = cb
				}
				g.FillRectangle(CType(lgBrush, Brush), 0, 0, Me.Width, Me.Height)
			Else
				lgBrush = New LinearGradientBrush(New Point(0, 0), New Point(Me.Width, 0), pStopColor, pStartColor) With {
					.InterpolationColors = cb
				}
				g.FillRectangle(CType(lgBrush, Brush), 0, 0, Me.Width, Me.Height)
			End If
			If Not IsNothing(lgBrush) Then
				lgBrush.Dispose()
			End If
			g.Dispose()
		End If
	End Sub

	' return Scale Level string
	Public Function GetLevelStr(ByVal MinValue As Double, ByVal MaxValue As Double, ByVal UnitStr As String, Optional ByVal marume As Boolean = True) As String()
		' if no scale
		If (MinValue = Double.MinValue) OrElse (MinValue = -999.0#) OrElse (MaxValue = Double.MaxValue) OrElse (MaxValue = -999.0#) Then
			' Double.MinValue, Double.MaxValue or -999 in either bound marks a scale with no
			' range, and the caller gets an empty array instead of labels.
			Return New String(-1) {}
		Else
			' The labels are linear, so log scaling is switched off for this bar.
			Me.LogScale = False
			' scale division
			Dim ScaleNum As Integer = 5
			Dim LevelStr(ScaleNum - 1) As String

			' scale max and min with sub unit
			Dim uint_max As Double = MaxValue
			Dim uint_min As Double = MinValue
			Dim Subunit As String = ""
			' When the unit takes a sub unit, both bounds are divided by the power of ten that
			' UnitEx reports for the sub unit chosen from the maximum. That sub unit is then
			' appended to every label.
			If Plugin.Common.UnitEx.UseSubUnit(UnitStr) Then
				Plugin.Common.UnitEx.RoundValueWithoutSubStr(uint_max, 5, Subunit)
				Dim coe As Integer = Plugin.Common.UnitEx.CoefSubUnit(Subunit)
				uint_max = uint_max / Math.Pow(10, coe)
				uint_min = uint_min / Math.Pow(10, coe)
			End If

			' define each scale interval
			Dim UnitInterval As Double = Math.Round((uint_max - uint_min) / (ScaleNum - 1), 3, MidpointRounding.AwayFromZero)
			If UnitInterval <= 0.01 Then
				UnitInterval = 0.01
				uint_min = uint_max - (UnitInterval * (ScaleNum - 1))
			End If
			' calculate valid number
			Dim DigitNum As Integer = 3
			Dim MarumeDigit As Integer = 0
			If MaxValue <> 0 Then
				' DigitNum counts the integer digits of the maximum, then gains one digit for each
				' decimal place of the interval. Max 67 and min 37 give interval 7.5, two integer
				' digits and SubNum 0, so DigitNum is 2. An interval of 0.5 gives Int(-0.30) = -1,
				' so DigitNum becomes 3. The result is raised to at least 2.
				DigitNum = CInt(Int(Math.Log10(Math.Abs(uint_max))) + 1)
			End If
			Dim SubNum As Integer = Int(Math.Log10(Math.Abs(UnitInterval)))
			DigitNum = DigitNum - SubNum
			If DigitNum < 2 Then
				DigitNum = 2
			End If
			' With marume on, the bounds are rounded to one digit fewer than the labels, which
			' gives rounder end values.
			If marume Then MarumeDigit = 1
			uint_max = CDbl(Plugin.Common.UnitEx.RoundValue(uint_max, DigitNum - MarumeDigit))
			uint_min = CDbl(Plugin.Common.UnitEx.RoundValue(uint_min, DigitNum - MarumeDigit))
			' The interval is recomputed from the rounded bounds so the labels step evenly between
			' them.
			UnitInterval = (uint_max - uint_min) / (ScaleNum - 1)
			' scale set
			For i As Integer = 0 To ScaleNum - 2
				LevelStr(i) = Plugin.Common.UnitEx.RoundValue(uint_min + UnitInterval * i, DigitNum) & Subunit
			Next
			' The last label comes from the maximum itself rather than from min plus four
			' intervals.
			LevelStr(ScaleNum - 1) = Plugin.Common.UnitEx.RoundValue(uint_max, DigitNum) & Subunit
			Return LevelStr

		End If
	End Function
End Class
