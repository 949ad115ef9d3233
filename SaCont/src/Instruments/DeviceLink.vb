Imports System.Configuration
Imports System.IO
Imports System.Net.Sockets

Namespace Instruments
''' <summary>
''' TCP link of the DIO, web camera and stereo camera plug-ins to their device in live mode. The
''' address "host:port" is the appSettings entry SettingKey of the program's config
''' (WM9500.exe.config). Commands are ASCII lines ending in LF; each answer is one line, and binary
''' data follows only where its length was answered first.
''' </summary>
Friend Class DeviceLink
    Private ReadOnly Client As TcpClient
    Private ReadOnly Strm As NetworkStream

    Public Sub New(SettingKey As String)
        Dim Adr As String = ConfigurationManager.AppSettings(SettingKey)
        Logging.Write("DeviceLink:Connect " & SettingKey & "=" & Adr, Logging.Level.Msg)
        If String.IsNullOrEmpty(Adr) Then Throw New ConfigurationErrorsException("appSettings " & SettingKey & " is not set.")
        Dim HostPort() As String = Adr.Split(":"c)
        Client = New TcpClient(HostPort(0), CInt(HostPort(1)))
        Client.ReceiveTimeout = 3000
        Strm = Client.GetStream()
    End Sub

    Public Function Query(Cmd As String) As String
        Dim Buf() As Byte = Text.Encoding.ASCII.GetBytes(Cmd & vbLf)
        Strm.Write(Buf, 0, Buf.Length)
        Dim Ans As New Text.StringBuilder
        Do
            Dim b As Integer = Strm.ReadByte()
            If b < 0 Then Throw New IOException("Device closed the connection.")
            If b = 10 Then Exit Do
            Ans.Append(ChrW(b))
        Loop
        Return Ans.ToString()
    End Function

    Public Function ReadBytes(Count As Integer) As Byte()
        Dim Buf(Count - 1) As Byte
        Dim n As Integer = 0
        While n < Count
            Dim r As Integer = Strm.Read(Buf, n, Count - n)
            If r <= 0 Then Throw New IOException("Device closed the connection.")
            n += r
        End While
        Return Buf
    End Function

    Public Sub Close()
        Client.Close()
    End Sub
End Class
End Namespace
