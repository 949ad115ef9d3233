Namespace Driver

    ' The parts of ISpectrumAnalyzer, under the names that some drivers implement them by
    ' (NardaSA: IInst, ISaBasic, ISaSpecial..4; OSC_KS_MXR: IInstrument). ISpectrumAnalyzer
    ' inherits them all, so "Implements ISpectrumAnalyzer.X" names the same members.

    ''' <summary>
    ''' 計測器の共通I/F
    ''' </summary>
    Public Interface IInstrument

        ''' <summary>コントロールを中止中はTrue, 以外False です.</summary>
        Property IsAbort() As Boolean

        ''' <summary>プラグインがライブモードであればTrue, 以外False です.</summary>
        ReadOnly Property LiveMode() As Boolean

        ''' <summary>型式 を返します</summary>
        ReadOnly Property ModelName() As String

        ''' <summary>
        ''' Read-only, and only Open takes a resource string. Moving the same plug-in to another
        ''' instrument therefore means Close and then Open with the new string. Keep this value
        ''' consistent with what Open received, because the default parameters, trace reads and
        ''' sends all go through the one opened session.
        ''' </summary>
        ReadOnly Property VisaResource() As String

        ''' <summary>型式数を返します</summary>
        ReadOnly Property ModelCount() As Integer
        ''' <summary>型式名を返します</summary>
        Default ReadOnly Property ModelNameList(ByVal index As Integer) As String

        ''' <summary>
        ''' スペクトラムアナライザーのドライバデバイスを初期化
        ''' </summary>
        Function Open(ByVal Model As String, ByVal VisaResource As String, ByVal Live As Boolean, ByVal Log As Logging.Level) As Integer

        ''' <summary>
        ''' スペクトラムアナライザーのドライバデバイスを終了
        ''' </summary>
        Function Close() As Integer

        ''' <summary>
        ''' ローカルモードへ移行.
        ''' </summary>
        Function GoToLocal() As Integer

        ''' <summary>スペクトラムアナライザーの設定を初期設定値に変更する</summary>
        Function SetDefaults() As Integer

        ''' <summary>コマンド送信処理</summary>
        ''' <param name="Sd">送信コマンド</param>
        ''' <returns>処理結果 = 0:成功, 以外失敗</returns>
        Function Send(ByVal Sd As String) As Integer

        ''' <summary>コマンド送受信処理</summary>
        Function SendRecive(ByVal Sd As String, ByRef Rd As String) As Integer

        ''' <summary>
        ''' エラー取得
        ''' </summary>
        Function QueryError(ErrMsg As String) As Integer

        ''' <summary>
        ''' The contract fixes only the string func and two ByRef Object arguments. Which values
        ''' func accepts, and what types obj1 and obj2 must hold or come back as, are not defined
        ''' here. A caller has to match them to the loaded plug-in. Because both are Object, a wrong
        ''' type is not caught at compile time and only shows up as a cast failure at run time. Both
        ''' arguments may also be replaced by the call.
        ''' </summary>
        Function MultiFunction(ByVal func As String, ByRef obj1 As Object, ByRef obj2 As Object) As Integer

    End Interface

    Public Interface IInst
        Inherits IInstrument
    End Interface

    Public Interface ISaBasic
        Inherits IInstrument

        ''' <summary>
        ''' 初期化処理（コンストラクタ内部で呼び出される）
        ''' </summary>
        Function Initialize() As Integer

        ''' <summary>パラメータを初期設定値に変換する</summary>
        ''' <param name="Params">設定した初期設定値のパラメータ</param>
        Overloads Function SetDefaults(ByRef Params As SaParameter) As Integer
        ''' <summary>パラメータの設定</summary>
        ''' <param name="Param">設定するパラメータオブジェクト</param>
        Function Setup(ByVal Param As SaParameter) As Integer
        ''' <summary>パラメータの読み出し</summary>
        ''' <param name="Param">読み出すパラメータオブジェクト</param>
        Function ReadParams(ByRef Param As SaParameter) As Integer

        ''' <summary>スイープを行う</summary>
        ''' <param name="Mode">トレースの使用モード</param>
        ''' <param name="SweepCount">1トレースにおける平均のスイープ回数</param>
        Function Sweep(Optional ByVal Mode As SaParameter.TraceModeType = SaParameter.TraceModeType.ClearWrite, Optional ByVal SweepCount As Integer = 1) As Integer

        ''' <summary>
        ''' スイープの完了状況のチェック
        ''' </summary>
        ''' <param name="Complete">スイープが完了していればTrue</param>
        Function CheckSweepComplete(ByRef Complete As Boolean) As Integer

        ''' <param name="Trace">トレース値を格納する配列変数</param>
        ''' <param name="Offset">オフセット値</param>
        Function GetTrace(ByRef Trace() As Double, Optional ByVal Offset As Double = 0, Optional ByVal traceNum As Integer = 1) As Integer

        ''' <summary>
        ''' デフォルトパラメータ
        ''' </summary>
        ReadOnly Property DefParam() As String()

    End Interface

    Public Interface ISaSpecial

        ''' <summary>アライメントの実行</summary>
        ''' <param name="State">アライメント実行とアライメント停止の設定</param>
        Function Alignment(ByVal State As Boolean) As Integer

    End Interface

    Public Interface ISaSpecial2

        ''' <summary>連続スイープの設定</summary>
        Function SetContinuousSweep() As Integer

        ''' <summary>単発スイープの設定</summary>
        Function SetSingleSweep() As Integer

    End Interface

    Public Interface ISaSpecial3
        Inherits IInstrument
    End Interface

    Public Interface ISaSpecial4
        Inherits IInstrument
    End Interface

End Namespace
