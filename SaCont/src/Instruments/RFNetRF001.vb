' Adapts an RF001 spectrum analyzer, reached through RF001Sdk, to the host's ISpectrumAnalyzer
' interface. Open stores the model, live and log settings, loads the defaults from DefParam, and
' in live mode opens the first device found, keeping its handle for later SDK calls. Setup keeps a
' private copy of the measurement parameters, which Sweep turns into attenuator, RBW and
' frequency-grid fields before starting a worker thread. That thread fills Tracedata and sets Opc
' on success; the host polls CheckSweepComplete and then reads the trace through GetTrace. With
' LiveMode False, Open, Close and Sweep skip the SDK, and Sweep reports completion at once.
Imports System.Threading
Imports Plugin
Imports Plugin.Driver

Namespace Instruments
''' <summary>
''' Base InstDriver holds ModelName, LiveMode and LogLevel; the interface properties below only pass
''' those values through.
''' </summary>
Public Class RFNetRF001
    Inherits Plugin.Driver.InstDriver
    Implements Plugin.Driver.ISpectrumAnalyzer

#Region "Declare"
    ' =================================================================================
    '   変数定義
    ' =================================================================================
    Private InstParams As New SaParameter

    'Ini保存内容
    Public Const KHz As Double = 1000
    ''' <summary>
    ''' KHz times KHz gives 1,000,000 Hz, and GHz is 1,000,000,000 Hz.
    ''' </summary>
    Public Const MHz As Double = KHz * KHz
    ''' <summary>
    ''' These constants are Doubles, so the Long arrays below convert them implicitly: 10 * KHz
    ''' becomes 10000.
    ''' </summary>
    Public Const GHz As Double = MHz * KHz

    'Rbwの候補値(ini保存に無いものをここで必要に応じて定義)
    Private ReadOnly RbwItemsHzValue() As Long = {10 * KHz, 100 * KHz, MHz}
    'ビデオ帯域幅の選択候補
    Private ReadOnly VbwItemsHzValue() As Long = {}
    'Detector
    Private ReadOnly DetectorItemsValue() As SaParameter.DetectorType = {}
    'Preamp
    Private ReadOnly PreampItemsValue() As String = {}
    '器種名一覧
    Private ReadOnly ModelNameArray() As String = {"RFNet RF001"}

    'API用
    Private Stat As RF001Status = RF001Status.Success
    ''' <summary>
    ''' Set by RF001Sdk.Open inside Open and passed to every later SDK call; it stays Nothing in
    ''' simulation mode or when no device is found.
    ''' </summary>
    Private Handle As IntPtr = Nothing
    ''' <summary>
    ''' Serial of the opened device, always the first entry returned by GetSerialNumbers.
    ''' </summary>
    Private SerialNumber As String
    'スイープ用
    Private Param As SaParameter
    ''' <summary>
    ''' Resized by Sweep to dataCount points, filled by the worker thread, and cloned out by
    ''' GetTrace.
    ''' </summary>
    Private Tracedata() As Double
    Public Property IsAbort As Boolean Implements ISpectrumAnalyzer.IsAbort 'スイープ中断
    ''' <summary>
    ''' 0 while a sweep runs and 1 once it has finished; CheckSweepComplete turns it into a Boolean,
    ''' nonzero meaning True.
    ''' </summary>
    Private Opc As Integer 'OPC完了
    Private TimerVal As Double 'タイマー値
    Private BlockN As Integer 'の何個目かを表現している
    Private SweepThread As Thread

    ''' <summary>
    ''' Sweep copies these from Param before starting the thread, and ThreadSweep reads them, so
    ''' they must be set before SweepThread.Start.
    ''' </summary>
    Private attenuator As Double
    Private rbw As RF001Rbw
    Private startf As Double
    Private stopf As Double
    Private stepf As Double
    Private dataCount As Integer
#End Region

