''' <summary>
''' Waits.
''' </summary>
Public Class Wait
    ''' <summary>
    ''' Waits ms milliseconds while window messages keep being processed.
    ''' </summary>
    Public Shared Sub bj(ByVal ms As Integer)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            System.Threading.Thread.Sleep(1)
        End While
    End Sub

    ''' <summary>
    ''' Blocks the thread ms milliseconds.
    ''' </summary>
    Public Shared Sub Sleep(ByVal ms As Integer)
        System.Threading.Thread.Sleep(ms)
    End Sub
End Class

Public Module CommonSub
    ''' <summary>
    ''' Does nothing.
    ''' </summary>
    Public Sub NOP()
    End Sub
End Module
