' Wraps VISA calls for one instrument session. Open gets the process-wide default resource manager
' once and then a session handle for a resource string. The Write, Read and status methods pass
' that handle to the VISA library, and Close releases it. Most methods that talk to the device
' first test LiveMode; when it is False they skip VISA and return 0 with empty or zero results.
' Negative return codes are VISA errors, which WriteErrorLog records under the constant name from
' ErrMsg; positive codes are warnings or success variants. Sleep and Wait keep Windows Forms
' messages flowing while they pause.
Imports System.Threading
Imports System.Windows.Forms

Namespace Driver
Public Class InstDriver
    '--- ここからユーザー変数（共通変数+VISA変数
    Private VisaSessionValue As Integer = 0
    Private VisaResourceStrValue As String = ""
    ''' <summary>
    ''' Appended to every string sent by Write(String). ReadStr picks its scan pattern from it, and
    ''' ReadTrm2 matches it byte by byte.
    ''' </summary>
    Private TerminateStrValue As String = ControlChars.Lf
    ''' <summary>
    ''' When False, the VISA calls are skipped and the methods report success. Open then stores
    ''' session 0, so IsOpen stays False, and ReadTrm2 and ReadStr return without reading.
    ''' </summary>
    Private LiveModeValue As Boolean = True
    ''' <summary>
    ''' Shown in brackets at the start of every log line this instance writes, so output from
    ''' several instruments can be told apart.
    ''' </summary>
    Private ModelNameValue As String = ""
    Private ReadOnly Log As New Logging()
    '---ユーザー変数(共通変数+VISA変数)ここまで

    '＊＊＊ドライバー共通部（セルの下関数を使う
    Private Shared VisaDefaultRmValue As Integer = 0    'VisaDefaultRmはシェアドにして計測器間で共有

    ''' <summary>
    ''' Setting this replaces the resource-manager handle for every instance, not just this one,
    ''' because the backing field is Shared.
    ''' </summary>
    Public Property VisaDefaultRm() As Integer
        Get
            Return VisaDefaultRmValue
        End Get
        Set(ByVal value As Integer)
            VisaDefaultRmValue = value
        End Set
    End Property

    Public Property VisaSession() As Integer
        Get
            Return VisaSessionValue
        End Get
        Set(ByVal value As Integer)
            VisaSessionValue = value
        End Set
    End Property

    Public Property VisaResourceStr() As String
        Get
            Return VisaResourceStrValue
        End Get
        Set(ByVal value As String)
            VisaResourceStrValue = value
        End Set
    End Property

    ''' <summary>
    ''' True whenever a non-zero handle is stored. In simulation this stays False even after a
    ''' successful Open, because no handle is ever obtained.
    ''' </summary>
    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return IIf(VisaSessionValue = 0, False, True)
        End Get
    End Property

    Public Property LiveMode() As Boolean
        Get
            Return LiveModeValue
        End Get
        Set(ByVal value As Boolean)
            LiveModeValue = value
        End Set
    End Property

    ''' <summary>
    ''' The device timeout is the VISA attribute, not this value. In the shown code only ReadStr
    ''' changes this property, and it does so to mirror a temporary timeout.
    ''' </summary>
    Public Property TimeOut As Integer

    Public Property TerminateStr() As String
        Get
            Return TerminateStrValue
        End Get
        Set(ByVal value As String)
            TerminateStrValue = value
        End Set
    End Property

    Public Property SendEoi As Boolean

    Public Property ModelName() As String
        Get
            Return ModelNameValue
        End Get
        Set(ByVal value As String)
            ModelNameValue = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the Shared level in Logging, so a change made through one driver applies to
    ''' all drivers.
    ''' </summary>
    Public Property LogLevel() As Logging.Level
        Get
            Return Logging.LogLevel
        End Get
        Set(ByVal value As Logging.Level)
            Logging.LogLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 on success or the VISA status. Steps run in order: close any current session,
    ''' create the default resource manager if needed, then open the resource, with one retry.
    ''' </summary>
    Public Overridable Function Open(ByVal VisaResource As String) As Integer
        Dim rc As Integer = 0

        WriteLog("Open ", "LiveMode=" & LiveMode.ToString & "  VisaResource=" & VisaResource, Logging.Level.Warn)

        ' An existing session is closed first so its handle is not overwritten and lost when this
        ' object is reopened on another resource.
        If VisaSessionValue <> 0 Then Close()

        ' The resource manager is opened only once per process, by the first live Open. The 500 ms
        ' pause gives it time to settle before the first viOpen.
        If VisaDefaultRmValue = 0 And LiveModeValue Then
            rc = viOpenDefaultRM(VisaDefaultRmValue)
            WriteLog("Open.viOpenDefaultRM rc=" & rc.ToString & ", VisaDefaultRmValue=" & VisaDefaultRmValue.ToString, Nothing, Logging.Level.Msg)
            Wait(500)
        End If

        Dim vi As Integer
        If rc = 0 And LiveModeValue Then
            rc = viOpen(VisaDefaultRmValue, VisaResource, 0, 0, vi)
            WriteLog("Open.viOpen rc=" & rc.ToString & ", Vi=" & vi.ToString, Nothing, Logging.Level.Msg)
            ' One retry after 500 ms. A second failure is returned to the caller as it is.
            If rc <> 0 Then
                Wait(500)
                rc = viOpen(VisaDefaultRmValue, VisaResource, 0, 0, vi)
                WriteLog("Open.viOpen(retry) rc=" & rc.ToString & ", Vi=" & vi.ToString, Nothing, Logging.Level.Msg)
            End If
        End If

        ' On failure the stored handle stays 0 if the earlier Close succeeded, so IsOpen reports
        ' False.
        If rc = 0 Then
            VisaSessionValue = vi
            VisaResourceStrValue = VisaResource
            WriteLog("Open Sucsess !!", Nothing, Logging.Level.Msg)
        Else
            WriteLog("Open Error !!", Nothing, Logging.Level.Msg)
        End If

        Return rc
    End Function

    ''' <summary>
    ''' SerialParam is slash-separated as baud/data bits/stop bits[/parity[/flow]]. For example,
    ''' "9600/8/1.5/E/RTS-CTS" gives 9600, 8, 1.5, "E" and "RTS-CTS". With fewer than three fields
    ''' nothing is opened and VI_ERROR_INV_PARAMETER is returned.
    ''' </summary>
    Public Overridable Function Open(ByVal VisaResource As String, ByVal SerialParam As String) As Integer
        Dim rc As Integer = 0
        Dim params() As String = SerialParam.Split("/"c)

        ' GetUpperBound(0) is the last index, so 2 means at least three fields. Val turns
        ' non-numeric text into 0 and does not throw.
        If 2 <= params.GetUpperBound(0) Then
            Dim baud As Integer = Val(params(0))
            Dim dataBitCount As Integer = Val(params(1))
            Dim stopBitCount As Double = Val(params(2))
            Dim parityStr As String = "None"
            If 3 <= params.GetUpperBound(0) Then parityStr = params(3).Trim()
            Dim flowStr As String = "None"
            If 4 <= params.GetUpperBound(0) Then flowStr = params(4).Trim()

            If rc = 0 Then rc = Open(VisaResource)
            ' Logs only when rc is negative. Serial settings are applied only when the session
            ' opened with code 0.
            WriteErrorLog("Open.viOpen", rc)
            If rc = 0 Then rc = SetSerialParameter(baud, dataBitCount, stopBitCount, parityStr, flowStr)
        Else
            rc = VI_ERROR_INV_PARAMETER
            WriteErrorLog("Open.パラメータの分解", rc)
        End If

        Return rc
    End Function

    ''' <summary>
    ''' When viClose fails, the handle and resource string are kept, so IsOpen stays True and the
    ''' caller can retry.
    ''' </summary>
    Public Function Close() As Integer
        Dim rc As Integer = 0
        WriteLog("Close", Nothing, Logging.Level.Msg)
        If LiveModeValue And VisaSessionValue <> 0 Then
            rc = viClose(VisaSessionValue)
            WriteErrorLog("viClose", rc)
        End If
        If rc = 0 Then
            VisaResourceStrValue = ""
            VisaSessionValue = 0
        End If
        Return rc
    End Function

    ''' <summary>
    ''' The terminator is appended here, so callers pass bare commands. For example, "*IDN?" with
    ''' the default terminator is sent as "*IDN?" followed by LF.
    ''' </summary>
    Public Overridable Function Write(ByVal WriteString As String) As Integer
        Dim rc As Integer = 0
        Dim retCount As Integer = 0
        WriteLog("==> ", WriteString, Logging.Level.Msg)
        If LiveModeValue Then
            Dim sendStr As String = WriteString & TerminateStrValue
            rc = viWrite(VisaSessionValue, sendStr, sendStr.Length, retCount)
            WriteErrorLog("viWrite => " & WriteString, rc)
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Bytes are sent exactly as given, with no terminator added.
    ''' </summary>
    Public Overridable Function Write(ByVal WriteByteArray() As Byte) As Integer
        Dim rc As Integer = 0
        Dim retCount As Integer = 0
        If LiveModeValue Then
            rc = viWrite(VisaSessionValue, WriteByteArray, WriteByteArray.Length, retCount)
            WriteErrorLog("viWrite(ByteArray)", rc)
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Sends one byte with no terminator. Errors come back in the return value but are not logged.
    ''' </summary>
    Public Overridable Function Write(ByVal WriteByte As Byte) As Integer
        Dim rc As Integer = 0
        Dim retCount As Integer = 0
        If LiveModeValue Then
            Dim sendBytes() As Byte = {WriteByte}
            rc = viWrite(VisaSessionValue, sendBytes, sendBytes.Length, retCount)
        End If
        Return rc
    End Function

    ''' <summary>
    ''' ReadCount 0 or less uses a 512-byte buffer; otherwise the buffer is exactly ReadCount bytes.
    ''' The reply is trimmed to the bytes received, and one trailing CR or LF is removed. For
    ''' example, a 5-byte reply "1.23" plus LF is cut to 5 bytes, then to 4, and the result is
    ''' "1.23".
    ''' </summary>
    Public Function Read(ByRef ReadString As String, Optional ByVal ReadCount As Integer = 0) As Integer
        Dim buf(511) As Byte
        If ReadCount <= 0 Then
            ReadCount = buf.Length
        Else
            buf = New Byte(ReadCount - 1) {}
        End If

        Dim retCount As Integer
        Dim rc As Integer = 0
        If LiveModeValue Then
            rc = viRead(VisaSessionValue, buf, ReadCount, retCount)
            ' MAX_CNT means the buffer filled before a terminator arrived. That counts as success
            ' here, so callers see 0 and may need to read again.
            If rc = VI_SUCCESS_MAX_CNT Then rc = 0
            WriteErrorLog("viRead", rc)
            ' The new buffer is all zeros, so a 0 just past the data marks a short reply, and the
            ' array is cut to retCount. The length test keeps the index inside the array when the
            ' reply fills the buffer exactly.
            If retCount >= 0 And retCount < buf.Length AndAlso buf(retCount) = 0 Then
                Array.Resize(buf, retCount)
            End If
            If 0 < retCount Then
                If buf(retCount - 1) = 10 OrElse buf(retCount - 1) = 13 Then
                    Array.Resize(buf, retCount - 1)
                End If
            End If
        End If

        Dim enc As New System.Text.ASCIIEncoding()
        ' ASCIIEncoding turns any byte above 127 into "?".
        ReadString = enc.GetString(buf)
        If Not LiveModeValue Then ReadString = ""

        WriteLog("<== ", ReadString, Logging.Level.Msg)
        Return rc
    End Function

    ''' <summary>
    ''' The caller allocates ReadData, and ReadCount 0 means its full length. The array is never
    ''' resized, so the number of bytes received appears only in the log.
    ''' </summary>
    Public Function Read(ByRef ReadData() As Byte, Optional ByVal ReadCount As Integer = 0) As Integer
        Dim rc As Integer = 0
        If ReadCount = 0 Then ReadCount = ReadData.Length

        Dim retCount As Integer
        If LiveModeValue Then
            rc = viRead(VisaSessionValue, ReadData, ReadCount, retCount)
            If rc = VI_SUCCESS_MAX_CNT Then rc = 0
            WriteErrorLog("viRead", rc)
        End If

        WriteLog("<== ", retCount.ToString & " byte read.", Logging.Level.Msg)
        Return rc
    End Function

    ''' <summary>
    ''' The format reads one floating-point value, then %*t discards the rest of the reply up to the
    ''' end of the message.
    ''' </summary>
    Public Function Read(ByRef ReadData As Double) As Integer
        Dim rc As Integer = 0
        If LiveModeValue Then
            rc = viScanf(VisaSessionValue, "%lf%*t", ReadData)
            WriteErrorLog("viScanf", rc)
        Else
            ReadData = 0
        End If
        WriteLog("<== ", ReadData.ToString, Logging.Level.Msg)
        Return rc
    End Function

    ''' <summary>
    ''' Same as the Double overload, using %d for an integer.
    ''' </summary>
    Public Function Read(ByRef ReadData As Integer) As Integer
        Dim rc As Integer = 0
        If LiveModeValue Then
            rc = viScanf(VisaSessionValue, "%d%*t", ReadData)
            WriteErrorLog("viScanf", rc)
        Else
            ReadData = 0
        End If
        WriteLog("<== ", ReadData.ToString, Logging.Level.Msg)
        Return rc
    End Function

    ''' <summary>
    ''' The header length of an IEEE 488.2 definite-length block, "#" then one ASCII digit giving
    ''' how many length digits follow: for "#41600…", buf(1) is "4" (52), so 52 - 48 + 2 = 6 header
    ''' bytes and the first value starts at index 6. 0 when the reply is too short or the digit
    ''' gives no header of 2 to 8 bytes.
    ''' </summary>
    Private Shared Function BlockHeaderLength(buf() As Byte, retCount As Integer) As Integer
        Dim headerLen As Integer = buf(1) - 48 + 2
        If retCount < 2 OrElse headerLen < 2 OrElse headerLen > 8 Then Return 0
        Return headerLen
    End Function

    ''' <summary>
    ''' Reads an IEEE 488.2 definite-length block of 32-bit integers. The number of values is
    ''' ReadData.Length, and 8 extra bytes leave room for the longest header. The order array picks,
    ''' for each value, which received byte goes into each position of the BitConverter input.
    ''' endian 0 reverses big-endian data: received 00 00 01 00 becomes {00,01,00,00}, which is 256.
    ''' Values outside 0 to 3 keep {3,2,1,0}.
    ''' </summary>
    Public Function Read(ByRef ReadData() As Integer, Optional ByVal endian As Integer = 2) As Integer
        Dim rc As Integer = 0
        Dim count As Integer = ReadData.Length
        Dim buf(8 + count * 4 - 1) As Byte
        Dim retCount As Integer

        Dim order() As Integer = {3, 2, 1, 0}
        Select Case endian
            Case 0
                order = {3, 2, 1, 0}
            Case 1
                order = {0, 1, 2, 3}
            Case 2
                order = {1, 0, 3, 2}
            Case 3
                order = {2, 3, 0, 1}
        End Select

        If LiveModeValue Then
            rc = viRead(VisaSessionValue, buf, buf.Length, retCount)
            WriteErrorLog("Read", rc)
            ' Non-negative codes, including warnings and other success codes, go on to parsing.
            If rc >= 0 Then
                Dim headerLen As Integer = BlockHeaderLength(buf, retCount)
                If headerLen = 0 Then
                    rc = VI_ERROR_INV_LENGTH
                    WriteErrorLog("Read", rc)
                    ' On any failure ReadData becomes an empty array, so callers can check Length
                    ' as well as the return code.
                    ReadData = New Integer() {}
                Else
                    ' retCount is not compared with count. Positions past the received data read
                    ' the buffer's initial zeros.
                    For idx As Integer = 0 To count - 1
                        Dim pos As Integer = idx * 4 + headerLen
                        Dim bytes() As Byte = {buf(pos + order(0)), buf(pos + order(1)), buf(pos + order(2)), buf(pos + order(3))}
                        ReadData(idx) = BitConverter.ToInt32(bytes, 0)
                    Next
                End If
            Else
                ReadData = New Integer() {}
            End If
        Else
            ReadData = New Integer() {}
        End If

        WriteLog("<== ", retCount.ToString & " byte read.", Logging.Level.Msg)
        Return rc
    End Function

    ''' <summary>
    ''' Same as the Integer overload but decodes Single values. Here the default endian is 0, and
    ''' any value above 2 chooses {2,3,0,1}.
    ''' </summary>
    Public Function Read(ByRef ReadData() As Single, Optional ByVal endian As Integer = 0) As Integer
        Dim rc As Integer = 0
        Dim count As Integer = ReadData.Length
        Dim buf(8 + count * 4 - 1) As Byte
        Dim order() As Integer = {1, 0, 3, 2}
        Dim retCount As Integer

        Select Case endian
            Case 0
                order = {3, 2, 1, 0}
            Case 1
                order = {0, 1, 2, 3}
            Case 2
                order = {1, 0, 3, 2}
            Case Else
                order = {2, 3, 0, 1}
        End Select

        If LiveModeValue Then
            rc = viRead(VisaSessionValue, buf, buf.Length, retCount)
            WriteErrorLog("Read", rc)
            If rc >= 0 Then
                Dim headerLen As Integer = BlockHeaderLength(buf, retCount)
                If headerLen = 0 Then
                    rc = VI_ERROR_INV_LENGTH
                    WriteErrorLog("Read", rc)
                    ReadData = New Single() {}
                Else
                    For idx As Integer = 0 To count - 1
                        Dim pos As Integer = idx * 4 + headerLen
                        Dim bytes() As Byte = {buf(pos + order(0)), buf(pos + order(1)), buf(pos + order(2)), buf(pos + order(3))}
                        ReadData(idx) = BitConverter.ToSingle(bytes, 0)
                    Next
                End If
            Else
                ReadData = New Single() {}
            End If
        Else
            ReadData = New Single() {}
        End If

        WriteLog("<== ", retCount.ToString & " byte read.", Logging.Level.Msg)
        Return rc
    End Function

    ''' <summary>
    ''' Same trimming and decoding as Read(String). The count is required, and a value of 0 or less
    ''' still means 512 bytes.
    ''' </summary>
    Public Function Readn(ByRef ReadString As String, ByVal ReadCount As Integer) As Integer
        Dim buf(511) As Byte
        If ReadCount <= 0 Then
            ReadCount = buf.Length
        Else
            buf = New Byte(ReadCount - 1) {}
        End If

        Dim retCount As Integer
        Dim rc As Integer = 0
        If LiveModeValue Then
            rc = viRead(VisaSessionValue, buf, ReadCount, retCount)
            If rc = VI_SUCCESS_MAX_CNT Then rc = 0
            WriteErrorLog("viRead", rc)
            If retCount >= 0 And retCount < buf.Length AndAlso buf(retCount) = 0 Then
                Array.Resize(buf, retCount)
            End If
            If 0 < retCount Then
                If buf(retCount - 1) = 10 OrElse buf(retCount - 1) = 13 Then
                    Array.Resize(buf, retCount - 1)
                End If
            End If
        End If

        Dim enc As New System.Text.ASCIIEncoding()
        ReadString = enc.GetString(buf)
        If Not LiveModeValue Then ReadString = ""

        WriteLog("<== ", ReadString, Logging.Level.Msg)
        Return rc
    End Function

    ''' <summary>
    ''' The status byte comes back as a Short and is widened into Stb. In simulation Stb is 0.
    ''' </summary>
    Public Overridable Function Spoll(ByRef Stb As Integer) As Integer
        Dim rc As Integer = 0
        Dim status As Short = 0
        If LiveModeValue Then
            rc = viReadSTB(VisaSessionValue, status)
        End If
        Stb = status
        Return rc
    End Function

    ''' <summary>
    ''' Sends GPIB Go To Local through the REN control, returning the instrument to front-panel
    ''' control.
    ''' </summary>
    Public Overridable Function GoToLocal() As Integer
        Dim rc As Integer = 0
        WriteLog("GoToLocal", Nothing, Logging.Level.Msg)
        If LiveModeValue Then
            rc = viGpibControlREN(VisaSessionValue, VI_GPIB_REN_ADDRESS_GTL)
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Sends a VISA device clear on the session.
    ''' </summary>
    Public Function Clear() As Integer
        Dim rc As Integer = 0
        WriteLog("Interface/Device Clear", Nothing, Logging.Level.Msg)
        If LiveModeValue Then
            rc = viClear(VisaSessionValue)
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Uses the shared resource-manager handle, not the session, and is called even in simulation.
    ''' The message is limited to the 512-character builder and trimmed.
    ''' </summary>
    Public Function GetDescription(ByVal Status As Integer) As String
        Dim desc As New System.Text.StringBuilder(512)
        viStatusDesc(VisaDefaultRmValue, Status, desc)
        Dim msg As String = desc.ToString.Trim()
        WriteLog("GetDescripton", msg, Logging.Level.Msg)
        Return msg
    End Function

    ''' <summary>
    ''' A negative SecondaryAddr leaves out that segment. Board 0, primary 14 and secondary -1 give
    ''' "GPIB0::14::INSTR". The default secondary of 0 gives "GPIB0::14::0::INSTR".
    ''' </summary>
    Public Shared Function CreateResourceStringForGpib(ByRef BoardIndex As Integer, ByRef PrimaryAddr As Integer, Optional ByRef SecondaryAddr As Integer = 0) As String
        Dim res As String = "GPIB" & BoardIndex.ToString & "::" & PrimaryAddr.ToString
        If 0 <= SecondaryAddr Then res = res & "::" & Format(SecondaryAddr, "0")
        res &= "::INSTR"
        Return res
    End Function

    ''' <summary>
    ''' Port 3 gives "ASRL3", with no "::INSTR" suffix.
    ''' </summary>
    Public Shared Function CreateResourceStringForRs232c(ByRef PortNo As Integer) As String
        Return "ASRL" & PortNo.ToString
    End Function

    ''' <summary>
    ''' Returns False unless the string starts with one of the known prefixes or is "-". The prefix
    ''' tests are case-sensitive. Only GPIB strings (board, suffix and primary address) and ASRL
    ''' strings (port of 1 or more) are checked beyond the prefix.
    ''' </summary>
    Public Function ValidResourceStr(ByVal ResourceStr As String) As Boolean
        'ResourceStr に設定された文字列が、正しい指定かどうか確認するヘルパ関数 
        'ResourceStrの表現は、以下のような文字列
        'Visa.dllは文字大小を区別するので注意!!  
        '"GPIB0::14::INSTR"
        '"ASRL1"        '"USB1::0x1234::125::A22-5::R""TCPIP::hostname::inst0[::INSTR]"

        Dim ret As Boolean = True
        Dim First As Boolean = False

        If ResourceStr.StartsWith("GPIB") Then
            First = True
            Select Case ResourceStr.Substring(4, 1)
                Case "0", "1"
                Case Else
                    ret = False
            End Select

            If Not ResourceStr.EndsWith("::INSTR") Then ret = False

            Dim tmp As Integer
            ' The two characters after "GPIBn::" are read as the primary address.
            ' "GPIB0::5::INSTR" gives "5:", which Val reads as 5, and "GPIB0::14::INSTR" gives 14;
            ' either passes the 0 to 31 range.
            tmp = Val(ResourceStr.Substring(7, 2))
            If tmp < 0 Then ret = False
            If 31 < tmp Then ret = False

        End If

        If ResourceStr.StartsWith("ASRL") Then
            First = True
            Dim tmp As Integer
            ' For example, "ASRL0" gives 0 and is rejected, while "ASRL3" passes.
            tmp = Val(ResourceStr.Substring(4))
            If tmp < 1 Then ret = False
        End If

        If ResourceStr.StartsWith("USB") Then
            First = True
            '"USB1::0x1234::125::A22-5::R"
        End If

        If ResourceStr.StartsWith("TCPIP") Then
            First = True
            '"TCPIP::IPアドレス::inst0[::INSTR]"
        End If

        ' "-" is accepted as a valid resource string.
        If ResourceStr.Trim() = "-" Then
            First = True
        End If

        If Not First Then ret = False
        Return ret
    End Function

    ''' <summary>
    ''' Converts the text and numeric settings to VISA serial attribute codes and sets them in
    ''' order. It stops at the first attribute that fails and returns that status, so later
    ''' attributes keep their previous values.
    ''' </summary>
    Public Function SetSerialParameter( _
                ByVal BaudRate As Integer, _
                ByVal DataBits As Integer, _
                ByVal StopBits As Double, _
                Optional ByVal Parity As String = "None", _
                Optional ByVal FlowControl As String = "None") As Integer

        ' Stop bits other than 1, 1.5 or 2 fall back to 10, the one-stop-bit code.
        Dim tmpStopBit As Integer = 10  'VI_ASRL_STOP_ONE
        Select Case StopBits
            Case 1
                tmpStopBit = 10     'VI_ASRL_STOP_ONE
            Case 1.5
                tmpStopBit = 15     'VI_ASRL_STOP_ONE5
            Case 2
                tmpStopBit = 20     'VI_ASRL_STOP_TWO
        End Select

        ' Parity text not in the list below, including empty text, leaves 0, which means no
        ' parity.
        Dim tmpParity As Integer = 0
        Select Case Parity.Trim().ToUpper()     'Case Sensitive Select Caseにすれば大文字小文字を区別
            Case "N", "NONE"
                tmpParity = 0       'VI_ASRL_PAR_NONE
            Case "O", "ODD"
                tmpParity = 1       'VI_ASRL_PAR_ODD
            Case "E", "EVEN"
                tmpParity = 2       'VI_ASRL_PAR_EVEN
            Case "M", "MARK"
                tmpParity = 3       'VI_ASRL_PAR_MARK
        End Select

        ' Only the listed spellings are recognised, in any case. Anything else sends 0, no flow
        ' control.
        Dim tmpFlowControl As Integer = 0
        Select Case FlowControl.Trim().ToUpper()
            Case "NONE"
                tmpFlowControl = 0  'VI_ASRL_FLOW_NONE
            Case "DTRDSR", "DTR-DSR"
                tmpFlowControl = 4  'VI_ASRL_FLOW_DTR_DSR
            Case "RTSCTS", "RTS-CTS"
                tmpFlowControl = 2  'VI_ASRL_FLOW_RTS_CTS
            Case "XONXOFF", "XON-XOFF"
                tmpFlowControl = 1  'VI_ASRL_FLOW_XON_XOFF
        End Select

        Dim status As Integer = 0

        ' Use the driver to set the serial attributes.
        If LiveModeValue Then
            If status = 0 Then status = viSetAttribute(VisaSessionValue, VI_ATTR_ASRL_BAUD, BaudRate)
            If status = 0 Then status = viSetAttribute(VisaSessionValue, VI_ATTR_ASRL_DATA_BITS, DataBits)
            If status = 0 Then status = viSetAttribute(VisaSessionValue, VI_ATTR_ASRL_STOP_BITS, tmpStopBit)
            If status = 0 Then status = viSetAttribute(VisaSessionValue, VI_ATTR_ASRL_PARITY, tmpParity)
            If status = 0 Then status = viSetAttribute(VisaSessionValue, VI_ATTR_ASRL_FLOW_CNTRL, tmpFlowControl)
        End If

        Return status
    End Function


    ''' <summary>
    ''' Pauses in 100 ms steps and pumps UI messages between steps. The Double bound is converted to
    ''' Integer by rounding to even: 0.25 s gives 2.5, which becomes 2 steps (200 ms), and anything
    ''' under 0.05 s gives no pause at all.
    ''' </summary>
    Public Sub Sleep(ByVal sec As Double)
        Logging.Write(String.Format("[{0}] Sleep {1}sec", ModelNameValue, sec), Logging.Level.Msg)
        For i As Integer = 1 To sec * 10
            Thread.Sleep(100)
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Runs at least one pass, so even ms 0 waits about 10 ms. Elapsed time is measured on the wall
    ''' clock, so the pause can run over ms by up to one 10 ms step plus the time DoEvents takes.
    ''' </summary>
    Public Sub Wait(ByVal ms As Integer)
        Dim tmpTime As DateTime = Now
        Dim spanTime As TimeSpan

        '毎回DoEventsを行うと処理が重くなります
        '指定する間隔にあわせて発生回数を調節した方がいいと思います
        Do
            Application.DoEvents()
            spanTime = Now.Subtract(tmpTime)
            Thread.Sleep(10)
        Loop While spanTime.TotalMilliseconds < ms

    End Sub


#Region "ライブラリー"

    Public Sub WriteLog(ByVal funcName As String, Optional ByVal info As String = Nothing, Optional ByVal LogLvl As Logging.Level = Logging.Level.Msg)
        ' In VB, comparing a String with Nothing treats Nothing as "", so an empty info also goes
        ' to the shorter format. Info longer than 100 characters is cut to 100 characters followed
        ' by "....".
        If info <> Nothing Then
            If info.Length > 100 Then info = info.Substring(0, 100) + "...."
            Logging.Write(String.Format("[{0}] {1}{2}", ModelNameValue, funcName, info), LogLvl)
        Else
            Logging.Write(String.Format("[{0}] {1}", ModelNameValue, funcName), LogLvl)
        End If
    End Sub

    ''' <summary>
    ''' Only negative codes are logged. Warnings and success variants, which are positive, pass
    ''' without a log line.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal funcName As String, ByVal RetCode As Integer)
        If (RetCode < 0) Then WriteLog(funcName, "Error = " & RetCode.ToString & ", " & ErrMsg(RetCode), Logging.Level.Errs)
    End Sub

    Public Sub LogError(ByVal Ex As Exception)
        Logging.LogError(Ex)
    End Sub

