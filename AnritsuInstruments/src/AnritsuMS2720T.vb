' Controls a spectrum analyzer through the base instrument driver's Write and Read calls, turning
' the generic analyzer parameter set into text commands and parsing the replies back into it.
' Setup stores the requested parameters in InstParams and writes them in a fixed order. ReadParams
' queries the instrument field by field and refreshes that cache only when every read succeeds. A
' measurement is Sweep, then repeated CheckSweepComplete polls that restart single sweeps until
' the cached sweep count is reached, then GetTrace, which reads binary data sized by the cached
' trace point count. Each Set/Get helper returns 0 on success or the first nonzero code from Write
' or Read. Callers chain the helpers so that the first failure skips every step after it.
#Region " Imports "
Imports System.Type
Imports System.Math
Imports System.Threading
Imports Plugin
#End Region

''' <summary>
''' Anritsu MS2720T Spectrum Analyzer
''' </summary>
''' <remarks></remarks>
Public Class AnritsuMS2720T
    Inherits Driver.InstDriver
    Implements Driver.ISpectrumAnalyzer

#Region " Constants "
    ''' <summary>
    ''' Frequency constant: Kilo
    ''' </summary>
    Public Const KHz As Double = 1.0E+03
    ''' <summary>
    ''' Frequency constant: Mega
    ''' </summary>
    Public Const MHz As Double = 1.0E+06
    ''' <summary>
    ''' Frequency constant: Giga
    ''' </summary>
    Public Const GHz As Double = 1.0E+09
    ''' <summary>
    ''' Time constant: millisecond
    ''' </summary>
    Public Const ms As Double = 0.001
#End Region

    ''' <summary>
    ''' Cached copy of the last parameters applied by Setup or read back by ReadParams. StartSweep,
    ''' CheckSweepComplete, GetTrace and MultiFunction read TraceMode, SweepCount and TracePoints
    ''' from here rather than from the instrument, so Setup or ReadParams must run before a sweep.
    ''' </summary>
    Private InstParams As New Driver.SaParameter
#Region " Instrument Properties "
    ''' <summary>
    ''' Resolution bandwidth choices, in Hz, handed to callers through RbwItemsHz. SetRbw does not
    ''' check a value against this list. It only clamps to the range 1 Hz to 10 MHz.
    ''' </summary>
    Private ReadOnly RbwItemsHzValue() As Long = _
          {1, 3, 10, 30, 100, 300, 1000, 3000, 10000, 30000, _
           100000, 300000, 1000000, 3000000, 8000000}
    ''' <summary>
    ''' Video bandwidth choices, in Hz, handed to callers through VbwItemsHz. SetVbw only clamps to
    ''' 1 Hz to 10 MHz and does not check membership in this list.
    ''' </summary>
    Private ReadOnly VbwItemsHzValue() As Long = _
         {1, 3, 10, 30, 100, 300, 1000, 3000, 10000, 30000, _
          100000, 300000, 1000000, 3000000, 10000000, 30000000, 50000000}
    ''' <summary>
    ''' Detectors offered to callers. These are the four types that SetDetector and GetDetector
    ''' translate to and from POS, NEG, SAMP and RMS.
    ''' </summary>
    Private ReadOnly DetectorItemsValue() As Plugin.Driver.SaParameter.DetectorType = {Driver.SaParameter.DetectorType.Positive, _
                     Driver.SaParameter.DetectorType.Negative, _
                     Driver.SaParameter.DetectorType.Sample, _
                     Driver.SaParameter.DetectorType.Rms}
    ''' <summary>
    ''' Preamp choices. They are the exact strings that SetInternalPreAmp matches and that
    ''' GetInternalPreAmp produces.
    ''' </summary>
    Private ReadOnly PreampItemsValue() As String = {"Off", "On"}
#End Region

    ''' <summary>
    ''' Model names accepted by this driver. SetDefaults and CheckOpc select on these exact strings,
    ''' so a ModelName spelled any other way gets no default frequencies and never reports a
    ''' completed sweep.
    ''' </summary>
    Private ReadOnly ModelNameArray As String() = {"Anritsu MS2720T", "Anritsu MS2721B"}

