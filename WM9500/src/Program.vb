''' <summary>
''' The start of the program: runs FormMain.
''' </summary>
Public Class Program
    Public Shared Sub Main()
        Application.Run(New FormMain)
    End Sub
End Class
