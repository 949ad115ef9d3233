Namespace Instruments
''' <summary>
''' DIO of the hand-held probe: input bit 0 is the trigger switch, output bit 0 the LED. Each call
''' is one port exchange "IO out" → "in": the outputs are written and the inputs read back
''' together. With LiveMode False nothing is sent; the program takes the trigger from the S key.
''' </summary>
Public Class DioKm2NetUsbIo2
    Implements IDio

    ReadOnly ModelNameArray As String() = {"Km2Net USB-IO2.0(AKI)"}
    Private ModelNameValue As String = ""
    Private LiveModeValue As Boolean = True
    Private Link As DeviceLink
    Private OutPort As Integer = 0

    Public Sub New()
        Initialize()
    End Sub

    Public Property IsAbort As Boolean Implements IDio.IsAbort
    Public ReadOnly Property LiveMode As Boolean Implements IDio.LiveMode
        Get
            Return LiveModeValue
        End Get
    End Property
    Public ReadOnly Property ModelName As String Implements IDio.ModelName
        Get
            Return ModelNameValue
        End Get
    End Property
    Public ReadOnly Property ModelCount As Integer Implements IDio.ModelCount
        Get
            Return ModelNameArray.Length
        End Get
    End Property
    Default Public ReadOnly Property ModelNameList(index As Integer) As String Implements IDio.ModelNameList
        Get
            Return ModelNameArray(index)
        End Get
    End Property

    Public Function Open(Model As String, Live As Boolean) As Integer Implements IDio.Open
        ModelNameValue = Model
        LiveModeValue = Live
        Logging.Write(String.Format("[{0}] Open Live={1}", Model, Live), Logging.Level.Msg)
        If Live Then
            Try
                Link = New DeviceLink("DioAddress")
                Return PortIO(Nothing)
            Catch ex As Exception
                Logging.LogError(ex)
                Return -1
            End Try
        End If
        Return 0
    End Function

    Public Function Close() As Integer Implements IDio.Close
        Logging.Write(String.Format("[{0}] Close", ModelNameValue), Logging.Level.Msg)
        If Link IsNot Nothing Then Link.Close()
        Link = Nothing
        Return 0
    End Function

    ''' <summary>Outputs off (LED off); they are written at the next port exchange.</summary>
    Public Function Initialize() As Integer Implements IDio.Initialize
        OutPort = 0
        Return 0
    End Function

    Public Function SetLed(stat As Boolean) As Integer Implements IDio.SetLed
        Logging.Write(String.Format("[{0}] SetLed {1}", ModelNameValue, stat), Logging.Level.Msg)
        OutPort = If(stat, OutPort Or 1, OutPort And Not 1)
        Return If(LiveModeValue, PortIO(Nothing), 0)
    End Function

    Public Function GetTrigger(ByRef stat As Boolean) As Integer Implements IDio.GetTrigger
        If Not LiveModeValue Then Return 0
        Dim InPort As Integer
        Dim rc As Integer = PortIO(InPort)
        If rc = 0 Then stat = (InPort And 1) <> 0
        Return rc
    End Function

    ''' <summary>Writes OutPort and reads the input port into InPort; -1 when the device does not answer.</summary>
    Private Function PortIO(ByRef InPort As Integer) As Integer
        Try
            InPort = CInt(Link.Query("IO " & OutPort.ToString()))
            Return 0
        Catch ex As Exception
            Logging.LogError(ex)
            Return -1
        End Try
    End Function
End Class
End Namespace
