''' <summary>
''' The stereo camera's TrackingTools project: the chosen project is copied to FixFilePath and loaded from there.
''' </summary>
Public Class TTProject
    Public Shared ReadOnly FixFilePath As String = System.IO.Path.Combine(ApplicationInfo.SystemFolder, "TTProject.ttp")
End Class
