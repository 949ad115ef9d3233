Namespace Driver

    ''' <summary>
    ''' DigitalIO コントロール I/F
    ''' </summary>
    Public Interface IDio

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
        ''' Digital Ioプラグインを開く.
        ''' </summary>
        ''' <param name="Model">対象プラグインの名称</param>
        Function Open(ByVal Model As String, ByVal Live As Boolean) As Integer

        ''' <summary>
        ''' Digital Ioプラグインを閉じる.
        ''' </summary>
        Function Close() As Integer
        ''' <summary>
        ''' 初期化処理（コンストラクタ内部で呼び出される）
        ''' </summary>
        Function Initialize() As Integer

        ''' <summary>DigitalIO LED制御処理</summary>
        Function SetLed(ByVal stat As Boolean) As Integer

        ''' <summary>DigitalIO トリガー取得処理</summary>
        Function GetTrigger(ByRef stat As Boolean) As Integer

    End Interface


End Namespace
