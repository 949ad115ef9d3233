Namespace Driver

    ''' <summary>
    ''' ステレオカメラ コントロールI/F
    ''' </summary>
    Public Interface IStereoCamera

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
        ''' ステレオカメラの制御プラグインを開く.
        ''' </summary>
        ''' <param name="Model">対象プラグインの名称</param>
        Function Open(ByVal Model As String, ByVal Live As Boolean) As Integer

        ''' <summary>
        ''' ステレオカメラの制御プラグインを閉じる.
        ''' </summary>
        Function Close() As Integer
        ''' <summary>
        ''' 初期化処理（コンストラクタ内部で呼び出される）
        ''' </summary>
        Function Initialize() As Integer
        ''' <summary>
        ''' ステレオカメラ確認処理
        ''' </summary>
        Function CheckCameraConnect() As Integer
        ''' <summary>
        ''' Webカメラ測定画像設定
        ''' </summary>
        Function SetCameraSettings(ByVal CameraIndex As Integer, ByVal VideoType As Integer, ByVal Exposure As Integer, ByVal Threshold As Integer, ByVal Intensity As Integer) As Integer
        ''' <summary>
        ''' .sccファイルをロードします
        ''' </summary>
        Function LoadProject(ByVal filename As String) As Integer
        ''' <summary>
        ''' ステレオカメラ測定処理
        ''' </summary>
        Function Measure(ByVal mode As Integer, ByRef xpos As Double, ByRef ypos As Double, ByRef zpos As Double) As Integer
        ''' <summary>
        ''' Webカメラシャットダウン処理
        ''' </summary>
        Function Shutdown() As Integer
        ''' <summary>
        ''' カメラオフセットを設定する
        ''' </summary>
        Function SetOffset(MakerPos() As Single, ByVal OffsmmY As Single, ByVal OffsmmZ As Single, ByVal filename As String) As Integer

        '(1)6軸測定
        Function Measure6(ByRef xpos As Double, ByRef ypos As Double, ByRef zpos As Double, ByRef pitch As Double, ByRef yaw As Double, ByRef roll As Double) As Integer

    End Interface



End Namespace
