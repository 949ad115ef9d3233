' Writes a PDF with iTextSharp, placing boxes, lines, text and images by millimetre coordinates
' taken from the top-left margin corner. PdfDocOpen must run first, because every drawing method
' adds to PdfDoc or writes to PdfWriter.DirectContent; PdfClose then finishes the file. Every
' drawing method converts its coordinates through PointX and PointY, which add the left and top
' margins, scale by k and flip Y, because PDF measures upward from the page bottom. DispItem lays
' out the dBox, dItem and dInfo structures as a framed block of labelled values. Option Compare
' Text makes the Select Case matches on page sizes and font names case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Runtime.InteropServices
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports Color = iTextSharp.text.BaseColor

Public Class PDFOut
    Private PdfDoc As iTextSharp.text.Document
    Private PdfWriter As PdfWriter

    ''' <summary>
    ''' Default font for the DrawText overload that takes no font; it is Nothing until SetFont runs.
    ''' </summary>
    Private pdfFont As Font

    ''' <summary>
    ''' PointX and PointY add the left and top margins to every coordinate, so 0,0 is the corner
    ''' inside the margins; SetMargin changes only conversions made after it.
    ''' </summary>
    Private LeftMrg_mm As Single = 20
    Private RightMrg_mm As Single = 15
    Private TopMrg_mm As Single = 15
    Private BottomMrg_mm As Single = 15

    ''' <summary>
    ''' Points per millimetre, 72 / 25.4 ≈ 2.8346, so 10 mm is about 28.35 points.
    ''' </summary>
    Private ReadOnly k As Double = 72 / 25.4

    ''' <summary>
    ''' Size names not listed keep the A4 default, and isRotate swaps width and height.
    ''' FileMode.Create overwrites an existing file, and the document is opened here so drawing can
    ''' follow at once.
    ''' </summary>
    Public Sub PdfDocOpen(FilePath As String, Size As String, Optional isRotate As Boolean = False)
        Dim itextsize As Rectangle
        itextsize = New Rectangle(PageSize.A4)
        Select Case Size
            Case "A3"
                itextsize = PageSize.A3
            Case "B4"
                itextsize = PageSize.B4
            Case "A4"
                itextsize = PageSize.A4
            Case "B5"
                itextsize = PageSize.B5
        End Select
        If isRotate Then
            itextsize = itextsize.Rotate()
        End If
        PdfDoc = New Document(itextsize)
        ' The writer is bound to the document before Open, and the line and text methods draw on
        ' its DirectContent.
        PdfWriter = PdfWriter.GetInstance(PdfDoc, New FileStream(FilePath, FileMode.Create))
        PdfDoc.Open()
    End Sub

    ''' <summary>
    ''' Closing completes and writes the PDF; with PdfDoc set to Nothing, any further drawing needs
    ''' a new PdfDocOpen.
    ''' </summary>
    Public Sub PdfClose()
        PdfDoc.Close()
        PdfDoc = Nothing
    End Sub

#Region "DispItem"
    ''' <summary>
    ''' 値の表示要素を表現する
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure dItem
        ''' <summary>
        ''' 項目名
        ''' </summary>
        ''' <remarks></remarks>
        Public name As String
        ''' <summary>
        ''' データ
        ''' </summary>
        ''' <remarks></remarks>
        Public Dat As String
        ''' <summary>
        ''' 表示位置(mm)X
        ''' </summary>
        ''' <remarks></remarks>
        Public PosXmm As Single
        ''' <summary>
        ''' 表示位置(mm)Y
        ''' </summary>
        ''' <remarks></remarks>
        Public PosYmm As Single
        ''' <summary>
        ''' データ幅(mm)X
        ''' </summary>
        ''' <remarks></remarks>
        Public Widthmm As Single
        ''' <summary>
        ''' 間の接続記号
        ''' </summary>
        ''' <remarks></remarks>
        Public sep As String
        ''' <summary>
        ''' 接続記号の幅
        ''' </summary>
        ''' <remarks></remarks>
        Public sepXmm As Single

        ''' <summary>
        ''' Underline stroke width in PDF points; zero or less draws no underline.
        ''' </summary>
        Public ULWidth As Single
        ''' <summary>
        ''' Must have a BaseFont, as fonts from GetFont do, because DispItem measures the separator
        ''' through fnt.BaseFont.
        ''' </summary>
        <CLSCompliant(False)>
        Public fnt As Font
        <CLSCompliant(False)>
        Public ULColor As Color

        ''' <summary>
        ''' dItem is a structure, so call Init on the array element itself; calling it on a copy
        ''' leaves the element unchanged.
        ''' </summary>
        <CLSCompliant(False)>
        Public Sub Init(nam As String, d As String, X As Single, Y As Single, W As Single, s As String, sx As Single, LW As Single, nfnt As Font, LClr As Color)
            Me.name = nam
            Me.Dat = d
            Me.fnt = nfnt
            Me.PosXmm = X
            Me.PosYmm = Y
            Me.Widthmm = W
            Me.sep = s
            Me.sepXmm = sx
            Me.ULWidth = LW
            Me.ULColor = LClr
        End Sub

    End Structure
