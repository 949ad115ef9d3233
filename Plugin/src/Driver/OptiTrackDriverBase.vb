' Holds a live-mode flag and a model name that prefixes each log message, and exposes the shared
' Logging level. Sleep and Wait block the caller while pumping the Windows Forms message queue, so
' the UI keeps responding during delays.
Imports System.Windows.Forms

Namespace Driver
Public Class OptiTrackDriverBase

#Region "Property"

    Private LiveModeValue As Boolean = True
    Private ModelNameValue As String = ""

    Public Property LiveMode As Boolean
        Get
            Return LiveModeValue
        End Get
        Set(value As Boolean)
            LiveModeValue = value
        End Set
    End Property
    Public Property ModelName As String
        Get
            Return ModelNameValue
        End Get
        Set(value As String)
            ModelNameValue = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes Logging.LogLevel directly, so setting it here changes the level for all
    ''' logging.
    ''' </summary>
    Public Property LogLevel As Logging.Level
        Get
            Return Logging.LogLevel
        End Get
        Set(value As Logging.Level)
            Logging.LogLevel = value
        End Set
    End Property
#End Region

#Region "Instance"

    Private ReadOnly Log As New Logging()

#End Region

    Public Sub Sleep(sec As Double)
        Logging.Write(String.Format("[{0}] Sleep {1}sec", ModelNameValue, sec), Logging.Level.Msg)
        ' Sleeps in 100 ms slices. For example, 1.26 sec rounds to 13 slices (1.3 sec), and
        ' anything under 0.05 sec gives none.
        Dim count = CInt(sec * 10)
        For i = 1 To count
            Threading.Thread.Sleep(100)
            Application.DoEvents()
        Next
    End Sub
    Public Sub Wait(ms As Integer)
        Dim nowTime As DateTime = Now
        Dim sec As TimeSpan
        ' Checked after the body, so even a zero or negative ms still pumps messages once and
        ' sleeps 10 ms.
        Do
            Application.DoEvents()
            sec = Now.Subtract(nowTime)
            Threading.Thread.Sleep(10)
        Loop Until sec.TotalMilliseconds >= ms
    End Sub

    Public Sub WriteLog(funcName As String, Optional info As String = Nothing)
        ' VB string comparison treats an empty info like Nothing, so both use the short format.
        If info <> Nothing Then
            Logging.Write(String.Format("[{0}] {1}> {2}", ModelNameValue, funcName, info), Logging.Level.Msg)
            Exit Sub
        Else
            Logging.Write(String.Format("[{0}] {1}", ModelNameValue, funcName), Logging.Level.Msg)
        End If
    End Sub

End Class
End Namespace
