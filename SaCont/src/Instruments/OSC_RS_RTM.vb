' Drives an oscilloscope through the spectrum-analyzer interface, so the host can read channel 1
' as a trace. Open connects and loads the DefParam table into InstParams. Setup sends each table
' entry to the instrument, and ReadParams reads the same entries back by name. A capture runs as
' Sweep, then repeated CheckSweepComplete calls until the Operation Complete bit appears, then
' GetTrace, which fetches channel 1 as binary floats. SendCmd and QueryCmd carry most commands; in
' offline mode they send nothing and report success, and queries answer "0".
Option Strict Off
Option Explicit On

Imports System.Exception
Imports System.Threading
Imports Plugin
Imports Plugin.Driver
Imports Plugin.Common

Namespace Instruments
	Public Class OSC_RS_RTM 'R&S
		Inherits Driver.InstDriver
		Implements Driver.ISpectrumAnalyzer

		''' <summary>
		''' The driver's own parameter set. Open fills it from DefParam, Setup overwrites it through
		''' CopyFrom, and the parameterless SetDefaults resets it.
		''' </summary>
		Private InstParams As New SaParameter
		''' <summary>
		''' ModelCount and ModelNameList both read this array, so adding a name here makes it
		''' selectable with no other change.
		''' </summary>
		Private ReadOnly ModelNameArray() As String =
				 {"R&S RTM-2000"}

		'----------------------------------------------------
		'	Common method
		'----------------------------------------------------

#Region " Property "

		''' <summary>
		''' Open parses this table through SetDefparam. The leading name of each entry must match a
		''' Case label in Setup and ReadParams, or that entry is skipped. The Trig Source entry must
		''' stay before Trig Level, because Level picks its command from the source read or sent
		''' just before it.
		''' </summary>
		Public ReadOnly Property DefParam() As String() Implements Driver.ISpectrumAnalyzer.DefParam
			Get
				Return New String() {"CH1 Coupling, 1,CB,_,DCL,DC,DCL,AC,ACL",
									 "CH1 Scale, 1,T,V/Div (1m～10), 1,0.001,10",
									 "CH1 Position, 1,N,Div, 0,-4,4,0.1",
									 "Hori Scale, 1,T,S/Div (1n～50), 1m,1,50",
									 "Hori Position, 1,T,S, 0.0,-10,10",
									 "Trig Source, 1,CB,_,EXT,CH1,EXT",
									 "Trig Slope, 1,CB,_,POS,POS,NEG",
									 "Trig Level, 1,T,V, 5,-10,10",
									 "Trig Coupling, 1,CB,_,DC,DC,AC",
									 "TracePoints, 1,LV,,10000",
									 "SweepTime, 1,LV,S,1"}
			End Get
		End Property
		Public Property IsAbort() As Boolean Implements Driver.ISpectrumAnalyzer.IsAbort

		Public ReadOnly Property LiveMode() As Boolean Implements Driver.ISpectrumAnalyzer.LiveMode
			Get
				Return MyBase.LiveMode
			End Get
		End Property

		Public ReadOnly Property ModelName() As String Implements Driver.ISpectrumAnalyzer.ModelName
			Get
				Return MyBase.ModelName
			End Get
		End Property

		Public ReadOnly Property VisaResource() As String Implements Driver.ISpectrumAnalyzer.VisaResource
			Get
				Return MyBase.VisaResourceStr
			End Get
		End Property

		Public ReadOnly Property ModelCount() As Integer Implements Driver.ISpectrumAnalyzer.ModelCount
			Get
				Return ModelNameArray.Length
			End Get
		End Property

		''' <summary>
		''' Returns an empty string for an index outside the array instead of throwing. For example,
		''' index 1 gives "" because the array holds one name.
		''' </summary>
		Public ReadOnly Property ModelNameList(index As Integer) As String Implements Driver.ISpectrumAnalyzer.ModelNameList
			Get
				Dim rst As String = ""
				If index >= 0 And index < ModelNameArray.Length Then
					rst = ModelNameArray(index)
				End If
				Return rst
			End Get
		End Property

		Public ReadOnly Property DcCoupl() As Boolean Implements Driver.ISpectrumAnalyzer.DcCoupl
			Get
				Return False
			End Get
		End Property

		''' <summary>
		''' This method and the three below return Nothing because the driver has no bandwidth,
		''' detector or preamp choices.
		''' </summary>
		Public ReadOnly Property RbwItemsHz() As Long() Implements Driver.ISpectrumAnalyzer.RbwItemsHz
			Get
				Return Nothing
			End Get
		End Property

		Public ReadOnly Property VbwItemsHz() As Long() Implements Driver.ISpectrumAnalyzer.VbwItemsHz
			Get
				Return Nothing
			End Get
		End Property

		Public ReadOnly Property DetectorItems() As SaParameter.DetectorType() Implements Driver.ISpectrumAnalyzer.DetectorItems
			Get
				Return Nothing
			End Get
		End Property

		Public ReadOnly Property PreampItems() As String() Implements Driver.ISpectrumAnalyzer.PreampItems
			Get
				Return Nothing
			End Get
		End Property

