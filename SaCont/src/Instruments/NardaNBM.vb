Imports System.IO.Ports
Imports Plugin.Driver
Imports Plugin.Logging


Namespace Instruments
Public Class NardaNBM
    Inherits Plugin.Driver.InstDriver
    Implements Plugin.Driver.ISpectrumAnalyzer

    Dim InstParams As New SaParameter
    ''' <summary>
    ''' Empty lists mean no RBW, VBW, detector or preamp choices are offered.
    ''' </summary>
    ReadOnly RbwItemsHzValue() As Long = {}
    ReadOnly VbwItemsHzValue() As Long = {}
    ReadOnly DetectorItemsValue() As Plugin.Driver.SaParameter.DetectorType = {}
    ReadOnly PreampItemsValue() As String = {}
    ReadOnly TracePointsMax As Integer = 1
    ReadOnly ModelNameArray As String() = {"Narda NBM-520"}
    ReadOnly SerialBps() As Integer = {115200, 460800}

    Private ProbeName As String = "-"
    Private FieldType As String = "-"
    Private ProbeType As String = "A"
    Private MeasUnit As String = "V/m"

    Public ReadOnly Property DefParam As String() Implements ISpectrumAnalyzer.DefParam
        Get
            Dim ParamDef() As String = {"Probe, 1,L,, " & ProbeName,
                                        "FieldType, 1,L,, " & FieldType,
                                        "Unit, 1,CB,, V/m, V/m,A/m,W/m^2,W/cm^2",
                                        "AutoZero, 1,CB,min,OFF,6,15,30,60,OFF"}
            If ProbeType = "C" Then
                ' Index 2 is the Unit row. For a probe of type "C" it is replaced with a
                ' percent-only list, so reordering ParamDef breaks this line.
                ParamDef(2) = "Unit, 1,CB,, %, %"
            End If
            Return ParamDef
        End Get
    End Property

    Public ReadOnly Property DcCoupl As Boolean Implements ISpectrumAnalyzer.DcCoupl
        Get
            Return False
        End Get
    End Property
    Public Property IsAbort() As Boolean Implements ISpectrumAnalyzer.IsAbort
    Public ReadOnly Property LiveMode As Boolean Implements ISpectrumAnalyzer.LiveMode
        Get
            ' The ISpectrumAnalyzer members forward to the base driver state set in Open.
            LiveMode = MyBase.LiveMode
        End Get
    End Property
    Public ReadOnly Property ModelName As String Implements ISpectrumAnalyzer.ModelName
        Get
            ModelName = MyBase.ModelName
        End Get
    End Property
    Public ReadOnly Property VisaResource As String Implements ISpectrumAnalyzer.VisaResource
        Get
            VisaResource = MyBase.VisaResourceStr
        End Get
    End Property
    Public ReadOnly Property ModelCount As Integer Implements ISpectrumAnalyzer.ModelCount
        Get
            Return ModelNameArray.Length
        End Get
    End Property
    Public ReadOnly Property ModelNameList(index As Integer) As String Implements ISpectrumAnalyzer.ModelNameList
        Get
            Dim Nome As String = ""
            ' An index outside the list yields an empty string instead of an exception.
            If index >= 0 And index < ModelNameArray.Length Then Nome = ModelNameArray(index)
            Return Nome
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
    ''' Open the connection to the Instrument, initialize communication parameters.
    ''' </summary>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    '''
    Public Overloads Function Open(Model As String, VisaResource As String, Live As Boolean, Log As Level) As Integer Implements ISpectrumAnalyzer.Open
        Dim Index As Integer
        Dim Ritorno As Integer

        MyBase.ModelName = Model
        MyBase.LiveMode = Live
        Me.LogLevel = Log

        Index = 0

        If Model = Me.ModelNameList(1) Then Index = 1

        Try
            ' A failed open is retried once after a one second wait before the error code is
            ' returned.
            Ritorno = MyBase.Open(VisaResource)
            If Ritorno <> 0 Then
                Me.Wait(1000)
                Ritorno = MyBase.Open(VisaResource)
            End If
            If Ritorno <> 0 Then Return Ritorno
            ' The serial rate is picked from SerialBps by the same index as the model, so both
            ' arrays must stay aligned.
            MyBase.SetSerialParameter(SerialBps(Index), 8, 1, "None", "None")
            MyBase.TerminateStr = ";"
            MyBase.TimeOut = 500
            MyBase.SendEoi = False

            ' In live mode leftover input is flushed before querying the probe, and the meter is
            ' then returned to local control.
            If Live Then
                RBuffClear()
                getProbe()
                GoToLocal()
            End If
            ' This runs after getProbe so that the Probe and FieldType rows and the unit list
            ' reflect the attached probe. In offline mode they keep their initial values.
            InstParams.SetDefparam(Me.DefParam, True)
        Catch ex As Exception
            MyBase.LogError(ex)
            Return -1
        End Try

        Return 0

    End Function

    Public Overloads Function Close() As Integer Implements ISpectrumAnalyzer.Close
        ' The meter is returned to local control before the port is closed.
        GoToLocal()
        Return MyBase.Close()
    End Function
    ''' <summary>
    ''' Switches the instrument to local control mode.
    ''' </summary>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    ''' 
    Public Function GoToLocal() As Integer Implements ISpectrumAnalyzer.GoToLocal
        Return SetRemoto(False)
    End Function
    ''' <summary>
    ''' Initializes the instrument to a known state.
    ''' </summary>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    ''' 
    Public Function Initialize() As Integer Implements ISpectrumAnalyzer.Initialize
        Dim Ritorno As Integer = SetRemoto(True)
        If Ritorno = 0 Then Ritorno = SendCmd("RESULT_TYPE ACT;")
        If Ritorno = 0 Then Ritorno = SendCmd("AUTO_LIGHT PERMANENT;")
        If Ritorno = 0 Then Ritorno = SendCmd("AUTO_POWER OFF;")
        If Ritorno = 0 Then SendCmd("ALARM OFF;")
        ' Remote mode is always left, even after a failed command. The value returned is that of
        ' this call only.
        Ritorno = SetRemoto(False)
        Return Ritorno
    End Function
    ''' <summary>
    ''' Set instrument paremeters to deafult state
    ''' </summary>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    ''' 
    Public Function SetDefaults(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.SetDefaults
        Param.NRAAntType = ""
        Param.TracePoints = 1
        ' One trace point over a 1 to 2 Hz span. No frequency command is ever sent to the meter.
        Param.FreqStartHz = 1
        Param.FreqStopHz = 2
        ' Every parameter gets the default value from its definition.
        For i As Integer = 0 To Param.DefParam.Length - 1
            Param.DefParamVal(i) = Param.DefParam(i).DefValue
        Next
        Return 0
    End Function
    Public Function SetDefaults() As Integer Implements ISpectrumAnalyzer.SetDefaults
        SetDefaults(InstParams)
        Return 0
    End Function
    ''' <summary>
    ''' Sets up the instrument for Trace Catcher.
    ''' </summary>
    ''' <param name="Param">The <see cref="Plugin.Driver.SaParameter">SaParameter</see> object containing the instrument settings.</param>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    ''' 
    Public Function Setup(ByVal Param As SaParameter) As Integer Implements ISpectrumAnalyzer.Setup
        Dim Ritorno As Integer

        InstParams.CopyFrom(Param)

        SetRemoto(True)
        ' Only the HOLD OFF result gates the later commands. Their own results are not kept, and
        ' the return value comes from the final SetRemoto alone.
        Ritorno = SendCmd("HOLD OFF;")
        For i As Integer = 0 To Param.DefParam.Length - 1
            Select Case Param.DefParam(i).Name
                Case "Unit"
                    ' For a type "C" probe no RESULT_UNIT command is sent and MeasUnit is forced
                    ' to "%". GetTrace then applies no scaling.
                    If ProbeType <> "C" Then
                        MeasUnit = Param.DefParamVal(i)
                        If MeasUnit = "W/cm^2" Then
                            If Ritorno = 0 Then SendCmd("RESULT_UNIT m" & MeasUnit & ";")
                        Else
                            If Ritorno = 0 Then SendCmd("RESULT_UNIT " & MeasUnit & ";")
                        End If
                    Else
                        MeasUnit = "%"
                    End If
                Case "AutoZero"
                    If Ritorno = 0 Then SendCmd("AUTO_ZERO " & Param.DefParamVal(i) & ";")
            End Select
        Next
        Ritorno = SetRemoto(False)
        Setup = Ritorno

    End Function
    ''' <summary>
    ''' Read Instrument settings and set the corresponding property values in the provided Instrument Parameters object.
    ''' </summary>
    ''' <param name="Param">The <see cref="Plugin.Driver.SaParameter">SaParameter</see> object containing the instrument settings</param> 
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    ''' 
    Public Function ReadParams(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.ReadParams
        Dim Ritorno As Integer
        Dim Response As String

        Ritorno = 0
        Response = ""

        ' In offline mode the parameters are left untouched and success is returned.
        If Not LiveMode Then Return Ritorno

        Ritorno = SetRemoto(True)
        getProbe()
        For i As Integer = 0 To Param.DefParam.Length - 1
            Select Case Param.DefParam(i).Name
                Case "Probe"
                    Param.DefParamVal(i) = ProbeName
                Case "FieldType"
                    Param.DefParamVal(i) = FieldType
                Case "Unit"
                    If Ritorno = 0 Then
                        SendCmd("RESULT_UNIT?;", Response)
                        MeasUnit = Response.Trim
                        ' The meter reports the milli unit set by Setup, so it is mapped back to
                        ' the "W/cm^2" item that the Unit combo box offers.
                        If MeasUnit = "mW/cm^2" Then MeasUnit = "W/cm^2"
                        Param.DefParamVal(i) = MeasUnit
                    End If
                Case "AutoZero"
                    ' The interval is read back as the meter reports it, for example "OFF" or a
                    ' number of minutes.
                    If Ritorno = 0 Then SendCmd("AUTO_ZERO?;", Response)
                    If Ritorno = 0 Then Param.DefParamVal(i) = Response.Trim
            End Select
        Next

        Ritorno = SetRemoto(False)
        Return Ritorno

    End Function
    ''' <summary>
    ''' Start a sweep.
    ''' </summary>
    ''' <param name="Mode">Single or Continuous Sweep mode.</param>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    Public Function Sweep(Optional Mode As SaParameter.TraceModeType = SaParameter.TraceModeType.Live, Optional SweepCount As Integer = 1) As Integer Implements ISpectrumAnalyzer.Sweep
        ' No separate sweep is started, because GetTrace takes the reading with MEAS?.
        Dim Ritorno As Integer

        Ritorno = 0
        Return Ritorno

    End Function
    ''' <summary>
    ''' Checks if the current sweep has finished.
    ''' </summary>
    ''' <param name="Complete">True if the current Sweep is complete, false if it's still running.</param>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    ''' 
    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements ISpectrumAnalyzer.CheckSweepComplete
        Dim Ritorno As Integer

        Ritorno = 0
        ' The sweep is reported complete at once, since each reading is taken on request.
        Complete = True

        Return Ritorno

    End Function
    ''' <summary>
    '''Retrieves the specified trace from the instrument.
    ''' </summary>
    ''' <param name="Trace">An array of Doubles CW Trace points.</param>
    ''' <param name="Offset">Not used.</param>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    ''' 
    Public Function GetTrace(ByRef Trace() As Double, Optional Offset As Double = 0, Optional traceNum As Integer = 1) As Integer Implements ISpectrumAnalyzer.GetTrace
        Dim Ritorno As Integer
        Dim Response As String = ""

        Ritorno = SendCmd("MEAS?;", Response)
        If Ritorno = 0 Then
            ' A non-numeric reply returns -1 and leaves Trace as it was.
            If IsNumeric(Response) Then
                Dim Misura As Double = CType(Response, Double)
                ' The trace always holds a single point, matching TracePointsMax.
                ReDim Trace(0)
                ' Setup asks the meter for mW/cm^2 when W/cm^2 is chosen, so the reading is
                ' divided by 1000 to report W/cm^2. For example, a reading of 2.5 mW/cm^2 is
                ' stored as 0.0025.
                If MeasUnit = "W/cm^2" Then Misura = Misura / 1000
                Trace(0) = Misura
            Else
                Ritorno = -1
            End If

        End If

        Return Ritorno

    End Function
    ''' <summary>
    ''' Devices ALC or auto alignment.
    ''' </summary>
    ''' <param name="State">True or False for Enable or Disable ALC or auto alignment.</param>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    ''' 
    Public Function Alignment(State As Boolean) As Integer Implements ISpectrumAnalyzer.Alignment
        SetRemoto(True)
        If State Then
            ' Re-enables auto-zero with the interval last stored by Setup through InstParams.
            SendCmd("AUTO_ZERO " & InstParams.DefParamValue("AutoZero") & ";")
        Else
            SendCmd("AUTO_ZERO OFF;")
        End If
        Return SetRemoto(False)
    End Function
    ''' <summary>
    ''' Set the instrument to continuous sweep mode.
    ''' </summary>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    Public Function SetContinuousSweep() As Integer Implements ISpectrumAnalyzer.SetContinuousSweep
        Return SetRemoto(False)
    End Function
    ''' <summary>
    ''' Set the instrument to single sweep mode.
    ''' </summary>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    Public Function SetSingleSweep() As Integer Implements ISpectrumAnalyzer.SetSingleSweep
        ' Single sweep keeps the meter under remote control. Continuous sweep hands it back to
        ' local.
        Return SetRemoto(True)
    End Function
    ''' <summary>
    ''' Wraps the Send function and sends a command to the instrument.
    ''' </summary>
    ''' <param name="Sd">The command to be sent.</param>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    ''' 
    Public Function Send(ByVal Sd As String) As Integer Implements ISpectrumAnalyzer.Send
        Return SendCmd(Sd)
    End Function
    ''' <summary>
    ''' Sends a command to the instrument and returns the response.
    ''' </summary>
    ''' <param name="Sd">The command to be sent.</param>
    ''' <param name="Rd">The string to which the response is assigned.</param>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    Public Function SendRecive(ByVal Sd As String, ByRef Rd As String) As Integer Implements ISpectrumAnalyzer.SendRecive
        Return SendCmd(Sd, Rd)
    End Function
    ''' <summary>
    ''' Query the Instrument for Errors
    ''' </summary>
    ''' <param name="ErrMsg">The Intrument error message .</param>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    '''
    Public Function QueryError(ByVal ErrMsg As String) As Integer Implements ISpectrumAnalyzer.QueryError
        Dim Ritorno As Integer
        Dim ErrCode As Integer

        ErrCode = 0
        Ritorno = MyBase.Write("ERROR?")
        If Ritorno = 0 Then Ritorno = MyBase.Read(ErrMsg, 256)
        ' The return value is the code parsed from the reply, not the I/O status. A non-numeric
        ' reply throws.
        If Ritorno = 0 Then ErrCode = CType(ErrMsg, Integer)
        Return ErrCode
    End Function
    ''' <summary>
    ''' A general purpose Interface function.
    ''' </summary>
    ''' <param name="func">The function name.</param>
    ''' <param name="obj1">An Object</param>
    ''' <param name="obj2">An Object</param>
    ''' <returns>An Integer indicating success (0) or an error code (non-zero) if the operation failed.</returns>
    ''' 
    Public Function MultiFunction(func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements ISpectrumAnalyzer.MultiFunction
        Return 0
    End Function
    Private Sub getProbe()
        Dim Risposta As String = ""
        SetRemoto(True)
        SendCmd("DEVICE_INFO?;", Risposta)
        If SendCmd("PROBE_INFO?;", Risposta) = 0 Then
            ' The reply is comma separated after the quotes are stripped. Field 0 is the probe
            ' name and field 5 is the field letter. A reply with fewer than six fields leaves the
            ' field type as it was.
            Risposta = Risposta.Replace(Chr(34), "").Trim
            Dim InfoList() As String = Risposta.Split(",")
            ProbeName = InfoList(0).Trim
            If InfoList.Length > 5 Then FieldType = InfoList(5).Trim & "-FIELD"
        End If
        ' The raw reply becomes ProbeType. The value "C" selects the percent-only unit handling in
        ' DefParam, Setup and ReadParams.
        If SendCmd("PROBE_CT?;", Risposta) = 0 Then ProbeType = Risposta
    End Sub
    Private Function SetRemoto(ByVal OnOff As Boolean) As Integer
        Dim Risposta As String = ""

        Dim cmd As String = "REMOTE OFF;"
        If OnOff Then cmd = "REMOTE ON;"

        Dim R As Integer = SendCmd(cmd, Risposta)

        ' Any reply other than "0" makes the command go out once more. The reply to that second
        ' send is not checked.
        If (R = 0) AndAlso (Risposta <> "0") Then
            R = SendCmd(cmd, Risposta)
        End If

        Return R

    End Function
    Private Sub RBuffClear()
        Dim Risposta As String
        Dim Ritorno As Integer

        Risposta = ""

        ' Drains stale input with short 10 ms reads. It stops on this status code, on an
        ' exception, or on an empty reply.
        Do
            Try
                Ritorno = MyBase.ReadTrm2(Risposta, 10)
                If Ritorno = -1073807339 Then Exit Do
                MyBase.WriteLog("NBM - Read :" & Risposta, Nothing, 3)
            Catch ex As Exception
                MyBase.LogError(ex)
                MsgBox("Read Error: " & ex.Message)
                Ritorno = -1
            End Try
        Loop While Ritorno = 0 AndAlso Risposta <> ""

    End Sub
    Private Function SendCmd(ByVal Cmd As String, Optional ByRef ReadDat As String = Nothing) As Integer
        Dim Ritorno As Integer
        Dim Risposta As String

        Risposta = ""
        MyBase.WriteLog("NBM - Send :" & Cmd, Nothing, 3)
        ' In offline mode nothing is sent and any requested reply becomes "0". SetRemoto therefore
        ' sees acceptance, and GetTrace returns a reading of 0.
        If Not LiveMode Then
            If Not IsNothing(ReadDat) Then ReadDat = "0"
            Return 0
        End If
        Try
            Ritorno = MyBase.Write(Cmd)
        Catch ex As Exception
            MyBase.LogError(ex)
            MsgBox("Send Error: " & ex.Message)
            Return -1
        End Try
        If Ritorno <> 0 Then Return Ritorno

        Try
            Ritorno = MyBase.ReadTrm2(Risposta, 500)
        Catch ex As Exception
            MyBase.LogError(ex)
            MsgBox("Read Error: " & ex.Message)
            Return -1
        End Try
        If Ritorno <> 0 Then Return Ritorno
        ' Carriage returns are removed so that callers can compare the reply directly, as with
        ' "0", and test it with IsNumeric.
        Risposta = Risposta.Replace(vbCr, "")

        MyBase.WriteLog("NBM - Read :" & Risposta, Nothing, 3)

        Try
            If Not IsNothing(ReadDat) Then ReadDat = Risposta
        Catch ex As Exception
            MyBase.LogError(ex)
            MsgBox("Response Error: " & ex.Message)
            Return -1
        End Try

        Return 0

    End Function
End Class
End Namespace
