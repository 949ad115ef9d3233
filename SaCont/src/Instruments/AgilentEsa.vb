' Drives a spectrum analyzer through the text commands sent and received by the inherited
' InstDriver Write and Read, and exposes the result as an ISpectrumAnalyzer. A caller first calls
' Open with a VISA resource. Setup then pushes a SaParameter to the instrument and ReadParams
' queries one back. Sweep, repeated CheckSweepComplete calls and GetTrace then run a measurement
' and fetch its data. InstParams, ZeroSpanMode and SweepCount are shared between calls: Setup
' decides zero span, which the RBW and sweep-time helpers then honour, and CheckSweepComplete
' counts finished sweeps against InstParams until its target is reached. Most steps are chained on
' an Err status, so the first nonzero result skips the remaining commands and is returned.
Option Strict Off
Option Explicit On
Imports System.Threading
Imports Plugin
Imports Plugin.Driver
Namespace Instruments
    Public Class AgilentEsa
        Inherits InstDriver
        Implements ISpectrumAnalyzer
#Region " ÉCÉìÉXÉ^ÉìÉXïœêî "
        ''' <summary>
        ''' Copy of the parameters last pushed by Setup or read back by ReadParams.
        ''' CheckSweepComplete reads its SweepCount and TraceMode, and GetTrace reads its
        ''' TracePoints, so these methods depend on one of those two calls having run first.
        ''' </summary>
        Private InstParams As New SaParameter


#End Region

#Region " ãLçÜíËêî "
        ''' <summary>
        ''' Unit multipliers used to build the frequency lists in the constructor; for example 3 *
        ''' KHz is 3000 Hz.
        ''' </summary>
        Public Const KHz As Double = 1.0E+03
        Public Const MHz As Double = 1.0E+06
        Public Const GHz As Double = 1.0E+09
        Public Const ms As Double = 0.001
#End Region

#Region " Read only ïœêî "
        '--- RBW, VBW ÉäÉXÉg ----------------------------------------------------
        Private ReadOnly RbwItemsHzValue() As Long
        Private ReadOnly VbwItemsHzValue() As Long

        '--- ñÊ  ÉäÉXÉg ---------------------------------------------------------
        Private ReadOnly DetectorItemsValue() As SaParameter.DetectorType
        ''' <summary>
        ''' The list that DetectorItems actually returns. It holds the five basic detectors followed
        ''' by Qpeak, Eaverage, Epositve and Minpos, each of which SetDetector and GetDetector map
        ''' to an instrument keyword.
        ''' </summary>
        Private ReadOnly DetectorItemsValueESA() As SaParameter.DetectorType
        '--- ÉvÉäÉAÉôÉvÇÃÉäÉXÉg -------------------------------------------------------
        Private ReadOnly PreampItemsValue() As String

        ''' <summary>
        ''' Upper bound that SetSweepPoints clamps the requested trace length to.
        ''' </summary>
        Private ReadOnly TracePointsMax As Integer


#End Region


#Region " ÉÇÉfÉãñº "
        ''' <summary>
        ''' Backs ModelCount and ModelNameList; the index into this array is the model index callers
        ''' use.
        ''' </summary>
        Private ReadOnly ModelNameArray() As String

#End Region

        ''' <summary>
        ''' Fills the lists above. DetectorItems gives the ESA list, whose detectors from Qpeak on
        ''' are the EMI ones that WM9500 offers only for the E444x models.
        ''' </summary>
        Public Sub New()
            ' RBW steps follow a 1-3-10 sequence from 1 Hz to 3 MHz and add 5 MHz at the top; VBW
            ' stops at 3 MHz. The Double products such as 1 * KHz convert implicitly to Long, so
            ' the entry becomes 1000.
            RbwItemsHzValue = New Long() {1, 3, 10, 30, 100, 300, 1 * KHz, 3 * KHz, 10 * KHz, 30 * KHz, 100 * KHz, 300 * KHz, 1 * MHz, 3 * MHz, 5 * MHz}
            VbwItemsHzValue = New Long() {1, 3, 10, 30, 100, 300, 1 * KHz, 3 * KHz, 10 * KHz, 30 * KHz, 100 * KHz, 300 * KHz, 1 * MHz, 3 * MHz}
            DetectorItemsValue = New SaParameter.DetectorType() {SaParameter.DetectorType.Positive, SaParameter.DetectorType.Negative,
                SaParameter.DetectorType.Normal, SaParameter.DetectorType.SampleRms, SaParameter.DetectorType.Average}
            DetectorItemsValueESA = New SaParameter.DetectorType() {SaParameter.DetectorType.Positive, SaParameter.DetectorType.Negative,
                SaParameter.DetectorType.Normal, SaParameter.DetectorType.SampleRms, SaParameter.DetectorType.Average,
                SaParameter.DetectorType.Qpeak, SaParameter.DetectorType.Eaverage, SaParameter.DetectorType.Epositve, SaParameter.DetectorType.Minpos}
            PreampItemsValue = New String() {"Off", "On"}
            ' 8192 is the ceiling enforced in SetSweepPoints.
            TracePointsMax = 8192
            ModelNameArray = New String() {"Agilent E4402B", "Agilent E4404B", "Agilent E4405B", "Agilent E4407B",
                "Agilent E4440A", "Agilent E4443A", "Agilent E4445A", "Agilent E4446A", "Agilent E4448A"}
        End Sub


#Region " ZeroSpan ÉÇÅ[Éh "
        ''' <summary>
        ''' Set by Setup when the start and stop frequencies are equal. While it is True, SetRbw and
        ''' SetSweepTime send no auto-on command.
        ''' </summary>
        Private ZeroSpanMode As Boolean
#End Region


#Region " SweepCount "
        ''' <summary>
        ''' Finished-sweep counter. Sweep resets it to 0 and CheckSweepComplete increments it once
        ''' per completed sweep. Me.SweepCount is needed inside Sweep because that method has a
        ''' parameter with the same name.
        ''' </summary>
        Private SweepCount As Integer