#End Region

		''' <summary>
		''' Returns 0 on success. If the first connection attempt fails, it waits one second and
		''' tries once more. Any exception is logged and gives -1.
		''' </summary>
		Public Function Open(Model As String, VisaResource As String, Live As Boolean, Log As Logging.Level) As Integer Implements Driver.ISpectrumAnalyzer.Open
			MyBase.ModelName = Model
			MyBase.LiveMode = Live
			MyBase.LogLevel = Log

			Try
				Open = MyBase.Open(VisaResource)
				If Open <> 0 Then
					Wait(1000)
					Open = MyBase.Open(VisaResource)
				End If
				If Open = 0 Then
					' These link settings and the parameter table are applied only after a
					' successful open, so a failed open leaves InstParams unchanged.
					MyBase.TimeOut = 500
					MyBase.TerminateStr = vbLf
					MyBase.SendEoi = True

					InstParams.SetDefparam(DefParam, True)

				End If
			Catch e As System.Exception
				LogError(e)
				Open = -1
			End Try
		End Function

		Public Function Close() As Integer Implements Driver.ISpectrumAnalyzer.Close
			Return MyBase.Close()
		End Function

		''' <summary>
		''' Returns 0 without sending anything to the instrument.
		''' </summary>
		Public Function GoToLocal() As Integer Implements Driver.ISpectrumAnalyzer.GoToLocal
			Return 0
		End Function

		Public Function Initialize() As Integer Implements Driver.ISpectrumAnalyzer.Initialize
			Return SendCmd("*RST")
		End Function

		''' <summary>
		''' Sets the fixed trace fields, then copies each table entry's DefValue into DefParamVal,
		''' so every entry returns to its declared default. For example, CH1 Scale returns to 1.
		''' </summary>
		Public Function SetDefaults(ByRef Param As SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.SetDefaults
			Param.TracePoints = 10000
			Param.FreqStartHz = 1
			Param.FreqStopHz = 1
			Param.SweepTimeS = 1
			For i As Integer = 0 To Param.DefParam.Length - 1
				Param.DefParamVal(i) = Param.DefParam(i).DefValue
			Next i
			Return 0
		End Function

		Public Function SetDefaults() As Integer Implements Driver.ISpectrumAnalyzer.SetDefaults
			SetDefaults(InstParams)
			Return 0
		End Function

		''' <summary>
		''' The return value is the result of STOP alone. If STOP fails, no setting is sent, but the
		''' loop still runs and changes nothing. Later send failures do not change the result.
		''' </summary>
		Public Function Setup(Param As SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.Setup
			Dim ans As String = ""

			Dim CHIdx As String = "1"
			Dim TrigSour As String = "EXT"

			InstParams.CopyFrom(Param)

			Setup = SendCmd("STOP")
			' Entries are handled in table order. TracePoints and SweepTime have no Case here, so
			' for them only the *OPC? wait runs.
			For i As Integer = 0 To Param.DefParam.Length - 1
				Select Case Param.DefParam(i).Name
					Case "CH1 Coupling"
						If Setup = 0 Then SendCmd("CHAN" & CHIdx & ":COUP " & Param.DefParamVal(i))
					Case "CH1 Scale"
						' Scale and position values pass through UnitEx.RemoveSubUnit before
						' sending, because the table stores them as text with sub-units.
						Dim tmp = UnitEx.RemoveSubUnit(Param.DefParamVal(i))
						If Setup = 0 Then SendCmd("CHAN" & CHIdx & ":SCAL " & tmp.ToString)
					Case "CH1 Position"
						If Setup = 0 Then SendCmd("CHAN" & CHIdx & ":POS " & Param.DefParamVal(i))
					Case "Hori Scale"
						Dim tmp = UnitEx.RemoveSubUnit(Param.DefParamVal(i))
						If Setup = 0 Then SendCmd("TIM:SCAL " & tmp.ToString)
					Case "Hori Position"
						Dim tmp = UnitEx.RemoveSubUnit(Param.DefParamVal(i))
						If Setup = 0 Then SendCmd("TIM:POS " & tmp.ToString)
					Case "Trig Source"
						If Setup = 0 Then SendCmd("TRIG:A:TYPE EDGE")
						TrigSour = Param.DefParamVal(i)
						If Setup = 0 Then SendCmd("TRIG:A:SOUR " & TrigSour)
					Case "Trig Slope"
						If Setup = 0 Then SendCmd("TRIG:A:EDGE:SLOP " & Param.DefParamVal(i))
					Case "Trig Level"
						Dim tmp As Double = UnitEx.RemoveSubUnit(Param.DefParamVal(i))
						' The external trigger uses level index 5, and a channel source uses
						' CHIdx. For example, source CH1 with level 2 sends "TRIG:A:LEV1:VAL 2".
						' TrigSour stays "EXT" unless a Trig Source entry came earlier.
						If TrigSour = "EXT" Then
							If Setup = 0 Then SendCmd("TRIG:A:LEV" & "5" & ":VAL " & tmp.ToString)
						Else
							If Setup = 0 Then SendCmd("TRIG:A:LEV" & CHIdx & ":VAL " & tmp.ToString)
						End If
					Case "Trig Coupling"
						If Setup = 0 Then SendCmd("TRIG:EXT:COUP " & Param.DefParamVal(i))
				End Select
				'-----------------------------------------------------
				If Setup = 0 Then QueryCmd("*OPC?", ans, 3000)
			Next i
		End Function

		''' <summary>
		''' In offline mode it returns 0 and leaves Param untouched. Live, it stops acquisition,
		''' reads each value, writes it back as text, and restarts with RUN. The return is RUN's
		''' result.
		''' </summary>
		Public Function ReadParams(ByRef Param As SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.ReadParams
			Dim ret As Integer = 0
			Dim ans As String = ""

			If LiveMode = False Then
				Return ret
			End If

			ret = SendCmd("STOP")
			Dim ch As String = "1"
			Dim TrigSour As String = "EXT"
			' The waveform's sample count and time span come from the header of the channel's
			' data: start, stop, sample count, values per sample.
			Dim Head As String() = Nothing
			' The header is split once before the loop, so the TracePoints and SweepTime entries
			' reuse it.
			If ret = 0 Then SendCmd("CHAN1:DATA:POIN DEF") : QueryCmd("CHAN1:DATA:HEAD?", ans) : Head = ans.Split(",")
			For i As Integer = 0 To Param.DefParam.Length - 1
				Select Case Param.DefParam(i).Name
					Case "CH1 Coupling"
						If ret = 0 Then QueryCmd("CHAN" & ch & ":COUP?", ans)
						If ret = 0 Then Param.DefParamVal(i) = ans
					Case "CH1 Scale"
						If ret = 0 Then QueryCmd("CHAN" & ch & ":SCAL?", ans)
						Dim VperDivV As Double = If(ret = 0, CDbl(ans), 0)
						If ret = 0 Then Param.DefParamVal(i) = UnitEx.AddSubUnit(VperDivV, "")
					Case "CH1 Position"
						If ret = 0 Then QueryCmd("CHAN" & ch & ":POS?", ans)
						Dim div As Double = If(ret = 0, CDbl(ans), 0)
						' The position is stored with one decimal. For example, 1.23 divisions
						' becomes "1.2".
						If ret = 0 Then Param.DefParamVal(i) = div.ToString("F1")
					Case "Hori Scale"
						If ret = 0 Then QueryCmd("TIM:SCAL?", ans)
						Dim scal As Double = If(ret = 0, CDbl(ans), 0)
						If ret = 0 Then Param.DefParamVal(i) = UnitEx.AddSubUnit(scal, "")
					Case "Hori Position"
						If ret = 0 Then QueryCmd("TIM:POS?", ans)
						Dim pos As Double = If(ret = 0, CDbl(ans), 0)
						If ret = 0 Then Param.DefParamVal(i) = UnitEx.AddSubUnit(pos, "")
					Case "Trig Source"
						If ret = 0 Then QueryCmd("TRIG:A:SOUR?", ans)
						TrigSour = ans
						If ret = 0 Then Param.DefParamVal(i) = TrigSour
					Case "Trig Slope"
						If ret = 0 Then QueryCmd("TRIG:A:EDGE:SLOP?", ans)
						If ret = 0 Then Param.DefParamVal(i) = ans
					Case "Trig Level"
						If TrigSour = "EXT" Then
							If ret = 0 Then QueryCmd("TRIG:A:LEV" & "5" & ":VAL?", ans)
						Else
							If ret = 0 Then QueryCmd("TRIG:A:LEV" & "1" & ":VAL?", ans)
						End If
						Dim lev As Double = If(ret = 0, CDbl(ans), 0)
						If ret = 0 Then Param.DefParamVal(i) = UnitEx.AddSubUnit(lev, "")
					Case "Trig Coupling"
						If ret = 0 Then QueryCmd("TRIG:EXT:COUP?", ans)
						If ret = 0 Then Param.DefParamVal(i) = ans
					Case "TracePoints"
						If ret = 0 Then Param.TracePoints = CInt(Head(2)) : Param.DefParamVal(i) = Param.TracePoints.ToString
					Case "SweepTime"
						' SweepTimeS is stop time minus start time. For example, a header of
						' -0.005,0.005,10000,1 gives 0.01 s and 10000 trace points.
						If ret = 0 Then Param.SweepTimeS = CDbl(Head(1)) - CDbl(Head(0)) : Param.DefParamVal(i) = UnitEx.AddSubUnit(Param.SweepTimeS, "")
				End Select
			Next i

			ret = SendCmd("RUN")

			Return ret
		End Function

		''' <summary>
		''' Mode and SweepCount are ignored. *CLS clears the event register first, so an Operation
		''' Complete bit left from an earlier command cannot end the poll early. *OPC then sets that
		''' bit once the single acquisition finishes.
		''' </summary>
		Public Function Sweep(Optional Mode As SaParameter.TraceModeType = SaParameter.TraceModeType.NORMAL,
							  Optional SweepCount As Integer = 1) As Integer Implements Driver.ISpectrumAnalyzer.Sweep
			SendCmd("TRIG:A:MODE NORM")
			Return SendCmd("*CLS;SING;*OPC")
		End Function

		Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements Driver.ISpectrumAnalyzer.CheckSweepComplete
			Dim ans As String = ""
			Dim est As Integer

			Complete = False
			' Offline every poll reports completion at once, as the other drivers do.
			If LiveMode = False Then Complete = True : Return 0
			' The query waits up to 2000 for the register reply. On a failed query, Complete stays
			' False and the error status is returned.
			CheckSweepComplete = QueryCmd("*ESR?", ans, 2000)
			If CheckSweepComplete = 0 Then
				' *ESR? returns the event status register as a number. Complete is True when
				' the Operation Complete bit (1) is set. Any value of 4 or more
				' has a bit from 2 upward set, so one entry is read from the error queue. Example:
				' 33 (32 + 1) sets Complete True and reads one error entry.
				est = ans
				Complete = (est And 1) = 1
				If est >= 4 Then
					QueryCmd("SYST:ERR?", ans)
				End If
			End If
		End Function

#Region " GetTrace "

		Public Function GetTrace(ByRef Trace As Double(),
							Optional Offset As Double = 0, Optional traceNum As Integer = 1) As Integer _
				Implements Driver.ISpectrumAnalyzer.GetTrace
			Dim Offset_ As Double = Offset
			Dim ret As Integer = 0

			ret = GetTraceBR(Trace, Offset_, traceNum)
			Return ret
		End Function
		''' <summary>
		''' Works in four steps: it switches to binary float transfer, reads the header to size the
		''' buffer from its third field, requests the data, and reads it into that buffer. Any
		''' exception, including a header that will not split or convert, gives -1.
		''' </summary>
		Private Function GetTraceBR(ByRef Trace As Double(),
							Optional Offset As Double = 0, Optional traceNum As Integer = 1) As Integer
			Dim Offset_ As Double = Offset
			Dim ret As Integer = 0
			Dim ans As String = ""

			Try
				ret = SendCmd("FORM REAL")
				If ret = 0 Then ret = SendCmd("CHAN1:DATA:POIN DEF")
				If ret = 0 Then ret = QueryCmd("CHAN1:DATA:HEAD?", ans)
				Dim dataCount As Integer = CInt(ans.Split(",")(2))
				Dim data_ As Single() = New Single(dataCount - 1) {}
				If ret = 0 Then ret = Write("CHAN1:DATA?")
				If ret = 0 Then ret = Read(data_, 0)
				If ret < 0 Then Exit Try
				' Each sample becomes a Double with Offset added. For example, a sample of 0.5
				' with an offset of 1 becomes 1.5. With a zero offset the addition is skipped.
				If Offset_ = 0 Then
					Trace = Array.ConvertAll(data_, Function(iRd As Single) CType(iRd, Double))
				Else
					Trace = Array.ConvertAll(data_, Function(iRd As Single) CType(iRd + Offset_, Double))
				End If
			Catch e As System.Exception
				ret = -1
			End Try
			Return ret
		End Function

#End Region

		Public Function Alignment(State As Boolean) As Integer Implements Driver.ISpectrumAnalyzer.Alignment
			Return 0
		End Function
		''' <summary>
		''' Returns the result of RUN; the trigger-mode command's result is not checked.
		''' </summary>
		Public Function SetContinuousSweep() As Integer Implements Driver.ISpectrumAnalyzer.SetContinuousSweep
			SendCmd("TRIG:A:MODE AUTO")
			Return SendCmd("RUN")
		End Function
		''' <summary>
		''' Unlike Sweep, this sends no *CLS or *OPC.
		''' </summary>
		Public Function SetSingleSweep() As Integer Implements Driver.ISpectrumAnalyzer.SetSingleSweep
			SendCmd("TRIG:A:MODE NORM")
			Return SendCmd("SING")
		End Function
		Public Function Send(Sd As String) As Integer Implements Driver.ISpectrumAnalyzer.Send
			Return SendCmd(Sd)
		End Function
		Public Function SendRecive(Sd As String, ByRef Rd As String) As Integer Implements Driver.ISpectrumAnalyzer.SendRecive
			Return QueryCmd(Sd, Rd)
		End Function
		''' <summary>
		''' Returns the numeric code before the first comma of the error-queue reply. For example, a
		''' reply beginning "-100," gives -100. If the write or read fails, it returns 0.
		''' </summary>
		Public Function QueryError(ErrMsg As String) As Integer Implements Driver.ISpectrumAnalyzer.QueryError
			Dim QueryError_ As Integer = 0
			Dim ret As Integer
			''--------------------------------------------
			ret = [Write]("SYST:ERR?")
			If ret = 0 Then ret = [Read](ErrMsg, 256)
			If ret = 0 Then
				QueryError_ = ErrMsg.Split(",")(0)
			End If
			Return QueryError_
		End Function
		Public Function MultiFunction(func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements Driver.ISpectrumAnalyzer.MultiFunction

		End Function

#Region "Low Level"

		''' <summary>
		''' Offline, it returns 0 without sending. Live, it returns Write's result; an exception is
		''' logged, shown in a message box, and gives -1.
		''' </summary>
		Private Function SendCmd(Cmd As String) As Integer
			SendCmd = 0
			If LiveMode = True Then
				Try
					SendCmd = [Write](Cmd)
				Catch e As System.Exception
					LogError(e)
					MsgBox("Send Error: " & e.Message)
					Return -1
				End Try
			End If
		End Function
		''' <summary>
		''' Offline, it answers "0", so numeric conversions by callers give 0. Live, it returns
		''' ReadStr's status, which replaces the status from Write. A failure in either step is
		''' logged, shown, and gives -1.
		''' </summary>
		Private Function QueryCmd(Cmd As String,
							  ByRef ReadDat As String,
							  Optional TimeOutMs As Integer = -1, Optional RcvLen As Integer = 100) As Integer
			Dim result As Integer

			If LiveMode = False Then
				If IsNothing(ReadDat) = False Then
					ReadDat = "0"
				End If
				Return 0
			End If

			'--------------------------------------------
			Try
				result = [Write](Cmd)
			Catch e As System.Exception
				LogError(e)
				MsgBox("Send Error: " & e.Message)
				Return -1
			End Try
			'--------------------------------------------
			Try
				result = ReadStr(ReadDat, TimeOutMs, RcvLen)
			Catch e As System.Exception
				LogError(e)
				MsgBox("Read Error: " & e.Message)
				Return -1
			End Try
			Return result

		End Function

#End Region

	End Class
End Namespace
