' Wraps one spectrum analyzer driver chosen at run time from the discovered plugins by model name,
' and forwards measurement, setup and sweep calls to it. Open or CreateObject must run first: they
' scan the plugins, pick the one whose model list contains the requested name, and store it in
' SaObj. Most members check SaObj and return 0, False or an empty array when no driver is
' selected. A few members call SaObj directly and so need a driver selected beforehand. Option
' Compare Text makes every string "=" and "<>" here case-insensitive, including model-name
' matching.
Option Compare Text
Imports Plugin

Public Class PluginSa
    ''' <summary>
    ''' One instance per discovered plugin, rebuilt on every FindPlugins call; ModelIndex points
    ''' into this array.
    ''' </summary>
    Private Plugins() As Driver.ISpectrumAnalyzer
    ''' <summary>
    ''' Index into Plugins of the plugin serving the current model; -1 means no plugin has been
    ''' matched.
    ''' </summary>
    Private ModelIndex As Integer = -1
    ''' <summary>
    ''' Driver used by every forwarding member; Nothing until Open or CreateObject succeeds.
    ''' </summary>
    Private SaObj As Driver.ISpectrumAnalyzer
    Private SetModelName As String
    Private ReadOnly LogLevel As Logging.Level = Logging.Level.Silent
    ''' <summary>
    ''' True only after a successful live Open or ReOpen; cleared by Close and by any failed or
    ''' non-live open.
    ''' </summary>
    Private IsOpen_ As Boolean = False
    ''' <summary>
    ''' Creates a fresh driver instance for every discovered plugin, replacing earlier ones, then
    ''' resolves the model. With no plugins the array becomes empty and ModelIndex stays -1.
    ''' </summary>
    Private Sub FindPlugins(ByVal Model As String)
        Dim Infos() As PluginSaInfo = PluginSaInfo.FindPlugins()
        ReDim Preserve Plugins(Infos.Length - 1)
        For i As Integer = 0 To Plugins.Length - 1
            Plugins(i) = Infos(i).CreateInstance()
        Next i
        FindModel(Model)
    End Sub
    ''' <summary>
    ''' Exit For leaves only the inner loop, so the outer loop keeps scanning. If several plugins
    ''' list the same model, the last one wins. With no match ModelIndex stays -1.
    ''' </summary>
    Private Sub FindModel(ByVal Model As String)
        ModelIndex = -1
        For i As Integer = 0 To Plugins.Length - 1
            For j As Integer = 0 To Plugins(i).ModelCount - 1
                If (Model = Plugins(i).ModelNameList(j)) Then
                    ModelIndex = i
                    Exit For
                End If
            Next j
        Next i
    End Sub
#Region "Property"
    Public ReadOnly Property ModelName As String
        Get
            Return SetModelName
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing without a driver, whereas the item-list properties below return empty
    ''' arrays.
    ''' </summary>
    Public ReadOnly Property DefParam() As String()
        Get
            Dim Param() As String
            If IsNothing(SaObj) = False Then
                Param = SaObj.DefParam
            Else
                Param = Nothing
            End If
            Return Param
        End Get
    End Property
    Public Property IsAbort() As Boolean
        Get
            Dim State As Boolean
            If IsNothing(SaObj) = False Then
                State = SaObj.IsAbort
            Else
                State = False
            End If
            Return State
        End Get
        Set(ByVal value As Boolean)
            If IsNothing(SaObj) = False Then
                SaObj.IsAbort = value
            End If
        End Set
    End Property
    Public ReadOnly Property LiveMode() As Boolean
        Get
            Dim State As Boolean = False
            If IsNothing(SaObj) = False Then
                State = SaObj.LiveMode
            End If
            Return State
        End Get
    End Property
    Public ReadOnly Property RbwItemsHz() As Int64()
        Get
            Dim Param() As Int64 = {}
            If IsNothing(SaObj) = False Then
                Param = SaObj.RbwItemsHz
            End If
            Return Param
        End Get
    End Property
    Public ReadOnly Property VbwItemsHz() As Int64()
        Get
            Dim Param() As Int64 = {}
            If IsNothing(SaObj) = False Then
                Param = SaObj.VbwItemsHz
            End If
            Return Param
        End Get
    End Property
    ''' <summary>
    ''' Returns the position of an exact match in the RBW list. It returns 0 both for a match at
    ''' position 0 and for no match. For example, with items {100, 1000, 10000}, 1000 gives 1, while
    ''' 300 and 100 both give 0. Use ValidRbw to tell these cases apart.
    ''' </summary>
    Public ReadOnly Property RbwIndex(ByVal FreqHz As Double) As Integer
        Get
            Dim Index As Integer = 0
            Dim xDw As Int64() = RbwItemsHz
            If (IsNothing(SaObj)) Then
                Return Index
            End If
            For i As Integer = 0 To xDw.Length - 1
                If (FreqHz = xDw(i)) Then
                    Index = i
                    Exit For
                End If
            Next i
            Return Index
        End Get
    End Property
    ''' <summary>
    ''' Same lookup as RbwIndex over the VBW list. Unmatched values and a missing driver also give
    ''' 0.
    ''' </summary>
    Public ReadOnly Property VbwIndex(ByVal FreqHz As Double) As Integer
        Get
            Dim Index As Integer = 0
            Dim xVw As Int64() = VbwItemsHz
            If (IsNothing(SaObj)) Then
                Return Index
            End If
            For i As Integer = 0 To xVw.Length - 1
                If (FreqHz = xVw(i)) Then
                    Index = i
                    Exit For
                End If
            Next i
            Return Index
        End Get
    End Property
    Public ReadOnly Property DetectorItems() As Driver.SaParameter.DetectorType()
        Get
            Dim Param() As Driver.SaParameter.DetectorType = {}
            If IsNothing(SaObj) = False Then
                Param = SaObj.DetectorItems
            End If
            Return Param
        End Get
    End Property
    Public ReadOnly Property PreampItems() As String()
        Get
            Dim Param() As String = {}
            If IsNothing(SaObj) = False Then
                Param = SaObj.PreampItems
            End If
            Return Param
        End Get
    End Property
    ''' <summary>
    ''' Scans the whole list without stopping early. The result is True if any item equals ValueHz
    ''' exactly, and False when no driver is selected.
    ''' </summary>
    Public Function ValidRbw(ByVal ValueHz As Int64) As Boolean
        Dim IsValid As Boolean = False
        Dim Rbw As Int64() = RbwItemsHz
        If (IsNothing(SaObj)) Then
            Return IsValid
        End If
        For Each xDw As Int64 In Rbw
            If (ValueHz = xDw) Then IsValid = True
        Next xDw
        Return IsValid
    End Function
    Public Function ValidVbw(ByVal ValueHz As Int64) As Boolean
        Dim IsValid As Boolean = False
        Dim Vbw As Int64() = VbwItemsHz
        If (IsNothing(SaObj)) Then
            Return IsValid
        End If
        For Each xVw As Int64 In Vbw
            If (ValueHz = xVw) Then IsValid = True
        Next xVw
        Return IsValid
    End Function
