' Drives a family of spectrum analyzers over the resource string given to Open, by sending SCPI
' text commands and parsing the text replies, to implement the ISpectrumAnalyzer contract. Open
' records the model name and live flag before it connects. Setup pushes a whole SaParameter to the
' instrument in a fixed order, and ReadParams queries the same settings back; both then copy the
' values into InstParams, which GetTrace uses to size its read. A measurement runs as Sweep, then
' repeated CheckSweepComplete polls, then GetTrace. Per-model differences are chosen by Select
' Case on ModelName, so the exact string passed to Open decides which commands are sent. Private
' helpers come in Set/Get pairs, and each one chains on ReturnValue.Ok so that the first failed
' write or read skips the steps after it.
Imports Plugin
Imports Plugin.Driver
Imports Plugin.Driver.SaParameter
Imports Plugin.Logging
Imports System.Math
Namespace Instruments
Public Class RsFsv30xx
        Inherits Plugin.Driver.InstDriver
        Implements Plugin.Driver.ISpectrumAnalyzer
        '
        '   Parameter
        '
        Dim InstParams As New SaParameter
        ''' <summary>
        ''' Unit multipliers for building frequency and time values: KHz is 1000, MHz is 1,000,000,
        ''' GHz is 1,000,000,000 and ms is 0.001 s.
        ''' </summary>
        Public Const KHz As Double = 1000.0#
        Public Const MHz As Double = 1000.0# * KHz
        Public Const GHz As Double = 1000.0# * MHz
        Public Const ms As Double = 1.0# / 1000.0#
        ''' <summary>
        ''' Default resolution bandwidth steps in Hz, returned by RbwItemsHz for every model except
        ''' the one at index 0 of ModelNameArray.
        ''' </summary>
        Private ReadOnly RbwItemsHzValue() As Long
        Private ReadOnly VbwItemsHzValue() As Long
        ''' <summary>
        ''' Detector choices offered through DetectorItems, in the order PosPeak, Samp, NegPeak,
        ''' Rms, Average; SetDetector maps each of them to a command mnemonic.
        ''' </summary>
        Private ReadOnly DetectorItemsValue() As SaParameter.DetectorType
        Private ReadOnly PreampItemsValue() As String
        ''' <summary>
        ''' Upper limit applied by SetSweepPoints before the point count is sent.
        ''' </summary>
        Private ReadOnly TracePointsMax As Integer
        ''' <summary>
        ''' Model strings exposed through ModelCount and ModelNameList; the Select Case blocks
        ''' compare ModelName against these exact strings, including the ampersand and spacing.
        ''' </summary>
        Private ReadOnly ModelNameArray() As String
        ''' <summary>
        ''' Gates the preamplifier commands: while it is False, SetInternalPreAmp sends nothing and
        ''' GetInternalPreAmp reports "Off" without querying.
        ''' </summary>
        Private OptionPreamp As Boolean

        ''' <summary>
        ''' Fills the lists above with the models that the Select Case statements below name.
        ''' </summary>
        Sub New()
            ' Thirteen steps in a 1-3-10 pattern from 10 Hz up to 10 MHz; for example 3 * KHz
            ' gives 3000 and 10 * MHz gives 10,000,000, stored as Long.
            RbwItemsHzValue = New Long() {10, 30, 100, 300, 1 * KHz, 3 * KHz, 10 * KHz, 30 * KHz, 100 * KHz, 300 * KHz, 1 * MHz, 3 * MHz, 10 * MHz}
            ' Assigns the same array object, so the VBW list and the RBW list always hold
            ' identical values.
            VbwItemsHzValue = RbwItemsHzValue
            DetectorItemsValue = New DetectorType() {DetectorType.PosPeak, DetectorType.Samp, DetectorType.NegPeak, DetectorType.Rms, DetectorType.Average}
            PreampItemsValue = New String() {"Off", "On"}
            TracePointsMax = 32001
            ' Twelve entries; index positions matter to callers that walk ModelNameList from 0 to
            ' ModelCount - 1.
            ModelNameArray = New String() {"Rohde&Schwarz FSU", "Rohde&Schwarz ZVL", "Rohde&Schwarz FSL", "Rohde&Schwarz FPH",
                "Rohde&Schwarz ESPI", "Rohde&Schwarz ESIB", "Rohde&Schwarz ESCI", "Rohde&Schwarz FSV", "Rohde&Schwarz FSVR",
                "Rohde&Schwarz FSV30xx", "Rohde&Schwarz ESR", "Rohde&Schwarz ESRP"}
        End Sub

        ReadOnly Property DcCoupl As Boolean Implements ISpectrumAnalyzer.DcCoupl
            Get
                ' Returns False only for the models at indices 1, 2 and 3 of ModelNameArray; any
                ' other name, including one not in the list, reports DC coupling as available.
                Select Case ModelName
                    Case "Rohde&Schwarz ZVL"
                        Return False
                    Case "Rohde&Schwarz FSL"
                        Return False
                    Case "Rohde&Schwarz FPH"
                        Return False
                    Case Else
                        Return True
                End Select
            End Get
        End Property

        ReadOnly Property DefParam As String() Implements ISpectrumAnalyzer.DefParam
            Get
                ' Returns Nothing, so callers get no model-specific default parameter strings from
                ' this driver.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Auto-implemented flag; nothing in this class reads or sets it.
        ''' </summary>
        Property IsAbort As Boolean Implements ISpectrumAnalyzer.IsAbort

        ReadOnly Property LiveMode As Boolean Implements ISpectrumAnalyzer.LiveMode
            Get
                Return MyBase.LiveMode
            End Get
        End Property

        ReadOnly Property ModelName As String Implements ISpectrumAnalyzer.ModelName
            Get
                Return MyBase.ModelName
            End Get
        End Property

        ReadOnly Property VisaResource As String Implements ISpectrumAnalyzer.VisaResource
            Get
                Return VisaResourceStr
            End Get
        End Property

        ReadOnly Property ModelCount As Integer Implements ISpectrumAnalyzer.ModelCount
            Get
                Return ModelNameArray.Length
            End Get
        End Property

        ReadOnly Property ModelNameList(ByVal index As Integer) As String Implements ISpectrumAnalyzer.ModelNameList
            Get
                Dim result As String = ""
                ' Out-of-range indices, including negative ones, yield an empty string instead of
                ' throwing; for example index 12 returns "".
                If index >= 0 And index < ModelNameArray.Length Then result = ModelNameArray(index)
                Return result
            End Get
        End Property

        ReadOnly Property RbwItemsHz As Long() Implements ISpectrumAnalyzer.RbwItemsHz
            Get
                ' The model at index 0 gets a finer 1-2-3-5 list of 25 values from 10 Hz to 10
                ' MHz, built as a new array on every call; other models share the constructor's
                ' 13-step list.
                If ModelName = "Rohde&Schwarz FSU" Then
                    Return New Long() {10, 20, 30, 50, 100, 200, 300, 500, 1000, 2000, 3000, 5000, 10000, 20000, 30000, 50000, 100000, 200000, 300000, 500000, 1000000, 2000000, 3000000, 5000000, 10000000}
                Else
                    Return RbwItemsHzValue
                End If
            End Get
        End Property

        ReadOnly Property VbwItemsHz As Long() Implements ISpectrumAnalyzer.VbwItemsHz
            Get
                ' The model at index 0 gets 29 VBW steps, starting at 1 Hz and otherwise matching
                ' its RBW list; other models get the shared default list.
                If ModelName = "Rohde&Schwarz FSU" Then
                    Return New Long() {1, 2, 3, 5, 10, 20, 30, 50, 100, 200, 300, 500, 1000, 2000, 3000, 5000, 10000, 20000, 30000, 50000, 100000, 200000, 300000, 500000, 1000000, 2000000, 3000000, 5000000, 10000000}
                Else
                    ' RbwItemsHzValue is the same array object as VbwItemsHzValue, because the
                    ' constructor assigned one to the other.
                    Return RbwItemsHzValue
                End If
            End Get
        End Property

        ReadOnly Property DetectorItems As SaParameter.DetectorType() Implements ISpectrumAnalyzer.DetectorItems
            Get
                Return DetectorItemsValue
            End Get
        End Property

        ReadOnly Property PreampItems As String() Implements ISpectrumAnalyzer.PreampItems
            Get
                Return PreampItemsValue
            End Get
        End Property

        Function Open(ByVal Model As String, ByVal VisaResource As String, ByVal Live As Boolean, ByVal Log As Level) As Integer Implements ISpectrumAnalyzer.Open
            Dim ret As Integer
            ' ModelName and LiveMode must be stored before the base Open runs, because the
            ' per-model Select Case blocks and CheckOpc read them afterwards.
            MyBase.ModelName = Model
            MyBase.LiveMode = Live
            LogLevel = Log
            ret = MyBase.Open(VisaResource)
            ' Display updating is switched on only after a successful connection; a failed Open
            ' returns the base error code without any writes.
            If ret = Plugin.ReturnValue.Ok Then ret = Write("SYST:DISP:UPD ON")
            Return ret
        End Function

        Function Close() As Integer Implements ISpectrumAnalyzer.Close
            Return MyBase.Close()
        End Function

        Function GoToLocal() As Integer Implements ISpectrumAnalyzer.GoToLocal
            Dim ret As Integer = ReturnValue.Ok
            ' The six named models return Ok without calling the base GoToLocal, so they are never
            ' switched to local control here.
            Select Case ModelName
                Case "Rohde&Schwarz ESPI"
                Case "Rohde&Schwarz ESIB"
                Case "Rohde&Schwarz ESCI"
                Case "Rohde&Schwarz ZVL"
                Case "Rohde&Schwarz FSL"
                Case "Rohde&Schwarz FPH"
                Case Else
                    ret = MyBase.GoToLocal()
            End Select
            Return ret
        End Function

        Function Initialize() As Integer Implements ISpectrumAnalyzer.Initialize
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            ' *OPC? makes the instrument reply only after the reset and clear have finished, so
            ' the Read that follows blocks until the instrument is ready.
            If ret = ReturnValue.Ok Then ret = Write("*RST;*CLS;*OPC?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            ' Display updating is sent again after the reset, in the same way Open sends it.
            If ret = ReturnValue.Ok Then ret = Write("SYST:DISP:UPD ON")
            Return ret
        End Function

        ''' <summary>
        ''' Fills Param with fixed defaults without touching the instrument; for example RBW and VBW
        ''' become 3,000,000 Hz in auto mode, and the sweep time becomes 0.125 s in auto mode.
        ''' </summary>
        Function SetDefaults(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.SetDefaults
            Param.ReferenceLevel = 0
            Param.AttDb = 10
            Param.AttAuto = True
            Param.RbwHz = 3000000
            Param.RbwAuto = True
            Param.VbwHz = 3000000
            Param.VbwAuto = True
            Param.SweepTimeS = 0.125
            Param.SweepTimeAuto = True
            Param.Detector = DetectorType.PosPeak
            Param.TraceMode = TraceModeType.Clr_Write
            Param.SweepCount = 1
            Param.TracePoints = 1001
            Param.PreAmp = CStr(False)
            ' Only the models at indices 7 and 9 get a frequency span: 9000 Hz to 7,000,000,000
            ' Hz, or 10 Hz to 30,000,000,000 Hz. Every other model keeps whatever start and stop
            ' frequency Param already held.
            Select Case ModelName
                Case "Rohde&Schwarz FSV"
                    Param.FreqStartHz = 9000
                    Param.FreqStopHz = 7000000000
                Case "Rohde&Schwarz FSV30xx"
                    Param.FreqStartHz = 10
                    Param.FreqStopHz = 30000000000
            End Select

            Return ReturnValue.Ok
        End Function

        Function SetDefaults() As Integer Implements ISpectrumAnalyzer.SetDefaults
            ' Applies the defaults to the cached InstParams only; nothing is sent to the
            ' instrument until Setup is called.
            Call SetDefaults(InstParams)
            Return ReturnValue.Ok
        End Function

        ''' <summary>
        ''' Sends every setting in Param to the instrument in a fixed order. The chain stops issuing
        ''' commands after the first non-Ok result, and that result is returned.
        ''' </summary>
        Function Setup(ByVal Param As SaParameter) As Integer Implements ISpectrumAnalyzer.Setup
            Dim ret As Integer = ReturnValue.Ok
            InstParams.CopyFrom(Param)
            Dim TraceType As SaParameter.TraceType
            Dim TraceDisp As String = ""
            ' TraceDisp lists the trace letters that the model's display uses; models not named
            ' here keep an empty string, so none of the three preparatory writes below is sent for
            ' them.
            Select Case ModelName
                Case "Rohde&Schwarz ESR"
                    TraceDisp = "A,B"
                Case "Rohde&Schwarz ESRP"
                    TraceDisp = "A,B"
                Case "Rohde&Schwarz ESPI"
                    TraceDisp = "A,B"
                Case "Rohde&Schwarz ESIB"
                    TraceDisp = "A,B"
                Case "Rohde&Schwarz ESCI"
                    TraceDisp = "A,B"
                Case "Rohde&Schwarz ZVL"
                    TraceDisp = "A"
                Case "Rohde&Schwarz FPH"
                    TraceDisp = "A, ,_C"
            End Select

            ' The results of these three preparatory writes are not assigned to ret, so the
            ' checked chain below starts from Ok whatever they returned.
            If TraceDisp.Contains("A") Then Write("INST:SEL SAN")
            If TraceDisp.Contains("B") Then Write("INP:PRES:STAT OFF") ' Nessary to allow B trace display.
            ' The value "A, ,_C" contains "A", so the analyzer mode is selected for that model,
            ' but its "_C" marker leaves out the display update command.
            If TraceDisp <> "" AndAlso Not TraceDisp.Contains("_C") Then
                Write("SYST:DISP:UPD ON")
            End If
            If ret = ReturnValue.Ok Then ret = SetLevelUnit(Param.YaxisUnit)
            ' Equal start and stop frequencies select zero span: for example, start = stop =
            ' 1,000,000,000 sends ":FREQ:SPAN 0HZ" and then ":FREQ:CENT 1000000000HZ".
            If Param.FreqStartHz = Param.FreqStopHz Then
                If ret = ReturnValue.Ok Then
                    ret = Write(":FREQ:SPAN 0HZ")
                End If
                Dim cmd As String = String.Format(":FREQ:CENT {0}HZ", Param.FreqStartHz)
                If ret = ReturnValue.Ok Then ret = Write(cmd)
            Else
                ' For the model at index 1, the start frequency is first set to 0 and then to the
                ' requested value, so two start commands are sent in that order.
                If ModelName = "Rohde&Schwarz ZVL" Then
                    If ret = ReturnValue.Ok Then ret = SetStartFrequency(0)
                End If
                If ret = ReturnValue.Ok Then ret = SetStartFrequency(Param.FreqStartHz)
                If ret = ReturnValue.Ok Then ret = SetStopFrequency(Param.FreqStopHz)
            End If
            ' Attenuation is put into auto mode before the reference level offset and reference
            ' level are written, and the requested attenuation is applied only after them. Keep
            ' this order if steps are moved.
            If ret = ReturnValue.Ok Then ret = SetAttenuator(0, True)
            If ret = ReturnValue.Ok Then ret = SetReferenceLevelOffset(Param.ReferenceLevelOffset)
            If ret = ReturnValue.Ok Then ret = SetReferenceLevel(Param.ReferenceLevel)
            If ret = ReturnValue.Ok Then ret = SetAttenuator(Param.AttDb, Param.AttAuto)
            If ret = ReturnValue.Ok Then ret = SetRbw(Param.RbwHz, Param.RbwAuto)
            If ret = ReturnValue.Ok Then ret = SetVbw(Param.VbwHz, Param.VbwAuto)
            If ret = ReturnValue.Ok Then ret = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
            If ret = ReturnValue.Ok Then ret = SetDetector(Param.Detector)

            ' Maps the parameter's TraceModeType onto the driver's TraceType, with Clr_Write as
            ' the fallback for any value outside the four cases.
            TraceType = TraceType.Clr_Write
            Select Case Param.TraceMode
                Case TraceModeType.Clr_Write
                    TraceType = TraceType.Clr_Write
                Case TraceModeType.Average
                    TraceType = TraceType.Average
                Case TraceModeType.Max_Hold
                    TraceType = TraceType.Max_Hold
                Case TraceModeType.Min_Hold
                    TraceType = TraceType.Min_Hold
            End Select
            If ret = ReturnValue.Ok Then ret = SetTraceType(TraceType)
            ' In clear/write mode the count sent to the instrument is forced to 1, whatever the
            ' caller asked for.
            If Param.TraceMode = TraceModeType.Clr_Write Then Param.SweepCount = 1
            If ret = ReturnValue.Ok Then ret = SetAverageCount(Param.SweepCount)
            If ret = ReturnValue.Ok Then ret = SetInternalPreAmp(Param.PreAmp)
            ' The point count is limited to TracePointsMax inside SetSweepPoints, and the models
            ' at indices 3 and 5 skip it entirely.
            If ret = ReturnValue.Ok Then ret = SetSweepPoints(Param.TracePoints)
            If ret = ReturnValue.Ok Then ret = SetRfCupling(Param.DcCoupling)

            Return ret
        End Function

        ''' <summary>
        ''' Queries each setting into Param in roughly the same order Setup writes them. Every
        ''' getter's return value is ignored, so this always returns Ok, and a failed query leaves a
        ''' field at the value the getter set before its failed read, or unchanged.
        ''' </summary>
        Function ReadParams(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.ReadParams
            Dim ret As Integer = ReturnValue.Ok
            Dim TraceType As SaParameter.TraceType

            ' Each getter writes its own query and reads the reply before the next one starts, so
            ' the replies cannot interleave.
            GetLevelUnit(Param.YaxisUnit)
            GetStartFrequency(Param.FreqStartHz)
            GetStopFrequency(Param.FreqStopHz)
            GetReferenceLevelOffset(Param.ReferenceLevelOffset)
            GetReferenceLevel(Param.ReferenceLevel)
            GetAttenuator(Param.AttDb, Param.AttAuto)
            GetRbw(Param.RbwHz, Param.RbwAuto)
            GetVbw(Param.VbwHz, Param.VbwAuto)
            GetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
            GetDetector(Param.Detector)
            ' Seeded so that a failed GetTraceType still maps to Clr_Write in the Select below.
            TraceType = TraceType.Clr_Write
            GetTraceType(TraceType)
            Select Case TraceType
                Case TraceType.Clr_Write
                    Param.TraceMode = TraceModeType.Clr_Write
                Case TraceType.Average
                    Param.TraceMode = TraceModeType.Average
                Case TraceType.Max_Hold
                    Param.TraceMode = TraceModeType.Max_Hold
                Case TraceType.Min_Hold
                    Param.TraceMode = TraceModeType.Min_Hold
            End Select
            GetAverageCount(Param.SweepCount)
            GetInternalPreAmp(Param.PreAmp)
            GetSweepPoints(Param.TracePoints)
            GetRfCupling(Param.DcCoupling)

            ' The read-back values replace the cache, so a later GetTrace sizes its buffer from
            ' the point count the instrument actually reported.
            InstParams.CopyFrom(Param)
            Return ret
        End Function

        ''' <summary>
        ''' Prepares the trace for the model and then starts one sweep that is tracked through *OPC;
        ''' the caller then polls CheckSweepComplete.
        ''' </summary>
        Function Sweep(Optional ByVal Mode As SaParameter.TraceModeType = SaParameter.TraceModeType.Clr_Write, Optional ByVal SweepCount As Integer = 1) As Integer Implements ISpectrumAnalyzer.Sweep
            Dim ret As Integer = ReturnValue.Ok
            Dim TraceNum As String
            ' Picks a trace-handling letter per model. Any name not listed, including the model at
            ' index 9, falls into Case Else and uses "A".
            Select Case ModelName
                Case "Rohde&Schwarz FSV"
                    TraceNum = "A"
                Case "Rohde&Schwarz FSVR"
                    TraceNum = "A"
                Case "Rohde&Schwarz ESIB"
                    TraceNum = "B"
                Case "Rohde&Schwarz ESCI"
                    TraceNum = "B"
                Case "Rohde&Schwarz FPH"
                    TraceNum = "B"
                Case "Rohde&Schwarz ZVL"
                    TraceNum = ""
                Case "Rohde&Schwarz FSL"
                    TraceNum = ""
                Case Else
                    TraceNum = "A"
            End Select
            Select Case TraceNum
                Case "A"
                    ' On the "A" path, trace 1 display is switched off first and the requested
                    ' trace mode is then written. A Mode outside the four cases leaves ret at Ok.
                    Write("DISP:TRAC1 OFF")
                    Select Case Mode
                        Case TraceModeType.Clr_Write
                            ret = SetTraceType(TraceType.Clr_Write)
                        Case TraceModeType.Average
                            ret = SetTraceType(TraceType.Average)
                        Case TraceModeType.Max_Hold
                            ret = SetTraceType(TraceType.Max_Hold)
                        Case TraceModeType.Min_Hold
                            ret = SetTraceType(TraceType.Min_Hold)
                    End Select
                Case "B"
                    ' On the "B" path, any running measurement is aborted before the new sweep
                    ' starts; the models mapped to "" send nothing extra.
                    Write("ABOR")
                Case ""
                Case Else
            End Select
            ' The sweep starts only if the trace mode write succeeded; the DISP and ABOR writes
            ' above are not checked.
            If ret = ReturnValue.Ok Then ret = StartSweep()
            Return ret
        End Function

        Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements ISpectrumAnalyzer.CheckSweepComplete
            ' Completion is read from the status byte that CmdOpcStart armed, so this gives a
            ' meaningful answer only after Sweep has been called.
            Return CheckOpc(Complete)
        End Function

        Function GetTrace(ByRef Trace() As Double, Optional ByVal Offset As Double = 0, Optional ByVal traceNum As Integer = 1) As Integer Implements ISpectrumAnalyzer.GetTrace
            Dim ret As Integer = ReturnValue.Ok

            ' The model at index 3 reads a binary block of 32-bit reals. All other models read
            ' comma-separated ASCII.
            If ModelName = "Rohde&Schwarz FPH" Then

                If ret = ReturnValue.Ok Then ret = Write("FORM REAL,32")
                ' The buffer is sized from InstParams.TracePoints, so Setup or ReadParams must
                ' have run first. For that model, ReadParams stores 711 points.
                Dim ans(InstParams.TracePoints - 1) As Single
                If ret = ReturnValue.Ok Then ret = Write("TRAC? TRACE1")
                If ret = ReturnValue.Ok Then ret = Read(ans, 1)
                ' Each Single is widened to Double, and Offset is not added on this path.
                If ret = ReturnValue.Ok Then Trace = Array.ConvertAll(ans, Function(sd) CDbl(sd))


            Else
                Dim cmd As String = ""
                Dim ans As String = ""
                If ret = ReturnValue.Ok Then ret = Write("FORM ASC")
                ' Read limit of 20 characters per point; for example, 1001 points allows 20,020
                ' characters.
                Dim AnsLength As Integer = 20 * InstParams.TracePoints
                cmd = String.Format(":TRAC? TRACE{0}", traceNum)
                If ret = ReturnValue.Ok Then ret = Write(cmd)
                If ret = ReturnValue.Ok Then ret = Read(ans, AnsLength)
                If ret = ReturnValue.Ok Then
                    ' For example, the reply "-50.2,-48.1,-51.0" splits into 3 fields, so TraceLen
                    ' is 2 and ReDim Trace(2) creates 3 slots.
                    Dim dataStr() As String = ans.Split(",")
                    Dim TraceLen As Integer = dataStr.Length - 1
                    ReDim Trace(TraceLen)
                    For i As Integer = 0 To TraceLen
                        ' Each text field is converted to Double and added to Offset; for example,
                        ' Offset 10 and "-50.2" give -40.2.
                        Trace(i) = Offset + dataStr(i)
                    Next
                End If
            End If
            Return ret
        End Function

        Function Alignment(ByVal State As Boolean) As Integer Implements ISpectrumAnalyzer.Alignment
            ' Returns Ok without sending anything, whatever State is.
            Return ReturnValue.Ok
        End Function


        Function SetContinuousSweep() As Integer Implements ISpectrumAnalyzer.SetContinuousSweep
            Return ContinuousSweep()
        End Function
        Function SetSingleSweep() As Integer Implements ISpectrumAnalyzer.SetSingleSweep
            Return SingleSweep()
        End Function
        Function Send(ByVal Sd As String) As Integer Implements ISpectrumAnalyzer.Send
            Return ReturnValue.Ok
        End Function

        Function SendRecive(ByVal Sd As String, ByRef Rd As String) As Integer Implements ISpectrumAnalyzer.SendRecive
            Return ReturnValue.Ok
        End Function
        Function QueryError(ByVal ErrMsg As String) As Integer Implements ISpectrumAnalyzer.QueryError
            Dim err As Integer = ReturnValue.Ok
            ' A SCPI error queue reply such as -113,"Undefined header" yields -113 from the text
            ' before the first comma, and 0,"No error" yields 0.
            Dim ret = Write("SYST:ERR?")
            If ret = ReturnValue.Ok Then ret = Read(ErrMsg, 256)
            If ret = ReturnValue.Ok Then
                err = ErrMsg.Split(",")(0)
            End If
            ' The return value is the instrument's error code, not a transport status. If the
            ' write or the read fails, the method returns ReturnValue.Ok.
            Return err
        End Function
        Function MultiFunction(ByVal func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements ISpectrumAnalyzer.MultiFunction
            Dim ret As Integer = ReturnValue.Ok
            If func = "UpdateDuringSweepMode" Then
                ' Only "UpdateDuringSweepMode" is recognised. For the model at index 3, a Boolean
                ' obj1 is overwritten with False; in every other case obj1 and obj2 are left as
                ' they were, and the method returns Ok.
                If obj1.GetType() Is GetType(Boolean) AndAlso ModelName = "Rohde&Schwarz FPH" Then
                    obj1 = False
                End If
            Else
            End If
            Return ret
        End Function

#Region "Private function"
        Private Function StartSweep() As Integer
            ' INIT:IMM starts the sweep, and CmdOpcStart appends *OPC so that completion can be
            ' polled.
            Return CmdOpcStart("INIT:IMM")
        End Function

        Private Function CmdOpcStart(ByVal command As String)
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            ' *CLS clears the status registers, *ESE 1 lets the operation-complete event bit drive
            ' the event summary bit of the status byte, and *ESR? reads and clears the event
            ' register. The Read below consumes that reply so it cannot be confused with a later
            ' answer.
            If ret = ReturnValue.Ok Then ret = Write("*CLS;*ESE 1;*ESR?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            ' For example, "INIT:IMM" becomes "INIT:IMM;*OPC", so the operation-complete bit is
            ' set only when the sweep has finished.
            Dim cmd As String = String.Format("{0};*OPC", command)
            If ret = ReturnValue.Ok Then ret = Write(cmd)
            Return ret
        End Function

        Private Function CheckOpc(ByRef Complete As Boolean)
            Dim spol As Integer = 0
            Complete = False
            ' Reads the status byte by serial poll; bit value 32 is the event summary bit that the
            ' *ESE 1 setting in CmdOpcStart drives.
            Dim ret As Integer = Spoll(spol)
            ' When not live, the bit is forced on, so every poll reports complete at once.
            If LiveMode = False Then spol = 32
            ' For example, a status byte of 48 has the 32 bit set, so Complete becomes True; a
            ' value of 16 leaves it False.
            If (spol And 32) Then Complete = True
            Return ret
        End Function

#Region "SetFunction"
        Private Function SetStartFrequency(ByVal freqHz As Double) As Integer
            Dim ret As Integer = ReturnValue.Ok
            ' For example, 9000 becomes ":FREQ:STAR 9000HZ".
            Dim cmd As String = String.Format(":FREQ:STAR {0}HZ", freqHz)
            If ret = ReturnValue.Ok Then ret = Write(cmd)
            Return ret
        End Function

        Private Function GetStartFrequency(ByRef freqHz As Double) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            If ret = ReturnValue.Ok Then ret = Write(":FREQ:STAR?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            ' Val reads the leading number of the reply, so "1.0E+09" gives 1,000,000,000, and a
            ' reply with no leading number gives 0.
            If ret = ReturnValue.Ok Then freqHz = Val(ans)
            Return ret
        End Function

        Private Function SetStopFrequency(ByVal freqHz As Double) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim cmd As String = String.Format(":FREQ:STOP {0}HZ", freqHz)
            If ret = ReturnValue.Ok Then ret = Write(cmd)
            Return ret
        End Function

        Private Function GetStopFrequency(ByRef freqHz As Double) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            If ret = ReturnValue.Ok Then ret = Write(":FREQ:STOP?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            If ret = ReturnValue.Ok Then freqHz = Val(ans)
            Return ret
        End Function

        Private Function SetRbw(ByVal rbwHz As Double, ByVal auto As Boolean) As Integer
            Dim ret As Integer = ReturnValue.Ok
            ' Auto mode sends only the AUTO ON command. Manual mode switches auto off first and
            ' then sends the value, for example ":BAND 3000HZ".
            If auto Then
                If ret = ReturnValue.Ok Then ret = Write(":BAND:AUTO ON")
            Else
                If ret = ReturnValue.Ok Then ret = Write(":BAND:AUTO OFF")
                Dim cmd As String = String.Format(":BAND {0}HZ", rbwHz)
                If ret = ReturnValue.Ok Then ret = Write(cmd)
            End If
            Return ret
        End Function

        Private Function GetRbw(ByRef rbwHz As Double, ByRef auto As Boolean) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            If ret = ReturnValue.Ok Then ret = Write(":BAND:AUTO?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            ' Both word and numeric forms of the reply are accepted. Any other reply, including
            ' the empty string left by a failed read, leaves auto unchanged.
            Select Case ans.Trim.ToUpper
                Case "ON", "1"
                    auto = True
                Case "OFF", "0"
                    auto = False
            End Select

            ' Cleared first so that a failed query reports 0 Hz rather than a stale value.
            rbwHz = 0
            If ret = ReturnValue.Ok Then ret = Write(":BAND?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            If ret = ReturnValue.Ok Then rbwHz = Val(ans)
            Return ret
        End Function

        ''' <summary>
        ''' Same pattern as SetRbw, on the video bandwidth commands.
        ''' </summary>
        Private Function SetVbw(ByVal vbwHz As Double, ByVal auto As Boolean) As Integer
            Dim ret As Integer = ReturnValue.Ok
            If auto Then
                If ret = ReturnValue.Ok Then ret = Write(":BAND:VID:AUTO ON")
            Else
                If ret = ReturnValue.Ok Then ret = Write(":BAND:VID:AUTO OFF")
                Dim cmd As String = String.Format(":BAND:VID {0}HZ", vbwHz)
                If ret = ReturnValue.Ok Then ret = Write(cmd)
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Same pattern as GetRbw: the auto flag is parsed only for recognised replies, and the
        ''' bandwidth falls back to 0 if the query fails.
        ''' </summary>
        Private Function GetVbw(ByRef vbwHz As Double, ByRef auto As Boolean) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            If ret = ReturnValue.Ok Then ret = Write(":BAND:VID:AUTO?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            Select Case ans.Trim.ToUpper
                Case "ON", "1"
                    auto = True
                Case "OFF", "0"
                    auto = False
            End Select

            vbwHz = 0
            If ret = ReturnValue.Ok Then ret = Write(":BAND:VID?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            If ret = ReturnValue.Ok Then vbwHz = Val(ans)
            Return ret
        End Function

        Private Function SetSweepPoints(ByVal points As Integer) As Integer
            Dim ret As Integer = ReturnValue.Ok
            ' The models at indices 5 and 3 have no point-count command and return Ok without
            ' writing.
            Select Case ModelName
                Case "Rohde&Schwarz ESIB"
                Case "Rohde&Schwarz FPH"
                Case Else
                    ' For example, a request for 50,000 points is sent as ":SWE:POIN 32001".
                    If points > TracePointsMax Then points = TracePointsMax
                    Dim cmd As String = String.Format(":SWE:POIN {0}", points)
                    If ret = ReturnValue.Ok Then ret = Write(cmd)
            End Select
            Return ret
        End Function

        Private Function GetSweepPoints(ByRef points As Integer) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            Select Case ModelName
                Case "Rohde&Schwarz ESIB"
                    ' These two models report fixed counts, 500 and 711, without querying the
                    ' instrument.
                    points = 500
                Case "Rohde&Schwarz FPH"
                    points = 711
                Case Else
                    If ret = ReturnValue.Ok Then ret = Write(":SWE:POIN?")
                    If ret = ReturnValue.Ok Then ret = Read(ans, 0)
                    If ret = ReturnValue.Ok Then points = Val(ans)
            End Select
            Return ret
        End Function

        Private Function SetSweepTime(ByVal timeSec As Double, ByVal auto As Boolean) As Integer
            Dim ret As Integer = ReturnValue.Ok
            If auto Then
                If ret = ReturnValue.Ok Then ret = Write(":SWE:TIME:AUTO ON")
            Else
                If ret = ReturnValue.Ok Then ret = Write(":SWE:TIME:AUTO OFF")
                ' The invariant culture keeps a decimal point on every locale, so 0.125 is always
                ' sent as ":SWE:TIME 0.125".
                Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":SWE:TIME {0}", timeSec)
                If ret = ReturnValue.Ok Then ret = Write(cmd)
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Same pattern as GetRbw: the auto flag is taken from the first reply, and the time is
        ''' reset to 0 before the second query.
        ''' </summary>
        Private Function GetSweepTime(ByRef timeSec As Double, ByRef auto As Boolean) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            If ret = ReturnValue.Ok Then ret = Write(":SWE:TIME:AUTO?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            Select Case ans.Trim.ToUpper
                Case "ON", "1"
                    auto = True
                Case "OFF", "0"
                    auto = False
            End Select

            timeSec = 0
            If ret = ReturnValue.Ok Then ret = Write(":SWE:TIME?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            If ret = ReturnValue.Ok Then timeSec = Val(ans)
            Return ret
        End Function

        Private Function SetDetector(ByVal detector As DetectorType) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim detStr As String = ""
            ' Maps each DetectorType to its short mnemonic; for example, Rms sends ":DET RMS".
            Select Case detector
                Case SaParameter.DetectorType.Average
                    detStr = "AVER"
                Case SaParameter.DetectorType.PosPeak
                    detStr = "POS"
                Case SaParameter.DetectorType.Samp
                    detStr = "SAMP"
                Case SaParameter.DetectorType.NegPeak
                    detStr = "NEG"
                Case SaParameter.DetectorType.Rms
                    detStr = "RMS"
            End Select
            Dim cmd As String = String.Format(":DET {0}", detStr)
            If ret = ReturnValue.Ok Then ret = Write(cmd)
            Return ret
        End Function

        Private Function GetDetector(ByRef detector As DetectorType) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            If ret = ReturnValue.Ok Then ret = Write(":DET?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            If ret = ReturnValue.Ok Then
                ' Both short and long forms of the reply are accepted, for example "POS" or
                ' "POSITIVE".
                Select Case ans.Trim.ToUpper
                    Case "AVER", "AVERAGE"
                        detector = SaParameter.DetectorType.Average
                    Case "POS", "POSITIVE"
                        detector = SaParameter.DetectorType.PosPeak
                    Case "SAMP", "SAMPLE"
                        detector = SaParameter.DetectorType.Samp
                    Case "NEG", "NEGATIVE"
                        detector = SaParameter.DetectorType.NegPeak
                    Case "RMS"
                        detector = SaParameter.DetectorType.Rms
                    ' Any unrecognised reply is reported as PosPeak, the same detector SetDefaults
                    ' chooses.
                    Case Else
                        detector = SaParameter.DetectorType.PosPeak
                End Select
            End If
            Return ret
        End Function

        ''' <summary>
        ''' As with the bandwidths, manual mode sends AUTO OFF first and then the value, for example
        ''' "INP:ATT 10".
        ''' </summary>
        Private Function SetAttenuator(ByVal attDb As Double, ByVal auto As Boolean) As Integer
            Dim ret As Integer = ReturnValue.Ok
            If auto Then
                If ret = ReturnValue.Ok Then ret = Write("INP:ATT:AUTO ON")
            Else
                If ret = ReturnValue.Ok Then ret = Write("INP:ATT:AUTO OFF")
                Dim cmd As String = String.Format("INP:ATT {0}", attDb)
                If ret = ReturnValue.Ok Then ret = Write(cmd)
            End If
            Return ret
        End Function

        ''' <summary>
        ''' The auto flag is parsed from the first reply, and attDb is reset to 0 before the value
        ''' query, so a failed read reports 0 dB.
        ''' </summary>
        Private Function GetAttenuator(ByRef attDb As Double, ByRef auto As Boolean) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            If ret = ReturnValue.Ok Then ret = Write("INP:ATT:AUTO?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            Select Case ans.Trim.ToUpper
                Case "ON", "1"
                    auto = True
                Case "OFF", "0"
                    auto = False
            End Select

            attDb = 0
            If ret = ReturnValue.Ok Then ret = Write("INP:ATT?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            If ret = ReturnValue.Ok Then attDb = Val(ans)
            Return ret
        End Function

        Private Function SetReferenceLevel(ByVal level As Double, Optional ByVal traceNum As Integer = 1) As Integer
            Dim ret As Integer = ReturnValue.Ok
            ' The invariant culture keeps a decimal point in the level, so traceNum 1 and level
            ' -10.5 give ":DISP:WIND1:TRAC:Y:RLEV -10.5".
            Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":DISP:WIND{0}:TRAC:Y:RLEV {1}", traceNum, level)
            If ret = ReturnValue.Ok Then ret = Write(cmd)
            Return ret
        End Function

        Private Function GetReferenceLevel(ByRef level As Double, Optional ByVal traceNum As Integer = 1) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            Dim cmd As String = String.Format(":DISP:WIND{0}:TRAC:Y:RLEV?", traceNum)

            If ret = ReturnValue.Ok Then ret = Write(cmd)
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            If ret = ReturnValue.Ok Then level = Val(ans)
            Return ret
        End Function

        ''' <summary>
        ''' Same command form as SetReferenceLevel with ":OFFS" appended, also formatted with the
        ''' invariant culture.
        ''' </summary>
        Private Function SetReferenceLevelOffset(ByVal level As Double, Optional ByVal traceNum As Integer = 1) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":DISP:WIND{0}:TRAC:Y:RLEV:OFFS {1}", traceNum, level)
            If ret = ReturnValue.Ok Then ret = Write(cmd)
            Return ret
        End Function

        Private Function GetReferenceLevelOffset(ByRef level As Double, Optional ByVal traceNum As Integer = 1) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""

            Dim cmd As String = String.Format(":DISP:WIND{0}:TRAC:Y:RLEV:OFFS?", traceNum)
            If ret = ReturnValue.Ok Then ret = Write(cmd)
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            If ret = ReturnValue.Ok Then level = Val(ans)
            Return ret
        End Function
        Private Function SetAverageCount(ByVal count As Integer) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim cmd As String
            ' The model at index 3 takes the count through SWE:COUN; all others use AVER:COUN.
            Select Case ModelName
                Case "Rohde&Schwarz FPH"
                    cmd = String.Format("SWE:COUN {0}", count)
                Case Else
                    cmd = String.Format(":AVER:COUN {0}", count)
            End Select
            If ret = ReturnValue.Ok Then ret = Write(cmd)
            Return ret
        End Function

        Private Function GetAverageCount(ByRef count As Integer) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            ' A failed write or read leaves the count at 0.
            count = 0 'default value
            Select Case ModelName
                Case "Rohde&Schwarz FPH"
                    If ret = ReturnValue.Ok Then ret = Write("SWE:COUN?")
                Case Else
                    If ret = ReturnValue.Ok Then ret = Write(":AVER:COUN?")
            End Select

            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            If ret = ReturnValue.Ok Then count = Val(ans)
            Return ret
        End Function

        Private Function SetTraceType(ByVal type As TraceType, Optional ByVal traceNum As Integer = 1) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim typeStr As String = ""
            Select Case type
                Case SaParameter.TraceType.Clr_Write
                    typeStr = "WRIT"
                Case SaParameter.TraceType.Average
                    typeStr = "AVER"
                Case SaParameter.TraceType.Max_Hold
                    typeStr = "MAXH"
                Case SaParameter.TraceType.Min_Hold
                    typeStr = "MINH"
            End Select
            ' For example, Max_Hold on trace 1 gives "DISP:TRAC1:MODE MAXH".
            Dim cmd As String = String.Format("DISP:TRAC{0}:MODE {1}", traceNum, typeStr)
            If ret = ReturnValue.Ok Then ret = Write(cmd)
            Return ret
        End Function


        Private Function GetTraceType(ByRef type As TraceType, Optional ByVal traceNum As Integer = 1) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            Dim cmd As String = String.Format("DISP:TRAC{0}:MODE?", traceNum)
            If ret = ReturnValue.Ok Then ret = Write(cmd)
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            If ret = ReturnValue.Ok Then
                Select Case ans.Trim.ToUpper
                    Case "WRIT", "WRITE"
                        type = SaParameter.TraceType.Clr_Write
                    Case "AVER", "AVERAGE"
                        type = SaParameter.TraceType.Average
                    Case "MAXH", "MAXHOLD"
                        type = SaParameter.TraceType.Max_Hold
                    Case "MINH", "MINHOLD"
                        type = SaParameter.TraceType.Min_Hold
                    ' Any unrecognised reply is reported as Clr_Write.
                    Case Else
                        type = SaParameter.TraceType.Clr_Write
                End Select
            End If
            Return ret
        End Function

        Private Function SetLevelUnit(ByVal unit As String) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim unitStr As String = unit.ToUpper
            ' Other units are only upper-cased, so "dBm" becomes "DBM". Upper-casing the two
            ' field-strength units would keep the slash, giving "DBUV/M", so they are mapped to
            ' DBUVM and DBUAM explicitly.
            Select Case unit
                Case "dBuV/m"
                    unitStr = "DBUVM"
                Case "dBuA/m"
                    unitStr = "DBUAM"
            End Select
            Dim cmd As String = String.Format(":UNIT:POW {0}", unitStr)
            If ret = ReturnValue.Ok Then ret = Write(cmd)
            Return ret
        End Function

        Private Function GetLevelUnit(ByRef unit As String) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            If ret = ReturnValue.Ok Then ret = Write(":UNIT:POW?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            If ret = ReturnValue.Ok Then
                ' Reverses the SetLevelUnit mapping so that "DBUVM" returns as "dBuV/m". Any other
                ' reply is reported as "dBm".
                Select Case ans.Trim.ToUpper
                    Case "DBM"
                        unit = "dBm"
                    Case "DBMV"
                        unit = "dBmV"
                    Case "DBMA"
                        unit = "dBmA"
                    Case "V"
                        unit = "V"
                    Case "W"
                        unit = "W"
                    Case "A"
                        unit = "A"
                    Case "DBUV"
                        unit = "dBuV"
                    Case "DBUA"
                        unit = "dBuA"
                    Case "DBUVM"
                        unit = "dBuV/m"
                    Case "DBUAM"
                        unit = "dBuA/m"
                    Case "DBPT"
                        unit = "dBpT"
                    Case "DBG"
                        unit = "dBG"
                    Case Else
                        unit = "dBm"
                End Select
            End If
            Return ret
        End Function

        Private Function ContinuousSweep() As Integer
            ' Continuous mode; StartSweep's single INIT:IMM is used for the tracked sweeps
            ' instead.
            Return Write(":INIT:CONT ON")
        End Function

        Private Function SingleSweep() As Integer
            Return Write(":INIT:CONT OFF")
        End Function

        Private Function SetInternalPreAmp(ByVal setting As String) As Integer
            Dim ret As Integer = ReturnValue.Ok
            ' Returns Ok without writing while OptionPreamp is False. Only the exact strings "Off"
            ' and "On" send a command; any other setting sends nothing.
            If OptionPreamp = False Then Return ret
            Select Case setting
                Case "Off"
                    If ret = ReturnValue.Ok Then ret = Write(":INP:GAIN:STAT OFF")
                Case "On"
                    If ret = ReturnValue.Ok Then ret = Write(":INP:GAIN:STAT ON")
            End Select
            Return ret
        End Function

        Private Function GetInternalPreAmp(ByRef setting As String) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            Dim cmd As String
            ' Without the option, the reply is fixed at "Off" and no query is sent.
            If OptionPreamp = False Then
                setting = "Off"
                Return ret
            End If
            cmd = String.Format(":INP:GAIN:STAT?")
            If ret = ReturnValue.Ok Then ret = Write(cmd)
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            Select Case ans.Trim.ToUpper
                Case "ON", "1"
                    setting = "On"
                Case "OFF", "0"
                    setting = "Off"
                ' An unexpected reply is treated as "no preamplifier": the option flag is cleared,
                ' so later Set and Get calls skip the instrument.
                Case Else
                    setting = "Off"
                    OptionPreamp = False
            End Select
            Return ret
        End Function

        ''' <summary>
        ''' Read UNCAL state from status register
        ''' </summary>
        Private Function GetUncalState(ByRef uncal As Boolean)
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            Dim intValue As Integer = 0
            uncal = False
            ' Outside live mode, the method returns with uncal False and sends nothing.
            If LiveMode = True Then
                If ret = ReturnValue.Ok Then ret = Write("STAT:QUES:COND?")
                If ret = ReturnValue.Ok Then ret = Read(ans, 0)
                If ret = ReturnValue.Ok Then intValue = ans
                ' Tests bit 8 (value 256) of the questionable condition register; for example, a
                ' reply of 256 or 260 sets uncal, and a reply of 4 does not.
                If intValue And &H100 Then uncal = True
            End If
            Return ret
        End Function

        Private Function SetRfCupling(ByVal DcCoupl As Boolean) As Integer
            Dim ret As Integer = ReturnValue.Ok
            ' The model at index 3 gets no coupling command; the method returns Ok at once.
            If ModelName = "Rohde&Schwarz FPH" Then Return ret
            If DcCoupl = True Then
                If ret = ReturnValue.Ok Then ret = Write("INP:COUP DC")
            Else
                If ret = ReturnValue.Ok Then ret = Write("INP:COUP AC")
            End If
            Return ret
        End Function

        Private Function GetRfCupling(ByRef DcCoupl As Boolean) As Integer
            Dim ret As Integer = ReturnValue.Ok
            Dim ans As String = ""
            ' For that model, DcCoupl keeps whatever value the caller passed in.
            If ModelName = "Rohde&Schwarz FPH" Then Return ret
            DcCoupl = False
            If ret = ReturnValue.Ok Then ret = Write("INP:COUP?")
            If ret = ReturnValue.Ok Then ret = Read(ans, 0)
            ' Only a "DC" reply sets True; "AC", other text or a failed read all leave the False
            ' set above.
            If ret = ReturnValue.Ok Then If ans.Trim.ToUpper = "DC" Then DcCoupl = True
            Return ret
        End Function

#End Region


#End Region

    End Class
End Namespace
