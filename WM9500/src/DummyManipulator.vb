' Simulates a positioning device driven from the keyboard. The single shared instance registers a
' message filter that records which keys are held. A background loop started by Open polls those
' keys to move a stored position or set its trackable flag. GetPosition hands callers a jittered
' copy of that position. Close only sets a flag, so the loop ends at its next pass, and key
' presses move nothing until Open has been called.
Imports System.Threading

Public Class DummyManipulator
    Implements IMessageFilter
    Dim DummyPos As New Position
    Dim MoveStep As Double = 2
    Dim DummyTrackableState As Boolean = True
    Dim LoopThread As Thread
    Dim StopSW As Boolean = False

    Private Shared ReadOnly m_instance As New DummyManipulator()
    ' Keys held down, kept from the key messages of every window of the program.
    Private Shared ReadOnly KeysDown As New HashSet(Of Integer)
    ''' <summary>
    ''' Returns Short.MinValue (only the top bit set) while the key is held and 0 otherwise, so
    ''' callers test for nonzero. It reflects the last key message the filter saw, not the physical
    ''' keyboard.
    ''' </summary>
    Public Shared Function GetAsyncKeyState(ByVal vKey As Integer) As Short
        SyncLock KeysDown
            Return If(KeysDown.Contains(vKey), Short.MinValue, 0S)
        End SyncLock
    End Function
    ''' <summary>
    ''' Returning False lets every message go on to its window, so the filter only observes.
    ''' </summary>
    Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        SyncLock KeysDown
            If m.Msg = &H100 Or m.Msg = &H104 Then KeysDown.Add(m.WParam.ToInt32) ' WM_(SYS)KEYDOWN
            If m.Msg = &H101 Or m.Msg = &H105 Then KeysDown.Remove(m.WParam.ToInt32) ' WM_(SYS)KEYUP
        End SyncLock
        Return False
    End Function

    Public Shared Function Singleton() As DummyManipulator
        Return m_instance
    End Function

    Private Sub New()
        Application.AddMessageFilter(Me)
    End Sub

    ''' <summary>
    ''' Each call starts a new polling thread; leaving StartPosition out keeps the last position.
    ''' </summary>
    Public Sub Open(Optional StartPosition As Position = Nothing)
        If StartPosition IsNot Nothing Then
            DummyPos = StartPosition
        End If

        LoopThread = New Thread(AddressOf ThreadMethod)
        StopSW = False
        LoopThread.Start()
    End Sub
    Private Sub ThreadMethod()
        While Not StopSW
            MoveByKey(DummyPos, DummyTrackableState)
            Thread.Sleep(1)
        End While
    End Sub
    Public Sub Close()
        StopSW = True
    End Sub
    Private ReadOnly Rand As New System.Random
    Public Function GetPosition(ByRef Pos As Position) As Boolean
        If Pos Is Nothing Then Pos = New Position
        Pos.CopyFrom(DummyPos)
        ' Rand.Next(20) yields 0 to 19, so 19 calls in 20 add X and Z noise within ±MoveStep/4,
        ' e.g. ±0.5 at the default step of 2; Y is never jittered.
        If Rand.Next(20) > 0 Then
            Dim X As Double = (Rand.NextDouble - 0.5) * MoveStep / 2
            Dim Y As Double = 0
            Dim Z As Double = (Rand.NextDouble - 0.5) * MoveStep / 2
            Pos.Add(X, Y, Z)
        End If
        Return DummyTrackableState
    End Function
    Private Sub MoveByKey(ByRef Pos As Position, ByRef TrackableState As Boolean)
        ' A held key moves the position by MoveStep on every loop pass. Shift turns Up and Down
        ' into Y moves instead of Z.
        If (GetAsyncKeyState(Keys.Up) <> 0) Then
            If (GetAsyncKeyState(Keys.ShiftKey) <> 0) Then
                Pos.Ymm += MoveStep
            Else
                Pos.Zmm += MoveStep
            End If
        End If

        If (GetAsyncKeyState(Keys.Down) <> 0) Then
            If (GetAsyncKeyState(Keys.ShiftKey) <> 0) Then
                Pos.Ymm -= MoveStep
            Else
                Pos.Zmm -= MoveStep
            End If
        End If

        If (GetAsyncKeyState(Keys.Right) <> 0) Then
            Pos.Xmm += MoveStep
        End If

        If (GetAsyncKeyState(Keys.Left) <> 0) Then
            Pos.Xmm -= MoveStep
        End If

        If (GetAsyncKeyState(Keys.Home) <> 0) Then
            Pos.Xmm = 0
            Pos.Ymm = 0.001
            Pos.Zmm = 0
        End If

        If (GetAsyncKeyState(Keys.T) <> 0) Then
            TrackableState = True
        End If

        If (GetAsyncKeyState(Keys.U) <> 0) Then
            TrackableState = False
        End If

        If (GetAsyncKeyState(Keys.PageUp) <> 0) Then
            ' The 100 ms pause slows a held key to about ten rescales a second: from 2, one press
            ' gives 2.8, then 3.92.
            MoveStep *= 1.4
            Thread.Sleep(100)
        End If

        If (GetAsyncKeyState(Keys.PageDown) <> 0) Then
            MoveStep /= 1.4
            Thread.Sleep(100)
        End If
    End Sub
    Public Shared Function GetTriggerState() As Boolean
        Dim RetVal As Boolean = False
        ' The Short result converts to True for any nonzero value.
        If GetAsyncKeyState(Keys.S) Then
            RetVal = True
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Double.MinValue marks an axis to leave unchanged, so that exact value can't be set through
    ''' this method.
    ''' </summary>
    Public Sub DbgPosSet(Optional x As Double = Double.MinValue, Optional y As Double = Double.MinValue, Optional z As Double = Double.MinValue)
        If x <> Double.MinValue Then DummyPos.Xmm = x
        If y <> Double.MinValue Then DummyPos.Ymm = y
        If z <> Double.MinValue Then DummyPos.Zmm = z
    End Sub
End Class