#End Region
#Region "Open/Close Function"
    ''' <summary>
    ''' Returns -1 if no plugin lists the model and -10001 if the driver's Open fails, with MsgStr
    ''' set from resources. Otherwise it returns the driver's 0. The LogLevel parameter becomes the
    ''' global logging level for later calls.
    ''' </summary>
    Public Function Open(ByVal Model As String, ByVal VisaResource As String, ByVal Live As Boolean, ByVal LogLevel As Logging.Level, Optional ByRef MsgStr As String = "") As Integer
        Logging.LogLevel = LogLevel
        Logging.Write("Open " & Model, Logging.Level.Errs)
        '
        'Get Plugin Information
        '
        If (ModelIndex >= 0 AndAlso ModelName = Model) = False Then
            FindPlugins(Model)
            If (ModelIndex < 0) Then Return -1
        End If
        ' ModelName still holds the previous model here, so for this one model name the previous
        ' driver object is closed before it is replaced.
        If (ModelName = "RFNet RF001") Then
            SaObj.Close()
        End If

        '
        '
        '
        SaObj = Plugins(ModelIndex)
        SetModelName = Model

        Dim St As Integer = SaObj.Open(Model, VisaResource, Live, LogLevel)
        If (St <> 0) Then
            MsgStr = My.Resources.ResourceCommon.MsgPluginSa1
            St = -10001
            IsOpen_ = False
        Else
            ' A successful but non-live open leaves IsOpen_ False.
            If (Live) Then
                IsOpen_ = True
            Else
                IsOpen_ = False
            End If
        End If
        Return St
    End Function
    ''' <summary>
    ''' IsOpen_ is cleared even when there is no driver or the driver's Close fails.
    ''' </summary>
    Public Function Close() As Integer
        Dim Rc As Integer = 0
        IsOpen_ = False
        If IsNothing(SaObj) = False Then Rc = SaObj.Close()
        Return Rc
    End Function
    ''' <summary>
    ''' Does nothing and returns 0 when the current driver already has the same model and VISA
    ''' resource; both comparisons are case-insensitive. Otherwise it closes and reopens with the
    ''' current global logging level.
    ''' </summary>
    Public Function ReOpen(ByVal Model As String, ByVal VisaResource As String, _
                           ByVal Live As Boolean, Optional ByRef MsgStr As String = "") As Integer
        Dim Rc As Integer = 0
        Dim NewOpen As Boolean = False
        If IsNothing(SaObj) = False Then
            If SaObj.ModelName <> Model Then NewOpen = True
            If SaObj.VisaResource <> VisaResource Then NewOpen = True
            If (NewOpen = False) Then Return 0
        End If
        If (Rc = 0) Then Rc = Close()
        If (Rc = 0) Then
            Rc = Open(Model, VisaResource, Live, Logging.LogLevel, MsgStr)
        End If
        IsOpen_ = (Rc = 0) AndAlso Live
        Return Rc
    End Function
    ''' <summary>
    ''' Selects a driver without opening it, and always rescans the plugins. IsOpen_ is left
    ''' unchanged. Returns -1 when no plugin lists the model.
    ''' </summary>
    Public Function CreateObject(ByVal Model As String, ByVal VisaResource As String, _
                                     ByVal Live As Boolean, Optional ByRef MsgStr As String = "") As Integer
        '
        'Get Plugin Information
        '
        Dim Rc As Integer = 0
        FindPlugins(Model)
        If (ModelIndex < 0) Then Return -1
        '
        '
        '
        SaObj = Plugins(ModelIndex)
        SetModelName = Model
        Return Rc
    End Function
    Public Function Initialize() As Integer
        Dim Rc As Integer = 0
        If IsNothing(SaObj) = False Then Rc = SaObj.Initialize()
        Return Rc
    End Function
#End Region
#Region "SetDefauls/Setup/ReadParam Function"
    Public Function SetDefaults() As Integer
        Dim Rc As Integer = 0
        If IsNothing(SaObj) = False Then Rc = SaObj.SetDefaults()
        Return Rc
    End Function
    Public Function SetDefaults(ByRef Params As Driver.SaParameter) As Integer
        Dim Rc As Integer = 0
        If IsNothing(SaObj) = False Then Rc = SaObj.SetDefaults(Params)
        Return Rc
    End Function
    ''' <summary>
    ''' With DispError set, a nonzero driver status also shows a critical message box containing the
    ''' status code. The code is returned either way.
    ''' </summary>
    Public Function Setup(ByVal Param As Driver.SaParameter, Optional ByVal DispError As Boolean = False) As Integer
        Dim Rc As Integer = 0
        If IsNothing(SaObj) = False Then Rc = SaObj.Setup(Param)
        If (Rc <> 0) And (DispError = True) Then
            Dim Msg As String = My.Resources.ResourceCommon.MsgPluginSa2 + vbCrLf
            Msg += "Error Code: " + Rc.ToString
            MsgBox(Msg, MsgBoxStyle.Critical)
        End If
        Return Rc
    End Function
    ''' <summary>
    ''' Reads only from a live driver. Otherwise Param is left untouched and 0 is returned.
    ''' </summary>
    Public Function ReadParams(ByRef Param As Driver.SaParameter, Optional ByVal DispError As Boolean = False) As Integer
        Dim Rc As Integer = 0
        If IsNothing(SaObj) Then Return Rc
        If (SaObj.LiveMode) Then Rc = SaObj.ReadParams(Param)
        If (Rc <> 0) And (DispError = True) Then
            Dim Msg As String = My.Resources.ResourceCommon.MsgPluginSa3 + vbCrLf
            Msg += "Error Code: " + Rc.ToString
            MsgBox(Msg, MsgBoxStyle.Critical)
        End If
        Return Rc
    End Function