#Region " Driver.InstDriver Interface "
    ''' <summary>
    '''Indicates the DC coupling option of the instrument.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property DcCoupl() As Boolean Implements Driver.ISpectrumAnalyzer.DcCoupl
        Get
            ' Reports no DC coupling option for either model.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' No model-specific default parameter list is provided.
    ''' </summary>
    ReadOnly Property DefParam() As String() Implements Driver.ISpectrumAnalyzer.DefParam
        Get
            Return Nothing
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Number of sweeps completed since the sweep was started
    ''' </summary>
    ''' <remarks></remarks>
    Private SweepCount As Integer
    ''' <summary>
    ''' Time elapsed since the last single sweep was started
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly SweepElapsed As New Stopwatch
    ''' <summary>
    '''Stops sweeping when true
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IsAbort() As Boolean Implements Driver.ISpectrumAnalyzer.IsAbort

#Region " Plugin.IInstrument Properties "

    ''' <summary>
    ''' Is the driver in LIVE MODE (Active connection to the instrument)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shadows ReadOnly Property LiveMode() As Boolean Implements Driver.ISpectrumAnalyzer.LiveMode
        Get
            ' Re-exposes the base class flag through the interface. In CheckOpc this flag makes
            ' sweeps report complete without trusting instrument replies.
            Return MyBase.LiveMode
        End Get
    End Property
    Public Shadows ReadOnly Property ModelName() As String Implements Driver.ISpectrumAnalyzer.ModelName
        Get
            ' Returns the name stored by Open. CheckOpc and SetDefaults branch on this value.
            Return MyBase.ModelName
        End Get
    End Property
    ''' <summary>
    ''' Returns the VISA resource string
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property VisaResource() As String Implements Driver.ISpectrumAnalyzer.VisaResource
        Get
            ' Returns the resource string the base class recorded during Open.
            Return MyBase.VisaResourceStr
        End Get
    End Property
#End Region

#Region " Plugin.ISpectrumAnalyzer Properties "
    ReadOnly Property ModelCount() As Integer Implements Driver.ISpectrumAnalyzer.ModelCount
        Get
            ' Count of entries in ModelNameArray. Valid ModelNameList indexes run from 0 to this
            ' value minus one.
            Return ModelNameArray.Length
        End Get
    End Property

    ReadOnly Property ModelNameList(ByVal index As Integer) As String Implements Driver.ISpectrumAnalyzer.ModelNameList
        Get
            ' Starts from an empty string, so an out-of-range index returns "" and raises no
            ' error.
            Dim empty As [String] = ""
            ' Example: with two model names, index 1 returns the second entry, while index -1 or 2
            ' returns "".
            If index >= 0 And index < ModelNameArray.Length Then
                empty = ModelNameArray(index)
            End If
            ' Name of the device with its index number in the list.
            Return empty
        End Get
    End Property
    ReadOnly Property RbwItemsHz() As Long() Implements Driver.ISpectrumAnalyzer.RbwItemsHz
        Get
            Return RbwItemsHzValue
        End Get
    End Property

    ReadOnly Property VbwItemsHz() As Long() Implements Driver.ISpectrumAnalyzer.VbwItemsHz
        Get
            Return VbwItemsHzValue
        End Get
    End Property

    ReadOnly Property DetectorItems() As Plugin.Driver.SaParameter.DetectorType() Implements Driver.ISpectrumAnalyzer.DetectorItems
        Get
            Return DetectorItemsValue
        End Get
    End Property

    ReadOnly Property PreampItems() As String() Implements Driver.ISpectrumAnalyzer.PreampItems
        Get
            Return PreampItemsValue
        End Get
    End Property
#End Region

#Region " IPlugin and IInstrument Members "

    Public Function Open(ByVal Model As String, _
                         ByVal VisaResource As String, _
                         ByVal Live As Boolean, _
                         ByVal Log As Plugin.Logging.Level) As Integer Implements Driver.ISpectrumAnalyzer.Open
        ' Model, live mode and log level must be set on the base before MyBase.Open runs, because
        ' the base open and every later call read these settings.
        MyBase.ModelName = Model
        MyBase.LiveMode = Live
        MyBase.LogLevel = Log
        Dim ret_val As Integer = MyBase.Open(VisaResource)
        Dim oldTimeOut As Integer = MyBase.TimeOut
        ' The longer timeout is applied whatever Open returned. Open's own result is passed back
        ' unchanged.
        MyBase.TimeOut = 24000
        Return ret_val
    End Function

    ''' <summary>
    ''' Close the instrument
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Close() As Integer Implements Driver.ISpectrumAnalyzer.Close
        Return MyBase.Close()
    End Function

    Public Function GoToLocal() As Integer Implements Driver.ISpectrumAnalyzer.GoToLocal
        Return MyBase.GoToLocal()
    End Function

    Public Function Initialize() As Integer Implements Driver.ISpectrumAnalyzer.Initialize
        Dim ret_Val As Integer = 0
        Dim dummy As String = ""
        If (ret_Val = 0) Then
            ' Sends a full instrument preset. Setup does not preset, so Initialize is the only
            ' call that resets settings not covered by SaParameter.
            ret_Val = Write(":SYST:PRES")         'preset
        End If
        Return ret_Val
    End Function


    'IInstrument Members
    Public Function SetDefaults(ByRef Param As Driver.SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.SetDefaults
        ' Fills the caller's parameter object with the driver's defaults without touching the
        ' instrument. All couplings are set to auto, a single write-mode sweep is chosen, and
        ' TracePoints is 551 to match what GetSweepPoints reports.
        Param.ReferenceLevel = 0

        Param.AttDb = 10
        Param.AttAuto = True
        Param.RbwHz = 3.0 * MHz
        Param.RbwAuto = True
        Param.VbwHz = 3 * MHz
        Param.VbwAuto = True
        Param.SweepTimeS = 125 * ms
        Param.SweepTimeAuto = True
        Param.Detector = Driver.SaParameter.DetectorType.Positive
        Param.TraceMode = Driver.SaParameter.TraceModeType.Write
        Param.SweepCount = 1
        Param.TracePoints = 551
        ' CStr(False) yields the string "False".
        Param.PreAmp = CStr(False)
        ' Each model gets a default range from 9000 Hz to a stop that fits in a Long: 9 GHz for
        ' the MS2720T, 7.1 GHz for the MS2721B.
        Select Case ModelName
            ' A model name not listed here leaves FreqStartHz and FreqStopHz as they were on
            ' entry.
            Case "Anritsu MS2720T"
                Param.FreqStartHz = CLng(9 * KHz)
                Param.FreqStopHz = CLng(9 * GHz)
            Case "Anritsu MS2721B"
                Param.FreqStartHz = CLng(9 * KHz)
                Param.FreqStopHz = CLng(7.1 * GHz)
        End Select
        Return 0
    End Function
    ''' <summary>
    ''' Set the default setup
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetDefaults() As Integer Implements Driver.ISpectrumAnalyzer.SetDefaults
        ' Resets the cached InstParams to the defaults. Nothing is sent to the instrument until
        ' Setup or Sweep is called.
        Call SetDefaults(InstParams)
        Return 0
    End Function

    ''' <summary>
    ''' Sets up the spectrum analyzer with specified settings
    ''' </summary>
    ''' <param name="Param"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Setup(ByVal Param As Plugin.Driver.SaParameter) As Integer _
                                                    Implements Driver.ISpectrumAnalyzer.Setup
        ' The cache is updated before any command is sent. A failed write later in Setup still
        ' leaves InstParams holding the requested values.
        InstParams.CopyFrom(Param)

        ' Turns continuous sweeping off first, so that later sweeps run only when StartSingleSweep
        ' triggers them.
        Dim ret_val As Integer = SingleSweep()

        Dim timeS As Double = 0.0
        Dim auto As Boolean = True
        'Compare Sweep Time to 10 seconds...
        'Need to set the VBW and RBW before sweep time,
        'as new rbw, vbw settings sets the sweep count = 1
        GetSweepTime(timeS, auto)
        ' Example: if the current sweep time reads back as 12 s, sweep time, RBW and VBW are all
        ' first switched to auto before the requested settings are written below. At 10 s or less
        ' this block is skipped.
        If timeS > 10.0 Then
            ' With auto forced to True, each of the three setters below sends only its AUTO ON
            ' command. The passed values are ignored.
            auto = True
            If ret_val = 0 Then ret_val = SetSweepTime(Param.SweepTimeS, auto)
            If ret_val = 0 Then ret_val = SetRbw(Param.RbwHz, auto) 'if VBW uses same parameters
            If ret_val = 0 Then ret_val = SetVbw(Param.VbwHz, auto)
        End If

        ' Turns all markers off before the span and level settings are changed.
        If ret_val = 0 Then ret_val = Write(":CALC:MARK:AOFF")
        If ret_val = 0 Then ret_val = SetLevelUnit(Param.YaxisUnit)
        ' Equal start and stop frequencies select zero span, centred on that frequency.
        If (Param.FreqStartHz = Param.FreqStopHz) Then
            If ret_val = 0 Then ret_val = Write(":FREQ:SPAN 0HZ")
            ' Example: start and stop both 100000000 give ":FREQ:CENT 100000000HZ" after
            ' ":FREQ:SPAN 0HZ".
            Dim cmd As String = String.Format(":FREQ:CENT {0}HZ", Param.FreqStartHz)
            If ret_val = 0 Then ret_val = Write(cmd)
        Else
            ' Start is written before stop. Each is sent as a plain number of Hz.
            If ret_val = 0 Then ret_val = SetStartFrequency(Param.FreqStartHz)
            If ret_val = 0 Then ret_val = SetStopFrequency(Param.FreqStopHz)
        End If

        ' The trace mode chosen by the caller maps one-to-one onto an instrument trace operation.
        ' A mode not listed in the Select keeps Normal.
        If ret_val = 0 Then ret_val = SetDetector(Param.Detector)
        Dim tt As Plugin.Driver.SaParameter.TraceType = Driver.SaParameter.TraceType.Normal
        'determine the default trace to be used
        'this will impact all other adjustments related to trace mode
        Select Case Param.TraceMode
            Case Plugin.Driver.SaParameter.TraceModeType.Write
                tt = Driver.SaParameter.TraceType.Normal
            Case Plugin.Driver.SaParameter.TraceModeType.MaxHold
                tt = Driver.SaParameter.TraceType.MaxHold
            Case Plugin.Driver.SaParameter.TraceModeType.MinHold
                tt = Driver.SaParameter.TraceType.MinHold
            Case Plugin.Driver.SaParameter.TraceModeType.Average
                tt = Driver.SaParameter.TraceType.Average
        End Select
        ' Always applies the chosen operation to trace 1, the same trace GetTrace reads by
        ' default.
        If ret_val = 0 Then ret_val = SetTraceType(tt, 1)

        ' Only average mode sends a count to the instrument. Max and min hold keep the caller's
        ' SweepCount, and CheckSweepComplete uses it to decide how many single sweeps to run.
        If Param.TraceMode = Driver.SaParameter.TraceModeType.Average Then
            If ret_val = 0 Then ret_val = SetAverageCount(Param.SweepCount)
        ElseIf Param.TraceMode = Driver.SaParameter.TraceModeType.Write Then
            ' Write mode is forced to one sweep, so CheckSweepComplete reports completion after
            ' the first finished sweep.
            Param.SweepCount = 1
            InstParams.SweepCount = 1
        End If
        ' SetSweepPoints sends nothing. The point count read back by GetSweepPoints is fixed at
        ' 551.
        If ret_val = 0 Then ret_val = SetSweepPoints(Param.TracePoints)


        ' Attenuation is put on auto before the reference level offset and reference level are
        ' written. The requested attenuation is applied only after both levels are set.
        If ret_val = 0 Then ret_val = SetAttenuator(0.0, True)
        If ret_val = 0 Then ret_val = SetReferenceLevelOffset(Param.ReferenceLevelOffset, 1)
        If ret_val = 0 Then ret_val = SetReferenceLevel(Param.ReferenceLevel, 1)
        ' Bandwidths and sweep time are written last. Any auto coupling among them is then
        ' evaluated against the final span and levels.
        If ret_val = 0 Then ret_val = SetAttenuator(Param.AttDb, Param.AttAuto)
        If ret_val = 0 Then ret_val = SetRbw(Param.RbwHz, Param.RbwAuto)
        If ret_val = 0 Then ret_val = SetVbw(Param.VbwHz, Param.VbwAuto)
        If ret_val = 0 Then ret_val = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto)

        ' Returns 0 only if every command in the chain succeeded. Otherwise it returns the code of
        ' the first failure, and nothing after that failure was sent.
        Return ret_val
    End Function

    ''' <summary>
    ''' Reads the complete settings of the instrument
    ''' </summary>
    ''' <param name="Param"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadParams(ByRef Param As Plugin.Driver.SaParameter) As Integer _
                                                    Implements Driver.ISpectrumAnalyzer.ReadParams

        Dim ret_val As Integer = 0
        ' Puts the instrument back into continuous sweeping before querying it. Its return code is
        ' ignored.
        ContinuousSweep()

        Dim trace1 As Driver.SaParameter.TraceType

        ' The first failed read ends the reads and its code is returned, and the cached state is
        ' then left as it was. A failed read of RBW, VBW, attenuation or average count leaves 0
        ' in that field, while frequencies, levels and offset keep the value they had.
        If ret_val = 0 Then ret_val = GetLevelUnit(Param.YaxisUnit)
        If ret_val = 0 Then ret_val = GetStartFrequency(Param.FreqStartHz)
        If ret_val = 0 Then ret_val = GetStopFrequency(Param.FreqStopHz)
        If ret_val = 0 Then ret_val = GetReferenceLevelOffset(Param.ReferenceLevelOffset, 1)
        If ret_val = 0 Then ret_val = GetReferenceLevel(Param.ReferenceLevel, 1)
        ' Each numeric read goes through a Double local seeded from the current field, because the
        ' helper takes a ByRef Double and the field is converted back with CInt afterwards.
        Dim att As Double = Param.AttDb
        If ret_val = 0 Then ret_val = GetAttenuator(att, Param.AttAuto)
        ' CInt rounds to the nearest integer, with halves going to the even neighbour. A reading
        ' of 10.5 dB becomes 10, and 11.5 becomes 12.
        Param.AttDb = CInt(att)
        Dim rbw As Double = Param.RbwHz
        If ret_val = 0 Then ret_val = GetRbw(rbw, Param.RbwAuto)
        Param.RbwHz = CInt(rbw)
        Dim vbw As Double = Param.VbwHz
        If ret_val = 0 Then ret_val = GetVbw(vbw, Param.VbwAuto)
        Param.VbwHz = CInt(vbw)

        If ret_val = 0 Then ret_val = GetDetector(Param.Detector)
        ' Seeded with Normal, so if the trace type read fails or is skipped, the Select below
        ' still maps it to Write mode and SweepCount becomes 1.
        trace1 = Driver.SaParameter.TraceType.Normal
        If ret_val = 0 Then ret_val = GetTraceType(trace1, 1)
        ' Reverse of the mapping in Setup: the instrument trace operation is translated back into
        ' the caller's trace mode.
        Select Case trace1
            Case Plugin.Driver.SaParameter.TraceType.Normal
                Param.TraceMode = Plugin.Driver.SaParameter.TraceModeType.Write
            Case Plugin.Driver.SaParameter.TraceType.MaxHold
                Param.TraceMode = Plugin.Driver.SaParameter.TraceModeType.MaxHold
            Case Plugin.Driver.SaParameter.TraceType.MinHold
                Param.TraceMode = Plugin.Driver.SaParameter.TraceModeType.MinHold
            Case Plugin.Driver.SaParameter.TraceType.Average
                Param.TraceMode = Plugin.Driver.SaParameter.TraceModeType.Average
        End Select

        ' In average mode, SweepCount becomes the instrument's average count. In max or min hold
        ' the caller's value is left as it was.
        If Param.TraceMode = Plugin.Driver.SaParameter.TraceModeType.Average Then
            Dim count As Integer = Param.SweepCount
            If ret_val = 0 Then ret_val = GetAverageCount(count)
            Param.SweepCount = count
        ElseIf Param.TraceMode = Plugin.Driver.SaParameter.TraceModeType.Write Then
            Param.SweepCount = 1
        End If

        ' PreAmp ends up as "On", "Off", or "" when the reply matches neither.
        If ret_val = 0 Then ret_val = GetInternalPreAmp(Param.PreAmp)

        ' GetSweepPoints always reports 551, so TracePoints comes back as 551 regardless of what
        ' was requested.
        Dim tracePts As Integer = Param.TracePoints
        If ret_val = 0 Then ret_val = GetSweepPoints(tracePts)
        Param.TracePoints = tracePts

        Dim timeS As Double = Param.SweepTimeS
        If ret_val = 0 Then ret_val = GetSweepTime(timeS, Param.SweepTimeAuto)
        Param.SweepTimeS = timeS

        ' The cache is refreshed only when every read succeeded, so a partial read never reaches
        ' InstParams.
        If ret_val = 0 Then InstParams.CopyFrom(Param)
        Return ret_val
    End Function

    Private Function StartSweep() As Integer
        ' Resets the count of completed sweeps that CheckSweepComplete compares against
        ' InstParams.SweepCount.
        SweepCount = 0
        ' In any hold or average mode, the running measurement is aborted before the first new
        ' sweep starts. The return code of the abort is not checked.
        If InstParams.TraceMode <> Plugin.Driver.SaParameter.TraceModeType.Write Then
            Write(":ABOR")
        End If
        Return StartSingleSweep()
    End Function

    Private Function StartSingleSweep() As Integer
        ' Restarting the stopwatch with each trigger makes CheckOpc wait at least 300 ms after
        ' every single sweep starts before it queries the status.
        SweepElapsed.Reset()
        SweepElapsed.Start()
        ' Triggers one sweep. Because Setup turned continuous mode off, the instrument then stops
        ' until the next trigger.
        Return Write("INIT:IMM ONCE")
    End Function

    ''' <summary>
    ''' Start the sweep. If Trace Mode is Max Hold, Min Hold, or Average, then the DUT drives the sync.
    ''' </summary>
    ''' <param name="Mode"></param>
    ''' <param name="SweepCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Sweep(Optional ByVal Mode As Plugin.Driver.SaParameter.TraceModeType = Plugin.Driver.SaParameter.TraceModeType.Write, _
                          Optional ByVal SweepCount As Integer = 1) As Integer _
                                                    Implements Driver.ISpectrumAnalyzer.Sweep

        Dim ret_val As Integer = 0

        ' The sweep runs according to the cached InstParams. The Mode and SweepCount arguments are
        ' not passed on.
        If ret_val = 0 Then ret_val = StartSweep()
        Return ret_val
    End Function

    ''' <summary>
    ''' This command can be used to poll the status
    ''' </summary>
    ''' <param name="Complete"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements Driver.ISpectrumAnalyzer.CheckSweepComplete

        ' Complete stays False whenever the sweep is still running, the status query is skipped
        ' because less than 300 ms have passed, or the query fails.
        Complete = False

        Dim opc As Boolean = False
        ' CheckOpc returns Object, so the assignment converts its Integer result back to Integer.
        Dim ret_val As Integer = CheckOpc(opc)

        If opc Then
            SweepCount += 1
            ' Example: with InstParams.SweepCount = 3, the first two finished sweeps each trigger
            ' another single sweep, and the third sets Complete. Callers must keep polling for
            ' this to work.
            If SweepCount >= InstParams.SweepCount Then
                Complete = True
            Else
                If ret_val = 0 Then
                    ' A restart happens only when the status read succeeded. It also restarts the
                    ' 300 ms wait used by CheckOpc.
                    ret_val = StartSingleSweep()
                End If
            End If
        End If

        Return ret_val
    End Function
    ''' <summary>
    ''' Get the trace defined by the Trace Number
    ''' </summary>
    ''' <param name="Trace"></param>
    ''' <param name="Offset"></param>
    ''' <param name="traceNum"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTrace(ByRef Trace() As Double, _
                        Optional ByVal Offset As Double = 0.0, _
                        Optional ByVal traceNum As Integer = 1) As Integer Implements Driver.ISpectrumAnalyzer.GetTrace

        Dim ret_val As Integer = 0
        Dim strCmd As String = ""
        Dim traceTimer As New Stopwatch
        traceTimer.Start()
        ' Selects 32-bit binary float transfer, which the Single buffer below depends on.
        If ret_val = 0 Then ret_val = Write(":FORM:READ:DATA REAL,32")
        ' The buffer holds one Single per cached trace point, so TracePoints must match the number
        ' of points the instrument sends. The default 551 gives indexes 0 to 550.
        Dim trace_f(InstParams.TracePoints - 1) As Single
        strCmd = String.Format(":TRAC:DATA? {0}", traceNum)
        If ret_val = 0 Then ret_val = Write(strCmd)
        ' The base Read fills the Single array from the binary reply. The second argument is
        ' passed as 1 here, while every string read in this class passes 0.
        If ret_val = 0 Then ret_val = MyBase.Read(trace_f, 1)
        ' The caller's array is replaced only on success. On failure Trace is left as it was.
        If ret_val = 0 Then Trace = Array.ConvertAll(Of Single, Double)(trace_f, Function(sd) CDbl(sd))
        traceTimer.Stop()
        Return ret_val
    End Function

    ''' <summary>
    ''' Performs auto alignment, function may return an error on a live instrument if DAC is enabled in the service mode.
    ''' </summary>
    ''' <param name="State"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Alignment(ByVal State As Boolean) As Integer Implements Driver.ISpectrumAnalyzer.Alignment
        Dim ret_val As Integer = 0
        ' SetAutoAlignment sends nothing and returns 0, so this call always succeeds.
        If ret_val = 0 Then ret_val = SetAutoAlignment(State)
        Return ret_val
    End Function

    ''' <summary>
    ''' Enable Continuous Sweep
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetContinuousSweep() As Integer Implements Driver.ISpectrumAnalyzer.SetContinuousSweep
        Return ContinuousSweep()
    End Function

    ''' <summary>
    ''' Enable Single Sweep
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetSingleSweep() As Integer Implements Driver.ISpectrumAnalyzer.SetSingleSweep
        Return SingleSweep()
    End Function

    ''' <summary>
    ''' Send a SCPI command to the instrument (not supported, does nothing)
    ''' </summary>
    ''' <param name="Sd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Send(ByVal Sd As String) As Integer Implements Driver.ISpectrumAnalyzer.Send
        ' Returns 0 without sending anything.
        Return 0
    End Function

    ''' <summary>
    ''' Send a SCPI query to the instrument (not supported, does nothing)
    ''' </summary>
    ''' <param name="Sd"></param>
    ''' <param name="Rd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>  
    Public Function SendRecive(ByVal Sd As String, ByRef Rd As String) As Integer Implements Driver.ISpectrumAnalyzer.SendRecive
        Return 0
    End Function

    ''' <summary>
    ''' Query Error
    ''' </summary>
    ''' <param name="ErrMsg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function QueryError(ByVal ErrMsg As String) As Integer Implements Driver.ISpectrumAnalyzer.QueryError
        Return 0
    End Function


    ''' <summary>
    ''' Device Specific Function
    ''' </summary>
    ''' <param name="func">Name of the device specific function</param>
    ''' <param name="obj1">Any object can be sent to or received from the device specific function</param>
    ''' <param name="obj2">Any object can be sent to or received from the device specific function</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function MultiFunction(ByVal func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements Driver.ISpectrumAnalyzer.MultiFunction
        Dim ret_val As Integer = 0

        ' For a Boolean obj1, the reply is always False. obj1 must not be Nothing, because GetType
        ' is called on it.
        If func = "UpdateDuringSweepMode" Then
            If obj1.GetType Is GetType(Boolean) Then obj1 = False
            Return ret_val
        ElseIf func = "SweepInterruptable" Then
            ' Does the instrument allow interruption of sweeping = 1, or = 0 to let the sweep finish before changing parameters
            If obj1.GetType Is GetType(Boolean) Then
                ' Only write mode answers False. In any other trace mode, obj1 keeps whatever
                ' value the caller passed in.
                If InstParams.TraceMode = Plugin.Driver.SaParameter.TraceModeType.Write Then
                    obj1 = False
                End If
            End If
            Return ret_val
        Else
            ' Unrecognised function names are accepted and do nothing, returning 0.
            Return ret_val
        End If

    End Function 'MultiFunction


#End Region

#Region " Instrument Set/Get Functions "

#Region " RF Measurement Commands "

    ''' <summary>
    ''' Starts an OPC check sequence 
    ''' </summary>
    ''' <param name="Complete"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckOpc(ByRef Complete As Boolean) As Object
        Dim ret_val As Integer = 0
        Dim result As String = ""
        Complete = False

        'This spectrum analyzer does not send an event byte on sweep completion, if average modes are used it can be up to 10 x longer
        If (SweepElapsed.ElapsedMilliseconds) >= 300 Then

            Dim OpcTimer As New Stopwatch
            OpcTimer.Start()

            Select Case ModelName

                Case "Anritsu MS2721B"

                    ' This model reports completion through the operation status register, read
                    ' here as an integer.
                    If ret_val = 0 Then ret_val = Write(":STAT:OPER?")
                    If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
                    ' Val parses the leading number of the reply and yields 0 for an empty or
                    ' non-numeric reply, which counts as not complete.
                    Dim opcByte As Integer = CInt(Val(result))
                    ' When not in live mode, the reply is replaced so the sweep always counts as
                    ' complete. The same happens in the MS2720T branch.
                    If Not LiveMode Then
                        opcByte = 256
                    End If
                    ' Tests the 256 bit of the returned integer. Any reply with that bit set, for
                    ' example 260, counts as complete.
                    If (opcByte And 256) Then
                        Complete = True
                    End If

                Case "Anritsu MS2720T"
                    ' This model is polled with a sweep status query instead of the status
                    ' register.
                    If ret_val = 0 Then ret_val = Write(":SWE:STAT?")
                    If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
                    Dim opcByte As Integer = CInt(Val(result))
                    If Not LiveMode Then
                        opcByte = 1
                    End If
                    ' Only an exact value of 1 counts as complete.
                    If (opcByte = 1) Then
                        Complete = True
                    End If

            End Select

            OpcTimer.Stop()
        Else
            ' Returns success with Complete False, so a poll made too early is not an error.
            Return 0
        End If
        Return ret_val
    End Function

    ''' <summary>
    ''' FREQUENCY:STARt
    ''' </summary>
    ''' <param name="freqHz"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetStartFrequency(ByVal freqHz As Double) As Integer
        Dim ret_val As Integer = 0
        ' The frequency is formatted as a plain number followed by HZ, for example ":FREQ:STAR
        ' 9000HZ".
        Dim cmd As String = String.Format(":FREQ:STAR {0}HZ", freqHz)
        If ret_val = 0 Then ret_val = Write(cmd)
        Return ret_val
    End Function
    Private Function GetStartFrequency(ByRef freqHz As Double) As Integer
        Dim ret_val As Integer = 0
        Dim result As String = ""
        If ret_val = 0 Then ret_val = Write(":FREQ:STAR?")
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        ' The reply is parsed with Val, and freqHz changes only when the read succeeded.
        If ret_val = 0 Then freqHz = Val(result)
        Return ret_val
    End Function

    ''' <summary>
    ''' FREQUENCY:STOP
    ''' </summary>
    ''' <param name="freqHz"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetStopFrequency(ByVal freqHz As Double) As Integer
        Dim ret_val As Integer = 0
        Dim cmd As String = String.Format(":FREQ:STOP {0}HZ", freqHz)
        If ret_val = 0 Then ret_val = Write(cmd)
        Return ret_val
    End Function
    Private Function GetStopFrequency(ByRef freqHz As Double) As Integer
        Dim ret_val As Integer = 0
        Dim result As String = ""
        If ret_val = 0 Then ret_val = Write(":FREQ:STOP?")
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        If ret_val = 0 Then freqHz = Val(result)
        Return ret_val
    End Function

    ''' <summary>
    ''' BANDwidth[:RESolution]
    ''' </summary>
    ''' <param name="rbwHz"></param>
    ''' <param name="auto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetRbw(ByVal rbwHz As Double, ByVal auto As Boolean) As Integer
        Dim ret_val As Integer = 0
        ' In auto mode, rbwHz is ignored and only the coupling is switched on.
        If auto Then
            If ret_val = 0 Then ret_val = Write(":BAND:AUTO ON")
        Else
            ' Manual values are clamped to 1 Hz to 10 MHz. For example, 0.5 becomes 1 and 20000000
            ' becomes 10000000.
            If rbwHz < 1 Then rbwHz = 1
            If rbwHz > 10000000 Then rbwHz = 10000000
            Dim cmd As String = String.Format(":BAND {0}HZ", rbwHz)
            If ret_val = 0 Then ret_val = Write(cmd)
        End If
        Return ret_val
    End Function
    Private Function GetRbw(ByRef rbwHz As Double, ByRef auto As Boolean) As Integer
        Dim ret_val As Integer = 0
        'Read the Bandwidth coupling (auto or man)
        Dim result As String = ""
        If ret_val = 0 Then ret_val = Write(":BAND:AUTO?")
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        ' The coupling reply may be text or numeric. Anything else, including the empty string
        ' left by a failed read, leaves auto unchanged.
        Select Case result.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select
        ' Cleared before the value query, so a failed read reports 0 Hz.
        rbwHz = 0
        'start read
        If ret_val = 0 Then ret_val = Write(":BAND?")
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        ' Parsed with Val, so a reply such as "3E+06" gives 3000000.
        If ret_val = 0 Then rbwHz = Val(result)
        Return ret_val
    End Function

    ''' <summary>
    ''' BANDwidth:VIDeo
    ''' </summary>
    ''' <param name="vbwHz"></param>
    ''' <param name="auto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetVbw(ByVal vbwHz As Double, ByVal auto As Boolean) As Integer
        Dim ret_val As Integer = 0
        If auto Then
            If ret_val = 0 Then ret_val = Write(":BAND:VID:AUTO ON")
        Else
            ' Same 1 Hz to 10 MHz clamp as SetRbw, applied only in manual mode.
            If vbwHz < 1 Then vbwHz = 1
            If vbwHz > 10000000 Then vbwHz = 10000000
            Dim cmd As String = String.Format(":BAND:VID {0}HZ", vbwHz)
            If ret_val = 0 Then ret_val = Write(cmd)
        End If
        Return ret_val
    End Function

    Private Function GetVbw(ByRef vbwHz As Double, ByRef auto As Boolean) As Integer
        Dim ret_val As Integer = 0
        'Read the Bandwidth coupling (auto or man)
        Dim result As String = ""
        If ret_val = 0 Then ret_val = Write(":BAND:VID:AUTO?")
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        ' Same coupling parsing as GetRbw: ON or 1 means auto, OFF or 0 means manual, and anything
        ' else keeps the caller's value.
        Select Case result.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select
        'start read
        vbwHz = 0
        If ret_val = 0 Then ret_val = Write(":BAND:VID?")
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        If ret_val = 0 Then vbwHz = Val(result)
        Return ret_val
    End Function

    ''' <summary>
    ''' No sweep points parameter in this command set
    ''' </summary>
    ''' <param name="points"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetSweepPoints(ByVal points As Integer) As Integer
        Return 0
    End Function

    Private Function GetSweepPoints(ByRef points As Integer) As Integer
        Dim ret_val As Integer = 0
        ' Reports a fixed 551 points without querying the instrument. This matches the default
        ' TracePoints used to size the GetTrace buffer.
        points = 551

        Return ret_val
    End Function

    ''' <summary>
    ''' :SWEep:TIME 
    ''' </summary>
    ''' <param name="timeSec"></param>
    ''' <param name="auto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetSweepTime(ByVal timeSec As Double, ByVal auto As Boolean) As Integer
        Dim ret_val As Integer = 0
        ' In auto mode, timeSec is ignored. In manual mode the value is formatted with the
        ' invariant culture, so the decimal separator is always a period.
        If auto Then
            If ret_val = 0 Then ret_val = Write(":SWE:TIME:AUTO ON")
        Else
            ' Example: 0.125 seconds is sent as ":SWE:TIME 0.125" with no unit suffix.
            Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":SWE:TIME {0}", timeSec)
            If ret_val = 0 Then ret_val = Write(cmd)
        End If
        Return ret_val
    End Function

    Private Function GetSweepTime(ByRef timeSec As Double, ByRef auto As Boolean) As Integer
        Dim ret_val As Integer = 0
        'Read the sweep time coupling (auto or man)
        Dim result As String = ""
        If ret_val = 0 Then ret_val = Write(":SWE:TIME:AUTO?")
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        Select Case result.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select

        Dim span As Double = 0
        timeSec = 0
        'Read span
        If ret_val = 0 Then ret_val = Write(":FREQ:SPAN?")
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        If ret_val = 0 Then span = Val(result)
        'zero span has a set sweep time 
        If span = 0 Then
            If ret_val = 0 Then ret_val = Write(":SWE:TIME?")
        Else
            ' Relies on the auto flag just read. If that reply was unrecognised, the caller's
            ' incoming auto value decides which query is sent.
            If auto Then
                If ret_val = 0 Then ret_val = Write(":SWE:TIME:ACT?")
            Else
                If ret_val = 0 Then ret_val = Write(":SWE:TIME?")
            End If
        End If
        ' One shared read serves whichever query was sent above. timeSec stays 0 if any step
        ' failed.
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        If ret_val = 0 Then timeSec = Val(result)
        Return ret_val
    End Function

    ''' <summary>
    ''' :DETector:TRACe
    ''' </summary>
    ''' <param name="detector"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetDetector(ByVal detector As Driver.SaParameter.DetectorType) As Integer
        Dim ret_val As Integer = 0
        Dim detStr As String = ""
        ' A detector value outside the four listed types leaves detStr empty, and ":DET " is sent
        ' with no argument.
        Select Case detector
            Case Driver.SaParameter.DetectorType.Positive : detStr = "POS"
            Case Driver.SaParameter.DetectorType.Negative : detStr = "NEG"
            Case Driver.SaParameter.DetectorType.Sample : detStr = "SAMP"
            Case Driver.SaParameter.DetectorType.Rms : detStr = "RMS"
        End Select
        Dim cmd As String = String.Format(":DET {0}", detStr)
        If ret_val = 0 Then ret_val = Write(cmd)
        Return ret_val
    End Function

    Private Function GetDetector(ByRef detector As Driver.SaParameter.DetectorType) As Integer
        Dim ret_val As Integer = 0
        'Get the detector type
        Dim result As String = ""
        If ret_val = 0 Then ret_val = Write(":DET?")
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        If ret_val = 0 Then
            ' Any reply outside the four known names is reported as Positive, the same detector
            ' used by SetDefaults.
            Select Case result.Trim.ToUpper
                Case "POS" : detector = Driver.SaParameter.DetectorType.Positive
                Case "NEG" : detector = Driver.SaParameter.DetectorType.Negative
                Case "SAMP" : detector = Driver.SaParameter.DetectorType.Sample
                Case "RMS" : detector = Driver.SaParameter.DetectorType.Rms
                Case Else : detector = Driver.SaParameter.DetectorType.Positive
            End Select
        End If
        Return ret_val
    End Function

    ''' <summary>
    ''' :POWer:ATTenuation
    ''' </summary>
    ''' <param name="attDb"></param>
    ''' <param name="auto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetAttenuator(ByVal attDb As Double, ByVal auto As Boolean) As Integer
        Dim ret_val As Integer = 0
        ' Auto mode ignores attDb. Manual values are clamped to 0 to 65 dB, so 70 becomes 65 and
        ' -5 becomes 0.
        If auto Then
            If ret_val = 0 Then ret_val = Write(":POW:ATT:AUTO ON")
        Else
            ' Setup's first call passes 0.0 with auto True, so this clamp only matters for the
            ' caller's own manual value.
            If attDb < 0 Then attDb = 0
            If attDb > 65 Then attDb = 65
            Dim cmd As String = String.Format(":POW:ATT {0}", attDb)
            If ret_val = 0 Then ret_val = Write(cmd)
        End If
        Return ret_val
    End Function

    Private Function GetAttenuator(ByRef attDb As Double, ByRef auto As Boolean) As Integer
        Dim ret_val As Integer = 0
        'Read the attenuation coupling (auto or man)
        Dim result As String = ""
        If ret_val = 0 Then ret_val = Write(":POW:ATT:AUTO?")
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        Select Case result.Trim.ToUpper
            Case "ON", "1"
                auto = True
            Case "OFF", "0"
                auto = False
        End Select
        attDb = 0
        If ret_val = 0 Then ret_val = Write(":POW:ATT?")
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        If ret_val = 0 Then attDb = Val(result)
        Return ret_val
    End Function

    ''' <summary>
    ''' :DISPlay:TRACe:Y[:SCALe]:RLEVel
    ''' </summary>
    ''' <param name="level"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetReferenceLevel(ByVal level As Double,
              Optional ByVal traceNum As Integer = 1) As Integer
        Dim ret_val As Integer = 0
        ' Invariant formatting keeps a period as the decimal separator, so -10.5 is sent as
        ' "-10.5". The traceNum argument is not used in the command.
        Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":DISP:WIND:TRAC:Y:RLEV {0}", level)
        If ret_val = 0 Then ret_val = Write(cmd)
        Return ret_val
    End Function

    Private Function GetReferenceLevel(ByRef level As Double,
              Optional ByVal traceNum As Integer = 1) As Integer
        Dim ret_val As Integer = 0
        Dim result As String = ""
        Dim cmd As String = String.Format(":DISP:WIND:TRAC:Y:RLEV?")
        If ret_val = 0 Then ret_val = Write(cmd)
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        ' level changes only when the read succeeded. Otherwise the caller's value is kept, as
        ' ReadParams expects.
        If ret_val = 0 Then level = Val(result)
        Return ret_val
    End Function

    ''' <summary>
    ''' :DISPlay:TRACe:Y[:SCALe]:RLEVel:Offset
    ''' </summary>
    ''' <param name="level"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetReferenceLevelOffset(ByVal level As Double,
              Optional ByVal traceNum As Integer = 1) As Integer
        Dim ret_val As Integer = 0
        Dim cmd As String = String.Format(Globalization.CultureInfo.InvariantCulture, ":DISP:WIND:TRAC:Y:RLEV:OFFS {0}", level)
        If ret_val = 0 Then ret_val = Write(cmd)
        Return ret_val
    End Function

    Private Function GetReferenceLevelOffset(ByRef level As Double,
              Optional ByVal traceNum As Integer = 1) As Integer
        Dim ret_val As Integer = 0
        Dim result As String = ""
        Dim cmd As String = String.Format(":DISP:WIND:TRAC:Y:RLEV:OFFS?")
        If ret_val = 0 Then ret_val = Write(cmd)
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        If ret_val = 0 Then level = Val(result)
        Return ret_val
    End Function

    ''' <summary>
    ''' :AVERage:COUNt 
    ''' </summary>
    ''' <param name="count"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetAverageCount(ByVal count As Integer) As Integer
        Dim ret_val As Integer = 0
        ' The count is written as an integer, for example ":AVER:COUN 10".
        Dim cmd As String = String.Format(":AVER:COUN {0}", count)
        If ret_val = 0 Then ret_val = Write(cmd)
        Return ret_val
    End Function
    Private Function GetAverageCount(ByRef count As Integer) As Integer
        Dim ret_val As Integer = 0
        Dim result As String = ""
        ' Set to 0 before querying, so a failed read reports an average count of 0.
        count = 0
        If ret_val = 0 Then ret_val = Write(":AVER:COUN?")
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        If ret_val = 0 Then count = CInt(Val(result))
        Return ret_val
    End Function

    ''' <summary>
    ''' :TRACe&lt;1-3&gt;:OPERation
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetTraceType(ByVal type As Driver.SaParameter.TraceType,
              Optional ByVal traceNum As Integer = 1) As Integer
        Dim ret_val As Integer = 0
        Dim setStr As String = ""
        ' A type outside the four listed leaves setStr empty, and the command is sent with no
        ' operation name.
        Select Case type
            Case Driver.SaParameter.TraceType.Normal : setStr = "NORM"
            Case Driver.SaParameter.TraceType.Average : setStr = "AVER"
            Case Driver.SaParameter.TraceType.MaxHold : setStr = "MAXH"
            Case Driver.SaParameter.TraceType.MinHold : setStr = "MINH"
        End Select

        Dim cmd As String = String.Format(":TRAC{0}:OPER {1}", traceNum, setStr)
        If ret_val = 0 Then ret_val = Write(cmd)
        Return ret_val
    End Function

    Private Function GetTraceType(ByRef type As Driver.SaParameter.TraceType,
             Optional ByVal traceNum As Integer = 1) As Integer
        Dim ret_val As Integer = 0
        Dim result As String = ""
        Dim cmd As String = String.Format(":TRAC{0}:OPER?", traceNum)
        If ret_val = 0 Then ret_val = Write(cmd)
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        If ret_val = 0 Then
            ' Any unrecognised reply maps to Normal, which ReadParams turns into Write mode with a
            ' sweep count of 1.
            Select Case result.Trim.ToUpper
                Case "NORM" : type = Driver.SaParameter.TraceType.Normal
                Case "AVER" : type = Driver.SaParameter.TraceType.Average
                Case "MAXH" : type = Driver.SaParameter.TraceType.MaxHold
                Case "MINH" : type = Driver.SaParameter.TraceType.MinHold
                Case Else : type = Driver.SaParameter.TraceType.Normal
            End Select
        End If
        Return ret_val
    End Function

    ''' <summary>
    ''' :unit:power
    ''' </summary>
    ''' <param name="unit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetLevelUnit(ByVal unit As String) As Integer
        Dim ret_val As Integer = 0
        ' The unit is upper-cased before sending. For example, "dBuV" is sent as ":UNIT:POW DBUV",
        ' and GetLevelUnit maps the reply back to "dBuV".
        Dim unitStr As String = unit.ToUpper
        Dim cmd As String = String.Format(":UNIT:POW {0}", unitStr)
        If ret_val = 0 Then ret_val = Write(cmd)
        Return ret_val
    End Function
    Private Function GetLevelUnit(ByRef unit As String) As Integer
        Dim ret_val As Integer = 0

        Dim result As String = ""
        If ret_val = 0 Then ret_val = Write(":UNIT:POW?")
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        If ret_val = 0 Then
            ' Replies are matched without regard to case and returned in the mixed-case form
            ' callers use. An unknown unit is reported as dBm.
            Select Case result.Trim.ToUpper
                Case "DBM" : unit = "dBm"
                Case "DBV" : unit = "dBV"
                Case "DBMV" : unit = "dBmV"
                Case "DBUV" : unit = "dBuV"
                Case "V" : unit = "V"
                Case "W" : unit = "W"
                Case Else : unit = "dBm"
            End Select
        End If
        Return ret_val
    End Function

    ''' <summary>
    ''' :INITiate:CONTinuous
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ContinuousSweep() As Integer
        ' Setup and SetSingleSweep turn continuous sweeping off, and ReadParams and
        ' SetContinuousSweep turn it back on.
        Return Write(":INIT:CONT ON")
    End Function
    Private Function SingleSweep() As Integer
        Return Write(":INIT:CONT OFF")
    End Function

    Private Function SetAutoAlignment(ByVal auto As Boolean) As Integer
        Return 0
    End Function

    Private Function SetInternalPreAmp(ByVal setting As String) As Integer
        Dim ret_val As Integer = 0

        ' Only the exact strings "Off" and "On" from PreampItems send a command. Any other string
        ' sends nothing and returns 0.
        Select Case setting
            Case "Off"
                If ret_val = 0 Then ret_val = Write(":POW:GAIN OFF")
            Case "On"
                If ret_val = 0 Then ret_val = Write(":POW:GAIN ON")
        End Select

        Return ret_val
    End Function

    Private Function GetInternalPreAmp(ByRef setting As String) As Integer
        Dim ret_val As Integer = 0
        Dim result As String = ""

        ' Cleared first, so a failed read or an unrecognised reply returns an empty setting
        ' string.
        setting = ""
        Dim cmd As String = String.Format(":POW:GAIN?")
        If ret_val = 0 Then ret_val = Write(cmd)
        If ret_val = 0 Then ret_val = MyBase.Read(result, 0)
        ' The reply is matched without regard to case. Text and numeric forms both map onto the
        ' "On" and "Off" strings used in PreampItems.
        Select Case result.Trim.ToUpper
            Case "ON", "1" : setting = "On"
            Case "OFF", "0" : setting = "Off"
        End Select

        Return ret_val
    End Function


#End Region

#End Region

End Class
