' Acts as a spectrum-analyzer driver for a handheld three-axis field meter that talks over a
' serial port, and turns its raw sample blocks into one trace. Open configures and opens the port,
' then waits until the meter answers a battery query. Setup sends the range frame and runs one
' priming sweep. After that, each Sweep sends a data request, CheckSweepComplete polls until one
' full 3144-byte reply is buffered, and GetTrace reads and scales it. The SendTime and ReciveTime
' stamps, FieldRangeNo and the cached battery string are shared across these calls. With LiveMode
' off, no port is used and GetTrace makes synthetic data instead.
Option Infer Off

Imports Plugin.Driver
Imports Plugin.Logging
Imports System.IO.Ports

Namespace Instruments
	Public Class NardaEHP50F
		Inherits InstDriver	'(Windows 7 SP1 Japanese)
		Implements ISpectrumAnalyzer	'(Windows 7 SP1 Japanese)

#Region "Variables"
		''' <summary>
		''' Working copy of the host's parameters; Open loads the defaults into it and Setup
		''' overwrites it from the caller's set.
		''' </summary>
		Private InstParams As New SaParameter

		'+++++ User define start 1 +++++
		Private ReadOnly RbwItemsHzValue() As Long = {}
		Private ReadOnly VbwItemsHzValue() As Long = {}
		Private ReadOnly DetectorItemsValue() As SaParameter.DetectorType = {}
		Private ReadOnly PreampItemsValue() As String = {}
		Private ReadOnly TracePointsMax As Integer = 1
		Private ReadOnly ModelNameArray() As String = {"Narda EHP-50F"}
		Private SerialPort As SerialPort	'(Windows 7 SP1 Japanese)
		''' <summary>
		''' Index chosen by Setup or ReadParams; GetTrace uses it to pick from four-entry scale
		''' tables, so it must be 0 to 3.
		''' </summary>
		Private FieldRangeNo As Integer
		''' <summary>
		''' Size of one axis block in the reply; three blocks make the 3144 bytes that
		''' CheckSweepComplete waits for and GetTrace reads.
		''' </summary>
		Private Const AXIS_RCV_BYTES As Integer = 1048
		''' <summary>
		''' Number of samples decoded from each axis block, and also the length of each of the four
		''' sections of the trace.
		''' </summary>
		Private Const AXIS_TRACE_LEN As Integer = 413
		''' <summary>
		''' Limits how long CheckSweepComplete waits after the last send, and sets how long
		''' BatteryStatus keeps using its cached value.
		''' </summary>
		Private Const SWEEP_TIMEOUT_SEC As Double = 7	'2015.01.26
		Private Const BAT_ERROR_STR As String = "---"
		''' <summary>
		''' Battery text cached from the last trace or query; it holds the error string until the
		''' meter has answered.
		''' </summary>
		Private BatteryStatus_ As String = BAT_ERROR_STR
		''' <summary>
		''' ValidCount is how many reply blocks a sweep must receive before it counts as complete,
		''' and ReceiveCount is how many have arrived so far.
		''' </summary>
		Private ValidCount As Integer = 1
		Private ReceiveCount As Integer = 0
		''' <summary>
		''' SendTime is stamped on every command write, and ReciveTime is stamped when a full block
		''' is seen; Sweep and BatteryStatus base their decisions on these stamps.
		''' </summary>
		Private SendTime, ReciveTime As Date
		'+++++ User define end 1 +++++

#End Region

