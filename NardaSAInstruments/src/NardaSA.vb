' Drives a networked spectrum analyzer through a text command protocol on a socket, for the
' plugin's spectrum-analyzer interfaces. Open parses the resource string and connects; Setup turns
' a parameter set into configuration commands and stores the detector query in DetConfCmd. Sweep
' starts measuring, CheckSweepComplete polls the sweep counter, and GetTrace resends DetConfCmd
' and parses the trace from its reply. Setup must run before ReadParams can read anything back.
' InstParams, DetConfCmd, SweepCount and RefLvlDiff carry state between these calls. Offline,
' SendCmd sends nothing and reports success.
Imports System.Math
Imports Plugin
Imports Plugin.Driver.SaParameter
Imports Plugin.Driver

Public Class NardaSA : Inherits Plugin.Driver.InstDriver
    Implements Driver.ISpectrumAnalyzer


#Region "Declarations"

    ''' <summary>
    ''' Holds the parameter set last given to Setup or fully read back by ReadParams; GetTrace
    ''' checks reply length against its TracePoints, and SetDefaults() fills it without sending
    ''' anything.
    ''' </summary>
    Private InstParams As New Driver.SaParameter   'Inst. Status

    ''' <summary>
    ''' Multipliers to Hz; GHz is 1,000,000,000, which fits in a Long.
    ''' </summary>
    Public Const KHz As Long = 1000
    Public Const MHz As Long = KHz * KHz
    Public Const GHz As Long = KHz * KHz * KHz
    Public Const ms As Long = 0

    'Model Name
    Private ReadOnly ModelNameArray() As String = New String() {"Narda NRA-2500", "Narda NRA-3000RX", "Narda NRA-6000RX"}

    ' Items 
    Private ReadOnly RbwItemsHzValue() As Long = {10, 20, 30, 50, 100, 200, 300, 500, _
                                                      1 * KHz, 2 * KHz, 3 * KHz, 5 * KHz, 10 * KHz, 20 * KHz, 30 * KHz, 50 * KHz, _
                                                      100 * KHz, 200 * KHz, 300 * KHz, 500 * KHz, 1 * MHz, 2 * MHz, 3 * MHz, 5 * MHz, _
                                                      10 * MHz, 20 * MHz}
    ''' <summary>
    ''' VbwItemsHz hands this array out as it is; Setup sends VbwHz without checking it against the
    ''' list.
    ''' </summary>
    Private ReadOnly VbwItemsHzValue() As Long = {0, 0, 1, _
                                                     2, 3, 5, _
                                                     10, 20, 30, _
                                                     50, 100, 200, 300, 500, _
                                                     1 * KHz, 2 * KHz, 3 * KHz, 5 * KHz, _
                                                     10 * KHz, 20 * KHz, 30 * KHz, 50 * KHz, _
                                                     100 * KHz, 200 * KHz, 300 * KHz, 500 * KHz, _
                                                     1 * MHz, 2 * MHz}
    ''' <summary>
    ''' These three detectors are the ones Setup maps to instrument names; any other value is sent
    ''' as RMS.
    ''' </summary>
    Private ReadOnly DetectorItemsValue() As Driver.SaParameter.DetectorType = {DetectorType.RMS, _
                                                                               DetectorType.Peak, _
                                                                               DetectorType.Negative}
    Private ReadOnly PreampItemsValue() As String = {"Off", "On"}
    Private ReadOnly TracePointsMax As Integer = 10001
    ''' <summary>
    ''' While False, the preamp helpers return at once without a command, even though PreampItems
    ''' offers "On".
    ''' </summary>
    Private ReadOnly OptionPreamp As Boolean = False

    'Instance Variables
    Private SpConfCmd As String = ""
    ''' <summary>
    ''' Built by Setup; while it is empty, ReadParams returns before any command. It is a query, so
    ''' ReadParams and GetTrace resend it to get the sweep time and the trace.
    ''' </summary>
    Private DetConfCmd As String = ""
    ''' <summary>
    ''' Last count reported by "SWEEP_STATE?;", set back to 0 by a successful Sweep.
    ''' </summary>
    Private SweepCounter As UInt32 = 0
    ''' <summary>
    ''' Number of sweeps CheckSweepComplete waits for: 1 in Write trace mode, otherwise the
    ''' parameter's SweepCount.
    ''' </summary>
    Private SweepCount As Integer = 1

    ''' <summary>
    ''' Created by Open and connected only in live mode; Close disconnects it and sets it to
    ''' Nothing.
    ''' </summary>
    Private Sockt As ClassSocktClient

    ''' <summary>
    ''' Starts at 0, is adjusted by ReadParams, and is added to the requested reference level in
    ''' Setup.
    ''' </summary>
    Private RefLvlDiff As Double    '本体の計算ミスっぽい

    Public Property IsAbort As Boolean Implements Driver.ISaBasic.IsAbort

#End Region

#Region "Properties"

    Public ReadOnly Property DcCoupl As Boolean Implements Driver.ISpectrumAnalyzer.DcCoupl
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Shadows the base property so the interface gets the value Open stored in the base class.
    ''' </summary>
    Public Shadows ReadOnly Property LiveMode As Boolean Implements Driver.ISpectrumAnalyzer.LiveMode
        Get
            Return MyBase.LiveMode
        End Get
    End Property

    Public Shadows ReadOnly Property ModelName As String Implements Driver.ISpectrumAnalyzer.ModelName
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

    ''' <summary>
    ''' An index outside the list gives an empty string rather than an exception.
    ''' </summary>
    Public ReadOnly Property ModelNameList(ByVal index As Integer) As String Implements Driver.ISpectrumAnalyzer.ModelNameList
        Get
            Dim Ret As String = ""
            If index >= 0 And index < ModelNameArray.Length Then
                Ret = ModelNameArray(index)
            End If
            Return Ret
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

#End Region


#Region "オープン設定・クローズ関係"
    ''' <summary>
    ''' The resource is split on "::", so "TCPIP::host::port" gives the host in element 1 and the
    ''' port in element 2. Offline the socket object is made but not connected. Any failure inside
    ''' the Try returns -1 and leaves VisaResourceStr unset. The shared logger level is set to Msg
    ''' whatever Log is.
    ''' </summary>
    Public Overloads Function Open(ByVal Model As String, ByVal VisaResource As String, ByVal Live As Boolean, ByVal Log As Logging.Level) As Integer Implements Driver.IInst.Open

        'Model Name格納
        MyBase.ModelName = Model
        MyBase.LiveMode = Live
        Me.LogLevel = Log
        Logg.LogLevel = Logg.Level.Msg

        Dim IpArray() As String = VisaResource.Split(New String() {"::"}, StringSplitOptions.None)
        Try

            Sockt = New ClassSocktClient
            If Live Then Sockt.Connect(IpArray(1), CInt(IpArray(2)))
            Sockt.NewLine = ControlChars.Cr


        Catch ex As Exception

            Logg.LogError(ex)
            Return -1
        End Try

        Me.VisaResourceStr = VisaResource


        Return 0

    End Function

    ''' <summary>
    ''' Disconnects only in live mode, since offline the socket never connected; a second call finds
    ''' Sockt as Nothing and does nothing. Always returns 0.
    ''' </summary>
    Public Function Close() As Integer Implements Driver.IInst.Close


        'ドライバーの破棄  
        Dim ReturnCode As Integer = 0

        If Sockt IsNot Nothing Then
            If LiveMode Then Sockt.DisConnect()

            Sockt = Nothing
        End If

        Return ReturnCode

    End Function

    Public Function GoToLocal() As Integer Implements Driver.IInst.GoToLocal

        Return Driver.ReturnCode_OK

    End Function

    ''' <summary>
    ''' Sends spectrum mode, a measurement reset and the axis setting in that order, each only if
    ''' the one before succeeded; the first failing code is returned.
    ''' </summary>
    Public Function Initialize() As Integer Implements Driver.ISaBasic.Initialize

        Dim ReturnCode As Integer = Driver.ReturnCode_OK
        Dim ReturnMsg As String
        If ReturnCode = Driver.ReturnCode_OK Then
            ReturnMsg = Nothing
            ReturnCode = SendCmd("MODE SPECTRUM;", ReturnMsg)
        End If

        If ReturnCode = Driver.ReturnCode_OK Then
            ReturnMsg = Nothing
            ReturnCode = SendCmd("DEV_RESET MEAS;", ReturnMsg)
        End If

        If ReturnCode = Driver.ReturnCode_OK Then
            ReturnMsg = Nothing
            ReturnCode = SendCmd("AXIS RSS;", ReturnMsg)
        End If

        Return ReturnCode

    End Function

#End Region

#Region "Set Get"

    ''' <summary>
    ''' Common values go in first, then the frequency range is chosen from the model name given to
    ''' Open; an unknown name keeps 5 MHz to 2500 MHz. CStr(False) stores "False" in PreAmp.
    ''' </summary>
    Public Function SetDefaults(ByRef Param As Driver.SaParameter) As Integer Implements Driver.ISaBasic.SetDefaults

        Param.NRAAntType = "None" ' "3cm 6cm 20cm 100cm None"
        Param.FreqStartHz = 5 * MHz
        Param.FreqStopHz = 2500 * MHz
        Param.ReferenceLevel = 0
        Param.AttDb = 0
        Param.AttAuto = True
        Param.RbwHz = 3 * MHz
        Param.RbwAuto = False
        Param.VbwHz = 1 * KHz
        Param.VbwAuto = True
        Param.SweepTimeS = 0
        Param.SweepTimeAuto = True
        Param.Detector = DetectorType.Peak
        Param.TraceMode = TraceModeType.Write
        Param.SweepCount = 1
        Param.TracePoints = 401
        Param.PreAmp = CStr(False)

        Select Case ModelName
            Case ModelNameArray(0)
                Param.FreqStartHz = 5 * MHz
                Param.FreqStopHz = 2500 * MHz
            Case ModelNameArray(1)
                Param.FreqStartHz = 9 * KHz
                Param.FreqStopHz = 3000 * MHz
            Case ModelNameArray(2)
                Param.FreqStartHz = 9 * KHz
                Param.FreqStopHz = 6000 * MHz
        End Select

        Return ReturnCode_OK

    End Function

    Public Function SetDefaults() As Integer Implements Driver.ISaBasic.SetDefaults

        SetDefaults(InstParams)

        Return ReturnCode_OK

    End Function

    Public ReadOnly Property DefParam As String() Implements Driver.ISaBasic.DefParam
        Get
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' InstParams is copied before any command, so it holds the new set even if a later command
    ''' fails. Each command runs only while all before it succeeded, but both 200 ms waits always
    ''' run.
    ''' </summary>
    Public Function Setup(ByVal Param As Driver.SaParameter) As Integer Implements Driver.ISaBasic.Setup

        InstParams.CopyFrom(Param)


        'AddReturnCode設定
        Dim ReturnCode As Integer = Driver.ReturnCode_OK

        ReturnCode = SendCmd("MEAS_STOP;", Nothing)
        If ReturnCode = Driver.ReturnCode_OK Then ReturnCode = SendCmd("MODE SPECTRUM;", Nothing)

        If ReturnCode = Driver.ReturnCode_OK Then ReturnCode = SetLevelUnit(Param.NRAUnitStr)

        ' A zero span is widened: start = stop = 100 MHz gives stop 100,001,000, center
        ' 100,000,500 and span 1000.
        If Param.FreqStartHz = Param.FreqStopHz Then Param.FreqStopHz = Param.FreqStartHz + KHz
        ' The "/" yields a Double, which is converted to Long; a half-Hz result is rounded to the
        ' nearest even value.
        Dim FreqCenterHz As Long = (Param.FreqStartHz + Param.FreqStopHz) / 2
        Dim FreqSpanHz As Long = Param.FreqStopHz - Param.FreqStartHz

        Dim Vbwstring As String = ""
        ' Auto VBW is sent as "OFF,100000"; a manual one as "ON," plus the value in Hz.
        If Param.VbwAuto Then
            Vbwstring = "OFF,100000"
        Else
            Vbwstring = "ON," & Param.VbwHz.ToString
        End If

        ' For 9 kHz to 3000 MHz, RBW 3 MHz, auto VBW, reference 0 and RefLvlDiff 0 this gives
        ' "SPECTRUM_CONFIG 1500004500,2999991000,3000000,OFF,100000,0;".
        SpConfCmd = "SPECTRUM_CONFIG " & FreqCenterHz.ToString & "," & FreqSpanHz.ToString & "," &
                    Param.RbwHz.ToString & "," & Vbwstring & ","
        Dim L As Double = Param.ReferenceLevel + RefLvlDiff
        SpConfCmd &= L.ToString & ";"

        If ReturnCode = Driver.ReturnCode_OK Then ReturnCode = SendCmd(SpConfCmd, Nothing)
        Wait(200)

        If ReturnCode = Driver.ReturnCode_OK Then ReturnCode = SendCmd("MEAS_STOP;", Nothing)
        ' The sweep count goes out as the averaging number whatever the trace mode is.
        Dim Screen As String = "SPECTRUM_AVG_CONFIG NUMBER, " & Param.SweepCount.ToString & ", 60;"
        If ReturnCode = Driver.ReturnCode_OK Then ReturnCode = SendCmd(Screen, Nothing)
        Wait(200)


        Dim TraceMode As String
        Dim Det As String


        ' Trace modes other than the four handled ones are sent as "ACT".
        Select Case Param.TraceMode
            Case TraceModeType.Write
                TraceMode = "ACT"
            Case TraceModeType.MaxHold
                TraceMode = "MAX"
            Case TraceModeType.MinHold
                TraceMode = "MIN"
            Case TraceModeType.Average
                TraceMode = "AVG"
            Case Else
                TraceMode = "ACT"
        End Select

        Select Case Param.Detector
            Case DetectorType.RMS
                Det = "RMS"
            Case DetectorType.Peak
                Det = "PLUS_PEAK"
            Case DetectorType.Negative
                Det = "MINUS_PEAK"
            Case Else
                Det = "RMS"
        End Select


        ' Setup sends the detector query once only to apply it and drops the reply; the stored
        ' string is reused as the data request.
        DetConfCmd = "SPECTRUM_DETECTOR? 1," + TraceMode + ", 1, " + Det + ", " + Param.TracePoints.ToString + ";"
        If ReturnCode = Driver.ReturnCode_OK Then ReturnCode = SendCmd(DetConfCmd, Nothing)


        If Param.TraceMode = TraceModeType.Write Then
            SweepCount = 1
        Else
            SweepCount = Param.SweepCount
        End If

        Return ReturnCode



    End Function

    ''' <summary>
    ''' Auto flags and preamp are fixed values, not read from the instrument. The result of
    ''' GetLevelUnit is ignored, and the unit changes only if that query succeeds.
    ''' </summary>
    Public Function ReadParams(ByRef Param As Driver.SaParameter) As Integer Implements Driver.ISaBasic.ReadParams

        'AddReturnCode設定
        Dim ReturnCode As Integer = Driver.ReturnCode_OK
        Dim ReplyMsg As String = ""


        Param.AttAuto = True
        Param.RbwAuto = False
        Param.SweepTimeAuto = True
        Param.PreAmp = "OFF"

        If DetConfCmd = "" Then Return Driver.ReturnCode_OK


        GetLevelUnit(Param.NRAUnitStr)

        ' After SendCmd strips the ";", a good reply has seven fields: center, span, RBW, VBW
        ' state, VBW, reference level and the status code.
        If ReturnCode = Driver.ReturnCode_OK Then ReturnCode = SendCmd("SPECTRUM_CONFIG?;", ReplyMsg)
        If ReturnCode = Driver.ReturnCode_OK Then
            Dim splitstring() As String = ReplyMsg.Split(CChar(","))
            If splitstring.Length = 7 Then
                Dim FreqCenterHz As Long = CType(splitstring(0), Long)
                Dim FreqSpanHz As Long = CType(splitstring(1), Long)

                ' Center 1500004500 and span 2999991000 give start 9000 and stop 3000000000; an
                ' odd span gives a half Hz that is rounded to even.
                Param.FreqStartHz = CType(FreqCenterHz - FreqSpanHz / 2, Long)
                Param.FreqStopHz = CType(FreqCenterHz + FreqSpanHz / 2, Long)
                Param.RbwHz = CType(splitstring(2), Integer)
                Param.VbwAuto = (splitstring(3) = "OFF")
                Param.VbwHz = CType(splitstring(4), Integer)
                Dim RefLvl As Double = CType(splitstring(5), Double)

                ' RefLvlDiff is corrected by the gap between the caller's level and the
                ' instrument's reading, and ReferenceLevel keeps the caller's value. If the
                ' caller had 0 and the instrument reports -2, RefLvlDiff grows by 2 and the
                ' next Setup sends ReferenceLevel + 2.
                Dim ReqLvl As Double = Param.ReferenceLevel
                RefLvlDiff += ReqLvl - RefLvl

                Param.ReferenceLevel = ReqLvl
            Else
                ReturnCode = -1
            End If
        End If


        ' The second field of the averaging reply is the sweep count; at least three fields are
        ' required.
        If ReturnCode = Driver.ReturnCode_OK Then ReturnCode = SendCmd("SPECTRUM_AVG_CONFIG?;", ReplyMsg)
        If ReturnCode = Driver.ReturnCode_OK Then
            Dim splitstring() As String = ReplyMsg.Split(CChar(","))
            If splitstring.Length > 2 Then
                Param.SweepCount = CType(splitstring(1), Integer)
            Else
                ReturnCode = -1
            End If
        End If


        ' Waits for a new sweep to finish before the detector query, whether or not the steps
        ' above succeeded.
        WaitSweep()
        If ReturnCode = Driver.ReturnCode_OK Then ReturnCode = SendCmd(DetConfCmd, ReplyMsg)
        ' Only the first 80 characters are split, the header part before the trace values; it must
        ' hold at least ten fields. Field 1 is in ms, so 250 becomes 0.25 s.
        If ReplyMsg.Length < 80 Then ReturnCode = -1
        If ReturnCode = Driver.ReturnCode_OK Then
            Dim splitstring() As String = ReplyMsg.Substring(0, 80).Split(CChar(","))
            If splitstring.Length > 9 Then
                Param.SweepTimeS = CType(splitstring(1), Double) / 1000
            Else
                ReturnCode = -1
            End If
        End If


        ' InstParams takes the read-back values only when every query succeeded.
        If ReturnCode = Driver.ReturnCode_OK Then InstParams.CopyFrom(Param)


        If Param.TraceMode = TraceModeType.Write Then
            SweepCount = 1
        Else
            SweepCount = Param.SweepCount
        End If


        Return ReturnCode

    End Function

