' Drives one spectrum-analyzer model through the plugin's ISpectrumAnalyzer contract by turning
' SaParameter settings into instrument command strings and parsing the text replies back into
' SaParameter fields. Callers Open the session, optionally Initialize, then call Setup, which
' copies the parameters into InstParams and writes them in a fixed order. After that they start a
' sweep, poll CheckSweepComplete and read the trace with GetTrace. InstParams is the state shared
' between these calls: SetSingleSweep reads its trace mode and GetTrace reads its point count, so
' Setup or ReadParams must run before either of them. ReadParams queries each setting back from
' the instrument and refreshes InstParams as well.
Namespace Instruments

    ''' <summary>
    ''' Every instrument call returns an Integer status, and multi-step methods continue only while
    ''' that status is RET_SUCCESS, so the first failure skips all later commands and is returned.
    ''' </summary>
    Public Class AnritsuOld
        Inherits Plugin.Driver.InstDriver
        Implements Plugin.Driver.ISpectrumAnalyzer

        '~~~Parameter
        Private InstParams As New Plugin.Driver.SaParameter

        '~~~ Constant
        Public Const KHz As Double = 1000
        ''' <summary>
        ''' Derived scale factors: KHz = 1000, MHz = 1000 * 1000 = 1e6, GHz = 1e6 * 1000 = 1e9, used
        ''' to write frequencies in Hz.
        ''' </summary>
        Public Const MHz As Double = KHz * KHz
        Public Const GHz As Double = MHz * KHz
        Public Const ms As Double = 0.001

        '~~~ Support
        Private ReadOnly RbwItemsHzValue As Long() =
           New Long() {1 * KHz, 3 * KHz, 10 * KHz, 30 * KHz, 100 * KHz, 300 * KHz, 1 * MHz, 3 * MHz}

        ''' <summary>
        ''' Video bandwidth choices in Hz, from 1 Hz to 3 MHz in a 1-3-10 sequence; the Double
        ''' products such as 3 * KHz convert to Long exactly because they are whole numbers.
        ''' </summary>
        Private ReadOnly VbwItemsHzValue As Long() =
           New Long() {1, 3, 10, 30, 100, 300, 1 * KHz, 3 * KHz, 10 * KHz, 30 * KHz, 100 * KHz, 300 * KHz, 1 * MHz, 3 * MHz}

        ''' <summary>
        ''' Detector modes this driver offers; these are the four values that SetDetector and
        ''' GetDetector map to and from instrument codes.
        ''' </summary>
        Private ReadOnly DetectorItemsValue As Plugin.Driver.SaParameter.DetectorType() =
           New Plugin.Driver.SaParameter.DetectorType() {Plugin.Driver.SaParameter.DetectorType.Normal, Plugin.Driver.SaParameter.DetectorType.Positive,
               Plugin.Driver.SaParameter.DetectorType.Negative, Plugin.Driver.SaParameter.DetectorType.Sample}

        ''' <summary>
        ''' Empty list, so no preamp choices are offered through PreampItems, although Setup still
        ''' sends the PreAmp string it receives.
        ''' </summary>
        Private ReadOnly PreampItemsValue As String() = New String() {}

        Private ReadOnly TracePointsMax As Integer

        ''' <summary>
        ''' Holds the single supported model name; its text must match the Case label in SetDefaults
        ''' for the default frequency span to be applied.
        ''' </summary>
        Private ReadOnly ModelNameArray As String() = {"Anritsu MS2661B"}

        Property IsAbort As Boolean Implements Plugin.Driver.ISpectrumAnalyzer.IsAbort

        Public ReadOnly Property DcCoupl As Boolean Implements Plugin.Driver.ISpectrumAnalyzer.DcCoupl
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property DefParam As String() Implements Plugin.Driver.ISpectrumAnalyzer.DefParam
            Get
                Return Nothing
            End Get
        End Property

        Public Overloads ReadOnly Property LiveMode As Boolean Implements Plugin.Driver.ISpectrumAnalyzer.LiveMode
            Get
                Return MyBase.LiveMode
            End Get
        End Property

        Public Overloads ReadOnly Property ModelName As String Implements Plugin.Driver.ISpectrumAnalyzer.ModelName
            Get
                Return MyBase.ModelName
            End Get
        End Property

        Public Overloads ReadOnly Property VisaResource As String Implements Plugin.Driver.ISpectrumAnalyzer.VisaResource
            Get
                Return VisaResourceStr
            End Get
        End Property

        Public ReadOnly Property ModelCount As Integer Implements Plugin.Driver.ISpectrumAnalyzer.ModelCount
            Get
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' Only index 0 returns a model name; any other index, including negative ones, returns an
        ''' empty string instead of raising an out-of-range error.
        ''' </summary>
        Public ReadOnly Property ModelNameList(index As Integer) As String Implements Plugin.Driver.ISpectrumAnalyzer.ModelNameList
            Get
                Select Case index
                    Case 0
                        Return ModelNameArray(index)
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        Public ReadOnly Property RbwItemsHz As Long() Implements Plugin.Driver.ISpectrumAnalyzer.RbwItemsHz
            Get
                Return RbwItemsHzValue
            End Get
        End Property

        Public ReadOnly Property VbwItemsHz As Long() Implements Plugin.Driver.ISpectrumAnalyzer.VbwItemsHz
            Get
                Return VbwItemsHzValue
            End Get
        End Property

        Public ReadOnly Property DetectorItems As Plugin.Driver.SaParameter.DetectorType() Implements Plugin.Driver.ISpectrumAnalyzer.DetectorItems
            Get
                Return DetectorItemsValue
            End Get
        End Property

        Public ReadOnly Property PreampItems As String() Implements Plugin.Driver.ISpectrumAnalyzer.PreampItems
            Get
                Return PreampItemsValue
            End Get
        End Property

        ''' <summary>
        ''' Model, live flag and log level are stored on the base driver before the base Open, so
        ''' they are already in place while the session opens; the 2000 timeout is applied
        ''' afterwards whatever Open returned.
        ''' </summary>
        Public Overloads Function Open(Model As String, VisaResource As String, Live As Boolean, Log As Plugin.Logging.Level) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Open
            MyBase.ModelName = Model
            MyBase.LiveMode = Live
            MyBase.LogLevel = Log
            Dim ret = MyBase.Open(VisaResource)
            MyBase.TimeOut = 2000
            Return ret
        End Function

        Public Overloads Function Close() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Close
            Return MyBase.Close()
        End Function

        Public Overloads Function GoToLocal() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.GoToLocal
            Return MyBase.GoToLocal()
        End Function

        ''' <summary>
        ''' The combined reset, clear-status and operation-complete query makes the instrument send
        ''' a reply once the reset finishes, and reading that reply makes this call wait for it.
        ''' </summary>
        Public Function Initialize() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Initialize
            Dim result As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            If result = RET_SUCCESS Then result = Write("*RST;*CLS;*OPC?")
            If result = RET_SUCCESS Then result = MyBase.Read(ReadString)
            Return result
        End Function

        ''' <summary>
        ''' Fills Param with fixed defaults, such as auto attenuation, RBW and VBW at 1 MHz,
        ''' positive-peak detection and 501 trace points; the start and stop frequencies are set (9
        ''' kHz to 3 GHz) only when ModelName matches the listed model, and otherwise they keep
        ''' their previous values.
        ''' </summary>
        Public Function SetDefaults(ByRef Param As Plugin.Driver.SaParameter) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SetDefaults
            Param.ReferenceLevel = 0
            Param.AttDb = 10
            Param.AttAuto = True
            Param.RbwHz = 1 * MHz
            Param.RbwAuto = True
            Param.VbwHz = 1 * MHz
            Param.VbwAuto = True
            Param.SweepTimeS = 0.054
            Param.SweepTimeAuto = True
            Param.Detector = Plugin.Driver.SaParameter.DetectorType.Positive
            Param.TraceMode = Plugin.Driver.SaParameter.TraceModeType.Write
            Param.SweepCount = 1
            Param.TracePoints = 501
            Param.PreAmp = "Off"
            Select Case ModelName
                Case "Anritsu MS2661B"
                    Param.FreqStartHz = 9 * KHz
                    Param.FreqStopHz = 3 * GHz
            End Select
            Return RET_SUCCESS
        End Function

        ''' <summary>
        ''' Writes the defaults into the driver's own InstParams and ignores the status of that
        ''' call, since the ByRef overload always returns RET_SUCCESS.
        ''' </summary>
        Public Function SetDefaults() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SetDefaults
            SetDefaults(InstParams)
            Return RET_SUCCESS
        End Function

        Public Function Alignment(State As Boolean) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Alignment
            Return RET_SUCCESS
        End Function

        Public Function Send(Sd As String) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Send
            Return RET_SUCCESS
        End Function

        Public Function SendRecive(Sd As String, ByRef Rd As String) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SendRecive
            Return RET_SUCCESS
        End Function

        ''' <summary>
        ''' Command order matters: marker, level unit, start and stop frequency, detector and trace
        ''' mode go first, then the averaging or hold count, the preamp, the reference offset and
        ''' level, and last the attenuator, bandwidths and sweep time.
        ''' </summary>
        Public Function Setup(Param As Plugin.Driver.SaParameter) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Setup
            Dim result As Integer = RET_SUCCESS

            ' InstParams is updated before any command is sent, so it holds the requested settings
            ' even when a later write fails.
            InstParams.CopyFrom(Param)

            '~~~ Marker
            If result = RET_SUCCESS Then result = Write("MKR 2")
            If result = RET_SUCCESS Then result = SetLevelUnit(Param.YaxisUnit)
            If result = RET_SUCCESS Then result = Write("FA " & Param.FreqStartHz.ToString & "HZ")
            If result = RET_SUCCESS Then result = Write("FB " & Param.FreqStopHz.ToString & "HZ")
            If result = RET_SUCCESS Then result = SetDetector(Param.Detector)
            If result = RET_SUCCESS Then result = SetTraceType(Param.TraceMode)

            ' Write mode switches off both averaging and hold; Average sends SweepCount as the
            ' VAVG count, and MaxHold, MinHold or any other mode sends it as the HOLDPAUSE count.
            Select Case Param.TraceMode
                Case Plugin.Driver.SaParameter.TraceModeType.Write
                    If result = RET_SUCCESS Then result = Write("VAVG OFF")
                    If result = RET_SUCCESS Then result = Write("HOLDPAUSE OFF")
                Case Plugin.Driver.SaParameter.TraceModeType.Average
                    If result = RET_SUCCESS Then result = Write("VAVG " & Param.SweepCount.ToString)
                Case Else
                    If result = RET_SUCCESS Then result = Write("HOLDPAUSE " & Param.SweepCount.ToString)
            End Select

            '~~~ spectrum.param pre-amp set
            Dim preampValue As String = ""
            ' The current preamp state is queried first, and its status is not fed into result;
            ' PREAMP is written only when either the instrument or Param is not Off, so the common
            ' all-off case sends nothing.
            GetInternalPreAmp(preampValue)
            If preampValue = "Off" And Param.PreAmp = "Off" Then
                '~~~ Don't change preamp status
            Else
                ' The PreAmp text is sent in upper case, so "On" becomes "PREAMP ON".
                If result = RET_SUCCESS Then result = Write("PREAMP " & Param.PreAmp.ToUpper)
            End If

            '~~~ REFERENCELEVEL
            If result = RET_SUCCESS Then result = SetAttenuator(0, True)

            ' An offset of exactly 0 is sent as OFF; GetReferenceLevelOffset maps an OFF reply
            ' back to 0, so the value survives a Setup/ReadParams round trip.
            If Param.ReferenceLevelOffset = 0 Then
                If result = RET_SUCCESS Then result = Write("ROFFSET OFF")
            Else
                If result = RET_SUCCESS Then result = Write("ROFFSET " & Param.ReferenceLevelOffset.ToString(Globalization.CultureInfo.InvariantCulture))
            End If

            ' The invariant culture always writes a dot as the decimal separator, e.g. -10.5
            ' becomes "RL -10.5" on any system locale.
            If result = RET_SUCCESS Then result = Write("RL " & Param.ReferenceLevel.ToString(Globalization.CultureInfo.InvariantCulture))

            If result = RET_SUCCESS Then result = SetAttenuator(Param.AttDb, Param.AttAuto)
            If result = RET_SUCCESS Then result = SetRbw(Param.RbwHz, Param.RbwAuto)
            If result = RET_SUCCESS Then result = SetVbw(Param.VbwHz, Param.VbwAuto)
            If result = RET_SUCCESS Then result = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
            Return result
        End Function

        ''' <summary>
        ''' Maps the plugin's level-unit strings to instrument unit codes; a unit that matches no
        ''' Case is sent as its upper-cased input, e.g. "mw" would be sent as "AUNITS MW".
        ''' </summary>
        Private Function SetLevelUnit(unit As String) As Integer
            Dim UPCS As String = unit.ToUpper
            Select Case unit
                Case Plugin.Driver.SaParameter.LevelUnit.dBm
                    UPCS = "DBM"
                Case Plugin.Driver.SaParameter.LevelUnit.dBmV
                    UPCS = "DBMV"
                Case Plugin.Driver.SaParameter.LevelUnit.V
                    UPCS = "V"
                Case Plugin.Driver.SaParameter.LevelUnit.W
                    UPCS = "W"
                Case Plugin.Driver.SaParameter.LevelUnit.dBuV
                    UPCS = "DBUV"
                Case "dBuV/m"
                    UPCS = "DBUVM"
            End Select
            Dim cmd As String = $"AUNITS {UPCS}"
            Return Write(cmd)
        End Function

        ''' <summary>
        ''' A detector value outside the four cases leaves det empty, and "DET " is sent with no
        ''' code.
        ''' </summary>
        Private Function SetDetector(detector As Plugin.Driver.SaParameter.DetectorType) As Integer
            Dim det As String = ""
            Select Case detector
                Case Plugin.Driver.SaParameter.DetectorType.Normal
                    det = "NRM"
                Case Plugin.Driver.SaParameter.DetectorType.Positive
                    det = "POS"
                Case Plugin.Driver.SaParameter.DetectorType.Negative
                    det = "NEG"
                Case Plugin.Driver.SaParameter.DetectorType.Sample
                    det = "SMP"
            End Select
            Dim cmd As String = $"DET {det}"
            Return Write(cmd)
        End Function

        ''' <summary>
        ''' The AMD codes are not in mode order: Write = 0, MaxHold = 1, Average = 2 and MinHold =
        ''' 3, matching the decoding in GetTraceType; traceNum is accepted but does not change the
        ''' command.
        ''' </summary>
        Private Function SetTraceType(type As Plugin.Driver.SaParameter.TraceModeType, Optional traceNum As Integer = 1) As Integer
            Dim trace As String = ""
            Select Case type
                Case Plugin.Driver.SaParameter.TraceModeType.Write
                    trace = "AMD 0"
                Case Plugin.Driver.SaParameter.TraceModeType.Average
                    trace = "AMD 2"
                Case Plugin.Driver.SaParameter.TraceModeType.MaxHold
                    trace = "AMD 1"
                Case Plugin.Driver.SaParameter.TraceModeType.MinHold
                    trace = "AMD 3"
            End Select
            Return Write(trace)
        End Function

        ''' <summary>
        ''' In manual mode the value goes into the interpolated string using the current culture's
        ''' number format, e.g. 10 becomes "AT 10".
        ''' </summary>
        Private Function SetAttenuator(attDb As Double, auto As Boolean) As Integer
            Dim ret As Integer
            If auto Then
                ret = Write($"AT AUTO")
            Else
                Dim cmd As String = $"AT {attDb}"
                ret = Write(cmd)
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Auto mode sends only "ARB 1"; manual mode first turns auto off with "ARB 0" and then
        ''' sets the value, e.g. 30000 becomes "RB 30000HZ".
        ''' </summary>
        Private Function SetRbw(rbwHz As Double, auto As Boolean) As Integer
            Dim result As Integer = RET_SUCCESS

            If auto Then
                If result = RET_SUCCESS Then result = Write("ARB 1")
            Else
                If result = RET_SUCCESS Then result = Write("ARB 0")
                Dim cmd As String = $"RB {rbwHz}HZ"
                If result = RET_SUCCESS Then result = Write(cmd)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Same pattern as SetRbw: "AVB 1" for auto, otherwise "AVB 0" followed by, for example,
        ''' "VB 1000HZ" for 1000.
        ''' </summary>
        Private Function SetVbw(vbwHz As Double, auto As Boolean) As Integer
            Dim result As Integer = RET_SUCCESS

            If auto Then
                If result = RET_SUCCESS Then result = Write("AVB 1")
            Else
                If result = RET_SUCCESS Then result = Write("AVB 0")
                Dim cmd As String = $"VB {vbwHz}HZ"
                If result = RET_SUCCESS Then result = Write(cmd)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Manual sweep time is written in seconds with an S suffix, e.g. 0.054 becomes "ST
        ''' 0.054S".
        ''' </summary>
        Private Function SetSweepTime(timeSec As Double, auto As Boolean) As Integer
            Dim result As Integer = RET_SUCCESS
            If auto Then
                If result = RET_SUCCESS Then result = Write("ST AUTO")
            Else
                Dim cmd As String = $"ST {timeSec}S"
                If result = RET_SUCCESS Then result = Write(cmd)
            End If
            Return result
        End Function


        ''' <summary>
        ''' Every getter's status is discarded, so this method returns RET_SUCCESS even when queries
        ''' fail; fields whose read fails keep their previous values, except attenuation, RBW, VBW,
        ''' sweep time and average count, which are reset to 0 first.
        ''' </summary>
        Public Function ReadParams(ByRef Param As Plugin.Driver.SaParameter) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.ReadParams
            Dim result As Integer = RET_SUCCESS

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
            GetTraceType(Param.TraceMode)
            ' Must run after GetTraceType, because the trace mode just read decides which count
            ' command is queried.
            GetAverageCount(Param.SweepCount, Param.TraceMode)

            GetInternalPreAmp(Param.PreAmp)

            ' The trace point count is not read from the instrument and is always set to 501, the
            ' same value SetDefaults uses and the value GetTrace will request.
            Param.TracePoints = 501

            ' Copying the read-back values into InstParams keeps SetSingleSweep and GetTrace in
            ' line with the instrument's current state.
            InstParams.CopyFrom(Param)   ' 2022.04.14
            Return result
        End Function

        ''' <summary>
        ''' The reply is trimmed and upper-cased before matching, and any unrecognised reply falls
        ''' back to "dBm"; on a failed query unit is left unchanged.
        ''' </summary>
        Private Function GetLevelUnit(ByRef unit As String) As Integer
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            If ret = RET_SUCCESS Then ret = Write("AUNITS?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            If ret = RET_SUCCESS Then
                Select Case ReadString.Trim.ToUpper
                    Case "DBM"
                        unit = "dBm"
                    Case "DBMV"
                        unit = "dBmV"
                    Case "V"
                        unit = "V"
                    Case "W"
                        unit = "W"
                    Case "DBUV"
                        unit = "dBuV"
                    Case "DBUVM"
                        unit = "dBuV/m"
                    Case Else
                        unit = "dBm"
                End Select
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Val parses the leading number of the reply and returns 0 when the text is not numeric,
        ''' e.g. "9000" gives 9000 Hz.
        ''' </summary>
        Private Function GetStartFrequency(ByRef freqHz As Double) As Integer
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            If ret = RET_SUCCESS Then ret = Write("FA?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            If ret = RET_SUCCESS Then freqHz = Val(ReadString)
            Return ret
        End Function

        Private Function GetStopFrequency(ByRef freqHz As Double) As Integer
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            If ret = RET_SUCCESS Then ret = Write("FB?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            If ret = RET_SUCCESS Then freqHz = Val(ReadString)
            Return ret
        End Function

        ''' <summary>
        ''' Any reply other than the exact text "OFF" is parsed with Val; the reply is not trimmed
        ''' here, unlike the other getters.
        ''' </summary>
        Private Function GetReferenceLevelOffset(ByRef level As Double, Optional traceNum As Integer = 1) As Integer
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            Dim cmd As String = $"ROFFSET?"
            If ret = RET_SUCCESS Then ret = Write(cmd)
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            If ret = RET_SUCCESS Then
                If ReadString = "OFF" Then
                    level = 0
                Else
                    level = Val(ReadString)
                End If
            End If
            Return ret
        End Function

        Private Function GetReferenceLevel(ByRef level As Double, Optional traceNum As Integer = 1) As Integer
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            Dim cmd As String = $"RL?"
            If ret = RET_SUCCESS Then ret = Write(cmd)
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            If ret = RET_SUCCESS Then level = Val(ReadString)
            Return ret
        End Function

        ''' <summary>
        ''' The auto flag is decided even if the AAT? query failed: only the exact reply "AAT 0"
        ''' means manual, so an empty or unexpected reply reports auto.
        ''' </summary>
        Private Function GetAttenuator(ByRef attDb As Double, ByRef auto As Boolean) As Integer
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            If ret = RET_SUCCESS Then ret = Write("AAT?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            Select Case ReadString.Trim.ToUpper
                Case "AAT 0"
                    auto = False
                Case Else
                    auto = True
            End Select
            ' attDb is zeroed before the AT? query, so a failed read returns 0 rather than the
            ' caller's old value.
            attDb = 0 : If ret = RET_SUCCESS Then ret = Write("AT?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            If ret = RET_SUCCESS Then attDb = Val(ReadString)

            Return ret
        End Function

        ''' <summary>
        ''' Same two-step read as GetAttenuator: "ARB 0" means manual and anything else means auto,
        ''' then RB? gives the bandwidth in Hz, which is 0 if that read fails.
        ''' </summary>
        Private Function GetRbw(ByRef rbwHz As Double, ByRef auto As Boolean) As Integer
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            If ret = RET_SUCCESS Then ret = Write("ARB?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            Select Case ReadString.Trim.ToUpper
                Case "ARB 0"
                    auto = False
                Case Else
                    auto = True
            End Select
            rbwHz = 0 : If ret = RET_SUCCESS Then ret = Write("RB?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            If ret = RET_SUCCESS Then rbwHz = Val(ReadString)
            Return ret
        End Function

        ''' <summary>
        ''' "AVB 0" means manual and any other reply means auto; VB? then gives the video bandwidth,
        ''' or 0 on failure.
        ''' </summary>
        Private Function GetVbw(ByRef vbwHz As Double, ByRef auto As Boolean) As Integer
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            If ret = RET_SUCCESS Then ret = Write("AVB?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            Select Case ReadString.Trim.ToUpper
                Case "AVB 0"
                    auto = False
                Case Else
                    auto = True
            End Select
            vbwHz = 0 : If ret = RET_SUCCESS Then ret = Write("VB?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            If ret = RET_SUCCESS Then vbwHz = Val(ReadString)
            Return ret
        End Function

        ''' <summary>
        ''' "AST 0" means manual and anything else means auto; the ST? reply is scaled by 1e-6 into
        ''' seconds, e.g. 54000 becomes 0.054 s.
        ''' </summary>
        Private Function GetSweepTime(ByRef timeSec As Double, ByRef auto As Boolean) As Integer
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            If ret = RET_SUCCESS Then ret = Write("AST?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            Select Case ReadString.Trim.ToUpper
                Case "AST 0"
                    auto = False
                Case Else
                    auto = True
            End Select
            timeSec = 0 : If ret = RET_SUCCESS Then ret = Write("ST?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            If ret = RET_SUCCESS Then timeSec = Val(ReadString) * 0.000001
            Return ret
        End Function

        ''' <summary>
        ''' Unrecognised detector replies are reported as Positive, the same detector SetDefaults
        ''' chooses.
        ''' </summary>
        Private Function GetDetector(ByRef detector As Plugin.Driver.SaParameter.DetectorType) As Integer
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            If ret = RET_SUCCESS Then ret = Write("DET?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            If ret = RET_SUCCESS Then
                Select Case ReadString.Trim.ToUpper
                    Case "NRM"
                        detector = Plugin.Driver.SaParameter.DetectorType.Normal
                    Case "POS"
                        detector = Plugin.Driver.SaParameter.DetectorType.Positive
                    Case "NEG"
                        detector = Plugin.Driver.SaParameter.DetectorType.Negative
                    Case "SMP"
                        detector = Plugin.Driver.SaParameter.DetectorType.Sample
                    Case Else
                        detector = Plugin.Driver.SaParameter.DetectorType.Positive
                End Select
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Decodes the AMD reply with the same mapping SetTraceType uses; any other reply is
        ''' reported as Write.
        ''' </summary>
        Private Function GetTraceType(ByRef type As Plugin.Driver.SaParameter.TraceModeType,
                             Optional traceNum As Integer = 1) As Integer
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            Dim cmd As String = $"AMD?"
            If ret = RET_SUCCESS Then ret = Write(cmd)
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            If ret = RET_SUCCESS Then
                Select Case ReadString.Trim.ToUpper
                    Case "AMD 0"
                        type = Plugin.Driver.SaParameter.TraceModeType.Write
                    Case "AMD 2"
                        type = Plugin.Driver.SaParameter.TraceModeType.Average
                    Case "AMD 1"
                        type = Plugin.Driver.SaParameter.TraceModeType.MaxHold
                    Case "AMD 3"
                        type = Plugin.Driver.SaParameter.TraceModeType.MinHold
                    Case Else
                        type = Plugin.Driver.SaParameter.TraceModeType.Write
                End Select
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Write mode needs no query and reports a count of 1; Average reads VAVG? and every other
        ''' mode reads HOLDPAUSE?, mirroring the counts Setup writes. A non-numeric reply makes CInt
        ''' raise a conversion exception.
        ''' </summary>
        Private Function GetAverageCount(ByRef count As Integer, TraceMode As Plugin.Driver.SaParameter.TraceModeType) As Integer
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            count = 0

            Select Case TraceMode
                Case Plugin.Driver.SaParameter.TraceModeType.Write
                    count = 1 : Return ret
                Case Plugin.Driver.SaParameter.TraceModeType.Average
                    ret = Write("VAVG?")
                Case Else
                    ret = Write("HOLDPAUSE?")
            End Select
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            If ret = RET_SUCCESS Then count = CInt(ReadString)
            Return ret
        End Function

        ''' <summary>
        ''' setting is cleared first, so a failed query or an unrecognised reply leaves it as an
        ''' empty string, and then Setup's "Off" comparison sees the preamp as not off.
        ''' </summary>
        Private Function GetInternalPreAmp(ByRef setting As String) As Integer
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            setting = ""

            Dim cmd As String = $"PREAMP?"
            If ret = RET_SUCCESS Then ret = Write(cmd)
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)

            Select Case ReadString.Trim.ToUpper
                Case "ON", "1"
                    setting = "On"
                Case "OFF", "0"
                    setting = "Off"
            End Select

            Return ret
        End Function

        Public Function SetContinuousSweep() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SetContinuousSweep
            Return Write("CONTS")
        End Function

        ''' <summary>
        ''' Only Write mode gets a true single sweep; Average and hold modes are put into continuous
        ''' sweep so they keep updating over repeated sweeps.
        ''' </summary>
        Public Function SetSingleSweep() As Integer Implements Plugin.Driver.ISpectrumAnalyzer.SetSingleSweep
            Dim ret As Integer = RET_SUCCESS
            If InstParams.TraceMode = Plugin.Driver.SaParameter.TraceModeType.Write Then
                ret = Write("SNGLS")
            Else
                ret = Write("CONTS")
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Restarts acquisition by stopping and then starting the sweep, then calls Wait(250)
        ''' before returning; Mode and SweepCount do not affect the commands sent.
        ''' </summary>
        Public Overloads Function Sweep(Optional Mode As Plugin.Driver.SaParameter.TraceModeType = Plugin.Driver.SaParameter.TraceModeType.Write,
                                        Optional SweepCount As Integer = 1) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.Sweep
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""

            If ret = RET_SUCCESS Then ret = Write("SWSTOP")
            If ret = RET_SUCCESS Then ret = Write("SWSTART")
            Wait(250)
            Return ret
        End Function

        ''' <summary>
        ''' A sweep counts as finished only when the reply is exactly "SWP 0", and Wait(500) then
        ''' runs before returning; when LiveMode is False, Complete is forced to True whatever the
        ''' query returned.
        ''' </summary>
        Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.CheckSweepComplete
            Dim ReadString As String = ""
            Complete = False
            Dim ret As Integer = RET_SUCCESS
            If ret = RET_SUCCESS Then ret = Write("SWP?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadString)
            If ret = RET_SUCCESS Then Complete = (ReadString = "SWP 0")
            If Complete Then Wait(500)
            If LiveMode = False Then Complete = True
            Return ret
        End Function

        ''' <summary>
        ''' PreampOffset is 0, so Offset passes through unchanged and is added to every point.
        ''' </summary>
        Public Overloads Function GetTrace(ByRef Trace() As Double, Optional Offset As Double = 0,
                                           Optional traceNum As Integer = 1) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.GetTrace
            Dim ret As Integer = RET_SUCCESS
            Dim ReadString As String = ""
            Dim ReadBinary As String = ""

            Dim PreampOffset As Double = 0
            Offset += PreampOffset

            ' Selects the text reply format before the trace query, and the reply is then parsed
            ' as comma-separated numbers.
            If ret = RET_SUCCESS Then ret = Write("BIN 0")

            Dim points = InstParams.TracePoints
            ' The read buffer allows 10 characters per point, e.g. 501 points gives 5010
            ' characters for the XMA? 0,501 reply.
            Dim length = 10 * points
            ReadString = $"XMA? 0,{points}"

            If ret = RET_SUCCESS Then ret = Write(ReadString)
            If ret = RET_SUCCESS Then ret = MyBase.Read(ReadBinary, length)
            If ret = RET_SUCCESS Then
                Dim tmpStr = ReadBinary.Split({","c})
                ' Each reply value is divided by 100 and the offset is added, e.g. "-2534" with
                ' Offset 0 gives -25.34; a non-numeric item makes CDbl raise an exception.
                Trace = Array.ConvertAll(tmpStr, Function(sd) CDbl(sd) / 100 + Offset)
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Returns the number before the first comma of the error reply; if the write or read
        ''' fails, it returns 0.
        ''' </summary>
        Public Overloads Function QueryError(ErrMsg As String) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.QueryError
            Dim ErrCode As Integer = 0
            Dim ret As Integer = Write("SYST:ERR?")
            If ret = RET_SUCCESS Then ret = MyBase.Read(ErrMsg, 256)
            If ret = RET_SUCCESS Then
                ErrCode = CInt(ErrMsg.Split({","c})(0))
            End If
            Return ErrCode
        End Function

        ''' <summary>
        ''' For "UpdateDuringSweepMode" a Boolean obj1 is set to False; obj1 must not be Nothing
        ''' there, because GetType is called on it. Every other function name is ignored, and the
        ''' result is always RET_SUCCESS.
        ''' </summary>
        Public Function MultiFunction(func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements Plugin.Driver.ISpectrumAnalyzer.MultiFunction
            Dim ret As Integer = RET_SUCCESS
            Select Case func
                Case "UpdateDuringSweepMode"
                    If obj1.GetType Is GetType(Boolean) Then
                        obj1 = False
                    End If
                Case Else
                    '~~~ Do Nothing
            End Select
            Return ret
        End Function

        '~~~
        Private Function SetSweepPoints(points As Integer) As Integer
            Dim ret As Integer = RET_SUCCESS
            Return ret
        End Function

        Private Function GetSweepPoints(ByRef points As Integer) As Integer
            Dim ret As Integer = RET_SUCCESS
            Return ret
        End Function

    End Class

End Namespace
