''' <summary>
''' Switches for the destination ([Special processing] of ApplicationInfo.cnf); all off by default.
''' </summary>
Public Class DestinationSetting
    Public Shared Disp3CutsArrowMode As Boolean = False
    Public Shared EnableQuasiPeak As Boolean = False
    Public Shared EnableSaAlignCmd As Boolean = False
    Public Shared EnableOneBallDetection As Boolean = False
    Public Shared SimpleDataFolderMode As Boolean = False
End Class
