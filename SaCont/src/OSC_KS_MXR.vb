' Presents a Keysight MXR oscilloscope's FFT math function 1 as a spectrum analyzer through the
' plugin's ISpectrumAnalyzer interface, on top of DriverBase's VISA I/O. Open configures the
' session. Setup only stores parameters in InstParams, which GetTrace later consults. ReadParams
' stops acquisition, reads the FFT settings back into the caller's SaParameter, and restarts it.
' Sweep starts one acquisition, CheckSweepComplete polls *OPC?, and GetTrace reads the waveform as
' ASCII text. Commands go through SendCmd and QueryCmd, which turn exceptions into -1 plus a
' message box. Several interface members return 0 or Nothing without touching the instrument.
Imports Ivi.Visa.Interop
Imports System.Threading
Imports Plugin
Imports Plugin.Common

Public Class OSC_KS_MXR
    Inherits DriverBase
    Implements Driver.ISpectrumAnalyzer
    ''' <summary>
    ''' Holds the last parameters passed to Setup. GetTrace reads its TracePoints entry.
    ''' </summary>
    Dim InstParams As New Driver.SaParameter
    Dim VisaResourceStr As String
    Dim LogLevel As Logging.Level
    ''' <summary>
    ''' ReadParams uses this list when the caller's parameter has none. Entries are matched on their
    ''' first comma-separated field, and SweepTime has no case there, so it is never read back.
    ''' </summary>
    Public ReadOnly Property DefParam As String() Implements Driver.ISpectrumAnalyzer.DefParam
        Get
            Return New String() {
               "Freq Start, 1,LV,Hz,0",
               "Freq Stop, 1,LV,Hz,8.0G",
               "Reference, 1,LV,dBm,-20",
               "RBW, 1,LV,Hz,1.5M",
               "Detector, 1,LV,,OFF",
               "TracePoints, 1,LV,,8193",
               "SweepTime, 1,T,S,1,1m,1000"}
        End Get
    End Property
    Public Property IsAbort As Boolean Implements Driver.IInstrument.IsAbort
    ''' <summary>
    ''' A read-only view of the base property for the interface. Open sets the value through
    ''' MyBase.LiveMode.
    ''' </summary>
    Public ReadOnly Property LiveMode As Boolean Implements Driver.IInstrument.LiveMode
        Get
            Return MyBase.LiveMode
        End Get
    End Property
    ReadOnly Property ModelName As String Implements Driver.IInstrument.ModelName
        Get
            Return ModelNameArray(0)
        End Get
    End Property
    ReadOnly Property VisaResource As String Implements Driver.IInstrument.VisaResource
        Get
            Return VisaResourceStr
        End Get
    End Property
    Private ReadOnly DetectorItemsValue() As Driver.SaParameter.DetectorType

    Private ReadOnly ModelNameArray() As String

    ''' <summary>
    ''' Fills the lists above. The detectors are those ReadParams reads back.
    ''' </summary>
    Public Sub New()
        DetectorItemsValue = New Driver.SaParameter.DetectorType() {Driver.SaParameter.DetectorType.Off, Driver.SaParameter.DetectorType.Samp,
            Driver.SaParameter.DetectorType.PosPk, Driver.SaParameter.DetectorType.NegPk, Driver.SaParameter.DetectorType.Norm, Driver.SaParameter.DetectorType.Avg}
        ModelNameArray = New String() {"Keysight MXR"}
    End Sub
    ReadOnly Property ModelCount As Integer Implements Driver.IInstrument.ModelCount
        Get
            Return ModelNameArray.Length
        End Get
    End Property
    ''' <summary>
    ''' An index outside the array gives "" instead of throwing.
    ''' </summary>
    ReadOnly Property ModelNameList(index As Integer) As String Implements Driver.IInstrument.ModelNameList
        Get
            Dim RetVal As String = ""
            If index >= 0 And index < ModelNameArray.Length Then
                RetVal = ModelNameArray(index)
            End If
            Return RetVal
        End Get
    End Property

    Public ReadOnly Property DcCoupl As Boolean Implements Driver.ISpectrumAnalyzer.DcCoupl
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' This and the neighbouring item lists return Nothing, so callers receive no selectable values
    ''' from this driver.
    ''' </summary>
    Public ReadOnly Property RbwItemsHz As Long() Implements Driver.ISpectrumAnalyzer.RbwItemsHz
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property VbwItemsHz As Long() Implements Driver.ISpectrumAnalyzer.VbwItemsHz
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property DetectorItems As Driver.SaParameter.DetectorType() Implements Driver.ISpectrumAnalyzer.DetectorItems
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property PreampItems As String() Implements Driver.ISpectrumAnalyzer.PreampItems
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Returns 0 or -1. Exceptions from Open_ are logged, not rethrown. Offline, Open_ returns at
    ''' once and the TimeOut assignment is ignored. Live, the 2000 ms request is raised to 3000 by
    ''' DriverBase's floor.
    ''' </summary>
    Public Function Open(Model As String, VisaResource As String, Live As Boolean, Log As Logging.Level) As Integer Implements Driver.IInstrument.Open
        Me.VisaResourceStr = VisaResource
        MyBase.LiveMode = Live
        Me.LogLevel = Log
        Try
            MyBase.Open_(VisaResource, "")
            Me.TimeOut = 2000
            Me.TerminateStr = vbLf
            Return 0
        Catch eb As Exception
            Logging.LogError(eb)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Always returns 0. An exception from Close_ propagates to the caller.
    ''' </summary>
    Public Function Close() As Integer Implements Driver.IInstrument.Close
        Close_()
        Return 0
    End Function

    Public Function GoToLocal() As Integer Implements Driver.IInstrument.GoToLocal
        Return 0
    End Function

    ''' <summary>
    ''' Sends a device clear, then *CLS. Offline both calls do nothing (Write only logs), so the
    ''' result is 0.
    ''' </summary>
    Public Function Initialize() As Integer Implements Driver.ISpectrumAnalyzer.Initialize
        Try
            Clear()
            Write("*CLS")
            Return 0
        Catch eb As Exception
            Logging.LogError(eb)
        End Try
        Return -1
    End Function

    Public Function SetDefaults(ByRef Param As Driver.SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.SetDefaults
        Return 0
    End Function

    Public Function SetDefaults() As Integer Implements Driver.IInstrument.SetDefaults
        SetDefaults(InstParams)
        Return 0
    End Function

    ''' <summary>
    ''' Copies the parameters without sending anything, so the instrument settings stay as they
    ''' were.
    ''' </summary>
    Public Function Setup(Param As Driver.SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.Setup
        InstParams.CopyFrom(Param)
        Return 0
    End Function

    ''' <summary>
    ''' Offline it returns 0 and leaves Param untouched. Live, it sends :STOP, selects FUNC1 as the
    ''' waveform source in ASCII format, queries one setting per matching entry, and then sends
    ''' :RUN. A query returning -1 leaves that field and its DefParamVal unchanged. A reply CDbl
    ''' cannot parse throws, is logged, and returns -1 before :RUN is sent.
    ''' </summary>
    Public Function ReadParams(ByRef Param As Driver.SaParameter) As Integer Implements Driver.ISpectrumAnalyzer.ReadParams
        Dim RetVal As Integer = 0
        Dim ReadDat As String = ""
        If LiveMode = False Then
            Return RetVal
        End If
        If IsNothing(Param.DefParam) = True Then
            Param.SetDefparam(Me.DefParam)
        ElseIf Param.DefParam.Length = 0 Then
            If IsNothing(Me.DefParam) = False Then
                Param.SetDefparam(Me.DefParam)
            End If
        End If
        ' Every query below targets function 1, e.g. ":FUNC1:FFT:START?".
        Dim Sub_CH = "1"
        Dim ret As Integer

        Try
            '	:STOP
            Me.Write(":STOP")
            '	:WAV:SOUR FUNC0
            Me.SendCmd(":WAV:SOUR FUNC" & Sub_CH)
            '	:WAV:FORM ASC
            Me.SendCmd(":WAV:FORM ASC")

            For i = 0 To Param.DefParam.Length - 1
                Select Case Param.DefParam(i).Name
                    Case "Freq Start"
                        ret = Me.QueryCmd(":FUNC" & Sub_CH & ":FFT:START?", ReadDat)
                        If ret = 0 Then
                            Param.FreqStartHz = CDbl(ReadDat)
                            Param.DefParamVal(i) = UnitEx.AddSubUnit(Param.FreqStartHz, "F2")
                        End If
                    Case "Freq Stop"
                        ret = Me.QueryCmd(":FUNC" & Sub_CH & ":FFT:STOP?", ReadDat)
                        If ret = 0 Then
                            Param.FreqStopHz = CDbl(ReadDat)
                            Param.DefParamVal(i) = UnitEx.AddSubUnit(Param.FreqStopHz, "F2")
                        End If
                    Case "Reference"
                        ret = Me.QueryCmd(":FUNC" & Sub_CH & ":VERT:OFFS?", ReadDat)
                        If ret = 0 Then
                            Param.ReferenceLevel = CDbl(ReadDat)
                            Param.DefParamVal(i) = UnitEx.AddSubUnit(Param.ReferenceLevel, "F1")
                        End If
                    Case "RBW"
                        ret = Me.QueryCmd(":FUNC" & Sub_CH & ":FFT:RES?", ReadDat)
                        If ret = 0 Then
                            Param.RbwHz = CDbl(ReadDat)
                            Param.DefParamVal(i) = UnitEx.AddSubUnit(Param.RbwHz, "F2")
                        End If
                    Case "Detector"
                        ret = Me.QueryCmd(":FUNC" & Sub_CH & ":FFT:DET:TYPE?", ReadDat)
                        If ret = 0 Then
                            ' An unrecognised reply leaves Param.Detector as it was, but the raw
                            ' text is still stored in DefParamVal.
                            Select Case ReadDat
                                Case "OFF"
                                    Param.Detector = Driver.SaParameter.DetectorType.Off
                                Case "SAMP"
                                    Param.Detector = Driver.SaParameter.DetectorType.Samp
                                Case "PPOS"
                                    Param.Detector = Driver.SaParameter.DetectorType.PosPk
                                Case "PNEG"
                                    Param.Detector = Driver.SaParameter.DetectorType.NegPk
                                Case "NORM"
                                    Param.Detector = Driver.SaParameter.DetectorType.Norm
                                Case "AVER"
                                    Param.Detector = Driver.SaParameter.DetectorType.Avg
                            End Select
                            Param.DefParamVal(i) = ReadDat
                        End If
                    Case "TracePoints"
                        ret = Me.QueryCmd(":WAVeform:POINts?", ReadDat)
                        If ret = 0 Then
                            Param.TracePoints = ReadDat
                            Param.DefParamVal(i) = ReadDat
                        End If
                End Select
            Next
            '	:RUN
            RetVal = Me.SendCmd(":RUN")
            Return 0
        Catch eb As Exception
            Logging.LogError(eb)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Clears status and starts one acquisition in a single command line. CheckSweepComplete then
    ''' polls for completion.
    ''' </summary>
    Public Function Sweep(Optional Mode As Driver.SaParameter.TraceModeType = Driver.SaParameter.TraceModeType.Unknown, Optional SweepCount As Integer = 1) As Integer Implements Driver.ISpectrumAnalyzer.Sweep
        Dim ret As Integer
        ret = Me.SendCmd("*CLS;:SING")
        Return ret
    End Function

    ''' <summary>
    ''' A reply of "1" sets Complete to True and any other number sets False. A non-numeric reply
    ''' makes CInt throw out of this method, since nothing here catches it.
    ''' </summary>
    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements Driver.ISpectrumAnalyzer.CheckSweepComplete
        Dim ReadDat As String = ""
        Complete = False
        ' Offline every poll reports completion at once, as the other drivers do.
        If LiveMode = False Then Complete = True : Return 0
        Dim ret As Integer = QueryCmd("*OPC?", ReadDat, 2000)
        If ret = 0 Then
            Dim ret2 As Integer = CInt(ReadDat)
            Complete = (ret2 = 1)
            Return ret
        Else
            Complete = False
            Return ret
        End If
    End Function
    ''' <summary>
    ''' Reads one reply through DriverBase.Read, splits it on commas, and drops the last element.
    ''' For example, "-50.1,-49.8,-51.0," splits into four items, the empty last one is removed, and
    ''' three values remain. A nonzero Offset is added to each value. Any exception, parsing
    ''' included, returns -1 and leaves Trace unchanged. Offline the reply is "": Split gives one
    ''' empty item, it is dropped, and Trace comes back empty with 0.
    ''' </summary>
    Public Function GetTrace(ByRef Trace() As Double, Optional Offset As Double = 0, Optional traceNum As Integer = 1) As Integer Implements Driver.ISpectrumAnalyzer.GetTrace
        Dim RetVal As Integer = 0
        Dim ReadDat As String = ""

        traceNum = InstParams.DefParamValue("TracePoints")
        Try
            Me.Write(":WAV:FORM ASC")
            Me.Write(":WAV:DATA?")
            Me.Read(ReadDat)
            If RetVal = 0 Then
                Dim ary As String() = ReadDat.Split(",")
                ReDim Preserve ary(ary.Length - 2)
                If Offset = 0 Then
                    Trace = Array.ConvertAll(ary, Function(str) CDbl(str))
                Else
                    Trace = Array.ConvertAll(ary, Function(str) CDbl(str) + Offset)
                End If
            End If
        Catch eb As Exception
            RetVal = -1
        End Try
        Return RetVal
    End Function

    Public Function Alignment(State As Boolean) As Integer Implements Driver.ISpectrumAnalyzer.Alignment
        Return 0
    End Function

    ''' <summary>
    ''' Returns the scope to continuous acquisition.
    ''' </summary>
    Public Function SetContinuousSweep() As Integer Implements Driver.ISpectrumAnalyzer.SetContinuousSweep
        Dim ret As Integer = Me.SendCmd(":RUN")
        Return ret
    End Function

    ''' <summary>
    ''' Sets single acquisition without clearing status, unlike Sweep.
    ''' </summary>
    Public Function SetSingleSweep() As Integer Implements Driver.ISpectrumAnalyzer.SetSingleSweep
        Dim ret As Integer = Me.SendCmd(":SING")
        Return ret
    End Function

    ''' <summary>
    ''' The interface's raw send and query map straight onto SendCmd and QueryCmd, including their
    ''' message boxes on failure.
    ''' </summary>
    Public Function Send(Sd As String) As Integer Implements Driver.IInstrument.Send
        Return SendCmd(Sd)
    End Function

    Public Function SendRecive(Sd As String, ByRef Rd As String) As Integer Implements Driver.IInstrument.SendRecive
        Return QueryCmd(Sd, Rd)
    End Function
    ''' <summary>
    ''' Converts the error-query reply with CInt. Offline QueryCmd supplies "0", so the result is 0.
    ''' A reply CInt cannot convert is logged and gives -1.
    ''' </summary>
    Public Function QueryError(ErrMsg As String) As Integer Implements Driver.IInstrument.QueryError
        Try
            ErrMsg = ""
            QueryCmd("SYST:ERR?", ErrMsg)
            Return CInt(ErrMsg)
        Catch eb As Exception
            Logging.LogError(eb)
        End Try
        Return -1
    End Function

    Public Function MultiFunction(func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements Driver.IInstrument.MultiFunction
        Return 0
    End Function

    ''' <summary>
    ''' Returns 0 without sending when not live, as QueryCmd does. Errors are logged and shown in a
    ''' modal message box, which blocks the calling thread until it is dismissed.
    ''' </summary>
    Private Function SendCmd(Cmd As String) As Integer
        If LiveMode = False Then Return 0
        If LiveMode Then
            Try
                Write(Cmd)
                Return 0
            Catch eb As Exception
                Logging.LogError(eb)
                MsgBox("Send Error: " & eb.Message)
            End Try
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Offline, ReadDat becomes "0" unless it is Nothing, and the method returns 0. Live, write and
    ''' read failures are caught separately: each is logged, shown in a message box labelled Send or
    ''' Read, and returns -1. The reply passes through DriverBase.Read, so line endings and a
    ''' leading quote are already stripped.
    ''' </summary>
    Private Function QueryCmd(Cmd As String, ByRef ReadDat As String, Optional TimeOutMs As Integer = -1, Optional RcvLen As Integer = 100) As Integer
        If LiveMode = False Then
            If IsNothing(ReadDat) = False Then
                ReadDat = "0"
            End If
            Return 0
        End If
        Try
            Me.Write(Cmd)
        Catch eb As Exception
            Logging.LogError(eb)
            MsgBox("Send Error: " & eb.Message)
            Return -1
        End Try
        Try
            Me.Read(ReadDat)
            Return 0
        Catch eb As Exception
            Logging.LogError(eb)
            MsgBox("Read Error: " & eb.Message)
            Return -1
        End Try
    End Function

End Class