#End Region


    ''' <summary>
    ''' Completion is later judged against the SweepCount field set by Setup or ReadParams.
    ''' </summary>
    Public Function Sweep(Optional ByVal Mode As Driver.SaParameter.TraceModeType = TraceModeType.Write, Optional ByVal SweepCount As Integer = 1) As Integer Implements Driver.ISaBasic.Sweep

        'AddReturnCode設定
        Dim ReturnCode As Integer = Driver.ReturnCode_OK

        ReturnCode = SendCmd("MEAS_START;", Nothing)
        If ReturnCode = Driver.ReturnCode_OK Then
            SweepCounter = 0
        End If

        Return ReturnCode

    End Function

    ''' <summary>
    ''' Val reads the leading number, so a reply "3,0" gives 3, and with SweepCount 3 the sweep
    ''' counts as complete. A negative value fails the UInt32 conversion, which is caught and leaves
    ''' Complete False.
    ''' </summary>
    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements Driver.ISaBasic.CheckSweepComplete

        'AddReturnCode設定
        Dim ReturnCode As Integer = Driver.ReturnCode_OK
        Dim ReplyMsg As String = ""

        Complete = False
        ' Offline every poll reports completion at once, as the other drivers do.
        If Not LiveMode Then Complete = True : Return ReturnCode

        ReturnCode = SendCmd("SWEEP_STATE?;", ReplyMsg)
        If ReturnCode = Driver.ReturnCode_OK Then
            Try
                SweepCounter = CType(Val(ReplyMsg), UInt32)
                If SweepCounter >= SweepCount Then
                    Complete = True
                End If
            Catch ex As Exception
            End Try
        End If

        Return ReturnCode

    End Function

    ''' <summary>
    ''' Field 9 of the reply holds the point count N, values start at field 10, and the last field
    ''' is the status code. With TracePoints 401 a reply of 412 fields passes the check (412 &gt;
    ''' 410), and Length - 11 = 401 values are copied and converted. Offset is added to each value.
    ''' </summary>
    Public Function GetTrace(ByRef Trace() As Double, Optional ByVal Offset As Double = 0, Optional ByVal traceNum As Integer = 1) As Integer Implements Driver.ISaBasic.GetTrace

        Dim L As Double = Offset

        'AddReturnCode設定
        Dim ReturnCode As Integer = 0
        Dim ReplyMsg As String = ""

        ReturnCode = SendCmd(DetConfCmd, ReplyMsg)
        If ReturnCode = Driver.ReturnCode_OK Then
            Dim splitstring() As String = ReplyMsg.Split(CChar(","))
            If splitstring.Length > InstParams.TracePoints + 9 Then
                Dim str2(CInt(splitstring(9)) - 1) As String
                Array.Copy(splitstring, 10, str2, 0, splitstring.Length - 11)
                Trace = Array.ConvertAll(str2, Function(str) CType(str, Double) + L)
            Else
                ReturnCode = -1
            End If
        End If

        Return ReturnCode

    End Function

    Public Function Alignment(ByVal State As Boolean) As Integer Implements Driver.ISaSpecial.Alignment

        Return 0

    End Function


    ''' <summary>
    ''' Continuous and single sweep map onto starting and stopping the measurement; unlike Sweep,
    ''' neither resets SweepCounter.
    ''' </summary>
    Public Function SetContinuousSweep() As Integer Implements Driver.ISaSpecial2.SetContinuousSweep

        Dim ReplyMsg As String = ""
        Return SendCmd("MEAS_START;", ReplyMsg)

    End Function

    Public Function SetSingleSweep() As Integer Implements Driver.ISaSpecial2.SetSingleSweep

        Dim ReplyMsg As String = ""
        Return SendCmd("MEAS_STOP;", ReplyMsg)

    End Function

    Public Function Send(ByVal Sd As String) As Integer Implements Driver.ISaSpecial3.Send

        Return 0

    End Function

    ''' <summary>
    ''' Goes through SendCmd, so Rd loses its trailing ";" and any status below 400 returns as
    ''' success.
    ''' </summary>
    Public Function SendRecive(ByVal Sd As String, ByRef Rd As String) As Integer Implements Driver.ISaSpecial3.SendRecive

        Return SendCmd(Sd, Rd)

    End Function

    ''' <summary>
    ''' Uses the base class Write and Read, not the socket. Returns the first comma field of the
    ''' reply as an integer, or 0 when writing or reading fails.
    ''' </summary>
    Public Function QueryError(ByVal ErrMsg As String) As Integer Implements Driver.ISaSpecial4.QueryError

        'AddReturnCode設定
        Dim ReturnCode As Integer = 0
        Dim Status As Integer = 0

        Status = Write("ERROR?")
        If Status = 0 Then Status = MyBase.Read(ErrMsg, 256)

        If Status = 0 Then
            ReturnCode = CInt((ErrMsg.Split(CChar(","))(0)))
        End If

        Return ReturnCode

    End Function

    ''' <summary>
    ''' Only "UpdateDuringSweepMode" with a Boolean obj1 is handled, by setting obj1 to False; any
    ''' other call leaves both objects as they are. Always returns 0.
    ''' </summary>
    Public Function MultiFunction(ByVal func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements Driver.ISaSpecial4.MultiFunction

        'AddReturnCode設定
        Dim ReturnCode As Integer = 0

        If (func = "UpdateDuringSweepMode") Then
            If (obj1.GetType() Is GetType(Boolean)) Then
                obj1 = False
            End If
        End If

        Return ReturnCode

    End Function

#Region "Internal Functions"

    ''' <summary>
    ''' Sends "UNIT x;", e.g. "UNIT DBM;"; on failure it waits 50 ms and tries once more, returning
    ''' the result of that retry.
    ''' </summary>
    Private Function SetLevelUnit(ByVal unit As String) As Integer
        Dim ReturnCode As Integer = 0

        Dim UnitCmd As String = String.Format("UNIT {0};", unit)

        If ReturnCode = Driver.ReturnCode_OK Then
            ReturnCode = SendCmd(UnitCmd, Nothing)
        End If

        If Not ReturnCode = Driver.ReturnCode_OK Then
            Wait(50)
            ReturnCode = SendCmd(UnitCmd, Nothing)
        End If

        Return ReturnCode

    End Function

    ''' <summary>
    ''' Takes the first field of the reply, trimmed and upper-cased: "dBm,0" gives "DBM". On failure
    ''' unit is left as it was.
    ''' </summary>
    Private Function GetLevelUnit(ByRef unit As String) As Integer

        Dim ReturnCode As Integer = 0

        Dim ReplyMsg As String = ""

        If ReturnCode = Driver.ReturnCode_OK Then
            ReturnCode = SendCmd("UNIT?;", ReplyMsg)
        End If

        If ReturnCode = Driver.ReturnCode_OK Then
            Dim splitstring() As String = ReplyMsg.Split(CChar(","))

            unit = splitstring(0).Trim.ToUpper
        End If


        Return ReturnCode

    End Function

    ''' <summary>
    ''' With OptionPreamp False both preamp helpers return success without a command; the getter
    ''' reports "Off".
    ''' </summary>
    Private Function SetInternalPreAmp(ByVal setting As String) As Integer

        'AddReturnCode設定
        Dim ReturnCode As Integer = Driver.ReturnCode_OK

        If Not OptionPreamp Then Return ReturnCode


        Return ReturnCode

    End Function

    Private Function GetInternalPreAmp(ByRef setting As String) As Integer

        'AddReturnCode設定
        Dim ReturnCode As Integer = Driver.ReturnCode_OK
        setting = ""
        If Not OptionPreamp Then
            setting = "Off"
            Return ReturnCode
        End If


        Return ReturnCode

    End Function


    ''' <summary>
    ''' The local SweepCount starts at UInt32.MaxValue, so the first reading can never end the loop
    ''' and only records the counter. The loop ends when a later reading is higher than the one
    ''' before (5, 5, 6 ends at 6) or after 20 s. Failed queries and unreadable replies just poll
    ''' again every 100 ms.
    ''' </summary>
    Private Sub WaitSweep()

        Dim ReplyMsg As String = ""
        Dim SweepCount As UInt32 = UInt32.MaxValue
        Dim WaitBegin As DateTime = Now
        Do

            If SendCmd("SWEEP_STATE?;", ReplyMsg) = Driver.ReturnCode_OK Then

                Try
                    If CType(Val(ReplyMsg), UInt32) > SweepCount Then Exit Do
                    SweepCount = CType(Val(ReplyMsg), UInt32)
                Catch ex As Exception
                End Try

            End If

            If Now.Subtract(WaitBegin).TotalMilliseconds > 20000 Then Exit Do

            Wait(100)
        Loop

    End Sub

    ''' <summary>
    ''' Sends one command over the socket and waits for its reply line. The instrument answers each
    ''' command with its status code (GetReturnMsg), after the values when it is a query, e.g.
    ''' "UNIT?;" gives "DBM,0;". Reply gets the line without the ";", and the status is returned,
    ''' a warning (2xx) as success. No reply within 5 s gives -1. Offline nothing is sent.
    ''' </summary>
    Private Function SendCmd(ByVal Cmd As String, ByRef Reply As String) As Integer

        WriteLog("SendCmd", Cmd)
        If Not LiveMode Then Return Driver.ReturnCode_OK

        Reply = Sockt.Query(Cmd, 5000).TrimEnd(";"c)
        If Reply = "" Then Return -1
        ' The status is the text after the last comma, or the whole reply if there is none;
        ' "DBM,0" gives 0.
        Dim ReturnCode As Integer = CInt(Val(Reply.Substring(Reply.LastIndexOf(","c) + 1)))
        If ReturnCode <> Driver.ReturnCode_OK Then WriteLog("SendCmd", GetReturnMsg(ReturnCode), Logg.Level.Warn)
        ' Any code below 400, warnings 201 and 202 among them, is passed on as success after being
        ' logged.
        If ReturnCode < 400 Then ReturnCode = Driver.ReturnCode_OK
        Return ReturnCode

    End Function

    ''' <summary>
    ''' Turns a status code into log text; a code not listed gives an empty string.
    ''' </summary>
    Private Function GetReturnMsg(ByVal ReturnCode As Integer) As String

        Dim Ret As String = ""
        Select Case ReturnCode
            Case 0
                Ret = "No error, command successful"
            Case 201
                Ret = "Warning, Command parameter has been corrected"
            Case 202
                Ret = "Warning, PLL unlocked"
            Case 401
                Ret = "Error, remote command is not implemented in the remote module"
            Case 402
                Ret = "Error, invalid parameter"
            Case 403
                Ret = "Error, invalid count of parameters"
            Case 404
                Ret = "Error, invalid parameter range"
            Case 405
                Ret = "Error, last command is not completed"
            Case 406
                Ret = "Error, answer time between remote module and application module is too high"
            Case 407
                Ret = "Error, invalid or corrupt data"
            Case 408
                Ret = "Error, error while accessing the hardware"
            Case 409
                Ret = "Error, command is not supported in this version of the application module"
            Case 410
                Ret = "Error, remote is not activated, please send REMOTE ON first"
            Case 411
                Ret = "Error, command is not supported in the selected mode"
            Case 412
                Ret = "Error, memory of data logger is full"
            Case 413
                Ret = "Error, option code is invalid"
            Case 414
                Ret = "Error, incompatible version"
            Case 415
                Ret = "Error, subindex full"
            Case 416
                Ret = "Error, file counter full"
            Case 417
                Ret = "Error, data lost"
            Case 418
                Ret = "Error, checksum error"
            Case 419
                Ret = "Error, FPGA programming error"
            Case 420
                Ret = "Error, path not found"
            Case 421
                Ret = "Error, break detected"
            Case 422
                Ret = "Error, low battery"
            Case 423
                Ret = "Error, file open error"
            Case 424
                Ret = "Error, data verify error"
            Case 425
                Ret = "Error, error while writing voice comment"
            Case 426
                Ret = "Error, no data available"
            Case 427
                Ret = "Error, program parameter error"
            Case 428
                Ret = "Error, frequencies of equipment do not match"
            Case 429
                Ret = "Error, connected equipment and device frequencies do not match"
            Case 430
                Ret = "Error, self test error was detected"
            Case 431
                Ret = "Error, datalogger reorganization required"
            Case 432
                Ret = "Error, mode not available"

        End Select

        Return Ret

    End Function

#End Region

End Class