#End Region
#Region "Sweep/TraceAcquizition/SweepStatus Function"
    Public Function Sweep(Optional ByVal Mode As Driver.SaParameter.TraceModeType = Driver.SaParameter.TraceModeType.Write, Optional ByVal Count As Integer = 1) As Integer
        Dim Rc As Integer = 0
        If IsNothing(SaObj) = False Then Rc = SaObj.Sweep(Mode, Count)
        Return Rc
    End Function
    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer
        Dim Rc As Integer = 0
        If IsNothing(SaObj) = False Then Rc = SaObj.CheckSweepComplete(Complete)
        Return Rc
    End Function
    ''' <summary>
    ''' A live driver supplies the trace. When not live, one specific model still reads from its
    ''' driver, while every other model gets a trace loaded from a sample file. OffsetDbm is added
    ''' to each point of that sample trace.
    ''' </summary>
    Public Function GetTrace(ByRef Trace() As Double, ByVal RefLevelDbm As Double, _
                             Optional ByVal OffsetDbm As Double = 0) As Integer
        Dim Rc As Integer = 0
        If (SaObj Is Nothing) Then Return Rc
        If (SaObj.LiveMode) Then
            Rc = SaObj.GetTrace(Trace, OffsetDbm, 1)
        Else
            If (SaObj.ModelName = "Narda EHP-50F") Then
                Rc = SaObj.GetTrace(Trace, OffsetDbm, 1)
            Else
                Dim Tr As New TraceData
                'ダミーデータ
                Dim N As Integer = CInt(Rnd() * 17)
                Dim Path As String = String.Format("{0}\{1}", Application.StartupPath, "DummyData")
                Dim Fn As String = String.Format("{0}\Trace{1}.csv", Path, N.ToString("00"))
                Tr.Read(Fn, True)
                Trace = Tr.ListTrace.ToArray
                ' N is reused here as the point index because the file number is no longer needed.
                For N = 0 To Trace.Count - 1
                    Trace(N) += OffsetDbm
                Next N
            End If
        End If
        Return Rc
    End Function
#End Region
#Region "GoToLoacl/SetAutoAlignment Function"
    Public Function GoToLocal() As Integer
        Dim Rc As Integer = 0
        If IsNothing(SaObj) = False Then SaObj.GoToLocal()
        Return Rc
    End Function
    ''' <summary>
    ''' The command is sent only when the destination setting enables it; otherwise 0 is returned
    ''' without touching the driver.
    ''' </summary>
    Public Function SetAutoAlignment(ByVal State As Boolean) As Integer
        Dim Rc As Integer = 0
        If (DestinationSetting.EnableSaAlignCmd = True) Then
            If IsNothing(SaObj) = False Then Rc = SaObj.Alignment(State)
        End If
        Return Rc
    End Function
    Public Function SetContinuousSweep() As Integer
        Dim Rc As Integer = 0
        If IsNothing(SaObj) = False Then Rc = SaObj.SetContinuousSweep()
        Return Rc
    End Function
    Public Function SetSingleSweep() As Integer
        Dim Rc As Integer = 0
        If IsNothing(SaObj) = False Then Rc = SaObj.SetSingleSweep()
        Return Rc
    End Function
#End Region
#Region "Send/SendReceive/MultiFunction Method"

    Public Function Send(Sd As String) As Integer
        Return 0
    End Function
    ''' <summary>
    ''' SendRecive, DcCoupl and MultiFunction have no driver check, so Open or CreateObject must
    ''' have selected a driver first.
    ''' </summary>
    Public Function SendRecive(Sd As String, ByRef Rd As String) As Integer
        Return SaObj.SendRecive(Sd, Rd)
    End Function

    Public Function DcCoupl() As Boolean
        Return SaObj.DcCoupl
    End Function
    Public Function MultiFunction(ByVal func As String,
                                  Optional ByRef obj1 As Object = Nothing,
                                  Optional ByRef obj2 As Object = Nothing) As Integer
        Return SaObj.MultiFunction(func, obj1, obj2)
    End Function
#End Region


    ''' <summary>
    ''' Queries only for one specific model and returns an empty string for all others. CmdSw
    ''' selects which of the two query strings is sent. A driver must already be selected.
    ''' </summary>
    Public Function GetBatteryStatus(ByVal CmdSw As Boolean) As String
        Dim Rd As String = ""
        If (SaObj.ModelName = "Narda EHP-50F") Then
            Dim Sd As String = "BatteryCheck"
            If CmdSw = True Then Sd = "BatteryCheckCmd"
            SaObj.SendRecive(Sd, Rd)
        End If
        Return Rd
    End Function

    ''' <summary>
    ''' False for one specific model and True for every other one. A driver must already be
    ''' selected.
    ''' </summary>
    Public ReadOnly Property IsOpenInitialize As Boolean
        Get
            If SaObj.ModelName = "Narda EHP-50F" Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return IsOpen_
        End Get
    End Property

    ''' <summary>
    ''' Applies only to a live driver. It repeats the error query until the driver returns 0, with
    ''' at most 10 retries after the first call, so there are 11 calls at most.
    ''' </summary>
    Public Sub QueryError()    'MT8821C用
        If SaObj.LiveMode Then
            Dim Count As Integer = 0
            Dim St As Integer = SaObj.QueryError("")
            Do Until (St = 0 Or Count >= 10)
                St = SaObj.QueryError("")
                Count += 1
            Loop
        End If
    End Sub
End Class