#End Region

#Region "DispBox"
    ''' <summary>
    ''' BOXを表現する
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure dBox
        ''' <summary>
        ''' 表示位置(mm)X
        ''' </summary>
        ''' <remarks></remarks>
        Public PosXmm As Single

        ''' <summary>
        ''' 表示位置(mm)Y
        ''' </summary>
        ''' <remarks></remarks>
        Public PosYmm As Single

        ''' <summary>
        ''' データ幅(mm)X
        ''' </summary>
        ''' <remarks></remarks>
        Public Widthmm As Single

        ''' <summary>
        ''' データ幅(mm)Y
        ''' </summary>
        ''' <remarks></remarks>
        Public Heightmm As Single

        ''' <summary>
        ''' 枠線幅
        ''' </summary>
        ''' <remarks></remarks>
        Public LineWidth As Single
        ''' <summary>
        ''' 枠線色
        ''' </summary>
        ''' <remarks></remarks>
        <CLSCompliant(False)>
        Public LineColor As Color
        <CLSCompliant(False)>
        Public Sub Init(X As Single, Y As Single, W As Single, H As Single, LW As Single, LClr As Color)
            Me.PosXmm = X
            Me.PosYmm = Y
            Me.Widthmm = W
            Me.Heightmm = H
            Me.LineWidth = LW
            Me.LineColor = LClr
        End Sub
    End Structure
#End Region

