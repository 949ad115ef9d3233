' Works out where a PictureBox draws its image, in client coordinates, from its size mode, padding
' and image size. A box with no image, or in a mode not listed such as StretchImage, gets the
' padded client area.
Imports System.Drawing.Drawing2D

Friend Module PbImageRect

    Public Function ImageRectangleFromSizeMode(ByVal pbox As PictureBox) As Rectangle
        Dim rect As Rectangle = DeflateRect(pbox.ClientRectangle, pbox.Padding)

        If (pbox.Image IsNot Nothing) Then
            Dim BoxSizeMode As PictureBoxSizeMode = pbox.SizeMode
            Select Case BoxSizeMode
                Case PictureBoxSizeMode.Normal, PictureBoxSizeMode.AutoSize
                    rect.Size = pbox.Image.Size
                Case PictureBoxSizeMode.CenterImage
                    ' The halved difference is rounded to whole pixels, and it goes negative when
                    ' the image is larger than the box.
                    rect.X += (rect.Width - pbox.Image.Width) / 2
                    rect.Y += (rect.Height - pbox.Image.Height) / 2
                    rect.Size = pbox.Image.Size
                Case PictureBoxSizeMode.Zoom
                    Dim ImageSize As Size = pbox.Image.Size
                    ' Zoom scales by the smaller fit ratio over the full client area and ignores
                    ' padding; a 100 by 100 image in a 200 by 100 box gets ratio 1 and lands at
                    ' 50, 0 with size 100 by 100.
                    Dim ratio As Single = Math.Min(pbox.ClientRectangle.Width / CDbl(ImageSize.Width), pbox.ClientRectangle.Height / CDbl(ImageSize.Height))

                    rect.Width = CInt(ImageSize.Width * ratio)
                    rect.Height = CInt(ImageSize.Height * ratio)
                    rect.X = CInt((pbox.ClientRectangle.Width - rect.Width) / 2)
                    rect.Y = CInt((pbox.ClientRectangle.Height - rect.Height) / 2)
            End Select
        End If

        Return rect
    End Function

    Private Function DeflateRect(ByVal rect As Rectangle, ByVal padding As Padding) As Rectangle
        rect.X += padding.Left
        rect.Y += padding.Top
        rect.Width -= padding.Horizontal
        rect.Height -= padding.Vertical
        Return rect
    End Function

End Module