#Region "Property"
		''' <summary>
		''' Declares the two settings the host edits, Span and Input/Range, plus the two unit
		''' entries; Setup and ReadParams match these names exactly.
		''' </summary>
		Public ReadOnly Property DefParam() As String() Implements ISpectrumAnalyzer.DefParam
			Get
				'書き方: DefParam, Nmemonic, Flag(bit): 0 - 定義した変数名で認識
				'                                       1 - ニーモニックで認識
				'                                       2 - 引数あり
				'                                       3 - Readから値を取り込む 1:する 0:しない
				'                       商品名, ニーモニック, フラグ, デフォルト値, 値の最小値, 値の最大値, コンボリストy
				Return New String() {"Span, 1,N,,2,0,7,1", "Input/Range, 1,N,,0,0,3,1", "yUnitE, 1, T, , , ,", "yUnitM, 1, T, , , ,"}
			End Get
		End Property

		Public Property IsAbort() As Boolean Implements ISpectrumAnalyzer.IsAbort

		Public ReadOnly Property LiveMode() As Boolean Implements ISpectrumAnalyzer.LiveMode
			Get
				Return MyBase.LiveMode
			End Get
		End Property

		Public ReadOnly Property ModelName() As String Implements ISpectrumAnalyzer.ModelName
			Get
				Return MyBase.ModelName
			End Get
		End Property

		Public ReadOnly Property VisaResource() As String Implements ISpectrumAnalyzer.VisaResource
			Get
				Return MyBase.VisaResourceStr
			End Get
		End Property

		'01.31追加
		Public ReadOnly Property ModelCount() As Integer Implements ISpectrumAnalyzer.ModelCount
			Get
				Return ModelNameArray.Length
			End Get
		End Property

		Public ReadOnly Property ModelNameList(ByVal index As Integer) As String Implements ISpectrumAnalyzer.ModelNameList
			Get
				Dim name As String = ""
				' An index outside the model list returns an empty string rather than throwing.
				If index >= 0 And index < ModelNameArray.Length Then
					name = ModelNameArray(index)
				End If
				Return name
			End Get
		End Property

		Public ReadOnly Property DcCoupl() As Boolean Implements ISpectrumAnalyzer.DcCoupl
			Get
				Return False
			End Get
		End Property

		'+++++ User define start 2 +++++
		Public ReadOnly Property RbwItemsHz() As Long() Implements ISpectrumAnalyzer.RbwItemsHz
			Get
				Return RbwItemsHzValue
			End Get
		End Property

		Public ReadOnly Property VbwItemsHz() As Long() Implements ISpectrumAnalyzer.VbwItemsHz
			Get
				Return VbwItemsHzValue
			End Get
		End Property

		Public ReadOnly Property DetectorItems() As SaParameter.DetectorType() Implements ISpectrumAnalyzer.DetectorItems
			Get
				Return DetectorItemsValue
			End Get
		End Property

		Public ReadOnly Property PreampItems() As String() Implements ISpectrumAnalyzer.PreampItems
			Get
				Return PreampItemsValue
			End Get
		End Property

		'+++++ User define end 2 +++++
#End Region