#End Region

#Region " IsAbort "
        Public Property IsAbort As Boolean Implements ISpectrumAnalyzer.IsAbort
#End Region

#Region " DCCoupling "
        Public ReadOnly Property DcCoupl As Boolean Implements ISpectrumAnalyzer.DcCoupl
            Get
                ' Reports True whatever the instrument's current coupling is; the live coupling
                ' state is read through GetRfCupling in ReadParams.
                Return True
            End Get
        End Property

#End Region
#Region " ì¡åÍÉRÉ}ÉìÉh "
        Public ReadOnly Property DefParam As String() Implements ISpectrumAnalyzer.DefParam
            Get
                Return Nothing
            End Get
        End Property
#End Region

#Region "éÊìæÉvÉçÉpÉeÉB"
        Public ReadOnly Property LiveMode As Boolean Implements ISpectrumAnalyzer.LiveMode
            Get
                ' Passes through the base-class values that Open stores before opening the
                ' resource.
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
                ' Count of entries in ModelNameArray, so valid ModelNameList indexes run from 0 to
                ' ModelCount - 1.
                Return ModelNameArray.Length
            End Get
        End Property

        Public ReadOnly Property ModelNameList(index As Integer) As String Implements ISpectrumAnalyzer.ModelNameList
            Get
                Dim nm As String = ""
                ' An index outside 0 to Length - 1 returns an empty string rather than raising an
                ' exception.
                If index >= 0 And index < ModelNameArray.Length Then
                    nm = ModelNameArray(index)
                End If
                Return nm
            End Get
        End Property

#End Region

#Region " ÉâÉCÉuÉâÉäÅ[ÉvÉçÉpÉeÉB Hz ÉäÉXÉg "
        Public ReadOnly Property RbwItemsHz() As Long() Implements ISpectrumAnalyzer.RbwItemsHz
            Get
                ' Returns the array object itself, not a copy, so any change a caller makes to its
                ' elements also changes the driver's list.
                Return RbwItemsHzValue
            End Get
        End Property
        Public ReadOnly Property VbwItemsHz() As Long() Implements ISpectrumAnalyzer.VbwItemsHz
            Get
                Return VbwItemsHzValue
            End Get
        End Property
#End Region

#Region " ÉâÉCÉuÉâÉäÅ[ÉvÉçÉpÉeÉB äÓµ€ÉÇÅ[Éh ÉäÉXÉg "
        Public ReadOnly Property DetectorItems() As SaParameter.DetectorType() Implements ISpectrumAnalyzer.DetectorItems
            Get
                Return DetectorItemsValueESA
            End Get
        End Property
#End Region

#Region " ÉâÉCÉuÉâÉäÅ[ÉvÉçÉpÉeÉB ÉvÉäÉAÉôÉvÉäÉXÉg "
        Public ReadOnly Property PreampItems() As String() Implements ISpectrumAnalyzer.PreampItems
            Get
                Return PreampItemsValue
            End Get
        End Property
#End Region


