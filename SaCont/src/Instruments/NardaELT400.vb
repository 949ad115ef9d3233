' Drives a single-reading field meter over a serial VISA link, presenting it through the
' spectrum-analyzer interface the host program uses. Open sets up the port and loads the parameter
' table from DefParam into InstParams, and in live mode it runs a few identity and status queries.
' Setup sends the MODE, DETECT, RANGE and LOW CUT values as commands, and ReadParams queries them
' back and derives the unit from the mode. Sweep only records a time stamp, CheckSweepComplete
' holds completion back for one second, and GetTrace turns the first field of a MEAS? reply into a
' one-point trace. Instrument traffic outside Initialize and QueryError goes through SendCmd,
' which does nothing when live mode is off.
Imports Plugin
Namespace Instruments
    Public Class NardaELT400
        Inherits Driver.InstDriver
        Implements Driver.ISpectrumAnalyzer
        ''' <summary>
        ''' Working parameter set: Open fills it from DefParam, SetDefaults() resets it, and Setup
        ''' overwrites it with the caller's values.
        ''' </summary>
        Private InstParams As Driver.SaParameter = New Driver.SaParameter
        ''' <summary>
        ''' These four lists stay empty, so the interface offers no RBW, VBW, detector or preamp
        ''' choices; the meter's detector is set through the DETECT entry of DefParam instead.
        ''' </summary>
        Private ReadOnly RbwItemsHzValue As Long() = {}
        Private ReadOnly VbwItemsHzValue As Long() = {}
        Private ReadOnly DetectorItemsValue As Driver.SaParameter.DetectorType() = {}
        Private ReadOnly PreampItemsValue As String() = {}
        Private ReadOnly TracePointsMax As Integer = 1
        Private ReadOnly ModelNameArray As String() = {"Narda ELT-400"}
        ''' <summary>
        ''' The order is the instrument's mode number minus one. Setup sends position + 1 and
        ''' ReadParams subtracts one from the reply, so "ICNIRP Occup" is mode 2 and "80mT" is mode
        ''' 4.
        ''' </summary>
        Private ReadOnly ModeAry() As String = {"ICNIRP Gen Pub", "ICNIRP Occup", "320uT", "80mT"}
        Public ReadOnly Property DefParam As String() Implements Driver.ISpectrumAnalyzer.DefParam
            Get
                ' The MODE entry is built from ModeAry, so its default is the first mode, followed
                ' by every mode. ReadParams writes the unit into the entry after MODE, so Unit
                ' must stay directly behind it.
                Return {
                    "MODE, 1,CB,," & ModeAry(0) & "," & String.Join(",", ModeAry),
                    "Unit, 1,LV,,-",
                    "DETECT, 1,CB,,STND,PEAK,RMS,STND",
                    "RANGE, 1,CB,,HIGH,HIGH,LOW",
                    "LOW CUT, 1,CB,Hz,30,1,10,30"
                }
            End Get
        End Property
        Public Property IsAbort As Boolean Implements Driver.ISpectrumAnalyzer.IsAbort
        Public ReadOnly Property LiveMode As Boolean Implements Driver.ISpectrumAnalyzer.LiveMode
            Get
                Return MyBase.LiveMode
            End Get
        End Property
        Public ReadOnly Property ModelName As String Implements Driver.ISpectrumAnalyzer.ModelName
            Get
                Return MyBase.ModelName
            End Get
        End Property
        Public ReadOnly Property VisaResource As String Implements Driver.ISpectrumAnalyzer.VisaResource
            Get
                Return MyBase.VisaResourceStr
            End Get
        End Property
        Public ReadOnly Property ModelCount As Integer Implements Driver.ISpectrumAnalyzer.ModelCount
            Get
                Return ModelNameArray.Length
            End Get
        End Property
        Public ReadOnly Property ModelNameList(index As Integer) As String Implements Driver.ISpectrumAnalyzer.ModelNameList
            Get
                Dim ModelName As String = ""
                ' An index outside the array returns an empty string instead of throwing.
                If index >= 0 And index < ModelNameArray.Length Then ModelName = ModelNameArray(index)
                Return ModelName
            End Get
        End Property
        Public ReadOnly Property DcCoupl As Boolean Implements Driver.ISpectrumAnalyzer.DcCoupl
            Get
                Return False
            End Get
        End Property
        Public ReadOnly Property RbwItemsHz As Long() Implements Driver.ISpectrumAnalyzer.RbwItemsHz
            Get
                Return RbwItemsHzValue
            End Get
        End Property
        Public ReadOnly Property VbwItemsHz As Long() Implements Driver.ISpectrumAnalyzer.VbwItemsHz
            Get
                Return VbwItemsHzValue
            End Get
        End Property
        Public ReadOnly Property DetectorItems As Driver.SaParameter.DetectorType() Implements Driver.ISpectrumAnalyzer.DetectorItems
            Get
                Return DetectorItemsValue
            End Get
        End Property
        Public ReadOnly Property PreampItems As String() Implements Driver.ISpectrumAnalyzer.PreampItems
            Get
                Return PreampItemsValue
            End Get
        End Property
        Public Function Open(Model As String, VisaResource As String, Live As Boolean, Log As Logging.Level) As Integer Implements Driver.ISpectrumAnalyzer.Open
            MyBase.ModelName = Model
            MyBase.LiveMode = Live
            MyBase.LogLevel = Log
            Dim Ans As String = ""
            Dim errInt As Integer
            Try
                errInt = MyBase.Open(VisaResource)
                ' Serial settings are passed as 19200 baud, 8 data bits, 1 stop bit, no parity and
                ' XON/XOFF handshake.
                MyBase.SetSerialParameter(19200, 8, 1.0, "NONE", "XONXOFF")
                MyBase.TerminateStr = vbCrLf
                MyBase.TimeOut = 500
                MyBase.SendEoi = False
                ' The parameter table is loaded before the live check, so an offline session still
                ' has its defaults.
                InstParams.SetDefparam(DefParam, True)
                ' Each query runs only while the ones before it succeeded. The replies land in Ans
                ' and are not kept, so the sequence only proves the link works before getError
                ' logs the instrument's error queue.
                If LiveMode AndAlso errInt = 0 Then
                    If errInt = 0 Then
                        errInt = SendCmd("*IDN?", Ans)
                    End If
                    If errInt = 0 Then
                        errInt = SendCmd("SEN:TYPE?", Ans)
                    End If
                    If errInt = 0 Then
                        errInt = SendCmd("GET:MODE_INFO?", Ans)
                    End If
                    If errInt = 0 Then
                        errInt = SendCmd("SYST:BAT?", Ans)
                    End If
                    getError()
                End If
            Catch ex As Exception
                ' Any exception from port setup or the queries makes Open return -1.
                LogError(ex)
                errInt = -1
            End Try
            Return errInt
        End Function

        Public Function Close() As Integer Implements Driver.ISpectrumAnalyzer.Close
            Return MyBase.Close
        End Function

        Public Function GoToLocal() As Integer Implements Driver.ISpectrumAnalyzer.GoToLocal
            Return 0
        End Function

        Public Function Initialize() As Integer Implements Driver.ISpectrumAnalyzer.Initialize
            Dim errInt As Integer
            Dim Ans As String = ""
            Dim SaveTo As Integer = MyBase.TimeOut
            ' The defaults reset gets a 2000 ms timeout. The saved value is restored afterwards so
            ' later commands keep the 500 ms set in Open.
            MyBase.TimeOut = 2000
            If errInt = 0 Then
                ' Write is called directly because this command has no "?". SendCmd would only
                ' pause 50 ms and would not read the reply that the next line waits for.
                Write("SYST:DEFAULTS")
            End If
            errInt = MyBase.ReadTrm2(Ans, 2000)
            MyBase.TimeOut = SaveTo
            Return errInt
        End Function

        Public Function SetDefaults(ByRef Param As Driver.SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.SetDefaults
            ' Fixes a one-point trace with start 1 Hz and stop 2 Hz, because the meter returns a
            ' single reading. Each DefParam default is then copied into DefParamVal.
            Param.NRAAntType = ""
            Param.TracePoints = 1
            Param.FreqStartHz = 1
            Param.FreqStopHz = 2
            For cnt As Integer = 0 To Param.DefParam.Length - 1
                Param.DefParamVal(cnt) = Param.DefParam(cnt).DefValue
            Next
            Return 0
        End Function

        Public Function SetDefaults() As Integer Implements Driver.ISpectrumAnalyzer.SetDefaults
            SetDefaults(InstParams) : Return 0
        End Function
        Public Function Setup(Param As Driver.SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.Setup
            Dim errInt As Integer = 0
            ' After the first failed command, every later command is skipped. The loop still runs
            ' to the end and getError still logs.
            InstParams.CopyFrom(Param)
            If errInt = 0 Then errInt = SendCmd("SYST:KLOC OFF")
            If errInt = 0 Then errInt = SendCmd("SET:MAX_HOLD OFF")                 'ホールドモードの解除
            If errInt = 0 Then errInt = SendCmd("CALC:BAT OFF")
            If errInt = 0 Then errInt = SendCmd("CALC:OVLD ON")                     '過負荷警告
            For cnt As Integer = 0 To Param.DefParam.Length - 1
                Select Case Param.DefParam(cnt).Name
                    Case "MODE"
                        ' IndexOf gives -1 for a value not in ModeAry, so NewMode is 0. "80mT"
                        ' gives 3 + 1, sent as "SET:MODE 4".
                        Dim NewMode As Integer = Array.IndexOf(ModeAry, Param.DefParamVal(cnt)) + 1
                        If errInt = 0 Then errInt = SendCmd("SET:MODE " & NewMode.ToString)
                        ' The one-second pause after a mode change happens even when the command
                        ' was skipped because of an earlier error.
                        Wait(1000)
                    Case "DETECT"
                        If errInt = 0 Then errInt = SendCmd("SET:DETECTOR " & Param.DefParamVal(cnt))
                    Case "RANGE"
                        If errInt = 0 Then errInt = SendCmd("SET:RANGE " & Param.DefParamVal(cnt))
                    Case "LOW CUT"
                        If errInt = 0 Then errInt = SendCmd("SET:LOW_CUT " & Param.DefParamVal(cnt))
                End Select
            Next
            getError()
            Return errInt
        End Function

        Public Function ReadParams(ByRef Param As Driver.SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.ReadParams
            Dim errInt As Integer
            Dim Ans As String = ""
            ' When offline, Param is left untouched and 0 is returned.
            If Not LiveMode Then Return errInt
            For cnt As Integer = 0 To Param.DefParam.Length - 1
                Select Case Param.DefParam(cnt).Name
                    Case "MODE"
                        If errInt = 0 Then errInt = SendCmd("SET:MODE" & "?", Ans)
                        If errInt = 0 AndAlso IsNumeric(Ans) Then
                            ' A reply of "3" gives index 2, which is "320uT". GetUnit turns that
                            ' into "T", and the unit is stored as both the value and the default
                            ' of the next entry.
                            Dim modeIdx As Integer = CInt(Ans) - 1
                            Param.DefParamVal(cnt) = ModeAry(modeIdx)
                            Param.YaxisUnit = GetUnit(ModeAry(modeIdx))
                            Param.DefParamVal(cnt + 1) = Param.YaxisUnit
                            Param.DefParam(cnt + 1).DefValue = Param.YaxisUnit
                        End If
                    Case "DETECT"
                        If errInt = 0 Then errInt = SendCmd("SET:DETECTOR?", Ans)
                        ' DETECT and RANGE replies are taken as they are; the LOW CUT reply is
                        ' kept only if it is numeric.
                        If errInt = 0 Then Param.DefParamVal(cnt) = Ans
                    Case "RANGE"
                        If errInt = 0 Then errInt = SendCmd("SET:RANGE?", Ans)
                        If errInt = 0 Then Param.DefParamVal(cnt) = Ans
                    Case "LOW CUT"
                        If errInt = 0 Then errInt = SendCmd("SET:LOW_CUT?", Ans)
                        If errInt = 0 AndAlso IsNumeric(Ans) Then Param.DefParamVal(cnt) = Ans
                End Select
            Next
            Return errInt
        End Function
        ''' <summary>
        ''' Set by Sweep and read by CheckSweepComplete to measure how long ago the last sweep
        ''' started.
        ''' </summary>
        Private mSamplTime As DateTime = Now
        Public Function Sweep(Optional ByVal Mode As Driver.SaParameter.TraceModeType = 0, Optional ByVal SweepCount As Integer = 1) As Integer Implements Driver.ISpectrumAnalyzer.Sweep
            Dim errInt As Integer = 0
            mSamplTime = Now
            Return errInt
        End Function

        Private SamplTimeRespect As Boolean = True
        Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements Driver.ISpectrumAnalyzer.CheckSweepComplete
            ' With the timing check on, a call 400 ms after Sweep reports incomplete and a call at
            ' 1200 ms reports complete. MultiFunction can turn the check off so completion is
            ' immediate.
            Complete = True
            If SamplTimeRespect Then
                If Now.Subtract(mSamplTime).TotalMilliseconds < 1000.0 Then
                    Complete = False
                End If
            End If
            Return 0
        End Function

        Public Function GetTrace(ByRef Trace() As Double, Optional Offset As Double = 0.0, Optional traceNum As Integer = 1) As Integer Implements Driver.ISpectrumAnalyzer.GetTrace
            Dim Ans As String = ""
            Dim errInt As Integer = SendCmd("MEAS?", Ans)
            If errInt = 0 Then
                ' Only the first comma-separated field is used, so "12.5,…" gives Trace = {12.5}.
                ' When offline, Ans stays empty, the field is not numeric and -1 is returned with
                ' Trace unchanged.
                Dim ary As String() = Ans.Split(","c)
                If IsNumeric(ary(0)) Then
                    Dim dat As Double = CDbl(ary(0))
                    ReDim Trace(0)
                    Trace(0) = dat
                Else
                    errInt = -1
                End If
            End If
            Return errInt
        End Function

        Public Function Alignment(State As Boolean) As Integer Implements Driver.ISpectrumAnalyzer.Alignment
            Return 0
        End Function

        Public Function SetContinuousSweep() As Integer Implements Driver.ISpectrumAnalyzer.SetContinuousSweep
            Dim errInt As Integer = 0
            ' Continuous mode unlocks the front-panel keys, and single mode locks them.
            If errInt = 0 Then errInt = SendCmd("SYST:KLOC OFF")
            Return errInt
        End Function

        Public Function SetSingleSweep() As Integer Implements Driver.ISpectrumAnalyzer.SetSingleSweep
            Dim errInt As Integer = 0
            If errInt = 0 Then errInt = SendCmd("SYST:KLOC ON")
            Return errInt
        End Function

        Public Function Send(Sd As String) As Integer Implements Driver.ISpectrumAnalyzer.Send
            Return SendCmd(Sd)
        End Function

        Public Function SendRecive(Sd As String, ByRef Rd As String) As Integer Implements Driver.ISpectrumAnalyzer.SendRecive
            Return SendCmd(Sd, Rd)
        End Function
        ''' <summary>
        ''' Modes ending in "T" ("320uT", "80mT") report tesla, and the ICNIRP modes report percent.
        ''' </summary>
        Public Function GetUnit(Mode As String) As String
            Dim ret As String = "%"
            If Mode.Last = "T"c Then
                ret = "T"
            End If
            Return ret
        End Function
        Public Function QueryError(ErrMsg As String) As Integer Implements Driver.ISpectrumAnalyzer.QueryError
            Dim ErrCode As Integer = 0
            ' Returns the code parsed from the reply. If the write or the read fails, it returns
            ' 0.
            Dim errInt As Integer = Write("SYST:ERR?")
            If errInt = 0 Then errInt = MyBase.Read(ErrMsg, 256)
            If errInt = 0 Then ErrCode = CInt(ErrMsg)
            Return ErrCode
        End Function
        Public Function MultiFunction(func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements Driver.ISpectrumAnalyzer.MultiFunction
            Dim errInt As Integer = 0
            ' Only the name "SamplTimeRespect" with a Boolean obj1 is acted on. Any other request
            ' is ignored and still returns 0.
            If func = "SamplTimeRespect" AndAlso obj1.GetType Is GetType(Boolean) Then
                SamplTimeRespect = CBool(obj1)
            End If
            Return errInt
        End Function

#Region "Inside Method"
        Private Sub getError()
            Dim Ans As String = ""
            Dim errInt As Integer = SendCmd("SYST:ERR?", Ans)
            Dim msg As String = ""
            Dim code As Integer = 0
            ' A non-numeric or empty reply counts as code 0, "No error". Codes not listed leave
            ' msg empty, but it is still logged.
            If IsNumeric(Ans) Then code = CInt(Ans)
            Select Case code
                Case 0
                    msg = "No error"
                Case -110
                    msg = "コマンドが不明"
                Case -224
                    msg = "パラメータ値が範囲外"
                Case -290
                    msg = "接続したプローブの種類が正しくない"
                Case -300
                    msg = "機器はまだ測定モードになっていない"
                Case -109
                    msg = "パラメータが不全"
                Case -310
                    msg = "プローブ未接続"
                Case -400
                    msg = "データ無し"
            End Select
            ' The log level depends on whether the query itself succeeded, not on the error code
            ' returned.
            If errInt = 0 Then
                Logging.Write(msg, Logging.Level.Msg)
            Else
                Logging.Write(msg, Logging.Level.Errs)
            End If

        End Sub
        Private Function SendCmd(Cmd As String, Optional ByRef ReadDat As String = Nothing) As Integer
            Dim errInt As Integer
            Dim Ans As String = ""
            ' When offline, every command succeeds without traffic and ReadDat is left as the
            ' caller passed it.
            If Not MyBase.LiveMode Then
                Return 0
            End If
            Try
                Write(Cmd)
            Catch ex As Exception
                LogError(ex)
                MsgBox("Send Error: " & ex.Message)
                errInt = -1
                Return errInt
            End Try
            ' A "?" anywhere in the command marks it as a query whose reply is read with a 500 ms
            ' limit.
            If Cmd.Contains("?") Then
                Try
                    errInt = MyBase.ReadTrm2(Ans, 500)
                Catch ex As Exception
                    LogError(ex)
                    MsgBox("Read Error: " & ex.Message)
                    errInt = -1
                    Return errInt
                End Try
                ' The reply is passed back only when the caller supplied a non-Nothing string.
                ' Callers here start Ans as "" to receive it, while Send passes nothing and
                ' discards the reply.
                If Not IsNothing(ReadDat) Then ReadDat = Ans
            Else
                ' A set command gets a 50 ms pause before the next command is sent.
                Wait(50)
            End If
            Return errInt
        End Function
#End Region
    End Class
End Namespace