#Region "Public Method"
		''' <summary>
		''' Returns 0 on success and -1 on failure. If LiveMode is off, only the defaults are loaded
		''' and the port is never opened, which is why every serial method checks LiveMode first.
		''' </summary>
		Public Function Open(ByVal Model As String, ByVal VisaResource As String, ByVal Live As Boolean, ByVal Log As Level) As Integer Implements ISpectrumAnalyzer.Open
			MyBase.ModelName = Model
			MyBase.LiveMode = Live
			LogLevel = Log
			Dim sts As Integer = 0
			Try
				'パラメータの設定
				InstParams.SetDefparam(DefParam, True)

				'ドライバの初期化
				'通信ポート機器オープン等の処理を入れる
				'ここでエラーを返した場合は、メインの方でメッセージ出してSetupに行かない。
				'+++++ User define start 3 +++++
				' デバイスオープン例
				If LiveMode Then
					If (sts = 0) Then
						Try	'(Windows 7 SP1 Japanese)
							' VisaResource is used directly as the COM port name. The port runs at
							' 38400 baud, 8 data bits, no parity, one stop bit and no handshake,
							' with 500 ms timeouts that SendCmd and QueryBatteryState also depend
							' on.
							SerialPort = New SerialPort	'(Windows 7 SP1 Japanese)
							SerialPort.PortName = VisaResource	'(Windows 7 SP1 Japanese)
							SerialPort.BaudRate = 38400	'(Windows 7 SP1 Japanese)
							SerialPort.DataBits = 8	'(Windows 7 SP1 Japanese)
							SerialPort.Parity = Parity.None	'(Windows 7 SP1 Japanese)
							SerialPort.StopBits = StopBits.One	'(Windows 7 SP1 Japanese)
							SerialPort.Handshake = Handshake.None	'(Windows 7 SP1 Japanese)
							SerialPort.ReadTimeout = 500	'(Windows 7 SP1 Japanese)
							SerialPort.WriteTimeout = 500	'(Windows 7 SP1 Japanese)
							SerialPort.Open()		'(Windows 7 SP1 Japanese)
						Catch ex As Exception		'(Windows 7 SP1 Japanese)
							Throw ex	'(Windows 7 SP1 Japanese)
						End Try		'(Windows 7 SP1 Japanese)
						' Repeats the battery query until it returns something other than the
						' error string. Cancelling the prompt closes the port and returns -1, so
						' the host never reaches Setup.
						While QueryBatteryState() = BAT_ERROR_STR
							If MsgBox("EHP-50F dose not respond." & vbCrLf & vbCrLf & "Try again?", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, "Narda EFP-50F") = MsgBoxResult.Cancel Then
								SerialPort.Close()
								Return -1
							End If
							System.Threading.Thread.Sleep(100)
						End While
					End If
				End If
				'+++++ User define end 3 +++++

			Catch ex As Exception
				LogError(ex)
				sts = -1
			End Try

			' The resource string is recorded even when opening failed.
			VisaResourceStr = VisaResource
			Return sts
		End Function

		''' <summary>
		''' Closes the port only if Open created it, so calling this after an offline Open is
		''' harmless.
		''' </summary>
		Public Function Close() As Integer Implements ISpectrumAnalyzer.Close
			Dim sts As Integer = 0
			Try
				'ドライバの終了
				'+++++ User define start 4 +++++
				If SerialPort IsNot Nothing Then
					SerialPort.Close()		'(Windows 7 SP1 Japanese)
				End If
				'+++++ User define end 4 +++++
			Catch ex As Exception
				LogError(ex)
				MsgBox("Close Error: " & ex.Message, MsgBoxStyle.OkOnly, "Narda EHP-50F")

				Return -1
			End Try
			Return sts
		End Function

		Public Function GoToLocal() As Integer Implements ISpectrumAnalyzer.GoToLocal
			'ローカル制御
			Return 0
		End Function

		Public Function Initialize() As Integer Implements ISpectrumAnalyzer.Initialize
			'アナライザ初期化
			'No parameters setup.
			Return 0
		End Function

		Public Function SetDefaults(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.SetDefaults
			'アナライザモデル依存のデフォルト設定
			Dim sts As Integer = 0
			Return sts
		End Function

		Public Function SetDefaults() As Integer Implements ISpectrumAnalyzer.SetDefaults
			SetDefaults(InstParams)
			Return 0
		End Function

		''' <summary>
		''' Stores the chosen ranges and, in live mode, sends them to the meter, then runs one full
		''' sweep so the meter has settled before the host's first real sweep.
		''' </summary>
		Public Function Setup(ByVal Param As SaParameter) As Integer Implements ISpectrumAnalyzer.Setup
			'測定機能の設定
			InstParams.CopyFrom(Param)
			Dim range As Integer, fieldrange As Integer
			' Parameters are matched by name, so any name not found leaves range or fieldrange at
			' 0.
			For i As Integer = 0 To Param.DefParam.Length - 1
				Select Case Param.DefParam(i).Name	'param.ReturnParamName
					Case "Span"
						range = CInt(Param.DefParamVal(i))
					Case "Input/Range"
						fieldrange = CInt(Param.DefParamVal(i))
						Exit Select
				End Select
			Next

			FieldRangeNo = fieldrange

			' Offline mode stops here, after FieldRangeNo is set, because MakeTraceDebug also
			' needs it.
			If LiveMode = False Then
				Return 0
			Else
				'Checking of registered parameters list.
				'Target parameter is not exist.Return -1
				'+++++ User define start 5 +++++
				SendTime = Now
				Try		'(Windows 7 SP1 Japanese)
					SerialPort.DiscardInBuffer()		'(Windows 7 SP1 Japanese)
					' A seven-byte range frame whose fifth and sixth bytes carry the settings. For
					' example, Span 2 gives 48 + 2 = 50, and Input/Range 1 gives &H80 + 1 = &H81.
					Dim snd(6) As Byte
					snd(0) = &H23
					snd(1) = &H30
					snd(2) = &H30
					snd(3) = &H46
					snd(4) = 48 + range
					snd(5) = CByte(&H80 + fieldrange)
					snd(6) = &H2A
					SerialPort.Write(snd, 0, snd.Length)		'(Windows 7 SP1 Japanese)
					' Waits 3 s after the frame. ReciveTime is then stamped, so the Sweep that
					' follows sees less than 200 ms since the last reply and needs only one block.
					System.Threading.Thread.Sleep(3000)
					ReciveTime = Now
					Dim sts As Integer
					Sweep()
					Dim Complete As Boolean
					' Polls every 20 ms. Any nonzero status from CheckSweepComplete, including its
					' 7 s timeout, ends Setup with -1.
					Do
						Threading.Thread.Sleep(20)
						Complete = False
						sts = CheckSweepComplete(Complete)
						If sts Then Return -1
					Loop Until Complete
					' The priming block is dropped because Setup returns no data.
					SerialPort.DiscardInBuffer()		'(Windows 7 SP1 Japanese)
					Return sts
				Catch ex As Exception		'(Windows 7 SP1 Japanese)
					LogError(ex)		'(Windows 7 SP1 Japanese)
					MsgBox("Setup Error: " & ex.Message, MsgBoxStyle.OkOnly, "Narda EHP-50F")		'(Windows 7 SP1 Japanese)
					Return -1	'(Windows 7 SP1 Japanese)
				End Try		'(Windows 7 SP1 Japanese)
				'+++++ User define end 5 +++++
			End If

		End Function

		''' <summary>
		''' Reads the meter's current settings back into Param. The reply is taken up to "*", and
		''' its third and fourth characters are single digits. For example, digits 2 and 1 give Span
		''' 2 and Input/Range 1.
		''' </summary>
		Public Function ReadParams(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.ReadParams
			'機器の設定ダンプ
			Dim sts As Integer = 0
			If LiveMode = False Then
				Return sts
			Else
				Dim ReadDat As String = ""
				sts = SendCmd("#00?I*", ReadDat)
				' A failed exchange or a reply shorter than four characters returns -1 before any
				' Substring could throw.
				If sts <> 0 OrElse ReadDat.Length < 4 Then Return -1

				Dim range As Integer = CInt(ReadDat.Substring(2, 1))

				Dim fieldrange As Integer = CInt(ReadDat.Substring(3, 1))
				For i As Integer = 0 To Param.DefParam.Length - 1
					Select Case Param.DefParam(i).Name	'param.ReturnParamName
						Case "Span"
							Param.DefParamVal(i) = CStr(range)
						Case "Input/Range"
							Param.DefParamVal(i) = CStr(fieldrange)
							Exit Select
					End Select
				Next
				FieldRangeNo = fieldrange
				Return sts
			End If
		End Function

		''' <summary>
		''' Mode and SweepCount are ignored. Each call asks for exactly one data block, or two if
		''' the meter has been idle.
		''' </summary>
		Public Function Sweep(Optional ByVal Mode As SaParameter.TraceModeType = SaParameter.TraceModeType.TM_CLEAR_WRITE, Optional ByVal SweepCount As Integer = 1) As Integer Implements ISpectrumAnalyzer.Sweep
			'掃引開始
			If LiveMode = False Then
				Return 0
			Else
				ReceiveCount = 0
				ValidCount = 1
				' If more than 200 ms have passed since the last full reply, two blocks are
				' required. The first one then triggers a resend in CheckSweepComplete and is
				' discarded.
				If Now.Subtract(ReciveTime).TotalMilliseconds > 200 Then
					ValidCount = 2
				End If
				Return SendDataCmd()
			End If
		End Function

		''' <summary>
		''' Clears leftover input before requesting data, so that the 3144-byte count
		''' CheckSweepComplete waits for comes only from this request.
		''' </summary>
		Private Function SendDataCmd() As Integer
			Dim sts As Integer = 0

			SendTime = Now
			If LiveMode Then
				Try		'(Windows 7 SP1 Japanese)
					SerialPort.DiscardInBuffer()		'(Windows 7 SP1 Japanese)
					SerialPort.Write("#00m7*")		'(Windows 7 SP1 Japanese)
				Catch ex As Exception		'(Windows 7 SP1 Japanese)
					LogError(ex)
					MsgBox("Send Error: " & ex.Message, MsgBoxStyle.OkOnly, "Narda EHP-50F")
					Return -1
				End Try
			End If

			Return sts
		End Function

		''' <summary>
		''' Does not block. Each call checks the buffer once, and the caller polls it until Complete
		''' is True or the status is nonzero.
		''' </summary>
		Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements ISpectrumAnalyzer.CheckSweepComplete
			'掃引完了に変化があるまで待つ
			Dim sts As Integer = 0
			If LiveMode = False Then
				Complete = True
				Return 0
			Else
				Dim comp As Boolean = False

				Try		'(Windows 7 SP1 Japanese)
					' The 100 ms guard after a send, together with the full three-block byte
					' count, decides when a reply has arrived.
					If Now.Subtract(SendTime).TotalMilliseconds > 100 AndAlso SerialPort.BytesToRead >= 3144 Then		'(Windows 7 SP1 Japanese)
						ReciveTime = Now
						ReceiveCount += 1
						If ReceiveCount >= ValidCount Then
							comp = True
						Else
							' The block is not yet the one needed. The request is resent, which
							' clears the buffer and restarts SendTime, so the timeout is measured
							' from this resend.
							sts = SendDataCmd()
						End If
					End If
				Catch ex As Exception	'(Windows 7 SP1 Japanese)
					LogError(ex)
					MsgBox("CheckSweepComplete Error: " & ex.Message, MsgBoxStyle.OkOnly, "Narda EHP-50F")
					Return -1
				End Try		'(Windows 7 SP1 Japanese)
				'+++++ User define end 6++++
				Complete = comp
				' The timeout counts from the most recent send, so a sweep needing two blocks can
				' take up to 7 s after the second request.
				If Complete = False And Now.Subtract(SendTime).TotalSeconds >= SWEEP_TIMEOUT_SEC Then
					sts = -1
					MsgBox("CheckSweepComplete Error: Time out", MsgBoxStyle.OkOnly, "Narda EHP-50F")
				End If
				Return sts
			End If

		End Function

		''' <summary>
		''' Produces 1652 values: X, Y and Z at offsets 0, 413 and 826, then the total magnitude at
		''' 1239. Offset and traceNum are not used.
		''' </summary>
		Public Function GetTrace(ByRef Trace() As Double, Optional ByVal Offset As Double = 0, Optional ByVal traceNum As Integer = 1) As Integer Implements ISpectrumAnalyzer.GetTrace
			'データの取り込み
			Dim sts As Integer = 0
			If LiveMode = False Then
				MakeTraceDebug(Trace)
				Return sts
			Else
				'+++++ User define start 7 +++++
				Dim RcvData(3143) As Byte
				Try		'(Windows 7 SP1 Japanese)
					SerialPort.Read(RcvData, 0, 3144)		'(Windows 7 SP1 Japanese)
				Catch ex As Exception	'(Windows 7 SP1 Japanese)
					LogError(ex)
					MsgBox("Read Error: " & ex.Message, MsgBoxStyle.OkOnly, "Narda EHP-50F")
					Return -1
				End Try		'(Windows 7 SP1 Japanese)
				Dim BatteryStatus As Byte = 0
				Dim cnt As Integer
				' The battery byte sits at offset &H13 of the first axis block, so every trace
				' also refreshes the cached battery text.
				cnt = &H13
				BatteryStatus = RcvData(cnt)
				BatteryStatus_ = CalcBatteryStatus(BatteryStatus)
				' Per-range scale factor and power-of-ten exponent, both indexed by FieldRangeNo.
				Dim rage As Double() = New Double(3) {0.00021, 0.00001687, 0.00002703, 0.00000279} '2015.01.26
				Dim ofst As Integer() = New Integer(3) {0, 3, -6, -3} '2015.01.26

				ReDim Trace(1651)
				Dim Data(2)() As Double
				For z As Integer = 0 To Data.Length - 1
					ReDim Data(z)(AXIS_TRACE_LEN - 1)
				Next
				For p As Integer = 0 To 2
					' Bytes 2 and 3 of each axis block form a big-endian exponent. Samples start
					' at byte 24, so for axis 1 the first sample is at 1048 + 24 = 1072.
					Dim updn0 As Integer = AXIS_RCV_BYTES * p + 2
					Dim updn As Double = RcvData(updn0) * 256 + RcvData(updn0 + 1)
					For i As Integer = 24 To AXIS_TRACE_LEN + 23
						Dim idx As Integer = AXIS_RCV_BYTES * p + 2 * (i - 24) + 24
						' For example, sample bytes 1 and 0 give 256, exponent 1 gives 512, and
						' range 0 gives 512 × 0.00021 × 10^0 = 0.10752.
						Dim MyData As Double = ((RcvData(idx) * 256 + RcvData(idx + 1)) * 2 ^ updn) * rage(FieldRangeNo)	'2014.10.01
						MyData = MyData * 10 ^ ofst(FieldRangeNo)	'2015.01.29
						Data(p)(i - 24) = MyData
					Next
					Array.Copy(Data(p), 0, Trace, AXIS_TRACE_LEN * p, AXIS_TRACE_LEN)
				Next

				'TotalAXIS
				Dim wkdat(AXIS_TRACE_LEN - 1) As Double
				' The total for each point is the root-sum-square of the three axes at that same
				' index.
				For i As Integer = 0 To AXIS_TRACE_LEN - 1
					wkdat(i) = Math.Sqrt((Math.Pow(Data(0)(i), 2) + Math.Pow(Data(1)(i), 2) + Math.Pow(Data(2)(i), 2)))
				Next
				Array.Copy(wkdat, 0, Trace, 1239, AXIS_TRACE_LEN)
				'+++++ User define end 7 +++++
				Return sts
			End If
		End Function

		Private Function MakeTraceDebug(ByRef Trace() As Double) As Integer
			Dim sts As Integer = 0
			Dim rage As Double() = New Double(3) {0.00021, 0.00001687, 0.00002703, 0.00000279}
			Dim ofst As Integer() = New Integer(3) {0, 3, -6, -3}

			ReDim Trace(1651)
			Dim Data(2)() As Double
			For z As Integer = 0 To Data.Length - 1
				ReDim Data(z)(AXIS_TRACE_LEN - 1)
			Next
			For p As Integer = 0 To 2
				Dim updn As Double = p
				For i As Integer = 24 To AXIS_TRACE_LEN + 23
					' The raw value falls as 65535 / (n + 1) and is reduced by up to 30% at
					' random. For example, n = 0 with Rnd = 0 gives 65535.
					Dim MyData As Double = ((CInt(65535 / (i - 24 + 1) * (1 - 0.3 * (Rnd())))) * 2 ^ updn) * rage(FieldRangeNo)
					MyData = MyData * 10 ^ ofst(FieldRangeNo)
					Data(p)(i - 24) = MyData
				Next
				Array.Copy(Data(p), 0, Trace, AXIS_TRACE_LEN * p, AXIS_TRACE_LEN)
			Next

			'TotalAXIS
			Dim wkdat(AXIS_TRACE_LEN - 1) As Double
			For i As Integer = 0 To AXIS_TRACE_LEN - 1
				wkdat(i) = Math.Sqrt((Math.Pow(Data(0)(i), 2) + Math.Pow(Data(1)(i), 2) + Math.Pow(Data(2)(i), 2)))
			Next
			Array.Copy(wkdat, 0, Trace, 1239, AXIS_TRACE_LEN)
			Return sts
		End Function

		Public Function Alignment(ByVal State As Boolean) As Integer Implements ISpectrumAnalyzer.Alignment
			'アライメント
			Return 0
		End Function

		Public Function SetContinuousSweep() As Integer Implements ISpectrumAnalyzer.SetContinuousSweep
			Return 0
		End Function

		Public Function SetSingleSweep() As Integer Implements ISpectrumAnalyzer.SetSingleSweep
			Return 0
		End Function

		Public Function [Send](ByVal Sd As String) As Integer Implements ISpectrumAnalyzer.Send
			Return SendCmd(Sd, Nothing)
		End Function

		''' <summary>
		''' "BatteryCheck" returns the cached or freshly queried battery text. "BatteryCheckCmd"
		''' first sends a command and waits for a reply without showing message boxes. Any other
		''' request leaves Rd unchanged, and the function returns 0 in every case.
		''' </summary>
		Public Function SendRecive(ByVal Sd As String, ByRef Rd As String) As Integer Implements ISpectrumAnalyzer.SendRecive
			Select Case Sd
				Case "BatteryCheck"
					Rd = BatteryStatus
				Case "BatteryCheckCmd"
					Dim ReadDat As String = ""
					' A failed exchange forces the cache to the error string, so the next
					' BatteryCheck queries the meter again if no sweep is in progress.
					If SendCmd("#00d*", ReadDat, False) = 0 Then
						Rd = BatteryStatus
					Else
						BatteryStatus_ = BAT_ERROR_STR
						Rd = BatteryStatus_
					End If
				Case Else
			End Select
			Return 0
		End Function

		Public Function QueryError(ByVal ErrMsg As String) As Integer Implements ISpectrumAnalyzer.QueryError
			'エラー照会
			Return 0
		End Function

		''' <summary>
		''' Reports False for both flags when they are passed as Boolean, telling the host not to
		''' update or interrupt during a sweep.
		''' </summary>
		Public Function MultiFunction(ByVal func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements ISpectrumAnalyzer.MultiFunction
			Dim sts As Integer = 0
			Select Case func
				Case "UpdateDuringSweepMode"
					If (obj1.GetType Is GetType(Boolean)) Then obj1 = False
				Case "SweepInterruptable"
					If (obj1.GetType Is GetType(Boolean)) Then obj1 = False
				Case Else
			End Select
			Return sts
		End Function

		'SerialPort 2015.06.03
		Private Function SendCmd(ByVal Cmd As String, Optional ByRef ReadDat As String = Nothing, Optional ByVal DispErrMsg As Boolean = True) As Integer
			' If ReadDat is Nothing, only the write is done. Otherwise the reply is read up to
			' "*", and a 500 ms read timeout returns -1.
			If LiveMode = False Then Return 0
			Dim ReadData As String
			Try		'(Windows 7 SP1 Japanese)
				SerialPort.DiscardInBuffer()
				SerialPort.Write(Cmd)		'(Windows 7 SP1 Japanese)
			Catch ex As Exception
				LogError(ex)
				If DispErrMsg Then
					MsgBox("Send Error: " & ex.Message, MsgBoxStyle.OkOnly, "Narda EHP-50F")
				End If
				Return -1
			End Try		'(Windows 7 SP1 Japanese)

			If IsNothing(ReadDat) Then Return 0

			Try
				' ReadTo removes the delimiter, so it is added back to keep the reply whole.
				ReadData = SerialPort.ReadTo("*")
				ReadData += "*"
			Catch ex As Exception	'(Windows 7 SP1 Japanese)
				LogError(ex)
				If DispErrMsg Then
					MsgBox("Read Error: " & ex.Message, MsgBoxStyle.OkOnly, "Narda EHP-50F")
				End If
				Return -1
			End Try		'(Windows 7 SP1 Japanese)

			ReadDat = ReadData
			Return 0
		End Function

		''' <summary>
		''' 255 means full charge and 244 maps to the error string. Any other byte is scaled to
		''' volts; for example, 200 gives 200 × 0.0165 + 2.0 = "5.30".
		''' </summary>
		Private Function CalcBatteryStatus(ByVal StatusValue As Byte) As String
			Select Case StatusValue
				Case 255
					Return "Fully charged"
				Case 244
					Return BAT_ERROR_STR
				Case Else
					Return (StatusValue * 0.0165 + 2.0).ToString("0.00")
			End Select
		End Function

		''' <summary>
		''' Offline mode returns a fixed reading. Within 7 s of a send, the value cached by GetTrace
		''' is used instead of querying, because the query clears the input buffer and would discard
		''' pending sweep data.
		''' </summary>
		Private ReadOnly Property BatteryStatus() As String
			Get
				If LiveMode = False Then
					Return "3.59"
				End If

				If Now.Subtract(SendTime).TotalSeconds < SWEEP_TIMEOUT_SEC Then
					Return BatteryStatus_
				End If

				BatteryStatus_ = QueryBatteryState()
				Return BatteryStatus_
			End Get
		End Property

		''' <summary>
		''' Returns the error string when the port is missing or closed, when no reply comes, or
		''' when the reply does not start with &amp;H23.
		''' </summary>
		Private Function QueryBatteryState() As String
			Dim statusString As String = BAT_ERROR_STR
			If SerialPort Is Nothing Then Return statusString

			Try
				If Not SerialPort.IsOpen Then Return statusString
				SerialPort.DiscardInBuffer()
				SerialPort.Write("#00?Q*")

				Dim sw As New Stopwatch
				sw.Start()
				Dim rec(1) As Byte
				' Checks every millisecond until more than two bytes are waiting or the port's
				' ReadTimeout has passed, then reads just the first two bytes.
				While 1
					Threading.Thread.Sleep(1)
					If SerialPort.BytesToRead > 2 Then
						SerialPort.Read(rec, 0, 2)
						Exit While
					End If
					If sw.ElapsedMilliseconds > SerialPort.ReadTimeout Then Exit While
				End While
				sw.Stop()

				' If nothing was read, rec stays all zero and the error string is kept.
				If rec(0) = &H23 Then	'#
					Dim StatusValue As Byte = rec(1)
					statusString = CalcBatteryStatus(StatusValue)
				End If
			Catch ex As Exception
				LogError(ex)
				MsgBox("SerialPort Error: " & ex.Message, MsgBoxStyle.OkOnly, "Narda EHP-50F")
			End Try

			Return statusString
		End Function
#End Region
	End Class
End Namespace
