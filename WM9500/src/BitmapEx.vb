''' <summary>
''' Shared GDI+ bitmap helpers that create filled or gradient bitmaps, scale, fade, frame, overlay,
''' crop and copy them, plus Dispose helpers that also set the caller's variable to Nothing through
''' ByRef. Transparent and Triming take the bitmap ByRef, dispose the caller's original and put a
''' new bitmap in its place, so any other reference to the old bitmap then points to a disposed
''' object. Rectangle and Zoom return Nothing when they fail, while the Integer functions return 0
''' on success or Err.Number. dispError adds a message box to that result.
''' </summary>
Public Class BitmapEx

    ''' <summary>
    ''' Because the argument is ByRef, the caller's variable becomes Nothing, so a second call on
    ''' the same variable skips the Dispose.
    ''' </summary>
    Public Shared Sub DisposeGraphics(ByRef g As System.Drawing.Graphics)
        If Not IsNothing(g) Then g.Dispose()
        g = Nothing
    End Sub
    Public Shared Sub DisposeBitmap(ByRef bmp As System.Drawing.Bitmap)
        If Not IsNothing(bmp) Then bmp.Dispose()
        bmp = Nothing
    End Sub
    Public Shared Sub DisposeBrush(ByRef gb As System.Drawing.Drawing2D.LinearGradientBrush)
        If Not IsNothing(gb) Then gb.Dispose()
        gb = Nothing
    End Sub
    ''' <summary>
    ''' Disposes the image the PictureBox shows and clears the property; a Nothing box or image is
    ''' left alone.
    ''' </summary>
    Public Shared Sub ClearImage(ByRef pict As PictureBox)
        If (Not IsNothing(pict)) AndAlso (Not IsNothing(pict.Image)) Then
            pict.Image.Dispose()
            pict.Image = Nothing
        End If

    End Sub
    ''' <summary>Create bitmap filled with the brush.</summary>
    Public Shared Function Rectangle(ByVal width As Integer, ByVal height As Integer, ByVal brush As Brush, Optional ByVal dispError As Boolean = False) As System.Drawing.Bitmap
        Dim bmp As System.Drawing.Bitmap = Nothing
        Dim g As System.Drawing.Graphics = Nothing
        Try
            ' A width or height of 0 makes the Bitmap constructor throw, so the Catch path runs
            ' and the function returns Nothing.
            bmp = New System.Drawing.Bitmap(width, height)
            g = System.Drawing.Graphics.FromImage(bmp)
            g.FillRectangle(brush, 0, 0, width, height)
            g.Dispose()
        Catch ex As Exception
            If dispError Then
                MessageBox.Show(ex.Message, "[BitmapEx] Rectangle()")
            End If
            DisposeGraphics(g)
            ' DisposeBitmap sets bmp to Nothing, which is what the function returns after a
            ' failure.
            DisposeBitmap(bmp)
        Finally

        End Try
        Return bmp

    End Function

    ''' <summary>Zoom bitmap.</summary>
    ''' <param name="bmpsrc">Original bitmap</param>
    ''' <param name="width">New width</param>
    ''' <param name="height">New height</param>
    ''' <returns>Zoomed bitmap.</returns>
    Public Shared Function Zoom(ByVal bmpsrc As System.Drawing.Bitmap, ByVal width As Integer, ByVal height As Integer, Optional ByVal dispError As Boolean = False) As System.Drawing.Bitmap
        Dim bmpnew As System.Drawing.Bitmap = Nothing
        Dim g As System.Drawing.Graphics = Nothing
        Try
            bmpnew = New System.Drawing.Bitmap(width, height)
            g = System.Drawing.Graphics.FromImage(bmpnew)
            ' Stretches the whole source to the new size without keeping its aspect ratio; for
            ' example, 100x50 drawn into 200x200 is scaled 2 times horizontally and 4 times
            ' vertically. The source bitmap is left untouched and the caller owns the result.
            g.DrawImage(bmpsrc, 0, 0, width, height)
            g.Dispose()
        Catch ex As Exception
            If dispError Then
                MessageBox.Show(ex.Message, "[BitmapEx] Zoom()")
            End If
            DisposeGraphics(g)
            DisposeBitmap(bmpnew)
        Finally

        End Try
        Return bmpnew

    End Function

    ''' <summary>Set alpha value to bitmap.(make transparent)</summary>
    ''' <param name="alpha">Alpha value(0.0 - 1.0f)</param>
    Public Shared Function Transparent(ByRef bmpsrc As System.Drawing.Bitmap, ByVal alpha As Single, Optional ByVal dispError As Boolean = False) As Integer


        ' Stays 0 unless the Catch sets it to Err.Number.
        Dim errCode As Integer = 0
        Dim bmp As System.Drawing.Bitmap = Nothing
        Dim imgAttr As System.Drawing.Imaging.ImageAttributes = Nothing
        Dim g As System.Drawing.Graphics = Nothing

        Try

            Dim width As Integer = bmpsrc.Width
            Dim height As Integer = bmpsrc.Height

            bmp = New System.Drawing.Bitmap(width, height)
            g = System.Drawing.Graphics.FromImage(bmp)

            imgAttr = New System.Drawing.Imaging.ImageAttributes

            Dim cm As New System.Drawing.Imaging.ColorMatrix

            ' The diagonal keeps red, green and blue unchanged and scales only the alpha channel.
            cm.Matrix00 = 1
            cm.Matrix11 = 1
            cm.Matrix22 = 1
            ' Each pixel's alpha is multiplied by this factor; with 0.5 an opaque pixel (alpha
            ' 255) ends near 127 and a fully transparent pixel stays 0.
            cm.Matrix33 = alpha
            cm.Matrix44 = 1


            imgAttr.SetColorMatrix(cm)

            g.DrawImage(bmpsrc, New System.Drawing.Rectangle(New System.Drawing.Point(0, 0), bmpsrc.Size), 0, 0, width, height, System.Drawing.GraphicsUnit.Pixel, imgAttr)
            g.Dispose()

            ' The caller's original is disposed and replaced by a clone, so the local bmp can be
            ' disposed below without affecting the result; if an exception occurs before this
            ' line, the caller keeps the original bitmap.
            DisposeBitmap(bmpsrc)
            bmpsrc = DirectCast(bmp.Clone, Bitmap)

        Catch ex As Exception

            errCode = Err.Number
            If dispError Then
                MessageBox.Show(ex.Message, "[BitmapEx] Transparent()")
            End If
        Finally

        End Try

        ' Cleanup runs after the Try on both success and failure paths.
        DisposeGraphics(g)
        DisposeBitmap(bmp)
        If Not IsNothing(imgAttr) Then imgAttr.Dispose()

        Return errCode

    End Function

    ''' <summary>Draw rectangle around current bitmap.</summary>
    ''' <param name="brs">Brush of Color.</param>
    Public Shared Function DrawFrame(ByRef bmpsrc As System.Drawing.Bitmap, ByVal brs As System.Drawing.Brush, ByVal penwidth As Single, Optional ByVal dispError As Boolean = False) As Integer
        ' Draws directly onto the caller's bitmap; the ByRef variable is never reassigned.
        Dim errCode As Integer = 0
        Dim g As System.Drawing.Graphics = Nothing
        Try

            Dim width As Integer = bmpsrc.Width
            Dim height As Integer = bmpsrc.Height

            g = System.Drawing.Graphics.FromImage(bmpsrc)
            Using pen As New System.Drawing.Pen(brs, penwidth)
                ' The rectangle runs along the edges (0,0)-(width,height), and the pen is centred
                ' on that line, so only about half the pen width falls inside the bitmap on each
                ' side.
                g.DrawRectangle(pen, 0, 0, width, height)
            End Using
            g.Dispose()

        Catch ex As Exception
            errCode = Err.Number
            If dispError Then
                MessageBox.Show(ex.Message, "[BitmapEx] DrawFrame()")
            End If
        Finally

        End Try
        DisposeGraphics(g)
        Return errCode
    End Function

    ''' <summary>Paint image at top-left point.</summary>
    ''' <param name="bmpover">image</param>
    ''' <param name="x">X</param>
    ''' <param name="y">Y</param>
    Public Shared Function OverPaint(ByRef bmpsrc As System.Drawing.Bitmap, ByVal bmpover As System.Drawing.Bitmap, ByVal x As Integer, ByVal y As Integer, Optional ByVal dispError As Boolean = False) As Integer
        Dim errCode As Integer = 0
        Dim g As System.Drawing.Graphics = Nothing

        Try
            g = System.Drawing.Graphics.FromImage(bmpsrc)
            ' This overload draws bmpover at its own size as adjusted for its resolution; the
            ' Rectangle overload below sets an exact pixel size.
            g.DrawImage(bmpover, x, y)
            g.Dispose()
        Catch ex As Exception
            errCode = Err.Number
            If dispError Then
                MessageBox.Show(ex.Message, "[BitmapEx] OverPaint()")
            End If
        Finally

        End Try
        DisposeGraphics(g)
        Return errCode
    End Function
    ''' <summary>Paint image at the area.</summary>
    ''' <param name="bmpover">image</param>
    ''' <param name="rect">area</param>
    Public Shared Function OverPaint(ByRef bmpsrc As System.Drawing.Bitmap, ByVal bmpover As System.Drawing.Bitmap, ByVal rect As System.Drawing.Rectangle, Optional ByVal dispError As Boolean = False) As Integer
        Dim errCode As Integer = 0
        Dim g As System.Drawing.Graphics = Nothing
        Try
            g = System.Drawing.Graphics.FromImage(bmpsrc)

            ' Stretches bmpover to fill rect, whatever its own size.
            g.DrawImage(bmpover, rect.Left, rect.Top, rect.Width, rect.Height)
            g.Dispose()
        Catch ex As Exception
            errCode = Err.Number
            If dispError Then
                MessageBox.Show(ex.Message, "[BitmapEx] OverPaint()")
            End If
        Finally

        End Try
        DisposeGraphics(g)
        Return errCode
    End Function


    ''' <summary>グラデーションビットマップ作成</summary>
    ''' <param name="color1">グラデーション開始色</param>
    ''' <param name="color2">グラデーション終了色</param>
    ''' <param name="width">横幅</param>
    ''' <param name="height">縦幅</param>
    ''' <param name="mode">グラデーション方向</param>
    Public Shared Function CreateGradientBitmap(ByVal color1 As System.Drawing.Color, ByVal color2 As System.Drawing.Color, ByVal width As Integer, ByVal height As Integer, ByVal mode As System.Drawing.Drawing2D.LinearGradientMode, Optional ByVal dispError As Boolean = False) As System.Drawing.Bitmap

        ' The brush spans VisibleClipBounds, which for a new bitmap covers the whole image, so
        ' color1 sits at one edge and color2 at the opposite edge in the direction given by mode.
        Dim bmp As System.Drawing.Bitmap = Nothing
        Dim g As System.Drawing.Graphics = Nothing
        Dim gb As Drawing2D.LinearGradientBrush = Nothing

        Try
            '指定サイズのImageオブジェクトの作成
            bmp = New System.Drawing.Bitmap(width, height)
            'ImageオブジェクトのGraphicsオブジェクトを作成する
            g = System.Drawing.Graphics.FromImage(bmp)

            'グラデーションブラシを作成
            gb = New System.Drawing.Drawing2D.LinearGradientBrush( _
                g.VisibleClipBounds, _
                color1, _
                color2, _
                mode)
            '矩形を描く
            g.FillRectangle(gb, g.VisibleClipBounds)

        Catch ex As Exception

            Dim errnum As Integer = Err.Number
            If dispError Then
                MessageBox.Show(ex.Message, "[BitmapEx] CreateGradientBitmap()")
            End If
        Finally


        End Try
        ' Brush and Graphics are disposed after the Try on every path; only the bitmap goes to the
        ' caller.
        DisposeBrush(gb)
        DisposeGraphics(g)

        Return bmp

    End Function
    ''' <summary>
    ''' obj is late-bound, so it must expose a readable and writable Image property or the call
    ''' fails at run time; a Nothing obj is ignored.
    ''' </summary>
    Public Shared Sub SetImage(ByVal obj As Object, ByVal img As System.Drawing.Image)

        If Not IsNothing(obj) Then
            If Not IsNothing(obj.Image) Then
                obj.Image.Dispose()
            End If
            ' The previous image is disposed before img is assigned, so the target owns img from
            ' here on.
            obj.Image = img
        End If

    End Sub
    ''' <summary>Copy image.</summary>
    ''' <param name="src">Source image.</param>
    ''' <param name="dst">Dest image.</param>
    Public Shared Sub Copy(ByVal src As System.Drawing.Bitmap, ByRef dst As System.Drawing.Bitmap)
        ' A Nothing src leaves dst unchanged.
        If Not IsNothing(src) Then
            Dim bmpnew As New System.Drawing.Bitmap(src.Width, src.Height)
            Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmpnew)

            g.DrawImage(src, 0, 0, src.Width, src.Height)
            ' dst is replaced by an independent copy without disposing its previous bitmap, so the
            ' caller must dispose that one.
            dst = bmpnew
            g.Dispose()
        End If

    End Sub
    ''' <summary>Extract area image.</summary>
    ''' <param name="x">area left position</param>
    ''' <param name="y">area top position</param>
    ''' <param name="width">area width</param>
    ''' <param name="height">area height</param>
    Public Shared Function Triming(ByRef bmpsrc As System.Drawing.Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, Optional ByVal dispError As Boolean = False) As Integer
        Dim errCode As Integer = 0
        Dim g As System.Drawing.Graphics = Nothing

        ' The bitmap is created outside the Try, so an invalid width or height throws to the
        ' caller instead of giving an error code.
        Dim bmp As New System.Drawing.Bitmap(width, height)
        Dim rect As New System.Drawing.Rectangle(x, y, width, height)

        Try

            g = System.Drawing.Graphics.FromImage(bmp)
            ' Copies the source region at (x, y) of size width by height to the new bitmap's
            ' origin; for example, x=100, y=50, 200x100 from a 640x480 image gives a 200x100
            ' bitmap of source pixels 100-299 by 50-149.
            g.DrawImage(bmpsrc, 0, 0, rect, System.Drawing.GraphicsUnit.Pixel)
            g.Dispose()

            ' After the crop succeeds, the caller's bitmap is disposed and replaced by a clone,
            ' and the working bitmap is then released.
            bmpsrc.Dispose()
            bmpsrc = DirectCast(bmp.Clone(), System.Drawing.Bitmap)
            bmp.Dispose()

        Catch ex As Exception
            errCode = Err.Number
            If dispError Then
                MessageBox.Show(ex.Message, "[BitmapEx] Clip()")
            End If
            ' On failure the working bitmap is released and the caller keeps the original image.
            DisposeBitmap(bmp)
        Finally
        End Try
        DisposeGraphics(g)
        Return errCode
    End Function
    ''' <summary>Create bitmap.</summary>
    ''' <param name="sz">size of bitmap.</param>
    ''' <param name="br">brush with color.</param>
    ''' <returns>bitmap</returns>
    Public Shared Function CreateBitmap(ByVal sz As Size, ByVal br As Brush) As System.Drawing.Bitmap
        ' Same fill as Rectangle but with no error handling, so any failure throws to the caller.
        Dim bmp_ret As New System.Drawing.Bitmap(sz.Width, sz.Height)
        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp_ret)
        g.FillRectangle(br, 0, 0, sz.Width, sz.Height)
        g.Dispose()
        Return bmp_ret
    End Function
End Class
