''' <summary>
''' Holds one shared display-mode setting for the whole program, starting as Transparent.
''' </summary>
Public Class NoDataMode
    Public Shared Property DispMode As DispModeType

    Shared Sub New()
        DispMode = DispModeType.Transparent
    End Sub

    Public Enum DispModeType
        Minimum
        Average
        Transparent
        DispNoFill
    End Enum

End Class