#Region "DispInfo"
    ''' <summary>
    ''' 一つの項目の表示要素すべてを表現する
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure dInfo
        ''' <summary>枠線</summary>
        Public Waku As dBox

        ''' <summary>表示要素群</summary>
        ''' <remarks></remarks>
        Public Items() As dItem
    End Structure
#End Region

#Region "パブリックなメソッド"
    ''' <summary>
    ''' Without a frame of positive width and height, item positions are page coordinates inside the
    ''' margins; with a frame, they are measured from its top-left corner. Each item places its name
    ''' at PosXmm, the separator sepXmm further right, and the data after that. Items must be an
    ''' array; an empty one draws only the frame.
    ''' </summary>
    Public Sub DispItem(d As dInfo)
        Dim Xoffset As Single = 0
        Dim Yoffset As Single = 0

        Dim box As dBox = d.Waku
        ' 枠
        If box.Widthmm > 0 AndAlso box.Heightmm > 0 Then
            DrawBox(box.PosXmm, box.PosYmm, box.Widthmm, box.Heightmm, box.LineColor, box.LineWidth)
            Xoffset = box.PosXmm
            Yoffset = box.PosYmm
        End If
        For item As Integer = 0 To d.Items.Length - 1
            Dim i As dItem = d.Items(item)
            ' Gap in mm before the data, widened by the separator's width converted from points: a
            ' separator 2.835 points wide adds 1 mm, which puts the data at PosXmm + sepXmm + 2.5.
            Dim XOffsetI As Double = 1.5
            ' 項目名
            If i.name <> "" Then
                DrawText(Xoffset + i.PosXmm, Yoffset + i.PosYmm, i.name, i.fnt)

                ' 接続記号
                If i.sep <> "" Then
                    DrawText(Xoffset + i.PosXmm + i.sepXmm, Yoffset + i.PosYmm, i.sep, i.fnt)
                    XOffsetI += Point2mm(i.fnt.BaseFont.GetWidthPoint(i.sep, i.fnt.Size))
                End If
            End If
            ' データ
            If i.Dat <> "" Then
                ' With an empty name, the separator and its width are both skipped, so the data
                ' starts 1.5 mm past PosXmm + sepXmm.
                DrawText(Xoffset + i.PosXmm + i.sepXmm + XOffsetI, Yoffset + i.PosYmm, i.Dat, i.fnt)
            End If

            ' アンダーライン
            If i.ULWidth > 0 Then
                ' The underline starts 2 mm left of the item and 1 mm below the baseline, since Y
                ' grows downward here. It runs Widthmm long regardless of the text length.
                DrawLineH(Xoffset + i.PosXmm - 2, Yoffset + i.PosYmm + 1, i.Widthmm, i.ULColor, i.ULWidth)
            End If
        Next
    End Sub

    Public Sub SetMargin(LeftMrgmm As Double, RightMrgmm As Double, TopMrgmm As Double, BottomMrgmm As Double)
        LeftMrg_mm = LeftMrgmm
        RightMrg_mm = RightMrgmm
        TopMrg_mm = TopMrgmm
        BottomMrg_mm = BottomMrgmm
    End Sub

    ''' <summary>
    ''' PDF rectangles take the lower-left and upper-right corners, so the bottom edge Ymm + Hmm
    ''' gives the lower y. On portrait A4 with the default margins, Ymm 10 and Hmm 20 span y ≈ 714.4
    ''' to 771.1 points.
    ''' </summary>
    Public Sub DrawBox(Xmm As Single, Ymm As Single, Wmm As Single, Hmm As Single, LineColor As Color, Optional LineWidth As Single = 1)
        Dim p1x As Single = PointX(Xmm)
        Dim p1y As Single = PointY(Ymm + Hmm)
        Dim p2x As Single = PointX(Xmm + Wmm)
        Dim p2y As Single = PointY(Ymm)

        Dim Rec As New Rectangle(p1x, p1y, p2x, p2y) With {
            .BorderColor = LineColor,
            .Border = Rectangle.TOP_BORDER Or Rectangle.BOTTOM_BORDER Or Rectangle.LEFT_BORDER Or Rectangle.RIGHT_BORDER,
            .BorderWidth = LineWidth
        }
        PdfDoc.Add(Rec)
    End Sub
    Public Sub DrawBox(Xmm As Single, Ymm As Single, Wmm As Single, Hmm As Single, Optional LineWidth As Single = 1)
        DrawBox(Xmm, Ymm, Wmm, Hmm, Color.BLACK, LineWidth)
    End Sub

    ''' <summary>
    ''' No graphics state is saved, so the width and stroke colour set here stay in effect for later
    ''' direct-content drawing.
    ''' </summary>
    Public Sub DrawLine(XSmm As Single, YSmm As Single, XEmm As Single, YEmm As Single, LineColor As Color, Optional LineWidth As Single = 1)
        Dim Ln As PdfContentByte = PdfWriter.DirectContent
        Ln.MoveTo(PointX(XSmm), PointY(YSmm))
        Ln.SetLineWidth(LineWidth)
        Ln.SetColorStroke(LineColor)
        Ln.LineTo(PointX(XEmm), PointY(YEmm))
        Ln.Stroke()
    End Sub
    ''' <summary>
    ''' Styl gives dash and gap lengths in points, not mm, starting from phase 0; the final
    ''' SetLineDash(0) restores solid lines for later strokes.
    ''' </summary>
    Public Sub DrawDashLine(XSmm As Single, YSmm As Single, XEmm As Single, YEmm As Single, Styl() As Single, LineColor As Color, Optional LineWidth As Single = 1)
        Dim Ln As PdfContentByte = PdfWriter.DirectContent
        Ln.MoveTo(PointX(XSmm), PointY(YSmm))
        Ln.SetLineWidth(LineWidth)
        Ln.SetColorStroke(LineColor)
        Ln.SetLineDash(Styl, 0)
        Ln.LineTo(PointX(XEmm), PointY(YEmm))
        Ln.Stroke()
        Ln.SetLineDash(0)
    End Sub

    Public Sub DrawLineV(Xmm As Single, Ymm As Single, Hmm As Single, LineColor As Color, Optional LineWidth As Single = 1)
        DrawLine(Xmm, Ymm, Xmm, Ymm + Hmm, LineColor, LineWidth)
    End Sub
    Public Sub DrawLineV(Xmm As Single, Ymm As Single, Hmm As Single, Optional LineWidth As Single = 1)
        DrawLine(Xmm, Ymm, Xmm, Ymm + Hmm, Color.BLACK, LineWidth)
    End Sub
    Public Sub DrawLineH(Xmm As Single, Ymm As Single, Wmm As Single, LineColor As Color, Optional LineWidth As Single = 1)
        DrawLine(Xmm, Ymm, Xmm + Wmm, Ymm, LineColor, LineWidth)
    End Sub

    Public Sub DrawLineH(Xmm As Single, Ymm As Single, Wmm As Single, Optional LineWidth As Single = 1)
        DrawLine(Xmm, Ymm, Xmm + Wmm, Ymm, Color.BLACK, LineWidth)
    End Sub

    ''' <summary>
    ''' Names not listed fall back to msgothic.ttc,2, the same file and index as MS UI Gothic; the
    ''' number after a comma selects a face inside a TrueType collection. fStyle is an iTextSharp
    ''' style value such as Font.BOLD.
    ''' </summary>
    <CLSCompliant(False)>
    Public Function GetFont(FontName As String, fStyle As Integer, fSize As Single, fColor As Color) As Font
        Dim fn As String = "msgothic.ttc,2"
        Select Case FontName
            Case "Arial"
                fn = "arial.ttf"
            Case "Century"
                fn = "century.ttf"
            Case "Courier New", "Courier"
                fn = "cour.ttf"
            Case "Times New Roman", "Times"
                fn = "times.ttf"
            Case "ＭＳ ゴシック", "ゴシック"
                fn = "msgothic.ttc,0"
            Case "ＭＳ Ｐゴシック", "Ｐゴシック"
                fn = "msgothic.ttc,1"
            Case "MS UI Gothic"
                fn = "msgothic.ttc,2"
            Case "ＭＳ Ｐ明朝", "Ｐ明朝"
                fn = "msmincho.ttc,0"
            Case "ＭＳ 明朝", "明朝"
                fn = "msmincho.ttc,1"
        End Select
        ' The font file is read from the Windows fonts folder; where that is missing (Linux), IPA
        ' P Gothic from Debian's fonts-ipafont-gothic stands for every face. IDENTITY_H allows
        ' Japanese as well as Western text.
        fn = "c:\windows\fonts\" + fn
        ' Only the part before the comma is checked, because the face index is not part of the
        ' file name.
        If Not File.Exists(fn.Split(","c)(0)) Then fn = "/usr/share/fonts/opentype/ipafont-gothic/ipagp.ttf"
        Dim bfnt As BaseFont = BaseFont.CreateFont(fn, BaseFont.IDENTITY_H, BaseFont.NOT_EMBEDDED)
        Dim pfnt As New Font(bfnt, fSize)
        pfnt.SetStyle(fStyle)
        pfnt.Color = fColor
        Return pfnt
    End Function
    <CLSCompliant(False)>
    Public Function GetFont(FontName As String, fStyle As Integer, fSize As Single) As Font
        Return GetFont(FontName, fStyle, fSize, Color.BLACK)
    End Function

    Public Sub SetFont(FontName As String, fStyle As Integer, fSize As Single)
        pdfFont = GetFont(FontName, fStyle, fSize)
    End Sub

    ''' <summary>
    ''' Draws one unwrapped line with its left edge at XSmm and its baseline at YSmm; long text runs
    ''' past the margin.
    ''' </summary>
    Public Sub DrawText(XSmm As Single, YSmm As Single, strText As String, Font As Font)
        ColumnText.ShowTextAligned(PdfWriter.DirectContent, Element.ALIGN_LEFT, New Phrase(strText, Font), PointX(XSmm), PointY(YSmm), 0)
    End Sub
    Public Sub DrawText(XSmm As Single, YSmm As Single, strText As String)
        DrawText(XSmm, YSmm, strText, pdfFont)
    End Sub

    ''' <summary>
    ''' The image is re-encoded as BMP bytes so iTextSharp can load it. SetAbsolutePosition sets the
    ''' lower-left corner, so Ymm is the picture's bottom edge and the picture extends upward from
    ''' it.
    ''' </summary>
    Public Sub DrawSetImage(ImgDat As System.Drawing.Image, Xmm As Single, Ymm As Single, Wmm As Single, Hmm As Single)
        Dim ms As New MemoryStream
        ImgDat.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp)
        Dim img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(ms.ToArray())
        ' Example: Wmm 25.4, DpiX 96 and an image 96 pixels wide give ht = 1 × 96 × 78 / 96 = 78
        ' percent.
        Dim ht As Single = CSng((Wmm / 25.4) * img.DpiX * 78 / ImgDat.Width)
        Dim vt As Single = CSng((Hmm / 25.4) * img.DpiY * 78 / ImgDat.Height)

        img.SetAbsolutePosition(PointX(Xmm), PointY(Ymm))
        img.ScalePercent(ht, vt)

        PdfDoc.Add(img)

    End Sub

#End Region
    Private Function mm2Point(mm As Single) As Single
        Return CSng(mm * k)
    End Function

    Private Function Point2mm(P As Single) As Single
        Return CSng(P / k)
    End Function

    Private Function PointX(Xmm As Single) As Single
        Return CSng((LeftMrg_mm + Xmm) * k)
    End Function
    ''' <summary>
    ''' Uses the open document's page height to flip to PDF's bottom-up axis. On A4 (842 points)
    ''' with the 15 mm top margin, Ymm 10 gives 842 − 25 × 2.8346 ≈ 771.1.
    ''' </summary>
    Private Function PointY(Ymm As Single) As Single
        Return CSng(PdfDoc.PageSize.Height - (TopMrg_mm + Ymm) * k)
    End Function
End Class
