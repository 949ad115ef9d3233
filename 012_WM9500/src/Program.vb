''' <summary>
''' This class declares no members, so it holds no state or behaviour.
''' </summary>
Public Class Program
End Class
