''' <summary>
''' Saves and restores a form's position and size, in a file per form in ApplicationInfo.SystemFolder
''' ("X,Y,Width,Height,Maximized").
''' </summary>
Public Class FormInfo
    Private ReadOnly Frm As Form

    Public Sub New(ByVal f As Form)
        Frm = f
    End Sub

    Private ReadOnly Property FileFullName As String
        Get
            Return System.IO.Path.Combine(ApplicationInfo.SystemFolder, Frm.Name & ".pos")
        End Get
    End Property

    ''' <summary>
    ''' Restores the saved position; with FullScreen the form is maximized.
    ''' </summary>
    Public Sub ResumePosition(ByVal FullScreen As Boolean)
        Try
            If System.IO.File.Exists(FileFullName) Then
                Dim sr() As String = System.IO.File.ReadAllText(FileFullName).Split(","c)
                Dim x As Integer = CInt(sr(0)), y As Integer = CInt(sr(1)), w As Integer = CInt(sr(2)), h As Integer = CInt(sr(3))
                PositionCheck(Frm, x, y, w, h)
                Frm.StartPosition = FormStartPosition.Manual
                Frm.Location = New Point(x, y)
                Frm.Size = New Size(w, h)
                If CBool(sr(4)) Then Frm.WindowState = FormWindowState.Maximized
            End If
        Catch ex As Exception
        End Try
        If FullScreen Then Frm.WindowState = FormWindowState.Maximized
    End Sub

    ''' <summary>
    ''' Saves the position; a minimized form saves nothing.
    ''' </summary>
    Public Sub WritePosition()
        If Frm.WindowState = FormWindowState.Minimized Then Exit Sub
        Dim r As Rectangle = If(Frm.WindowState = FormWindowState.Normal, Frm.Bounds, Frm.RestoreBounds)
        Try
            System.IO.File.WriteAllText(FileFullName, String.Format("{0},{1},{2},{3},{4}", r.X, r.Y, r.Width, r.Height, Frm.WindowState = FormWindowState.Maximized))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Moves the rectangle onto the screen nearest to it, so the form can't open out of sight;
    ''' the size is cut to that screen's working area.
    ''' </summary>
    Public Shared Sub PositionCheck(ByVal f As Form, ByRef x As Integer, ByRef y As Integer, ByRef w As Integer, ByRef h As Integer)
        Dim wa As Rectangle = Screen.GetWorkingArea(New Rectangle(x, y, w, h))
        w = Math.Min(w, wa.Width)
        h = Math.Min(h, wa.Height)
        x = Math.Max(wa.Left, Math.Min(x, wa.Right - w))
        y = Math.Max(wa.Top, Math.Min(y, wa.Bottom - h))
    End Sub
End Class
