Imports System.Text

Namespace Driver

    ''' <summary>
    ''' 磁場測定ユニット コントロールI/F
    ''' </summary>
    Public Interface IMagneticFieldTester

        ''' <summary>コントロールを中止中はTrue, 以外False です.</summary>
        Property IsAbort() As Boolean

        ''' <summary>プラグインがライブモードであればTrue, 以外False です.</summary>
        ReadOnly Property LiveMode() As Boolean

        ''' <summary>型式 を返します</summary>
        ReadOnly Property ModelName() As String
        ''' <summary>型式数を返します</summary>
        ReadOnly Property ModelCount() As Integer
        ''' <summary>型式名を返します</summary>
        Default ReadOnly Property ModelNameList(ByVal index As Integer) As String

        ''' <summary>
        ''' Read and write, and declared apart from Open, which takes only a model, a VisaResource
        ''' string and the mode. The contract does not say whether Open sets or reads this value, so
        ''' callers should not assume either.
        ''' </summary>
        Property Port() As Integer

        ''' <summary>
        ''' Magnetic Field Tester プラグインを開く.
        ''' </summary>
        ''' <param name="VisaResource">Tesla Meter のリソース文字列</param>
        ''' <param name="Live">True = ライブモード, False=シミュレーションモード</param>
        Function Open(ByVal Model As String, ByVal VisaResource As String, ByVal Live As Boolean) As Integer

        ''' <summary>
        ''' Magnetic Field Tester プラグインを閉じる.
        ''' </summary>
        Function Close() As Integer
        ''' <summary>
        ''' 初期化処理（コンストラクタ）
        ''' </summary>
        Function Initialize() As Integer

        ''' <summary>パラメータ設定 </summary>
        Function Setup(ByVal prm As FieldTesterParameter, Optional ByRef flg As Boolean = False) As Integer

        ''' <summary>測定コマンド </summary>
        Function Measure(ByRef result As Double, ByRef unit As String) As Integer

        ''' <summary>エラー情報の取得コマンド</summary>
        Function ReadError(ByRef code As Integer, ByRef message As String) As Integer

        ''' <summary>測定完了取得コマンド</summary>
        Function WaitDone() As Integer

        ''' <summary>
        ''' Returns an Integer status like the other commands, but this contract gives its values no
        ''' meaning.
        ''' </summary>
        Function UnitTest() As Integer

        ''' <summary>
        ''' The Rcv properties have setters, so any holder of the interface can overwrite a received
        ''' value.
        ''' </summary>
        Property RcvTraceData() As Boolean

        ''' <summary>
        ''' Integer with no coding defined here; callers must not assume zero means no alarm.
        ''' </summary>
        Property RcvAlarm() As Integer

        ''' <summary>測定時間</summary>
        Property RcvTimeEx() As Date

        ''' <summary>露光時間</summary>
        Property RcvTimeT() As Date

        ''' <summary>積算時間</summary>
        Property RcvExposure() As Double

        ''' <summary>単位情報値</summary>
        Property RcvExpoUnit() As Integer

        ''' <summary>受信した行データを返します.</summary>
        ReadOnly Property GetData() As StringBuilder

        ''' <summary>測定 </summary>
        Sub MeasureOne()

        ''' <summary>連続測定 </summary>
        Sub MeasureStart(ByVal Prm As Integer)

        ''' <summary>連続測定を中止する</summary>
        Sub MeasureStop()

        ''' <summary>キーロック設定 </summary>
        Sub SetKeyLock(ByVal status As Boolean)

        ''' <summary>バッテリーステータス取得 </summary>
        Function GetBatteryStatus() As Integer

        ''' <summary>IDN取得</summary>
        Function GetIDN() As String

    End Interface

End Namespace
