Imports System.Collections.Concurrent
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Event-driven TCP client for host programs and instruments that talk in lines, each ending
''' with NewLine (Elt400w7904A, NardaSA). A line that comes while Send or Query waits is their
''' reply. Any other line is raised as SocktNotice with Command "RCV", and a connection that the
''' other side ends as "Disconnect".
''' </summary>
Public Class ClassSocktClient
    Implements IDisposable

    Public Event SocktNotice(ByVal sender As Object, ByVal e As SocktEventArgs)

    Public Property NewLine As String = vbCrLf
    Public Property ClientNo As Integer
    ''' <summary>How long Send waits for its reply [ms].</summary>
    Public Property TimeOut As Integer = 1000

    Private Client As TcpClient
    Private Stream As NetworkStream
    Private ReadOnly Replies As New BlockingCollection(Of String)
    Private ReadOnly QueryLock As New Object
    Private Waiting As Boolean
    Private Closed As Boolean = True

    Public ReadOnly Property IsConnect As Boolean
        Get
            Return Not Closed
        End Get
    End Property

    Public Sub Connect(ByVal Host As String, ByVal Port As Integer)
        Client = New TcpClient(Host, Port)
        Stream = Client.GetStream()
        Closed = False
        Dim Rcv As New Thread(AddressOf Receive)
        Rcv.IsBackground = True
        Rcv.Start()
    End Sub

    Public Sub DisConnect()
        If Client Is Nothing Then Return
        Closed = True
        Client.Close()
        Client = Nothing
    End Sub

    ''' <summary>Sends a line that gets no reply.</summary>
    Public Sub Send0(ByVal Cmd As String)
        Dim Data() As Byte = Encoding.ASCII.GetBytes(Cmd & NewLine)
        Stream.Write(Data, 0, Data.Length)
    End Sub

    ''' <summary>Sends a line and waits up to TimeOut for its reply.</summary>
    Public Function Send(ByVal Cmd As String) As String
        Return Query(Cmd, TimeOut)
    End Function

    ''' <summary>Sends a line and returns its reply, or "" when none comes within TimeOutMs.</summary>
    Public Function Query(ByVal Cmd As String, ByVal TimeOutMs As Integer) As String
        SyncLock QueryLock
            Dim Reply As String = Nothing
            Do While Replies.TryTake(Reply)  ' a reply that came too late for an earlier query
            Loop
            Waiting = True
            Try
                Send0(Cmd)
                If Not Replies.TryTake(Reply, TimeOutMs) Then Reply = ""
            Finally
                Waiting = False
            End Try
            Return Reply
        End SyncLock
    End Function

    Private Sub Receive()
        Dim Buf(65535) As Byte
        Dim Rcv As New StringBuilder
        Try
            Do
                Dim n As Integer = Stream.Read(Buf, 0, Buf.Length)
                If n = 0 Then Exit Do
                Rcv.Append(Encoding.ASCII.GetString(Buf, 0, n))
                Dim i As Integer = Rcv.ToString.IndexOf(NewLine, StringComparison.Ordinal)
                Do While i >= 0
                    Dim Line As New StringBuilder(Rcv.ToString(0, i))
                    Rcv.Remove(0, i + NewLine.Length)
                    If Waiting Then
                        Replies.Add(Line.ToString)
                    Else
                        RaiseEvent SocktNotice(Me, New SocktEventArgs("RCV", ClientNo, Line))
                    End If
                    i = Rcv.ToString.IndexOf(NewLine, StringComparison.Ordinal)
                Loop
            Loop
        Catch ex As Exception When Closed
        Catch ex As Exception
            Logging.LogError(ex)
        End Try
        If Closed Then Return
        Closed = True
        RaiseEvent SocktNotice(Me, New SocktEventArgs("Disconnect", ClientNo, New StringBuilder))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisConnect()
        Replies.Dispose()
    End Sub
End Class

''' <summary>
''' What ClassSocktClient received: Command is "RCV" (Parameter holds the line) or "Disconnect".
''' The handler sets Recived when it has taken the data.
''' </summary>
Public Class SocktEventArgs
    Inherits EventArgs

    Public ReadOnly Property Command As String
    Public ReadOnly Property ClientNo As Integer
    Public ReadOnly Property Parameter As StringBuilder
    Public Property Recived As Boolean

    Public Sub New(ByVal Command As String, ByVal ClientNo As Integer, ByVal Parameter As StringBuilder)
        Me.Command = Command
        Me.ClientNo = ClientNo
        Me.Parameter = Parameter
    End Sub
End Class