#End Region

#Region "セレンディピティ　ヘルパー関数(一部のドライバー)"
    'Readln()の時にLivemodeならrc=0, 以外なら"" aとreturn
    'UsbAwgにて使用中。
    Public Function ReadTrm2(ByRef ReadString As String, Optional ByVal TimeOutMs As Integer = 500) As Integer
        'ReadTrm2とReadript()の時間測定はタイムアウトだけ。ちゃんと測定
        '最後のterminator にて終了
        '二文字のTerminateStr = vbCrLf に対応
        Dim rc As Integer = 0

        ' Assembles the reply one byte per viRead call until the terminator arrives or TimeOutMs
        ' passes. The call supports two-character terminators such as CR LF. If the device is not
        ' live or not open, it returns "" with code 0.
        Dim return_string As String = ""

        If LiveMode And IsOpen Then
            Dim b(10) As Byte

            Dim read_count As Integer = 0
            Dim foundEOF As Boolean = False
            ' A one-character terminator is detected by comparing each byte and is never appended.
            ' Longer terminators are found by searching the string built so far.
            Dim bSingleTerm As Boolean = (TerminateStr.Length = 1)
            Dim startTime As DateTime = Now

            Try
                Do
                    ' Only b(0) is used. Each call can also block for up to the session's own VISA
                    ' timeout, so the whole call can last longer than TimeOutMs.
                    rc = viRead(VisaSessionValue, b, 1, read_count)  '１文字ずつ読む
                    Call WriteErrorLog("viRead", rc)

                    If rc >= 0 Then
                        If bSingleTerm Then
                            If Chr(b(0)) = TerminateStr Then
                                foundEOF = True
                            Else
                                return_string = return_string & Chr(b(0))
                            End If
                        Else
                            return_string = return_string & Chr(b(0))
                            If return_string.Contains(TerminateStr) Then
                                foundEOF = True
                                ' Replace removes every copy of the terminator from the collected
                                ' text, not just the final one.
                                return_string = return_string.Replace(TerminateStr, "")
                            End If
                        End If

                        'Terminatorのほうを採用
                        rc = 0
                    End If

                    ' Checked after every byte. Going past TimeOutMs ends the loop with
                    ' VI_ERROR_TMO, but the text collected so far is still returned.
                    If Now.Subtract(startTime).TotalMilliseconds > TimeOutMs Then
                        rc = VI_ERROR_TMO
                        Call WriteErrorLog("viRead", rc)
                    End If

                Loop While rc = VI_SUCCESS And Not foundEOF
            Catch ex As Exception
                Logging.LogError(ex)
            End Try
        End If

        ' Holds whatever was collected even when the loop ended on an error, a timeout or a caught
        ' exception.
        ReadString = return_string

        If rc = VI_SUCCESS Then Call WriteLog("<== ", return_string, Logging.Level.Msg)
        Return rc
    End Function

    Public Function ReadStr(ByRef ReadString As String, _
                Optional ByVal TimeOutMs As Integer = -1, _
                Optional ByRef len As Integer = 100) As Integer


        ' len sets the capacity of the StringBuilder passed to viScanf and the most characters read.
        Dim readBuf As System.Text.StringBuilder = New Text.StringBuilder(len + 1)

        ' This CR/LF pattern is used for any terminator other than LF, CR or CR LF.
        Dim sTerm As String = "%[^\r\n]" '分解対象の設定   ^は否定
        Select Case TerminateStrValue
            Case vbLf
                sTerm = "%[^\n]"    '改行文字まで読み込む
            Case vbCr
                sTerm = "%[^\r]"    'CRまで読み込む
            Case vbCrLf
                sTerm = "%[^\r\n]"  'CR/LFまで読み込む
        End Select
        ' The width is placed after the "%". With len 100 and an LF terminator, "%[^\n]" becomes
        ' "%100[^\n]", so at most 100 characters are read before the terminator.
        sTerm = "%" & len.ToString() & sTerm.Substring(1)

        Dim rc As Integer = 0
        If LiveMode And IsOpen Then
            ' The TimeOut property and the VISA session timeout are swapped only for this call and
            ' restored afterwards, even when an exception was caught.
            Dim pre_timeout As Integer = 0
            Dim pre_visa_timeout As Integer = 0
            If TimeOutMs > 0 Then
                pre_timeout = TimeOut
                TimeOut = TimeOutMs
                Call viGetAttribute(VisaSessionValue, VI_ATTR_TMO_VALUE, pre_visa_timeout)
                Call viSetAttribute(VisaSessionValue, VI_ATTR_TMO_VALUE, TimeOutMs)
            End If
            Try
                rc = viScanf(VisaSessionValue, sTerm, readBuf)
                Call WriteErrorLog("viRead", rc)
                If 0 <= rc Then
                    ' On error ReadString is not assigned, so the caller's variable keeps its
                    ' previous value.
                    ReadString = readBuf.ToString
                Else
                    Call WriteLog("<== ", ErrMsg(rc), Logging.Level.Errs)
                End If
                ' Discards the terminator left behind by the scan, along with any other unread
                ' data, so the next read starts fresh. It also discards anything waiting in the
                ' write buffer.
                BuffClear()

            Catch ex As Exception
                ' An exception is reported as -1, which WriteErrorLog and callers treat as an
                ' error.
                rc = -1
                Logging.LogError(ex)
            End Try
            If TimeOutMs > 0 Then
                TimeOut = pre_timeout
                Call viSetAttribute(VisaSessionValue, VI_ATTR_TMO_VALUE, pre_visa_timeout)
            End If
        End If
        If rc = VI_SUCCESS Then Call WriteLog("<== ", ReadString, Logging.Level.Msg)
        Return rc
    End Function

    ''' <summary>
    ''' Flushes both buffers of the current session in one viFlush call by combining the two discard
    ''' flags with Or. Unlike most I/O methods here, it does not test LiveMode.
    ''' </summary>
    Public Sub BuffClear()
        Const VI_WRITE_BUF_DISCARD As Integer = 16  'バッファを捨てる
        Const VI_READ_BUF_DISCARD As Integer = 4    '受信バッファを捨てる

        Call viFlush(VisaSessionValue, VI_WRITE_BUF_DISCARD Or VI_READ_BUF_DISCARD)
    End Sub

    'VISAのエラーコードからメッセージ文字列を返す関数
    Private Function ErrMsg(ByVal Ret As Integer) As String
        ' Returns the VISA constant name for a status code, used by WriteErrorLog and ReadStr. A
        ' code not listed below gives an empty string.
        Dim sMsg As String = ""
        Select Case Ret
            Case VI_ERROR_SYSTEM_ERROR
                sMsg = "VI_ERROR_SYSTEM_ERROR"
            Case VI_ERROR_INV_OBJECT
                sMsg = "VI_ERROR_INV_OBJECT"
            Case VI_ERROR_RSRC_LOCKED
                sMsg = "VI_ERROR_RSRC_LOCKED"
            Case VI_ERROR_INV_EXPR
                sMsg = "VI_ERROR_INV_EXPR"
            Case VI_ERROR_RSRC_NFOUND
                sMsg = "VI_ERROR_RSRC_NFOUND"
            Case VI_ERROR_INV_RSRC_NAME
                sMsg = "VI_ERROR_INV_RSRC_NAME"
            Case VI_ERROR_INV_ACC_MODE
                sMsg = "VI_ERROR_INV_ACC_MODE"
            Case VI_ERROR_TMO
                sMsg = "VI_ERROR_TMO"
            Case VI_ERROR_CLOSING_FAILED
                sMsg = "VI_ERROR_CLOSING_FAILED"
            Case VI_ERROR_INV_DEGREE
                sMsg = "VI_ERROR_INV_DEGREE"
            Case VI_ERROR_INV_JOB_ID
                sMsg = "VI_ERROR_INV_JOB_ID"
            Case VI_ERROR_NSUP_ATTR
                sMsg = "VI_ERROR_NSUP_ATTR"
            Case VI_ERROR_NSUP_ATTR_STATE
                sMsg = "VI_ERROR_NSUP_ATTR_STATE"
            Case VI_ERROR_ATTR_READONLY
                sMsg = "VI_ERROR_ATTR_READONLY"
            Case VI_ERROR_INV_LOCK_TYPE
                sMsg = "VI_ERROR_INV_LOCK_TYPE"
            Case VI_ERROR_INV_ACCESS_KEY
                sMsg = "VI_ERROR_INV_ACCESS_KEY"
            Case VI_ERROR_INV_EVENT
                sMsg = "VI_ERROR_INV_EVENT"
            Case VI_ERROR_INV_MECH
                sMsg = "VI_ERROR_INV_MECH"
            Case VI_ERROR_HNDLR_NINSTALLED
                sMsg = "VI_ERROR_HNDLR_NINSTALLED"
            Case VI_ERROR_INV_HNDLR_REF
                sMsg = "VI_ERROR_INV_HNDLR_REF"
            Case VI_ERROR_INV_CONTEXT
                sMsg = "VI_ERROR_INV_CONTEXT"
            Case VI_ERROR_NENABLED
                sMsg = "VI_ERROR_NENABLED"
            Case VI_ERROR_ABORT
                sMsg = "VI_ERROR_ABORT"
            Case VI_ERROR_RAW_WR_PROT_VIOL
                sMsg = "VI_ERROR_RAW_WR_PROT_VIOL"
            Case VI_ERROR_RAW_RD_PROT_VIOL
                sMsg = "VI_ERROR_RAW_RD_PROT_VIOL"
            Case VI_ERROR_OUTP_PROT_VIOL
                sMsg = "VI_ERROR_OUTP_PROT_VIOL"
            Case VI_ERROR_INP_PROT_VIOL
                sMsg = "VI_ERROR_INP_PROT_VIOL"
            Case VI_ERROR_BERR
                sMsg = "VI_ERROR_BERR"
            Case VI_ERROR_IN_PROGRESS
                sMsg = "VI_ERROR_IN_PROGRESS"
            Case VI_ERROR_INV_SETUP
                sMsg = "VI_ERROR_INV_SETUP"
            Case VI_ERROR_QUEUE_ERROR
                sMsg = "VI_ERROR_QUEUE_ERROR"
            Case VI_ERROR_ALLOC
                sMsg = "VI_ERROR_ALLOC"
            Case VI_ERROR_INV_MASK
                sMsg = "VI_ERROR_INV_MASK"
            Case VI_ERROR_IO
                sMsg = "VI_ERROR_IO"
            Case VI_ERROR_INV_FMT
                sMsg = "VI_ERROR_INV_FMT"
            Case VI_ERROR_NSUP_FMT
                sMsg = "VI_ERROR_NSUP_FMT"
            Case VI_ERROR_LINE_IN_USE
                sMsg = "VI_ERROR_LINE_IN_USE"
            Case VI_ERROR_NSUP_MODE
                sMsg = "VI_ERROR_NSUP_MODE"
            Case VI_ERROR_SRQ_NOCCURRED
                sMsg = "VI_ERROR_SRQ_NOCCURRED"
            Case VI_ERROR_INV_SPACE
                sMsg = "VI_ERROR_INV_SPACE"
            Case VI_ERROR_INV_OFFSET
                sMsg = "VI_ERROR_INV_OFFSET"
            Case VI_ERROR_INV_WIDTH
                sMsg = "VI_ERROR_INV_WIDTH"
            Case VI_ERROR_NSUP_OFFSET
                sMsg = "VI_ERROR_NSUP_OFFSET"
            Case VI_ERROR_NSUP_VAR_WIDTH
                sMsg = "VI_ERROR_NSUP_VAR_WIDTH"
            Case VI_ERROR_WINDOW_NMAPPED
                sMsg = "VI_ERROR_WINDOW_NMAPPED"
            Case VI_ERROR_RESP_PENDING
                sMsg = "VI_ERROR_RESP_PENDING"
            Case VI_ERROR_NLISTENERS
                sMsg = "VI_ERROR_NLISTENERS"
            Case VI_ERROR_NCIC
                sMsg = "VI_ERROR_NCIC"
            Case VI_ERROR_NSYS_CNTLR
                sMsg = "VI_ERROR_NSYS_CNTLR"
            Case VI_ERROR_NSUP_OPER
                sMsg = "VI_ERROR_NSUP_OPER"
            Case VI_ERROR_INTR_PENDING
                sMsg = "VI_ERROR_INTR_PENDING"
            Case VI_ERROR_ASRL_PARITY
                sMsg = "VI_ERROR_ASRL_PARITY"
            Case VI_ERROR_ASRL_FRAMING
                sMsg = "VI_ERROR_ASRL_FRAMING"
            Case VI_ERROR_ASRL_OVERRUN
                sMsg = "VI_ERROR_ASRL_OVERRUN"
            Case VI_ERROR_TRIG_NMAPPED
                sMsg = "VI_ERROR_TRIG_NMAPPED"
            Case VI_ERROR_NSUP_ALIGN_OFFSET
                sMsg = "VI_ERROR_NSUP_ALIGN_OFFSET"
            Case VI_ERROR_USER_BUF
                sMsg = "VI_ERROR_USER_BUF"
            Case VI_ERROR_RSRC_BUSY
                sMsg = "VI_ERROR_RSRC_BUSY"
            Case VI_ERROR_NSUP_WIDTH
                sMsg = "VI_ERROR_NSUP_WIDTH"
            Case VI_ERROR_INV_PARAMETER
                sMsg = "VI_ERROR_INV_PARAMETER"
            Case VI_ERROR_INV_PROT
                sMsg = "VI_ERROR_INV_PROT"
            Case VI_ERROR_INV_SIZE
                sMsg = "VI_ERROR_INV_SIZE"
            Case VI_ERROR_WINDOW_MAPPED
                sMsg = "VI_ERROR_WINDOW_MAPPED"
            Case VI_ERROR_NIMPL_OPER
                sMsg = "VI_ERROR_NIMPL_OPER"
            Case VI_ERROR_INV_LENGTH
                sMsg = "VI_ERROR_INV_LENGTH"
            Case VI_ERROR_INV_MODE
                sMsg = "VI_ERROR_INV_MODE"
            Case VI_ERROR_SESN_NLOCKED
                sMsg = "VI_ERROR_SESN_NLOCKED"
            Case VI_ERROR_MEM_NSHARED
                sMsg = "VI_ERROR_MEM_NSHARED"
            Case VI_ERROR_LIBRARY_NFOUND
                sMsg = "VI_ERROR_LIBRARY_NFOUND"
            Case VI_ERROR_NSUP_INTR
                sMsg = "VI_ERROR_NSUP_INTR"
            Case VI_ERROR_INV_LINE
                sMsg = "VI_ERROR_INV_LINE"
            Case VI_ERROR_FILE_ACCESS
                sMsg = "VI_ERROR_FILE_ACCESS"
            Case VI_ERROR_FILE_IO
                sMsg = "VI_ERROR_FILE_IO"
            Case VI_ERROR_NSUP_LINE
                sMsg = "VI_ERROR_NSUP_LINE"
            Case VI_ERROR_NSUP_MECH
                sMsg = "VI_ERROR_NSUP_MECH"
            Case VI_ERROR_INTF_NUM_NCONFIG
                sMsg = "VI_ERROR_INTF_NUM_NCONFIG"
            Case VI_ERROR_CONN_LOST
                sMsg = "VI_ERROR_CONN_LOST"
            Case VI_WARN_QUEUE_OVERFLOW
                sMsg = "VI_WARN_QUEUE_OVERFLOW"
            Case VI_WARN_CONFIG_NLOADED
                sMsg = "VI_WARN_CONFIG_NLOADED"
            Case VI_WARN_NULL_OBJECT
                sMsg = "VI_WARN_NULL_OBJECT"
            Case VI_WARN_NSUP_ATTR_STATE
                sMsg = "VI_WARN_NSUP_ATTR_STATE"
            Case VI_WARN_UNKNOWN_STATUS
                sMsg = "VI_WARN_UNKNOWN_STATUS"
            Case VI_WARN_NSUP_BUF
                sMsg = "VI_WARN_NSUP_BUF"
            Case VI_WARN_EXT_FUNC_NIMPL
                sMsg = "VI_WARN_EXT_FUNC_NIMPL"
            Case VI_SUCCESS_EVENT_EN
                sMsg = "VI_SUCCESS_EVENT_EN"
            Case VI_SUCCESS_EVENT_DIS
                sMsg = "VI_SUCCESS_EVENT_DIS"
            Case VI_SUCCESS_QUEUE_EMPTY
                sMsg = "VI_SUCCESS_QUEUE_EMPTY"
            Case VI_SUCCESS_TERM_CHAR
                sMsg = "VI_SUCCESS_TERM_CHAR"
            Case VI_SUCCESS_MAX_CNT
                sMsg = "VI_SUCCESS_MAX_CNT"
            Case VI_SUCCESS_DEV_NPRESENT
                sMsg = "VI_SUCCESS_DEV_NPRESENT"
            Case VI_SUCCESS_TRIG_MAPPED
                sMsg = "VI_SUCCESS_TRIG_MAPPED"
            Case VI_SUCCESS_QUEUE_NEMPTY
                sMsg = "VI_SUCCESS_QUEUE_NEMPTY"
            Case VI_SUCCESS_NCHAIN
                sMsg = "VI_SUCCESS_NCHAIN"
            Case VI_SUCCESS_NESTED_SHARED
                sMsg = "VI_SUCCESS_NESTED_SHARED"
            Case VI_SUCCESS_NESTED_EXCLUSIVE
                sMsg = "VI_SUCCESS_NESTED_EXCLUSIVE"
            Case VI_SUCCESS_SYNC
                sMsg = "VI_SUCCESS_SYNC"
            Case VI_SUCCESS
                sMsg = "VI_SUCCESS"
        End Select
        Return sMsg
    End Function

#End Region

End Class
End Namespace