#Region " ÉäÉeÉâÉãÉCÉìÉ^Å[ÉtÉF[ÉX "
        ''' <summary>
        ''' Model and live flag are stored on the base before MyBase.Open is called. TimeOut is then
        ''' set to 10000 whether or not the open succeeded, and the open status is returned
        ''' unchanged.
        ''' </summary>
        Public Function Open(Model As String, VisaResource As String, Live As Boolean, Log As Plugin.Logging.Level) As Integer Implements ISpectrumAnalyzer.Open
            MyBase.ModelName = Model
            MyBase.LiveMode = Live
            LogLevel = Log
            Dim Err As Integer = MyBase.Open(VisaResource)
            TimeOut = 10000

            Return Err
        End Function

        Public Function Close() As Integer Implements ISpectrumAnalyzer.Close
            Return MyBase.Close()
        End Function

        Public Function GoToLocal() As Integer Implements ISpectrumAnalyzer.GoToLocal
            Return MyBase.GoToLocal()
        End Function

        ''' <summary>
        ''' *RST resets the instrument and *CLS clears its status registers. *OPC? makes the
        ''' instrument answer once the preceding commands are done, so reading that answer into
        ''' DmyRd waits for the reset to finish and keeps the reply from landing in a later Read.
        ''' </summary>
        Public Function Initialize() As Integer Implements ISpectrumAnalyzer.Initialize
            Dim Err As Integer = 0
            Dim DmyRd As String = ""

            If (Err = 0) Then Err = Write("*RST;*CLS;*OPC?")
            If (Err = 0) Then Err = Read(DmyRd)
            Return (Err)

        End Function

        Public Function SetDefaults(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.SetDefaults
            Return 0
        End Function

        ''' <summary>
        ''' Applies the ByRef overload to InstParams and ignores its status, always returning 0.
        ''' </summary>
        Public Function SetDefaults() As Integer Implements ISpectrumAnalyzer.SetDefaults
            SetDefaults(InstParams)
            Return 0
        End Function

        Public Function Setup(Param As SaParameter) As Integer Implements ISpectrumAnalyzer.Setup
            Dim Cmd As String
            Dim Err As Integer = 0

            ' The request is copied before any command is sent, so InstParams reflects what was
            ' asked for even when a later write fails.
            InstParams.CopyFrom(Param)

            If (Err = 0) Then Err = Write("*CLS")

            'ítìxÇÃê›íË
            If (Err = 0) Then Err = SetLevelUnit(Param.YaxisUnit)

            ' Equal start and stop selects zero span centred on that frequency. For example, 100e6
            ' for both sends ":FREQ:SPAN 0 HZ" and then ":FREQ:CENT 100000000 HZ", and it also
            ' sets ZeroSpanMode for the RBW and sweep-time steps below.
            If (Param.FreqStartHz = Param.FreqStopHz) Then
                ZeroSpanMode = True
                If (Err = 0) Then Err = Write(":FREQ:SPAN 0 HZ")
                Dim S = String.Format(":FREQ:CENT {0} HZ", Param.FreqStartHz)
                If (Err = 0) Then Err = Write(S)
            Else
                ZeroSpanMode = False
                'é¸îgêîÇÃê›íË
                If (Err = 0) Then Err = SetStartFrequency(Param.FreqStartHz)
                If (Err = 0) Then Err = SetStopFrequency(Param.FreqStopHz)
            End If


            ' The detector keyword is produced by SetDetector's mapping.
            If (Err = 0) Then Err = SetDetector(Param.Detector)

            ' Writ is the fallback for any TraceMode that the Select Case does not match.
            Dim Trc As SaParameter.TraceType = SaParameter.TraceType.Writ
            '--- ÉgÉåÅ[ÉXÉÇÅ[Éh
            Select Case Param.TraceMode
                Case SaParameter.TraceModeType.Single
                    Trc = SaParameter.TraceType.Writ
                Case SaParameter.TraceModeType.MaxHold
                    Trc = SaParameter.TraceType.MaxHold
                Case SaParameter.TraceModeType.MinHold
                    Trc = SaParameter.TraceType.MinHold
                Case SaParameter.TraceModeType.Average
                    Trc = SaParameter.TraceType.Aver
                    ' Only Average mode sends a count, taken from Param.SweepCount. The instrument
                    ' then averages that many sweeps itself, which is why CheckSweepComplete
                    ' counts just one sweep in this mode.
                    If (Err = 0) Then Err = SetAverageCount(Param.SweepCount)
            End Select
            If (Err = 0) Then Err = SetTraceType(Trc)

            Dim Pre As String = ""
            ' The current preamp state is queried, and the set command is skipped only when both
            ' the current and requested values are "Off". The query's status is ignored; if it
            ' fails, Pre stays "" and the requested state is sent anyway.
            GetInternalPreAmp(Pre)
            If Pre = "Off" And Param.PreAmp = "Off" Then
            Else
                If (Err = 0) Then
                    Err = SetInternalPreAmp(Param.PreAmp)
                End If
            End If


            '--- ÉgÉåÅ[ÉXÉåÉRÅ[Éhêî
            If (Err = 0) Then Err = SetSweepPoints(Param.TracePoints)
            ' Attenuation is switched to auto (the 0.0 is not sent when auto is True) before the
            ' reference level offset and reference level are written. The requested attenuation is
            ' applied only afterwards, at the later SetAttenuator call.
            If (Err = 0) Then Err = SetAttenuator(0.0, True)
            If (Err = 0) Then Err = SetReferenceLevelOffset(Param.ReferenceLevelOffset)
            If (Err = 0) Then Err = SetReferenceLevel(Param.ReferenceLevel)
            If (Err = 0) Then Err = SetAttenuator(Param.AttDb, Param.AttAuto)
            ' RBW, VBW and sweep time come after the span decision because SetRbw and SetSweepTime
            ' consult ZeroSpanMode.
            If (Err = 0) Then Err = SetRbw(Param.RbwHz, Param.RbwAuto)
            If (Err = 0) Then Err = SetVbw(Param.VbwHz, Param.VbwAuto)
            If (Err = 0) Then Err = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)
            If (Err = 0) Then Err = SetRfCupling(Param.DcCoupling)

            Return (Err)

        End Function

        ''' <summary>
        ''' Each value is read into a local seeded with the caller's current field. Once one step
        ''' fails, the later Get calls are skipped and the seeded values are written back unchanged,
        ''' so those fields keep their previous contents.
        ''' </summary>
        Public Function ReadParams(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.ReadParams

            Dim Err As Integer = 0
            Dim Trc As SaParameter.TraceType

            If (Err = 0) Then Err = GetLevelUnit(Param.YaxisUnit)
            Dim dbl As Double = Param.FreqStartHz
            If (Err = 0) Then Err = GetStartFrequency(dbl)
            Param.FreqStartHz = dbl
            dbl = Param.FreqStopHz
            If (Err = 0) Then Err = GetStopFrequency(dbl)
            Param.FreqStopHz = dbl

            dbl = Param.ReferenceLevelOffset
            If (Err = 0) Then Err = GetReferenceLevelOffset(dbl)
            Param.ReferenceLevelOffset = dbl

            dbl = Param.ReferenceLevel
            If (Err = 0) Then Err = GetReferenceLevel(dbl)
            Param.ReferenceLevel = dbl

            dbl = Param.AttDb
            If (Err = 0) Then Err = GetAttenuator(dbl, Param.AttAuto)
            ' CInt rounds the parsed Double to the nearest integer before it is stored; for
            ' example, a reply of 10.0 is stored as 10.
            Param.AttDb = CInt(dbl)

            dbl = Param.RbwHz
            If (Err = 0) Then Err = GetRbw(dbl, Param.RbwAuto)
            Param.RbwHz = CInt(dbl)

            dbl = Param.VbwHz
            If (Err = 0) Then Err = GetVbw(dbl, Param.VbwAuto)
            Param.VbwHz = CInt(dbl)

            dbl = Param.SweepTimeS
            If (Err = 0) Then Err = GetSweepTime(dbl, Param.SweepTimeAuto)
            Param.SweepTimeS = dbl

            Dim det As SaParameter.DetectorType = Param.Detector
            If (Err = 0) Then Err = GetDetector(det)
            Param.Detector = det

            ' GetTraceType reports Aver whenever the instrument's average state is on, so Average
            ' mode round-trips even though Setup wrote the trace mode as WRIT.
            Trc = SaParameter.TraceType.Writ
            If (Err = 0) Then Err = GetTraceType(Trc)
            Select Case Trc
                Case SaParameter.TraceType.Writ
                    Param.TraceMode = SaParameter.TraceModeType.Single
                Case SaParameter.TraceType.MaxHold
                    Param.TraceMode = SaParameter.TraceModeType.MaxHold
                Case SaParameter.TraceType.MinHold
                    Param.TraceMode = SaParameter.TraceModeType.MinHold
                Case SaParameter.TraceType.Aver
                    Param.TraceMode = SaParameter.TraceModeType.Average

            End Select
            ' Single mode always means one sweep, so SweepCount is forced to 1; the other modes
            ' keep the caller's count.
            If Param.TraceMode = SaParameter.TraceModeType.Single Then
                Param.SweepCount = 1
            End If

            Dim prmp As String = Param.PreAmp
            If (Err = 0) Then Err = GetInternalPreAmp(prmp)
            Param.PreAmp = prmp


            Dim Pnt As Integer = Param.TracePoints
            If (Err = 0) Then Err = GetSweepPoints(Pnt)
            Param.TracePoints = Pnt

            Dim dc As Boolean = Param.DcCoupling
            If (Err = 0) Then Err = GetRfCupling(dc)
            Param.DcCoupling = dc

            ' InstParams is refreshed only when every query succeeded, so a partial read never
            ' replaces the cached setup.
            If (Err = 0) Then InstParams.CopyFrom(Param)

            Return (Err)

        End Function

        ''' <summary>
        ''' The result of ":ABOR" is not checked, so a failed abort does not stop the new sweep.
        ''' CheckSweepComplete takes its target count from InstParams rather than from these
        ''' arguments.
        ''' </summary>
        Public Function Sweep(Optional Mode As SaParameter.TraceModeType = SaParameter.TraceModeType.Single, Optional SweepCount As Integer = 1) As Integer Implements ISpectrumAnalyzer.Sweep
            Dim Err As Integer = 0
            Write(":ABOR")
            Me.SweepCount = 0
            Select Case Mode
                Case SaParameter.TraceModeType.Average
                    ' Average and Single both use plain write mode here; averaging is controlled
                    ' by the average state that SetTraceType sets.
                    If Err = 0 Then Err = Write("TRAC1:MODE WRIT")
                Case SaParameter.TraceModeType.Single
                    If Err = 0 Then Err = Write("TRAC1:MODE WRIT")
                Case SaParameter.TraceModeType.MaxHold
                    ' The hold modes pass through WRIT before MAXH or MINH, so the trace leaves
                    ' any earlier hold before the new hold starts.
                    If Err = 0 Then Err = Write("TRAC1:MODE WRIT")
                    If Err = 0 Then Err = Write("TRAC1:MODE MAXH")
                Case SaParameter.TraceModeType.MinHold
                    If Err = 0 Then Err = Write("TRAC1:MODE WRIT")
                    If Err = 0 Then Err = Write("TRAC1:MODE MINH")
            End Select

            If Err = 0 Then Err = StartSingleSweep()
            Return (Err)
        End Function

        ''' <summary>
        ''' Meant to be polled until Complete is True. Each time CheckOpc sees operation complete,
        ''' the counter advances, and if the target is not yet reached the next sweep is started.
        ''' For example, with MaxHold and SweepCount 3, the first two completions each restart a
        ''' sweep and the third sets Complete.
        ''' </summary>
        Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements ISpectrumAnalyzer.CheckSweepComplete

            Dim ChkDone As Boolean = False
            Dim Err As Integer = CheckOpc(ChkDone)
            Dim SwpMdCnt As Integer = InstParams.SweepCount
            ' In Average mode the instrument's own average count covers the repetitions, so one
            ' completed operation ends the measurement.
            If InstParams.TraceMode = SaParameter.TraceModeType.Average Then SwpMdCnt = 1

            Complete = False
            If ChkDone Then
                SweepCount += 1
                If SweepCount >= SwpMdCnt Then
                    Complete = True
                Else
                    If Err = 0 Then Err = StartSingleSweep()
                End If
            End If
            Return (Err)

        End Function

        Public Function GetTrace(ByRef Trace() As Double, Optional Offset As Double = 0, Optional traceNo As Integer = 1) As Integer Implements ISpectrumAnalyzer.GetTrace
            Dim Err As Integer = 0
            Dim Rd As String = ""
            Dim RdLen As Integer

            '--- ÉgÉåÅ[ÉXÉfÅ[É^å^éÆê›íËÅiASCIIå`éÆÅj
            If Err = 0 Then Err = Write(":FORM:TRAC:DATA ASC")

            '--- ReadÇÃÉ^ÉCÉÄÉAÉEÉgÉTÉCÉYÇåvéZ
            RdLen = 20 * InstParams.TracePoints
            ' traceNo is inserted directly, so traceNo 1 queries ":TRAC? TRACE1".
            Dim quary = String.Format(":TRAC? TRACE{0}", traceNo)
            If Err = 0 Then Err = Write(quary)

            If (Err = 0) Then Err = Read(Rd, RdLen)

            If (Err = 0) Then
                ' The ASCII reply is comma-separated, and Trace is resized to the number of
                ' fields, not to TracePoints. With Option Strict Off each field converts to Double
                ' before Offset is added; for example, "-50.1,-49.8" with Offset 2 yields {-48.1,
                ' -47.8}. Trace is left untouched when any step fails.
                Dim rds() As String = Rd.Split(","c)
                Dim f As Integer = rds.Length - 1
                ReDim Trace(f)
                For Idx As Integer = 0 To f
                    Trace(Idx) = Offset + rds(Idx)
                Next
            End If

            Return (Err)
        End Function


        Public Function Alignment(State As Boolean) As Integer Implements ISpectrumAnalyzer.Alignment
            Dim Err As Integer = 0
            If Err = 0 Then Err = SetAutoAlignment(State)
            Return (Err)
        End Function

        Public Function SetContinuousSweep() As Integer Implements ISpectrumAnalyzer.SetContinuousSweep
            Return ContinuousSweep()
        End Function

        Public Function SetSingleSweep() As Integer Implements ISpectrumAnalyzer.SetSingleSweep
            Return SingleSweep()
        End Function

        Public Function Send(Sd As String) As Integer Implements ISpectrumAnalyzer.Send
            Return 0
        End Function

        Public Function SendRecive(Sd As String, ByRef Rd As String) As Integer Implements ISpectrumAnalyzer.SendRecive
            Return 0
        End Function

        ''' <summary>
        ''' The instrument's error reply has the form code,"message", and the first field converts
        ''' to the returned Integer; for example, -113,"Undefined header" returns -113. The write
        ''' and read status is kept in Stat, so a failed query returns 0.
        ''' </summary>
        Public Function QueryError(ErrMsg As String) As Integer Implements ISpectrumAnalyzer.QueryError
            Dim Err As Integer = 0
            Dim Stat As Integer

            Stat = Write("SYST:ERR?")
            If Stat = 0 Then Stat = Read(ErrMsg, 256)
            If Stat = 0 Then
                Dim ss() As String = ErrMsg.Split(","c)
                Err = ss(0)
            End If
            Return Err
        End Function

        Public Function MultiFunction(func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements ISpectrumAnalyzer.MultiFunction
            Dim Err As Integer = 0

            ' "UpdateDuringSweepMode" with a Boolean obj1 answers False. Any other function name
            ' leaves both objects unchanged and returns 0.
            If func = "UpdateDuringSweepMode" Then
                If (obj1).GetType Is GetType(Boolean) Then
                    obj1 = False
                End If
            End If
            Return Err
        End Function


        Private Function StartSingleSweep() As Integer
            Return CmdOpcStart("INIT:IMM")
        End Function

        ''' <summary>
        ''' *CLS clears status, and *ESE 1 lets only the standard event register's
        ''' operation-complete bit feed the event summary bit of the status byte. The *ESR? read
        ''' empties the event register, and command;*OPC then sets that bit when the command
        ''' finishes, which CheckOpc detects by serial poll.
        ''' </summary>
        Private Function CmdOpcStart(command As String)

            Dim Err As Integer = 0
            Dim Rd As String = ""
            Dim S As String


            '--- ÉXÉAÉProtåüèoÇèâä˙âª
            If Err = 0 Then Err = Write("*CLS;*ESE 1;*ESR?")
            If Err = 0 Then Err = Read(Rd)
            '--- ÉXÉCÅ[Évé¿çs
            S = String.Format("{0};*OPC", command)
            ' With StartSingleSweep this sends "INIT:IMM;*OPC".
            If Err = 0 Then Err = Write(S)

            Return (Err)
        End Function


        Private Function CheckOpc(ByRef Complete As Boolean)
            Dim Stb As Integer = 0

            '--- í èÌÇÕÉ^ÉCÉÄÉAÉEÉgÇÕON
            Complete = False


            Dim Err As Integer = Spoll(Stb)

            ' Outside live mode the polled value is replaced by &H20, so every check reports
            ' completion and sweeps finish without an instrument response.
            If LiveMode = False Then
                Stb = &H20 '--- OPCèÛë‘
            End If

            ' Bit &H20 is the event summary bit that *ESE 1 ties to operation complete. Err, the
            ' poll call's status, is what gets returned.
            If (Stb And &H20) <> 0 Then
                Complete = True
            End If

            Return Err
        End Function

        Private Function SetStartFrequency(freqHz As Double) As Integer
            Dim Err As Integer = 0
            Dim Cmd As String

            ' The frequency is formatted with the current culture and a HZ suffix; for example,
            ' 1.5e9 becomes ":FREQ:STAR 1500000000 HZ".
            Cmd = String.Format(":FREQ:STAR {0} HZ", freqHz)
            If (Err = 0) Then Err = Write(Cmd)

            Return (Err)
        End Function

        Private Function GetStartFrequency(ByRef freqHz As Double) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""

            If (Err = 0) Then Err = Write(":FREQ:STAR?")
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then
                ' Val parses the leading number using a period as the decimal point and accepts an
                ' exponent, so "+1.5E+009" gives 1.5e9; a reply with no number gives 0.
                freqHz = Val(Rd)
            End If

            Return (Err)
        End Function


        Private Function SetStopFrequency(freqHz As Double) As Integer
            Dim Err As Integer = 0
            Dim Cmd As String

            Cmd = String.Format(":FREQ:STOP {0} HZ", freqHz)
            If (Err = 0) Then Err = Write(Cmd)

            Return (Err)
        End Function

        Private Function GetStopFrequency(ByRef freqHz As Double) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""

            If (Err = 0) Then Err = Write(":FREQ:STOP?")
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then
                freqHz = Val(Rd)
            End If

            Return (Err)
        End Function


        Private Function SetRbw(rbwHz As Double, auto As Boolean) As Integer
            Dim Err As Integer = 0
            Dim Cmd As String

            ' Auto RBW in zero span sends nothing, which leaves the instrument's RBW as it was. A
            ' manual value such as 1000 sends ":BAND 1000 HZ".
            If auto = True Then
                If ZeroSpanMode = False Then
                    If (Err = 0) Then Err = Write(":BAND:AUTO ON")
                End If
            Else
                Cmd = String.Format(":BAND {0} HZ", rbwHz)
                If (Err = 0) Then Err = Write(Cmd)
            End If
            Return (Err)
        End Function


        Private Function GetRbw(ByRef rbwHz As Double, ByRef auto As Boolean) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""
            Dim S As String

            If (Err = 0) Then Err = Write(":BAND:AUTO?")
            If (Err = 0) Then Err = Read(Rd)
            ' The auto flag is parsed even if the read failed. An empty or unexpected reply
            ' matches no case, so auto keeps its incoming value.
            S = Rd.Trim.ToUpper
            Select Case S
                Case "ON", "1" : auto = True
                Case "OFF", "0" : auto = False
            End Select

            ' rbwHz is cleared before the value query, so a failure from this point on returns 0
            ' Hz rather than the caller's value.
            rbwHz = 0
            If (Err = 0) Then Err = Write(":BAND?")
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then
                rbwHz = Val(Rd)
            End If

            Return (Err)
        End Function


        Private Function SetVbw(vbwHz As Double, auto As Boolean) As Integer
            Dim Err As Integer = 0
            Dim Cmd As String

            ' Unlike SetRbw, auto VBW is sent in zero span as well.
            If auto = True Then
                If (Err = 0) Then Err = Write(":BAND:VID:AUTO ON")
            Else
                Cmd = String.Format(":BAND:VID {0} HZ", vbwHz)
                If (Err = 0) Then Err = Write(Cmd)
            End If
            Return (Err)
        End Function


        Private Function GetVbw(ByRef vbwHz As Double, ByRef auto As Boolean) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""
            Dim S As String

            If (Err = 0) Then Err = Write(":BAND:VID:AUTO?")
            If (Err = 0) Then Err = Read(Rd)
            S = Rd.Trim.ToUpper
            Select Case S
                Case "ON", "1" : auto = True
                Case "OFF", "0" : auto = False
            End Select

            vbwHz = 0
            If (Err = 0) Then Err = Write(":BAND:VID?")
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then
                vbwHz = Val(Rd)
            End If

            Return (Err)
        End Function


        Private Function SetSweepPoints(points As Integer) As Integer
            Dim Err As Integer = 0
            Dim Cmd As String

            ' Requests above TracePointsMax are clamped, so 10001 is sent as 8192. InstParams
            ' keeps the unclamped number, and GetTrace sizes its read from that.
            If points > TracePointsMax Then
                points = TracePointsMax
            End If

            Cmd = String.Format(":SWE:POIN {0}", points)
            If (Err = 0) Then Err = Write(Cmd)

            Return (Err)
        End Function

        Private Function GetSweepPoints(ByRef points As Integer) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""

            If (Err = 0) Then Err = Write(":SWE:POIN?")
            If (Err = 0) Then Err = Read(Rd)
            ' Val returns a Double, which is narrowed implicitly to Integer here.
            If (Err = 0) Then points = Val(Rd)


            Return (Err)
        End Function


        Private Function SetSweepTime(timeSec As Double, auto As Boolean) As Integer
            Dim Err As Integer = 0
            Dim Cmd As String

            If auto = True Then
                If ZeroSpanMode = False Then
                    If Err = 0 Then Err = Write(":SWE:TIME:AUTO ON")
                End If
            Else
                ' The invariant culture keeps a period as the decimal separator, so 0.05 is sent
                ' as ":SWE:TIME 0.05" with no unit suffix. As with RBW, auto is not sent in zero
                ' span.
                Cmd = String.Format(Globalization.CultureInfo.InvariantCulture, ":SWE:TIME {0}", timeSec)
                If Err = 0 Then Err = Write(Cmd)
            End If

            Return (Err)
        End Function


        Private Function GetSweepTime(ByRef timeSec As Double, ByRef auto As Boolean) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""
            Dim S As String

            If (Err = 0) Then Err = Write(":SWE:TIME:AUTO?")
            If (Err = 0) Then Err = Read(Rd)
            S = Rd.Trim.ToUpper
            Select Case S
                Case "ON", "1" : auto = True
                Case "OFF", "0" : auto = False
            End Select

            timeSec = 0
            If (Err = 0) Then Err = Write(":SWE:TIME?")
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then timeSec = Val(Rd)


            Return (Err)
        End Function


        Private Function SetDetector(detector As SaParameter.DetectorType) As Integer
            Dim Err As Integer = 0
            Dim Cmd As String
            Dim S As String = ""

            ' Maps each DetectorType to its instrument keyword; GetDetector applies the reverse
            ' mapping.
            Select Case detector
                Case SaParameter.DetectorType.Normal : S = "NORM"
                Case SaParameter.DetectorType.Average : S = "AVER"
                Case SaParameter.DetectorType.Positive : S = "POS"
                Case SaParameter.DetectorType.SampleRms : S = "SAMP"
                Case SaParameter.DetectorType.Negative : S = "NEG"
                Case SaParameter.DetectorType.Qpeak : S = "QPE"
                Case SaParameter.DetectorType.Eaverage : S = "EAV"
                Case SaParameter.DetectorType.Epositve : S = "EPOS"
                Case SaParameter.DetectorType.Minpos : S = "MPOS"
            End Select

            Cmd = String.Format(":DET {0}", S)
            If (Err = 0) Then Err = Write(Cmd)

            Return (Err)
        End Function


        Private Function GetDetector(ByRef detector As SaParameter.DetectorType) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""
            Dim S As String

            If (Err = 0) Then Err = Write(":DET?")
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then
                S = Rd.Trim.ToUpper
                Select Case S
                    Case "NORM" : detector = SaParameter.DetectorType.Normal
                    Case "AVER" : detector = SaParameter.DetectorType.Average
                    Case "POS" : detector = SaParameter.DetectorType.Positive
                    Case "SAMP" : detector = SaParameter.DetectorType.SampleRms
                    Case "NEG" : detector = SaParameter.DetectorType.Negative
                    Case "QPE" : detector = SaParameter.DetectorType.Qpeak
                    Case "EAV" : detector = SaParameter.DetectorType.Eaverage
                    Case "EPOS" : detector = SaParameter.DetectorType.Epositve
                    Case "MPOS" : detector = SaParameter.DetectorType.Minpos
                    ' Any reply outside the known keywords is reported as Positive.
                    Case Else : detector = SaParameter.DetectorType.Positive
                End Select
            End If

            Return (Err)
        End Function


        Private Function SetAttenuator(attDb As Double, auto As Boolean) As Integer
            Dim Err As Integer = 0
            Dim Cmd As String

            If auto = True Then
                If Err = 0 Then Err = Write(":POW:ATT:AUTO ON")
            Else
                ' Attenuation is sent without a unit; for example, 10 becomes ":POW:ATT 10".
                Cmd = String.Format(":POW:ATT {0}", attDb)
                If (Err = 0) Then Err = Write(Cmd)
            End If

            Return (Err)
        End Function


        Private Function GetAttenuator(ByRef attDb As Double, ByRef auto As Boolean) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""
            Dim S As String

            If (Err = 0) Then Err = Write(":POW:ATT:AUTO?")
            If (Err = 0) Then Err = Read(Rd)
            S = Rd.Trim.ToUpper
            Select Case S
                Case "ON", "1" : auto = True
                Case "OFF", "0" : auto = False
            End Select

            ' attDb is cleared before the value query, so a failure from this point on returns 0.
            attDb = 0
            If (Err = 0) Then Err = Write(":POW:ATT?")
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then attDb = Val(Rd)

            Return (Err)
        End Function


        Private Function SetReferenceLevel(level As Double, Optional traceNo As Integer = 1) As Integer
            Dim Err As Integer = 0
            Dim Cmd As String

            ' traceNo selects the display window number. The invariant culture formats -20.5 as
            ' ":DISP:WIND1:TRAC:Y:RLEV -20.5".
            Cmd = String.Format(Globalization.CultureInfo.InvariantCulture, ":DISP:WIND{0}:TRAC:Y:RLEV {1}", traceNo, level)
            If (Err = 0) Then Err = Write(Cmd)

            Return (Err)
        End Function


        Private Function GetReferenceLevel(ByRef level As Double, Optional traceNo As Integer = 1) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""
            Dim Cmd As String

            Cmd = String.Format(":DISP:WIND{0}:TRAC:Y:RLEV?", traceNo)
            If (Err = 0) Then Err = Write(Cmd)
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then level = Val(Rd)

            Return (Err)
        End Function

        Private Function SetReferenceLevelOffset(level As Double, Optional traceNo As Integer = 1) As Integer
            Dim Err As Integer = 0
            Dim Cmd As String

            ' Formatted in the same way as the reference level, so an offset of 3.5 on window 1
            ' sends ":DISP:WIND1:TRAC:Y:RLEV:OFFS 3.5".
            Cmd = String.Format(Globalization.CultureInfo.InvariantCulture, ":DISP:WIND{0}:TRAC:Y:RLEV:OFFS {1}", traceNo, level)
            If (Err = 0) Then Err = Write(Cmd)

            Return (Err)
        End Function


        Private Function GetReferenceLevelOffset(ByRef level As Double, Optional traceNo As Integer = 1) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""
            Dim Cmd As String

            Cmd = String.Format(":DISP:WIND{0}:TRAC:Y:RLEV:OFFS?", traceNo)
            If (Err = 0) Then Err = Write(Cmd)
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then level = Val(Rd)

            Return (Err)
        End Function

        Private Function SetAverageCount(count As Integer) As Integer
            Dim Err As Integer = 0
            Dim Cmd As String

            Cmd = String.Format(":AVER:COUN {0}", count)
            If (Err = 0) Then Err = Write(Cmd)

            Return (Err)
        End Function

        Private Function GetAverageCount(ByRef count As Integer) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""

            count = 0
            If (Err = 0) Then Err = Write(":AVER:COUN?")
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then count = Val(Rd)

            Return (Err)
        End Function


        Private Function SetTraceType(type As SaParameter.TraceType, Optional traceNo As Integer = 1) As Integer
            Dim Err As Integer = 0
            Dim Cmd As String
            Dim S As String


            ' Aver shares WRIT mode with Writ, because averaging is switched on through the
            ' separate average state below; every other type turns that state off.
            Select Case type
                Case SaParameter.TraceType.Writ : S = "WRIT"
                Case SaParameter.TraceType.Aver : S = "WRIT"
                Case SaParameter.TraceType.MaxHold : S = "MAXH"
                Case SaParameter.TraceType.MinHold : S = "MINH"
                Case Else : S = "WRIT"
            End Select
            Cmd = String.Format(":TRAC{0}:MODE {1}", traceNo, S)
            If (Err = 0) Then Err = Write(Cmd)

            If (type <> SaParameter.TraceType.Aver) Then
                If (Err = 0) Then Err = Write(":SENSe:AVERage:STATe OFF")
            Else
                If (Err = 0) Then Err = Write(":SENSe:AVERage:STATe ON")
            End If

            Return (Err)
        End Function


        Private Function GetTraceType(ByRef type As SaParameter.TraceType, Optional traceNo As Integer = 1) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""
            Dim Cmd As String
            Dim S As String

            Cmd = String.Format(":TRAC{0}:MODE?", traceNo)
            If (Err = 0) Then Err = Write(Cmd)
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then
                S = Rd.Trim.ToUpper
                Select Case S
                    Case "WRIT", "WRITE" : type = SaParameter.TraceType.Writ
                    Case "MAXH", "MAXHOLD" : type = SaParameter.TraceType.MaxHold
                    Case "MINH", "MINHOLD" : type = SaParameter.TraceType.MinHold
                    Case Else : type = SaParameter.TraceType.Writ
                End Select
            End If


            ' The average state is read after the mode, and "ON" or "1" overrides the mode result
            ' with Aver.
            If (Err = 0) Then Err = Write(":SENSe:AVERage:STATe?")
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then
                S = Rd.Trim.ToUpper
                If (S = "ON") Or (S = "1") Then
                    type = SaParameter.TraceType.Aver
                End If
            End If


            Return (Err)
        End Function

        Private Function SetLevelUnit(unit As String) As Integer
            Dim Err As Integer = 0
            Dim S As String
            Dim Cmd As String
            ' Units are sent uppercased, except the exact strings "dBuV/m" and "dBuA/m", which
            ' become DBUVM and DBUAM without the slash. For example, "dBm" sends ":UNIT:POW DBM".
            S = unit.ToUpper
            Select Case unit
                Case "dBuV/m"
                    S = "DBUVM"
                Case "dBuA/m"
                    S = "DBUAM"
            End Select

            Cmd = String.Format(":UNIT:POW {0}", S)
            If (Err = 0) Then Err = Write(Cmd)

            Return (Err)
        End Function


        Private Function GetLevelUnit(ByRef unit As String) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""
            Dim S As String

            If (Err = 0) Then Err = Write(":UNIT:POW?")
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then
                S = Rd.Trim.ToUpper
                ' Maps instrument keywords back to display spellings, so DBUVM returns "dBuV/m"
                ' and round-trips with SetLevelUnit. Any unknown reply becomes "dBm".
                Select Case S
                    Case "DBM" : unit = "dBm"
                    Case "DBMV" : unit = "dBmV"
                    Case "DBMA" : unit = "dBmA"
                    Case "V" : unit = "V"
                    Case "W" : unit = "W"
                    Case "A" : unit = "A"
                    Case "DBUV" : unit = "dBuV"
                    Case "DBUA" : unit = "dBuA"
                    Case "DBUVM" : unit = "dBuV/m"
                    Case "DBUAM" : unit = "dBuA/m"
                    Case "DBPT" : unit = "dBpT"
                    Case "DBG" : unit = "dBG"
                    Case Else : unit = "dBm"

                End Select
            End If

            Return (Err)
        End Function


        Private Function ContinuousSweep() As Integer
            ' ":INIT:CONT ON" turns on free-running continuous sweeps, and SingleSweep turns them
            ' off.
            Return (Write(":INIT:CONT ON"))
        End Function

        Private Function SingleSweep() As Integer
            Return (Write(":INIT:CONT OFF"))
        End Function

        Private Function SetAutoAlignment(auto As Boolean) As Integer
            Dim Err As Integer = 0
            If auto = True Then
                If Err = 0 Then Err = Write(":CAL:AUTO ON")
            Else
                If Err = 0 Then Err = Write(":CAL:AUTO OFF")
            End If

            Return (Err)
        End Function

        Private Function SetInternalPreAmp(setting As String) As Integer
            Dim Err As Integer = 0
            ' Only the exact strings "Off" and "On" send a command; any other value sends nothing
            ' and returns 0.
            Select Case setting
                Case "Off"
                    If Err = 0 Then Err = Write(":POW:GAIN OFF")
                Case "On"
                    If Err = 0 Then Err = Write(":POW:GAIN ON")
            End Select

            Return Err
        End Function

        Private Function GetInternalPreAmp(ByRef setting As String) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""
            Dim S As String

            ' setting starts as "" and stays "" for a failed read or an unrecognised reply. Setup
            ' relies on that, because "" differs from "Off" and so the requested preamp state is
            ' sent.
            setting = ""

            Dim Int As Integer

            Dim Cmd As String = String.Format(":POW:GAIN?")
            If (Err = 0) Then Err = Write(Cmd)
            If (Err = 0) Then Err = Read(Rd)

            S = Rd.Trim.ToUpper
            Select Case S
                Case "OFF", "0"
                    setting = "Off"
                Case "ON", "1"
                    setting = "On"
                Case Else

            End Select

            Return Err
        End Function

        Private Function GetUncalState(ByRef uncal As Boolean)
            Return -1
        End Function

        Private Function SetRfCupling(ByVal DcCoupl As Boolean) As Integer
            Dim Err As Integer = 0

            ' True selects DC input coupling and False selects AC.
            If DcCoupl = True Then
                If Err = 0 Then Err = Write("INP:COUP DC")
            Else
                If Err = 0 Then Err = Write("INP:COUP AC")
            End If
            Return Err
        End Function

        Private Function GetRfCupling(ByRef DcCoupl As Boolean) As Integer
            Dim Err As Integer = 0
            Dim Rd As String = ""
            Dim S As String

            ' Defaults to False, and only an exact "DC" reply (after trimming and uppercasing)
            ' sets it True.
            DcCoupl = False
            If (Err = 0) Then Err = Write("INP:COUP?")
            If (Err = 0) Then Err = Read(Rd)
            If (Err = 0) Then
                S = Rd.Trim.ToUpper
                If S = "DC" Then DcCoupl = True
            End If

            Return (Err)
        End Function


#End Region

    End Class
End Namespace
