' Wraps one VISA instrument session for the driver classes. Open_ opens the session through a
' ResourceManager shared by all instances and wraps it in a FormattedIO488. Every read, write,
' status and clear call then goes through that wrapper, and Close_ releases both. Each I/O method
' checks LiveMode first: when it is False, nothing touches the instrument and reads return empty
' or zero values, so drivers can run without hardware. In live mode, Open_ must succeed before
' TimeOut, SetEndian or any I/O call, because they dereference InstObj. VISA exceptions are logged
' in Open_ and rethrown unchanged everywhere else.
Option Strict Off
Imports System.Threading
Imports Ivi.Visa.Interop
Imports Plugin

Public Class DriverBase

    Public DbLog_ As Logging

    ''' <summary>
    ''' Has the Application.ThreadException handler signature. It only writes a fixed error line and
    ''' neither inspects nor rethrows the exception.
    ''' </summary>
    Public Sub Application_ThreadException(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        Logging.Write("★　DriverBase_ThreadException", Logging.Level.Errs)
    End Sub


    'プロパティー定義
    Private Shared _visaDefaultRm As ResourceManager = Nothing
    ''' <summary>
    ''' Shared by every DriverBase instance, so the first Open_ creates it and later sessions on any
    ''' driver reuse it. Nothing here disposes it.
    ''' </summary>
    Public Shared Property VisaDefaultRm() As ResourceManager
        Get
            Return _visaDefaultRm
        End Get
        Set(value As ResourceManager)
            _visaDefaultRm = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing means closed. IsOpen and the reopen check in Open_ both rely on this.
    ''' </summary>
    Private _visaSession As IVisaSession = Nothing
    Public Property VisaSession() As IVisaSession
        Get
            Return _visaSession
        End Get
        Set(value As IVisaSession)
            _visaSession = value
        End Set
    End Property
    Private _instObj As FormattedIO488 = Nothing
    ''' <summary>
    ''' Only this class can assign it. Open_ builds it around the new session and Close_ clears it.
    ''' </summary>
    Public Property InstObj As FormattedIO488
        Get
            Return _instObj
        End Get
        Private Set(value As FormattedIO488)
            _instObj = value
        End Set
    End Property
    ReadOnly Property IsOpen As Boolean
        Get
            Return VisaSession IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' Defaults to live. Setting it False turns every I/O method below into a no-op or a zero/empty
    ''' read.
    ''' </summary>
    Private _liveMode As Boolean = True
    Property LiveMode() As Boolean
        Get
            Return _liveMode
        End Get
        Set(value As Boolean)
            _liveMode = value
        End Set
    End Property

    ''' <summary>
    ''' Offline, reading gives 0 and writing is ignored. Live writes below 3000 ms are raised to
    ''' 3000, so the OSC driver's TimeOut = 2000 actually sets 3000.
    ''' </summary>
    Property TimeOut As Integer
        Get
            Dim dt As Integer = 0
            If Me.LiveMode Then
                dt = InstObj.IO.Timeout
            End If
            Return dt
        End Get
        Set(value As Integer)
            If Me.LiveMode Then
                If value < 3000 Then
                    value = 3000
                End If
                InstObj.IO.Timeout = value
            End If
        End Set
    End Property

    Private _terminateStr As String = vbLf
    ''' <summary>
    ''' Appended by Write to every command string. The default is a single line feed.
    ''' </summary>
    Public Property TerminateStr As String
        Get
            Return _terminateStr
        End Get
        Set(value As String)
            _terminateStr = value
        End Set
    End Property

    ''' <summary>
    ''' TermChar takes the two-character texts "\n" and "\r" (backslash plus letter), not the
    ''' control characters themselves. Any other non-empty text enables read termination but leaves
    ''' the termination character as the session already had it.
    ''' </summary>
    Public Overridable Sub Open_(ByVal visaResource As String, Optional TermChar As String = "")
        If Me.LiveMode = False Then
            Return
        End If
        Try
            ' Closes an existing session first, so calling Open_ twice replaces the session
            ' instead of holding two.
            If Not VisaSession Is Nothing Then
                Me.Close_()
            End If
            If VisaDefaultRm Is Nothing Then
                VisaDefaultRm = New ResourceManager
            End If
            Logging.Write("★　ClassDriverBase.Open_", Logging.Level.Errs)
            ' Opens without a lock and passes 1000 ms as the open timeout.
            VisaSession = VisaDefaultRm.Open(visaResource, AccessMode.NO_LOCK, 1000)
            Dim obj As New FormattedIO488
            obj.IO = VisaSession
            Me.InstObj = obj
            If TermChar <> "" Then
                Select Case TermChar
                    Case "\n"
                        Me.InstObj.IO.TerminationCharacter = Asc(vbLf)
                    Case "\r"
                        Me.InstObj.IO.TerminationCharacter = Asc(vbCr)
                End Select
                Me.InstObj.IO.TerminationCharacterEnabled = True
            Else
                Me.InstObj.IO.TerminationCharacterEnabled = False
            End If
        Catch eb As Exception
            Dim ErrCd As Integer = Err.Number()
            Logging.Write("★★　ClassDriverBase.Open_ - Error " & ErrCd, Logging.Level.Errs)
            Logging.LogError(eb)
            ' The half-opened session is closed (errors from that close are swallowed) and nulled
            ' so IsOpen is False, then the original exception is rethrown to the caller.
            If VisaSession IsNot Nothing Then
                Try
                    VisaSession.Close()
                Catch
                End Try
            End If
            VisaSession = Nothing
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Offline it does nothing. If the VISA Close throws, both fields keep their values and the
    ''' exception propagates.
    ''' </summary>
    Public Sub Close_()
        If Me.LiveMode = False Then
            Exit Sub
        End If
        If Not VisaSession Is Nothing Then
            Try
                VisaSession.Close()
                VisaSession = Nothing
                InstObj = Nothing
            Catch eb As Exception
                Throw
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Logs before the LiveMode check, so offline commands still appear in the log. The True
    ''' argument flushes and sends END with the terminated string.
    ''' </summary>
    Public Overridable Sub Write(ByVal writeString As String)
        Logging.Write("--->" & writeString, Logging.Level.Msg)
        If Me.LiveMode = False Then
            Exit Sub
        End If
        Try
            InstObj.WriteString((writeString & Me.TerminateStr), True)
        Catch eb As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The reply is normalised: CR and LF become spaces, trailing whitespace is trimmed, and one
    ''' leading double quote is removed while a trailing one stays. For example, `"ABC"` followed by
    ''' LF becomes `"ABC" `, then `"ABC"`, then `ABC"`. Offline it yields an empty string. Only the
    ''' first 100 characters are logged.
    ''' </summary>
    Public Sub Read(ByRef readString As String)
        If Me.LiveMode Then
            Try
                readString = InstObj.ReadString()
                readString = readString.Replace(ControlChars.Lf, " ")
                readString = readString.Replace(ControlChars.Cr, " ")
                readString = readString.TrimEnd()
                If readString <> "" AndAlso readString.First = """" Then
                    readString = Mid(readString, 2)
                End If
            Catch eb As Exception
                Throw
            End Try
        Else
            readString = String.Empty
        End If
        If readString.Length > 100 Then
            Logging.Write("<---" & Left(readString, 100), Logging.Level.Msg)
        Else
            Logging.Write("<---" & readString, Logging.Level.Msg)
        End If
    End Sub

    ''' <summary>
    ''' Parses one ASCII number of any format from the reply. Offline it returns 0.0 without
    ''' reading.
    ''' </summary>
    Public Sub Read(ByRef readData As Double)
        If Me.LiveMode Then
            Try
                readData = InstObj.ReadNumber(IEEEASCIIType.ASCIIType_Any, True)
            Catch eb As Exception
                Throw
            End Try
        Else
            readData = 0.0
        End If
    End Sub

    ''' <summary>
    ''' Same read as the Double overload; the result is narrowed to Integer under Option Strict Off.
    ''' </summary>
    Public Sub Read(ByRef readData As Integer)
        If Me.LiveMode Then
            Try
                readData = InstObj.ReadNumber(IEEEASCIIType.ASCIIType_Any, True)
            Catch eb As Exception
                Throw
            End Try
        Else
            readData = 0
        End If
    End Sub

    ''' <summary>
    ''' Reads the status byte by serial poll. Offline, statusByte keeps whatever value the caller
    ''' passed in.
    ''' </summary>
    Public Overridable Sub Spoll(ByRef statusByte As Integer)
        If Me.LiveMode = False Then
            Exit Sub
        End If
        Try
            statusByte = InstObj.IO.ReadSTB()
        Catch eb As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The length of the caller's array sets how many bytes are requested, and the array is
    ''' replaced by what VISA returns. Offline the array is left untouched.
    ''' </summary>
    Public Sub Read(ByRef ByteD As Byte())
        If Me.LiveMode = False Then
            Exit Sub
        End If
        Try
            ByteD = InstObj.IO.Read(ByteD.Length)
        Catch eb As Exception
            Throw
        End Try
    End Sub

    Public Sub Clear()
        If Me.LiveMode = False Then
            Exit Sub
        End If
        Try
            InstObj.IO.Clear()
        Catch eb As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Uses the overridable Write, then the string Read, so the normalisation above already
    ''' applies. One more trailing character is dropped if its code is below 16, e.g. "12.5" &amp;
    ''' Chr(0) becomes "12.5". Offline the result is "".
    ''' </summary>
    Public Function QueryStr(queryCmd As String) As String
        Dim queryRes As String = String.Empty
        Try
            Me.Write(queryCmd)
            Me.Read(queryRes)
            If queryRes <> "" AndAlso Asc(Right(queryRes, 1)) < 16 Then queryRes = Left(queryRes, Len(queryRes) - 1)
        Catch eb As Exception
            Throw
        End Try
        Return queryRes
    End Function

    ''' <summary>
    ''' Reads an IEEE 488.2 binary block of 4-byte floats, seeking to the block header and flushing
    ''' afterwards, and widens each value to Double. Byte order follows SetEndian. Offline it
    ''' returns an empty array.
    ''' </summary>
    Public Function ReadBinary() As Double()
        Dim readBin() As Single = New Single() {}
        Dim readRes() As Double = New Double() {}
        If Me.LiveMode Then
            Try
                readBin = InstObj.ReadIEEEBlock(IEEEBinaryType.BinaryType_R4, True, True)
                readRes = Array.ConvertAll(readBin, Function(s) CDbl(s))
            Catch eb As Exception
                Throw
            End Try
        End If
        Return readRes
    End Function

    ''' <summary>
    ''' Only the exact, case-sensitive text "BIG" selects big-endian. Any other value selects
    ''' little-endian.
    ''' </summary>
    Public Sub SetEndian(ByVal Endian As String)
        If Me.LiveMode = False Then
            Exit Sub
        End If
        Try
            InstObj.InstrumentBigEndian = If(Endian = "BIG", True, False)
        Catch eb As Exception
            Throw
        End Try
    End Sub

End Class