#Region "ドライバー基本部分"
    'ここは変更しない
    Public ReadOnly Property LiveMode As Boolean Implements ISpectrumAnalyzer.LiveMode
        Get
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
            ' The device is addressed by its SDK serial number, so no VISA resource string exists.
            Return ""
        End Get
    End Property
    Public ReadOnly Property ModelCount As Integer Implements ISpectrumAnalyzer.ModelCount
        Get
            Return ModelNameArray.Length
        End Get
    End Property
    Public ReadOnly Property ModelNameList(ByVal index As Integer) As String Implements ISpectrumAnalyzer.ModelNameList
        Get
            Dim ss As String = ""
            ' An index outside 0 to ModelCount-1 yields an empty string rather than an exception.
            If index >= 0 And index < ModelNameArray.Length Then ss = ModelNameArray(index)
            Return ss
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
    Public ReadOnly Property DetectorItems As SaParameter.DetectorType() Implements Plugin.Driver.ISpectrumAnalyzer.DetectorItems
        Get
            Return DetectorItemsValue
        End Get
    End Property
    Public ReadOnly Property PreampItems As String() Implements Plugin.Driver.ISpectrumAnalyzer.PreampItems
        Get
            Return PreampItemsValue
        End Get
    End Property
    Public ReadOnly Property DcCoupl As Boolean Implements Plugin.Driver.ISpectrumAnalyzer.DcCoupl
        Get
            Return False
        End Get
    End Property
#End Region

    ' =================================================================================
    '   復帰、設定に強く関係する部分
    ' =================================================================================
#Region "復帰、設定に強く関係する部分"

    ' -----------------------------------------------------------------
    '   ドライバー条件定義部
    ' -----------------------------------------------------------------
    ' ドライバーの復帰、設定に強く関係する部分
    ' ・この部分を変更する場合、完全に理解した上で行うこと
    ' ・通常、変更の必要なし

    ' -----------------------------------------------------------------
    '   ドライバー初期化部
    ' -----------------------------------------------------------------
#Region "ドライバー初期化部"
    '新規に事前処理登録パラメータを作るときはここに追加
    Public ReadOnly Property DefParam As String() Implements ISpectrumAnalyzer.DefParam
        Get
            ' SetDefparam in Open parses each comma-separated entry into InstParams; the RBW
            ' choices 1M, 100k and 10k match the three cases Sweep maps to RF001Rbw.
            Return {
                "Start Freq, 1, T, Hz (0～1G) 2.5k Step, 1M, ,, ",
                "SPan, 1, CB, Hz, 1M, 1G,500M,200M,100M,50M,20M,10M,5M,2M,1M,500k,200k,100k",
                "RBW, 1, CB, Hz, 100k, 1M, 100k,10k",
                "Ref Level, 1, N, dBm, -30, -90, 20, 1",
                "ATT, 1, CB, dB, 0, 0, 10, 20, 30",
                "Trace Mode, 1, CB, , ClearWrite, ClearWrite, MaxHold, Average",
                "Sweep Count, 1, N, . (1～999), 1, 1,999,1",
                "Fcheck, 3, BT,,,Check,,"
                }
        End Get
    End Property

#End Region

