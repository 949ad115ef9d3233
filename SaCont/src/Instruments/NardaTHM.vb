' Adapts a three-axis magnetic field probe to the spectrum-analyzer plugin interface, so the host
' can drive it through the same Open, Initialize, Setup, Sweep, CheckSweepComplete and GetTrace
' sequence it uses for analyzers. Open connects over VISA and, in live mode, queries the identity
' and supported ranges, which feed the DefParam strings describing the user-editable settings.
' Setup sends those settings as SCPI commands. ReadParams reads them back and caches the timer
' period and block size, and those cached values size the sweep timeout and every data fetch.
' GetTrace fetches X, Y and Z as scaled integers and returns the field magnitude followed by the
' three axes. All traffic through SendCmd returns success without any I/O when live mode is off.
Imports System.Threading
Imports Plugin
Imports Plugin.Driver
Imports Plugin.Common

Namespace Instruments

Public Class NardaTHM
    Inherits InstDriver
    Implements ISpectrumAnalyzer

    ''' <summary>
    ''' Working copy of the parameters: SetDefparam fills it in Open, SetDefaults() resets it, and
    ''' Setup overwrites it with CopyFrom.
    ''' </summary>
    Private InstParams As New SaParameter
    ''' <summary>
    ''' The probe offers no RBW, VBW, detector or preamp choices, so the matching interface
    ''' properties return these empty arrays.
    ''' </summary>
    Private ReadOnly RbwItemsHzValue() As Long = {}
    Private ReadOnly VbwItemsHzValue() As Long = {}
    Private ReadOnly DetectorItemsValue() As SaParameter.DetectorType = {}
    Private ReadOnly PreampItemsValue() As String = {}

    Private ReadOnly ModelNameArray() As String = {"Narda THM1176"}

    ''' <summary>
    ''' Last unit applied by Setup or read back by ReadParams, normally "T" or "GAUS".
    ''' </summary>
    Private MeasUnit As String = "T"
    ''' <summary>
    ''' Default used offline; GetIDN replaces it with the second field of the *IDN? reply. It
    ''' selects the integer scale factor in GetData and is shown in the Model entry of DefParam.
    ''' </summary>
    Private IdnModel As String = "THM1176-LF"
    ''' <summary>
    ''' Choices appended to the Range combo box; GetIDN rebuilds it as AUTO plus one entry per range
    ''' the instrument reports.
    ''' </summary>
    Private RangeList As String = "AUTO,0.008 T"  '以上のような文字列のリスト
    Private ReadOnly ErrChk As Boolean = False
    ''' <summary>
    ''' Timer period in the instrument's own units as parsed by ReadParams; Sweep multiplies it by
    ''' BlockN to predict the measurement time.
    ''' </summary>
    Private TimerVal As Double
    ''' <summary>
    ''' Samples per block, set only by ReadParams in live mode; it stays 0 until then, and GetData
    ''' and GetTrace size their arrays from it.
    ''' </summary>
    Private BlockN As Integer
    Public Property IsAbort() As Boolean Implements ISpectrumAnalyzer.IsAbort

#Region "Parameter Definition"
    Public ReadOnly Property DefParam As String() Implements ISpectrumAnalyzer.DefParam
        Get
            ' After the name and a flag, each entry gives a control kind (L, CB or N), a label,
            ' the default value, then either the combo choices or minimum, maximum and step. Setup
            ' and ReadParams match entries by these exact names.
            Dim Param(6) As String
            Param(0) = "Model, 1,L,, " & IdnModel
            ' The string is built each time the property is read, so after GetIDN the choices
            ' reflect the connected instrument.
            Param(1) = "Range, 1,CB,, AUTO, " & RangeList
            Param(2) = "Unit, 1,CB,, T, T,GAUS"
            Param(3) = "Trigger, 1,CB,, Timer, TIMER,IMMEDIATE"
            Param(4) = "Timer Period, 1, N, ms (0.2～2000), 10, 0.2,2000,0.1"
            Param(5) = "Block Size, 1, N, . (1～4096), 10, 1,4096,1"
            Param(6) = "Average, 1, N, . (1～100), 1, 1,100,1"
            Return Param
        End Get
    End Property
#End Region

    Public ReadOnly Property DcCoupl As Boolean Implements ISpectrumAnalyzer.DcCoupl
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property LiveMode As Boolean Implements ISpectrumAnalyzer.LiveMode
        Get
            Return MyBase.LiveMode
        End Get
    End Property

    Public ReadOnly Property ModelName As String Implements ISpectrumAnalyzer.ModelName
        Get
            Return MyBase.ModelName
        End Get
    End Property

    Public ReadOnly Property VisaResource As String Implements ISpectrumAnalyzer.VisaResource
        Get
            Return MyBase.VisaResourceStr
        End Get
    End Property

    Public ReadOnly Property ModelCount As Integer Implements ISpectrumAnalyzer.ModelCount
        Get
            Return ModelNameArray.Length
        End Get
    End Property

    Public ReadOnly Property ModelNameList(index As Integer) As String Implements ISpectrumAnalyzer.ModelNameList
        Get
            Dim Ret As String = ""
            ' An out-of-range index yields an empty string instead of an exception.
            If index >= 0 And index < ModelNameArray.Length Then
                Ret = ModelNameArray(index)
            End If
            Return Ret
        End Get
    End Property

    Public ReadOnly Property RbwItemsHz As Long() Implements ISpectrumAnalyzer.RbwItemsHz
        Get
            Return RbwItemsHzValue
        End Get
    End Property

    Public ReadOnly Property VbwItemsHz As Long() Implements ISpectrumAnalyzer.VbwItemsHz
        Get
            Return VbwItemsHzValue
        End Get
    End Property

    Public ReadOnly Property DetectorItems As SaParameter.DetectorType() Implements ISpectrumAnalyzer.DetectorItems
        Get
            Return DetectorItemsValue
        End Get
    End Property

    Public ReadOnly Property PreampItems As String() Implements ISpectrumAnalyzer.PreampItems
        Get
            Return PreampItemsValue
        End Get
    End Property

    ''' <summary>
    ''' Instance open method
    ''' </summary>
    Public Shadows Function Open(Model As String, VisaResource As String, Live As Boolean,
                                 Log As Logging.Level) As Integer Implements ISpectrumAnalyzer.Open
        ' Stored on the base before connecting so SendCmd, called from GetIDN, already sees the
        ' live flag.
        MyBase.ModelName = Model
        MyBase.LiveMode = Live
        LogLevel = Log

        Dim Ret As Integer

        Try
            Ret = MyBase.Open(VisaResource)
            ' LF terminator, 500 ms timeout and EOI are set once here and govern all later reads
            ' and writes.
            TerminateStr = vbLf
            TimeOut = 500
            SendEoi = True
            If Live AndAlso Ret = VisaNS.VI_SUCCESS Then
                GetIDN()
            End If
            ' Runs even offline, so the parameter table exists without an instrument; any
            ' exception turns the result into -1.
            InstParams.SetDefparam(DefParam, True)
        Catch ex As Exception
            LogError(ex)
            Ret = -1
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Driver close method
    ''' </summary>
    Public Shadows Function Close() As Integer Implements ISpectrumAnalyzer.Close
        Return MyBase.Close()
    End Function

    Public Function GoToLocal() As Integer Implements ISpectrumAnalyzer.GoToLocal
        ' Sends nothing; it only restores the 500 ms timeout that Sweep may have lengthened.
        TimeOut = 500
        Return VisaNS.VI_SUCCESS
    End Function

    Public Function Initialize() As Integer Implements ISpectrumAnalyzer.Initialize
        Dim ErrMsg As String = ""
        Clear()
        Dim Ret As Integer

        ' The chain stops at the first failing command and returns its code; the closing *OPC?
        ' reply is read so the call waits for the reset sequence to finish or time out.
        Ret = SendCmd(":Abort")
        If Ret = VisaNS.VI_SUCCESS Then
            Ret = SendCmd("*RST")
        End If
        If Ret = VisaNS.VI_SUCCESS Then
            Ret = SendCmd(":CAL:STAT ON")
        End If
        If Ret = VisaNS.VI_SUCCESS Then
            Ret = SendCmd(":SENS:AUTO ON")
        End If
        If Ret = VisaNS.VI_SUCCESS Then
            Ret = SendCmd("INIT:CONT OFF")
        End If
        If Ret = VisaNS.VI_SUCCESS Then
            Ret = SendCmd("*OPC?", ErrMsg)
        End If
        Return Ret
    End Function

    Public Function SetDefaults(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.SetDefaults
        ' A single trace point and a nominal 1 to 2 Hz span satisfy the analyzer interface, which
        ' has no frequency axis here; every DefParamVal is reset to its DefValue.
        Param.NRAAntType = ""
        Param.TracePoints = 1
        Param.FreqStartHz = 1
        Param.FreqStopHz = 2
        For n As Integer = 0 To Param.DefParam.Length - 1
            Param.DefParamVal(n) = Param.DefParam(n).DefValue
        Next
        Return VisaNS.VI_SUCCESS
    End Function

    Public Function SetDefaults() As Integer Implements ISpectrumAnalyzer.SetDefaults
        SetDefaults(InstParams)
        Return VisaNS.VI_SUCCESS
    End Function

    Public Function Setup(Param As SaParameter) As Integer Implements ISpectrumAnalyzer.Setup

        Dim Ret As Integer = VisaNS.VI_SUCCESS
        ' Each command is sent only while Ret still holds success.
        InstParams.CopyFrom(Param)
        For n As Integer = 0 To Param.DefParam.Length - 1
            Select Case Param.DefParam(n).Name
                Case "Range"
                    Dim RangeStr As String = Param.DefParamVal(n)
                    ' Any value containing "AUT" selects autorange; otherwise the text is sent
                    ' verbatim, e.g. "0.008 T" becomes ":SENSe:RANGe 0.008 T".
                    If RangeStr.Contains("AUT") Then
                        If Ret = VisaNS.VI_SUCCESS Then
                            SendCmd(":SENSe:RANGe:AUTO ON")
                        End If
                    Else
                        If Ret = VisaNS.VI_SUCCESS Then
                            SendCmd(":SENSe:RANGe " & RangeStr)
                        End If
                    End If

                Case "Unit"
                    MeasUnit = Param.DefParamVal(n)
                    ' A value other than T or GAUS is kept in MeasUnit but sends no command.
                    Select Case MeasUnit
                        Case "T"
                            If Ret = VisaNS.VI_SUCCESS Then
                                SendCmd(":UNIT T")
                            End If
                        Case "GAUS"
                            If Ret = VisaNS.VI_SUCCESS Then
                                SendCmd(":UNIT GAUSs")
                            End If
                        Case Else
                    End Select

                Case "Trigger"
                    Dim Temp As String = Param.DefParamVal(n)
                    If Ret = VisaNS.VI_SUCCESS Then
                        SendCmd(":TRIGger:SOURce " & Temp)
                    End If
                    ' After choosing the TIMER source, continuous initiation is turned off,
                    ' matching the single :INIT:IMM start used by Sweep.
                    If Temp = "TIMER" AndAlso Ret = VisaNS.VI_SUCCESS Then
                        Ret = SendCmd(":INIT:CONT OFF")
                    End If

                Case "Timer Period"
                    If Ret = VisaNS.VI_SUCCESS Then
                        ' The value is in milliseconds with the MS suffix appended, e.g. "10"
                        ' becomes ":TRIGger:TIMer 10MS".
                        SendCmd(":TRIGger:TIMer " & Param.DefParamVal(n) & "MS")
                    End If

                Case "Block Size"
                    If Ret = VisaNS.VI_SUCCESS Then
                        SendCmd(":TRIGger:COUNt " & Param.DefParamVal(n))
                    End If

                Case "Average"
                    If Ret = VisaNS.VI_SUCCESS Then
                        SendCmd(":CALCulate:AVERage:COUNt " & Param.DefParamVal(n))
                    End If
                Case Else
            End Select
        Next
        If Ret = VisaNS.VI_SUCCESS Then
            ' Integer transfer format is what GetData expects when it reads raw counts and scales
            ' them.
            Ret = SendCmd(":FORM:DATA INT;:CAL:STAT ON")
        End If

        Return Ret
    End Function


    Public Function ReadParams(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.ReadParams
        Dim Ret As Integer = VisaNS.VI_SUCCESS
        Dim ReadData As String = ""
        ' Offline, Param is left unchanged and TimerVal and BlockN keep their previous values.
        If LiveMode = False Then
            Return Ret
        End If

        ' Any failed query exits the loop, leaving later entries unchanged and returning that
        ' error code.
        For n As Integer = 0 To Param.DefParam.Length - 1
            Select Case Param.DefParam(n).Name
                Case "Range"
                    If Ret = VisaNS.VI_SUCCESS Then
                        Ret = SendCmd(":SENSe:RANGe:AUTO?", ReadData)
                    End If
                    If Ret <> VisaNS.VI_SUCCESS Then Exit For
                    ' An autorange reply of ON or 1 is shown as "AUTO"; otherwise the fixed range
                    ' is queried.
                    If ReadData.Trim = "ON" OrElse ReadData.Trim = "1" Then
                        Param.DefParamVal(n) = "AUTO"
                    Else
                        If Ret = VisaNS.VI_SUCCESS Then
                            Ret = SendCmd(":SENSe:RANGe?", ReadData)
                        End If
                        If Ret <> VisaNS.VI_SUCCESS Then Exit For
                        Dim DotNum As Double
                        ' Drops the reply's last character, parses the rest and appends " T", so a
                        ' reply of "0.1T" is stored as "0.1 T".
                        DotNum = CDbl(ReadData.Substring(0, ReadData.Length - 1))
                        Param.DefParamVal(n) = DotNum.ToString & " T"
                    End If

                Case "Unit"
                    If Ret = VisaNS.VI_SUCCESS Then
                        Ret = SendCmd(":UNIT?", ReadData)
                    End If
                    If Ret <> VisaNS.VI_SUCCESS Then Exit For
                    ' Maps the instrument's spelling to the combo names; any other reply is stored
                    ' as returned.
                    Select Case ReadData.Trim.ToUpper
                        Case "T"
                            ReadData = "T"
                        Case "GAUSS"
                            ReadData = "GAUS"
                    End Select
                    Param.DefParamVal(n) = ReadData
                    MeasUnit = ReadData

                Case "Trigger"
                    If Ret = VisaNS.VI_SUCCESS Then
                        Ret = SendCmd(":TRIGger:SOURce?", ReadData)
                    End If
                    If Ret <> VisaNS.VI_SUCCESS Then Exit For
                    Param.DefParamVal(n) = ReadData

                Case "Timer Period"
                    If Ret = VisaNS.VI_SUCCESS Then
                        Ret = SendCmd(":TRIGger:TIMer?", ReadData)
                    End If
                    If Ret <> VisaNS.VI_SUCCESS Then Exit For
                    ' Drops the last character and parses the number; e.g. a reply of "0.01S"
                    ' shows as "10" in the ms field and sets TimerVal to 0.01.
                    Dim DBL = CDbl(ReadData.Substring(0, ReadData.Length - 1))
                    Param.DefParamVal(n) = (DBL * 1000).ToString
                    TimerVal = DBL

                Case "Block Size"
                    If Ret = VisaNS.VI_SUCCESS Then
                        Ret = SendCmd(":TRIGger:COUNt?", ReadData)
                    End If
                    If Ret <> VisaNS.VI_SUCCESS Then Exit For
                    Param.DefParamVal(n) = ReadData
                    ' The block size read here decides how many samples Sweep waits for and
                    ' GetData fetches.
                    BlockN = CInt(ReadData)

                Case "Average"
                    If Ret = VisaNS.VI_SUCCESS Then
                        Ret = SendCmd(":CALCulate:AVERage:COUNt?", ReadData)
                    End If
                    If Ret <> VisaNS.VI_SUCCESS Then Exit For
                    Param.DefParamVal(n) = ReadData

                Case Else

            End Select
        Next

        Return Ret
    End Function


    ' 測定開始
    Private Opc As Boolean = False
    Private Ts As Date  '測定完了予測時間
    Public Function Sweep(Optional Mode As SaParameter.TraceModeType = 0, Optional SweepCount As Integer = 1) As Integer _
                        Implements ISpectrumAnalyzer.Sweep
        Opc = False
        ' Example: TimerVal 0.01 and BlockN 10 put Ts 0.1 s ahead and keep the timeout at Max(500,
        ' 100) = 500 ms; 2 and 4096 give an 8192 s wait and an 8,192,000 ms timeout.
        Ts = Now.AddSeconds(TimerVal * BlockN)
        TimeOut = CInt(Math.Max(500, TimerVal * BlockN * 1000))
        ' Mode and SweepCount do not affect the command sent.
        Return SendCmd(":INIT:IMM")
    End Function

    ' Sweep完了 true –> 完了
    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer _
                    Implements ISpectrumAnalyzer.CheckSweepComplete
        Dim ReadData As String = ""
        Dim Ret As Integer = VisaNS.VI_SUCCESS
        '実際の測定時間＋α経過しなければ測定完了にしない
        '完了していない場合は GPIBコマンドは実行しない
        If (Now.Subtract(Ts).TotalMilliseconds) > 0 Then
            ' Once Opc is set it stays true until the next Sweep; offline it becomes true as soon
            ' as Ts has passed, and a live reply without "1" leaves Complete false so the caller
            ' polls again.
            Ret = SendCmd("*OPC?", ReadData)
            If ReadData.Contains("1") OrElse Not LiveMode Then
                Opc = True
            End If
        End If

        Complete = Opc
        Return Ret
    End Function


    ' Trace data read
    Public Function GetTrace(ByRef Trace As Double(), Optional ByVal Offset As Double = 0.0,
                             Optional traceNum As Integer = 1) As Integer Implements ISpectrumAnalyzer.GetTrace
        Dim Ret As Integer = -1

        ' Each axis must return exactly BlockN values; otherwise -1 is returned and Trace is left
        ' untouched.
        Dim XD As Double() = GetData("X")
        If XD Is Nothing OrElse XD.Length <> BlockN Then Return Ret
        Dim YD As Double() = GetData("Y")
        If YD Is Nothing OrElse YD.Length <> BlockN Then Return Ret
        Dim ZD As Double() = GetData("Z")
        If ZD Is Nothing OrElse ZD.Length <> BlockN Then Return Ret
        Dim XYZA As Double() = CalcXYZ(XD, YD, ZD)

        ' Layout for N = BlockN: magnitude in [0, N), X in [N, 2N), Y in [2N, 3N), Z in [3N, 4N);
        ' for N = 10 the array has 40 elements with X at 10 to 19. Offset and traceNum do not
        ' affect the result.
        ReDim Trace(BlockN * 4 - 1)
        Array.ConstrainedCopy(XYZA, 0, Trace, 0, BlockN)
        Array.ConstrainedCopy(XD, 0, Trace, BlockN, BlockN)
        Array.ConstrainedCopy(YD, 0, Trace, BlockN * 2, BlockN)
        Array.ConstrainedCopy(ZD, 0, Trace, BlockN * 3, BlockN)
        Ret = 0

        Return Ret
    End Function

    Private Function CalcXYZ(XD As Double(), YD As Double(), ZD As Double()) As Double()
        ' Per-sample vector magnitude, e.g. components 3, 4 and 0 give 5.
        Dim Ret(BlockN - 1) As Double
        For n As Integer = 0 To BlockN - 1
            Ret(n) = System.Math.Sqrt(XD(n) ^ 2 + YD(n) ^ 2 + ZD(n) ^ 2)
        Next
        Return Ret
    End Function

    Public Function Alignment(State As Boolean) As Integer Implements ISpectrumAnalyzer.Alignment
        Return VisaNS.VI_SUCCESS
    End Function

    Public Function SetContinuousSweep() As Integer Implements ISpectrumAnalyzer.SetContinuousSweep
        ' Turns continuous initiation on; SetSingleSweep below turns it off again.
        Dim Set_Cmd As String = ":INIT:CONT ON"
        Return SendCmd(Set_Cmd)
    End Function

    Public Function SetSingleSweep() As Integer Implements ISpectrumAnalyzer.SetSingleSweep
        Dim Set_Cmd As String = ":INIT:CONT OFF"
        Return SendCmd(Set_Cmd)
    End Function

    ''' <summary>
    ''' Passes a raw command through SendCmd; SendRecive also reads the reply into Rd.
    ''' </summary>
    Public Function Send(Sd As String) As Integer Implements ISpectrumAnalyzer.Send
        Dim Set_Cmd As String = Sd
        Return SendCmd(Set_Cmd)
    End Function

    Public Function SendRecive(Sd As String, ByRef Rd As String) As Integer Implements ISpectrumAnalyzer.SendRecive
        Return SendCmd(Sd, Rd)
    End Function

    Public Function QueryError(ErrMsg As String) As Integer Implements ISpectrumAnalyzer.QueryError
        Dim ErrCode As Integer = 0
        Dim Ret As Integer

        ' Writes and reads directly instead of through SendCmd, so it reaches the instrument even
        ' offline; the code is the text before the first comma, e.g. "0,No error" gives 0, and 0
        ' is returned if the write or read fails.
        Ret = Write("SYST:ERR?")
        If Ret = VisaNS.VI_SUCCESS Then
            Ret = Read(ErrMsg, 256)
        End If
        If Ret = VisaNS.VI_SUCCESS Then
            ErrCode = CInt(ErrMsg.Split(","c)(0))
        End If
        Return ErrCode
    End Function

    Public Function MultiFunction(func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer _
        Implements ISpectrumAnalyzer.MultiFunction
        Return VisaNS.VI_SUCCESS
    End Function

#Region "Private Function"

    Private Sub GetIDN()
        Dim ReadData As String = ""
        ' Clears the interface and aborts any running acquisition before querying identity.
        Clear()
        SendCmd(":Abort")
        If SendCmd("*IDN?", ReadData) = VisaNS.VI_SUCCESS Then
            Dim Items() As String = ReadData.Split(","c)
            IdnModel = Items(1).Trim
        End If
        ' RangeList is reset to AUTO even when this query fails; each reply item's number, taken
        ' before the first space, is formatted by UnitEx.AddSubUnitWs and suffixed with T.
        Dim Ret As Integer = SendCmd(":SENS:ALL?", ReadData)
        RangeList = "AUTO"
        If Ret = VisaNS.VI_SUCCESS Then
            Dim Items() As String = ReadData.Split(","c)
            For n As Integer = 0 To Items.Length - 1
                Dim x As Double = CDbl(Items(n).Split(" "c)(0))
                RangeList &= "," & UnitEx.AddSubUnitWs(x, "") & "T"
            Next
        End If
        SendCmd(":UNIT:ALL?", ReadData)
    End Sub

    ' Data read
    Private Function GetData(Axis As String) As Double()
        BuffClear()
        Dim Ret As Integer
        Dim ReadCount As Integer = 5

        ' For BlockN 10 this sends ":FETC:ARR:X? 10,5".
        Ret = SendCmd(":FETC:ARR:" & Axis & "? " & BlockN.ToString & "," & ReadCount.ToString)
        If Ret <> VisaNS.VI_SUCCESS Then
            Return Nothing
        End If
        ' Read fills BlockN integer counts. The scale factor is chosen from IdnModel: 1e-7 for the
        ' default model string, 1e-9 for the other listed model and 1e-6 for any other, so 12345
        ' counts on the default model give 0.0012345.
        Dim Buff(BlockN - 1) As Integer
        Dim ad As Double
        Dim outb() As Double

        Ret = Read(Buff, 0)
        If Ret <> VisaNS.VI_SUCCESS Then
            Return Nothing
        End If
        ad = 1.0
        Select Case IdnModel
            Case "THM1176-LF"
                ad = 1 * 10 ^ -7
            Case "THM1186"
                ad = 1 * 10 ^ -9
            Case Else
                ad = 1 * 10 ^ -6
        End Select
        Dim f As Func(Of Integer, Double) = Function(id As Integer)
                                                Return id * ad
                                            End Function
        outb = New Double(-1) {}
        ' ConvertAll returns a new Double array of the same length as Buff, each element scaled by
        ' ad.
        outb = Array.ConvertAll(Buff, New Converter(Of Integer, Double)(AddressOf f.Invoke))
        Return outb
    End Function


    'Send command
    'ReadCount 0   応答をすべて読み込む
    'ReadDat Nothing 応答を読み込まない
    'return VisaNS.VI_SUCCESS 正常
    Private Function SendCmd(Cmd As String, Optional ByRef ReadDat As String = Nothing, Optional ReadCount As Integer = 0) As Integer
        Dim ReadData As String = ""
        ' Offline, no I/O takes place and ReadDat keeps its previous value.
        If LiveMode = False Then Return VisaNS.VI_SUCCESS
        Dim Ret As Integer

        Try
            ' A write exception is logged, shown in a message box and reported as -1.
            Ret = Write(Cmd)
        Catch ex As Exception
            LogError(ex)
            MsgBox("Send Error: " & ex.Message)
            Return -1
        End Try

        '必要に応じてコマンドエラーをチェックする
        If ErrChk AndAlso Not Cmd.Contains("?") Then
            SendCmd(":SYST:ERR?", "")
        End If

        '応答は必要ないときは読み込まない
        '必要ならば指定されたサイズ分だけ読み込む
        If Not IsNothing(ReadDat) Then
            Try
                ' Callers request a reply by passing "" rather than Nothing; ReadDat is updated
                ' only when the read succeeds.
                Ret = Read(ReadData, ReadCount)
                If Ret = VisaNS.VI_SUCCESS Then
                    ReadDat = ReadData
                End If
            Catch ex As Exception
                LogError(ex)
                MsgBox("Read Error: " & ex.Message)
                Return -1
            End Try
        End If
        Return Ret
    End Function

#End Region

End Class

End Namespace
