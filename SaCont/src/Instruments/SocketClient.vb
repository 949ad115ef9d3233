' Talks to an instrument over a plain TCP text connection as an alternative to VISA. Connect
' stores the address and port and connects one socket. Send writes each command as ASCII with
' NewLine appended after a short pause. Recv takes whatever bytes are waiting after a fixed delay,
' and RecvBufClr discards pending input before a fresh exchange. With LiveMode False, Send and
' Recv skip the socket and IsConnect reports True, so callers can run offline.
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Plugin

Namespace Instruments
Public Class SocketClient
    Private cliSocket As Socket
    Public LiveMode As Boolean = True
    Public NewLine = vbLf
    Private IpAdr As String
    Private ScPort As Integer

    ''' <summary>
    ''' With an empty address, the stored IpAdr and ScPort are reused and LiveMode is left as it
    ''' was, so Connect() reconnects to the last target. Live is applied only when an address is
    ''' given. The socket object is created once and kept until DisConnect.
    ''' </summary>
    Public Sub Connect(Optional IpAddr As String = "", Optional Port As Integer = 25, Optional Live As Boolean = True)
        Logging.Write("SocketClient:Connect , IpAdr=" & IpAddr & ", LiveMode=" & Live.ToString, Logging.Level.Msg)
        If IpAddr <> "" Then Me.LiveMode = Live
        If LiveMode Then
            If IsNothing(cliSocket) = True Then
                cliSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            End If
            If IpAddr <> "" Then
                Me.IpAdr = IpAddr
                Me.ScPort = Port
            End If
            cliSocket.Connect(Me.IpAdr, Me.ScPort)
        End If
    End Sub

    ''' <summary>
    ''' Shuts down only a connected socket but always drops the reference, so the next Connect
    ''' builds a new socket.
    ''' </summary>
    Public Sub DisConnect()
        If IsNothing(cliSocket) = False Then
            If cliSocket.Connected = True Then
                Logging.Write("SocketClient:DisConnect", Logging.Level.Msg)
                cliSocket.Disconnect(False)
                cliSocket.Close()
            End If
            cliSocket = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Offline it reports True so callers proceed. Live, it reflects the socket's Connected flag as
    ''' of the last operation.
    ''' </summary>
    ReadOnly Property IsConnect As Boolean
        Get
            Dim RetVal As Boolean = False
            If LiveMode Then
                If IsNothing(cliSocket) = False Then
                    RetVal = cliSocket.Connected
                End If
            Else
                RetVal = True
            End If
            Return RetVal
        End Get
    End Property

    ''' <summary>
    ''' Waits 70 ms before every send. NewLine is untyped and holds a line feed, which is appended
    ''' before ASCII encoding. Nothing is sent when the socket is Nothing.
    ''' </summary>
    Public Sub Send(SD As String)
        Logging.Write("--->" & SD, Logging.Level.Msg)
        If LiveMode Then
            If IsNothing(cliSocket) = False Then
                Wait(70)
                Dim byteDate As Byte() = Encoding.ASCII.GetBytes(SD & Me.NewLine)
                cliSocket.Send(byteDate, byteDate.Length, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes a single Receive call after a 100 ms wait, taking at most what Available reports then.
    ''' A reply arriving later stays for the next call, and "" is returned when nothing is waiting.
    ''' New Byte(Dn) has Dn + 1 elements, e.g. 2049 for the default. Every CR and LF is removed,
    ''' including any in the middle.
    ''' </summary>
    Public Function Recv(Optional Dn As Integer = 2048) As String
        Dim RetVal As String = ""
        If LiveMode = False Then
            Return RetVal
        End If
        If IsNothing(cliSocket) = False Then
            Dim byteDate As Byte() = New Byte(Dn) {}
            Wait(100)
            Dim avi As Integer = cliSocket.Available
            If avi > 0 Then
                Dim RLen As Integer = cliSocket.Receive(byteDate, Math.Min(avi, byteDate.Length), 0)
                If RLen > 0 Then
                    RetVal = Encoding.ASCII.GetString(byteDate, 0, RLen)
                End If
            End If
        End If
        RetVal = RetVal.Replace(Chr(13), "")
        RetVal = RetVal.Replace(Chr(10), "")
        If RetVal.Length > 100 Then
            Logging.Write("<---" & Left(RetVal, 100), Logging.Level.Msg)
        Else
            Logging.Write("<---" & RetVal, Logging.Level.Msg)
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Reads and discards in chunks until Available reaches 0. The buffer has 257 bytes, since
    ''' &amp;H100 is the upper bound.
    ''' </summary>
    Public Sub RecvBufClr()
        If LiveMode Then
            If IsNothing(cliSocket) = False Then
                Dim byteDate As Byte() = New Byte(&H100) {}
                Dim avi As Integer = cliSocket.Available
                While avi <> 0
                    cliSocket.Receive(byteDate, Math.Min(avi, byteDate.Length), 0)
                    avi = cliSocket.Available
                End While

            End If
        End If
    End Sub

    ''' <summary>
    ''' Sleeps in 1 ms steps until 10 ms before the target, then yields with Sleep(0) for the rest.
    ''' Wait(70) sleeps until about 60 ms have passed, then spins until 70.
    ''' </summary>
    Public Shared Sub Wait(ms As Double)
        Dim StartTime As DateTime = Now
        Do
            Thread.Sleep(1)
        Loop While Now.Subtract(StartTime).TotalMilliseconds < (ms - 10)
        Do
            Thread.Sleep(0)
        Loop While Now.Subtract(StartTime).TotalMilliseconds < (ms)
    End Sub

End Class
End Namespace