#Region "初期制御"
    'この中には操作は無し
    ' -----------------------------------------------------------------
    '   ドライバー　オープン処理
    '   ドライバーがロードされインスタンスを生成した後に１回だけ呼ばれます
    ' -----------------------------------------------------------------
    Public Overloads Function Open(ByVal Model As String, ByVal VisaResource As String, ByVal Live As Boolean, ByVal Log As Logging.Level) As Integer Implements ISpectrumAnalyzer.Open
        ' These locals are filled by the ByRef SDK calls below and are used only for logging.
        Dim APIVersion As [Byte]
        Dim FirmwareVersion As [Byte]
        Dim deviceCount As Integer
        Dim alarm As RF001Alarm
        Dim major As [Byte]
        Dim minor As [Byte]

        ' -----------------------------------------------------------------
        '   複数器種対応時の器種選択処理
        '       器種毎のopen処理実装が必要
        ' -----------------------------------------------------------------

        ' -----------------------------------------------------------------
        '   変数への設定値コピー
        ' -----------------------------------------------------------------
        MyBase.ModelName = Model            '器種名
        MyBase.LiveMode = Live              'ライブモードフラグ
        MyBase.LogLevel = Log               'ログレベル
        Logging.Write(String.Format("Model:{0}, Live{1}", Model, Live), Logging.Level.Msg)

        ' -----------------------------------------------------------------
        '   初期パラメータ値を設定
        ' -----------------------------------------------------------------
        Me.InstParams.SetDefparam(DefParam, True)

        ' -----------------------------------------------------------------
        '   未対応：デバッグモードの処理
        '       宣言(GEN, IO, DEV, P1,P2　の説明）は　DebugManager.vb　を参照
        ' -----------------------------------------------------------------

        ' -----------------------------------------------------------------
        '   デバッグライブ(Sim)ならここで処理終了
        ' -----------------------------------------------------------------
        If (Me.LiveMode = False) Then
            ' Simulation ends here, before any SDK call, so Handle and SerialNumber are never set.
            Return ERR_NOERROR

        End If


        Logging.Write("[RF001] ★Open", Logging.Level.Msg)

        Try
            ' Each SDK call overwrites Stat, so the value returned at the end reflects the last
            ' call made.
            Stat = RF001Sdk.GetLibraryVersion(APIVersion, FirmwareVersion)
            Logging.Write(String.Format("DLL Version is {0}.{1}", APIVersion, FirmwareVersion), Logging.Level.Msg)
            Stat = RF001Sdk.GetDeviceCount(deviceCount)
            Logging.Write(String.Format("Available count is {0}.", deviceCount), Logging.Level.Msg)

            Dim serialNumbers As New List(Of String)
            Stat = RF001Sdk.GetSerialNumbers(deviceCount, serialNumbers)
            For i As Integer = 0 To serialNumbers.Count - 1
                Logging.Write(String.Format("SerialNumber[{0}] is {1}.", i, serialNumbers(i)), Logging.Level.Msg)
            Next

            ' With no device, Open returns the GetSerialNumbers status and Handle stays Nothing.
            If serialNumbers.Count = 0 Then
                Logging.Write("Device not found.", Logging.Level.Msg)
                Return Stat
            End If

            ' When several devices are attached, only the first serial number is opened.
            SerialNumber = serialNumbers(0)
            Stat = RF001Sdk.Open(SerialNumber, Handle)
            Logging.Write("Device is opened.", Logging.Level.Msg)

            Stat = RF001Sdk.GetFirmwareVersion(Handle, major, minor)
            Console.WriteLine(String.Format("FW Version is {0}.{1}", major, minor))

            Stat = RF001Sdk.GetAlarm(Handle, alarm)
            Logging.Write(String.Format("Alarm is {0}.", alarm), Logging.Level.Msg)

            ' The limits are only logged; Sweep does not check its settings against them.
            Dim limits As New RF001Limits
            Stat = RF001Sdk.GetLimits(Handle, limits)
            Logging.Write("== Parameter limits ==", Logging.Level.Msg)
            Logging.Write(String.Format("Frequency  : {0:N0} - {1:N0} Hz ({2:N0} Hz step)", limits.MinFrequency, limits.MaxFrequency, limits.FrequencyResolution), Logging.Level.Msg)
            Logging.Write(String.Format("Step       : {0:N0} - {1:N0} Hz ({2:N0} Hz step)", limits.MinStepFrequency, limits.MaxStepFrequency, limits.StepFrequencyResolution), Logging.Level.Msg)
            Logging.Write(String.Format("Attenuator : {0:N0} - {1:N0} dB ({2:N0} dB step)", limits.MinAttenuator, limits.MaxAttenuator, limits.AttenuatorResolution), Logging.Level.Msg)

        Catch ex As Exception
            LogError(ex)
            ' Any exception is reported to the caller as DeviceFailed, converted to the Integer
            ' return value.
            Stat = RF001Status.DeviceFailed
        End Try

        Return Stat
    End Function
#End Region


    ' -----------------------------------------------------------------
    '   ドライバークローズ処理
    '   ドライバーがアンロードされる前に１回だけ呼ばれます
    ' -----------------------------------------------------------------
    Public Shadows Function Close() As Integer Implements ISpectrumAnalyzer.Close
        Logging.Write("[RF001] ★Close", Logging.Level.Msg)
        ' As in Open, simulation mode makes no SDK call.
        If (Me.LiveMode = False) Then Return ERR_NOERROR
        ' Releases the handle obtained in Open.
        RF001Sdk.Close(Handle)
        Return ERR_NOERROR
    End Function

    ' -----------------------------------------------------------------
    '   ドライバーローカル遷移
    ' -----------------------------------------------------------------
    Public Function GoToLocal() As Integer Implements ISpectrumAnalyzer.GoToLocal
        'あればこのcpp制御は無視して良い・・・だめだった
        Return ERR_NOERROR
    End Function

    ' -----------------------------------------------------------------
    '   ドライバー初期化処理
    '   選択された事前処理登録パラメータで使用するヘッダの選択設定の前に
    '   呼ばれます
    ' -----------------------------------------------------------------
    Public Function Initialize() As Integer Implements ISpectrumAnalyzer.Initialize
        ' Nothing to prepare here; the device is already open once Open has run.
        Return ERR_NOERROR
    End Function

    ' -----------------------------------------------------------------
    '   初期パラメータ値を設定する
    ' -----------------------------------------------------------------
    Public Function SetDefaults(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.SetDefaults

        ' -----------------------------------------------------------------
        '   コントロールが持たない値は初期化
        ' -----------------------------------------------------------------
        For I As Integer = 0 To Param.DefParam.Length - 1
            ' Copies each descriptor's default into the matching value slot; an empty DefParam
            ' array leaves everything unchanged.
            Param.DefParamVal(I) = Param.DefParam(I).DefValue
        Next

        Return 0
    End Function

    Public Function SetDefaults() As Integer Implements ISpectrumAnalyzer.SetDefaults
        ' The parameterless overload applies the same reset to the driver's own InstParams.
        Call SetDefaults(Me.InstParams)

        Return 0
    End Function

    ' -----------------------------------------------------------------
    '   計測パラメータ設定処理
    ' -----------------------------------------------------------------
    Public Function Setup(ByVal Param_ As SaParameter) As Integer Implements ISpectrumAnalyzer.Setup
        ' Sweep reads this new instance, not the caller's object, so Setup must be called before
        ' the first Sweep.
        Param = New SaParameter()
        Param.CopyFrom(Param_)

        Return ERR_NOERROR
    End Function

    ' -----------------------------------------------------------------
    '   入力パラメータの読み込みメソッド
    '       コントロールから入力パラメータの値を読み込み返却する際に使用します
    ' -----------------------------------------------------------------
    Public Function ReadParams(ByRef Param As SaParameter) As Integer Implements ISpectrumAnalyzer.ReadParams
        ' Does nothing, so the caller's Param comes back unchanged.
        Return 0
    End Function
#End Region

    ' =================================================================================
    '   計測に関係する項目
    ' =================================================================================
#Region "計測に関係する項目"

    ' -----------------------------------------------------------------
    '   ドライバー スイープ処理
    '       完了したならOPC状態になります
    '       完了していない場合、OPCにならない状態で戻す
    ' -----------------------------------------------------------------
    Public Function Sweep(Optional ByVal Mode As SaParameter.TraceModeType = Nothing, Optional ByVal SweepCount As Integer = 1) As Integer Implements ISpectrumAnalyzer.Sweep

        ' -----------------------------------------------------------------
        '   デバッグライブ(Sim)ならここで処理終了
        ' -----------------------------------------------------------------
        If (Me.LiveMode = False) Then Opc = 1 : Return ERR_NOERROR

        ' Cleared before the thread starts, so a poll made right after this call cannot see the
        ' previous sweep's completion.
        Opc = 0

        ' -----------------------------------------------------------------
        attenuator = Param.AttDb
        ' 100 kHz is the fallback: RbwKhz 10 selects 10 kHz, 1000 selects 1 MHz, and any other
        ' value, for example 500, stays at 100 kHz.
        rbw = RF001Rbw.Rbw100kHz
        Select Case Param.RbwKhz
            Case 10
                rbw = RF001Rbw.Rbw10kHz
            Case 1000   '= 1M
                rbw = RF001Rbw.Rbw1MHz
        End Select
        startf = Param.FreqStartHz
        stopf = Param.FreqStopHz
        ' The frequency step equals the RBW in Hz, so adjacent points are one RBW apart.
        stepf = Param.RbwHz

        ' Example: start 0 Hz, stop 1,000,000 Hz, step 100,000 Hz gives 10 + 1 = 11 points; a
        ' 250,000 Hz span gives 2.5, which CInt rounds to the even 2, so 3 points; a zero step
        ' gives infinity, and CInt throws OverflowException.
        dataCount = CInt((stopf - startf) / stepf) + 1

        'データ配列の用意
        ReDim Tracedata(dataCount - 1)

        'スレッドの生成 アボートに備えて非同期で処理する
        'すでにスレッドが実行中なら何もしない　正しければここを通らない
        If IsNothing(SweepThread) = False AndAlso SweepThread.ThreadState = System.Threading.ThreadState.Running Then
            ' Pauses only under a debugger; after it, a new thread is created anyway and replaces
            ' the reference to the old one.
            Debugger.Break()
        End If
        Logging.Write("[RF001] ThreadSweep Start", Logging.Level.Msg)
        ' Running the SDK sweep on its own thread lets Sweep return at once while the host polls
        ' for completion.
        SweepThread = New Thread(AddressOf ThreadSweep)
        SweepThread.Start()

        ' -----------------------------------------------------------------
        Return ERR_NOERROR
    End Function
    Private Sub ThreadSweep()
        Try
            ' The SDK builds the grid from start, step and count and writes dataCount values into
            ' Tracedata; stopf is only used to compute the count.
            Stat = RF001Sdk.Sweep(Handle, attenuator, rbw, startf, stepf, dataCount, Tracedata)
            ' On any other status, or on an exception, Opc stays 0, so CheckSweepComplete keeps
            ' reporting the sweep as unfinished.
            If Stat = RF001Status.Success Then
                Opc = 1 '正常完了
                Logging.Write("[RF001] ThreadSweep End", Logging.Level.Msg)
            End If
        Catch ex As Exception
            Logging.Write("[RF001] ThreadSweep Err", Logging.Level.Msg)
            Logging.LogError(ex)
        End Try
        ' Clearing the reference lets the running-thread check in the next Sweep see that no sweep
        ' is active.
        SweepThread = Nothing
    End Sub
    Private Sub ThreadStop()
        Opc = 1 '強制終了 Errがあってもなくても終わりにする　やる意味なし
    End Sub


    ' -----------------------------------------------------------------
    '   ドライバー スイープ終了チェック処理
    '       完了したならTrue状態になります
    '       完了していない場合Falseで抜けてください
    ' -----------------------------------------------------------------
    Public Function CheckSweepComplete(ByRef Complete As Boolean) As Integer Implements ISpectrumAnalyzer.CheckSweepComplete
        'もしくは アボートK11 を押して終了だ False:未終了 True:終了

        Complete = Opc 'Bool化してコピー

        ' Reads Opc as the worker thread left it, without waiting, so the caller must poll until
        ' it turns True.
        Return ERR_NOERROR
    End Function

    ' -----------------------------------------------------------------
    '   ドライバー トレースデーター取得処理
    ' -----------------------------------------------------------------
    Public Function GetTrace(ByRef Trace() As Double, Optional ByVal Offset As Double = 0, Optional traceNum As Integer = 1) As Integer Implements ISpectrumAnalyzer.GetTrace

        ' データ取得
        Trace = CType(Tracedata.Clone, Double())

        ' Trace receives a clone, so changes the caller makes to it do not affect Tracedata.
        Return ERR_NOERROR
    End Function

    ' -----------------------------------------------------------------
    '   ライントレース登録処理
    '   3457Aの1標準機能のアライメント処理
    '   使わない場合は処理なしで抜けてください
    ' -----------------------------------------------------------------
    Public Function Alignment(ByVal State As Boolean) As Integer Implements ISpectrumAnalyzer.Alignment
        'True:ON False:OFF
        Return 0 '今回ここはcpp制御だが一応ここにも入れておく
    End Function

    ' -----------------------------------------------------------------
    '   連続スイープモード設定処理
    ' -----------------------------------------------------------------
    Public Function SetContinuousSweep() As Integer Implements ISpectrumAnalyzer.SetContinuousSweep
        'インストに連続掃引に設定する場合ここでモードを設定します 単発スイープ
        Return 0     '基本0リターン 必要ならエラーコード返す
    End Function

    ' -----------------------------------------------------------------
    '   単発スイープモード設定処理
    ' -----------------------------------------------------------------
    Public Function SetSingleSweep() As Integer Implements ISpectrumAnalyzer.SetSingleSweep
        'インストに単発に設定する場合ここでモードを設定します 連続スイープ
        Return 0     '基本0リターン 必要ならエラーコード返す
    End Function
#End Region


#Region "インスト入出力　必要に応じて"
    ' =================================================================================
    '   インスト入出力　必要に応じて
    ' =================================================================================
    Public Function Send(ByVal Sd As String) As Integer Implements ISpectrumAnalyzer.Send
        ' Send, SendRecive and QueryError do no I/O and return 0; this driver controls the
        ' instrument only through RF001Sdk calls.
        Return 0
    End Function

    Public Function SendRecive(ByVal Sd As String, ByRef Rd As String) As Integer Implements ISpectrumAnalyzer.SendRecive
        Return 0
    End Function

    Public Function QueryError(ByVal ErrMsg As String) As Integer Implements ISpectrumAnalyzer.QueryError
        Return 0
    End Function
#End Region

#Region "機能拡張呼び出し 呼ばれる可能性のある項目を書く"
    ''' <summary>
    ''' For the two queries below, a Boolean obj1 is set to False; any other func leaves obj1
    ''' unchanged, and the result is always ERR_NOERROR.
    ''' </summary>
    Public Function MultiFunction(ByVal func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer Implements ISpectrumAnalyzer.MultiFunction
        Dim stat As Integer = ERR_NOERROR
        ' AndAlso means obj1.GetType is evaluated only when the name matches, so a Nothing obj1
        ' throws only for these two queries.
        If func = "UpdateDuringSweepMode" AndAlso obj1.GetType Is GetType(Boolean) Then
            obj1 = False
        End If
        If func = "SweepInterruptable" AndAlso obj1.GetType Is GetType(Boolean) Then
            obj1 = False
        End If

        Return stat
    End Function

#End Region


#Region "SCPI送受信処理"
    '使う場合
    Private Function SendCmd(ByVal Cmd As String, Optional ByRef ReadDat As String = Nothing, Optional ByVal ReadCount As Integer = 0) As Integer
        ' Returns 0 without sending anything and leaves ReadDat as passed.
        Return 0
    End Function
#End Region


End Class
End Namespace
