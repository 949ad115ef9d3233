Imports System.Drawing

Namespace Driver

    ''' <summary>
    ''' Webカメラ コントロールI/F
    ''' </summary>
    Public Interface IWebCamera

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
        ''' Webカメラの制御プラグインを開く.
        ''' </summary>
        ''' <param name="Model">対象プラグインの名称</param>
        Function Open(ByVal Model As String, ByVal Live As Boolean) As Integer

        ''' <summary>
        ''' Webカメラの制御プラグインを閉じる.
        ''' </summary>
        Function Close() As Integer
        ''' <summary>
        ''' 初期化処理（コンストラクタ内部で呼び出される）
        ''' </summary>
        Function Initialize(ByVal prm As WebCameraParameter) As Integer
        ''' <summary>
        ''' Webカメラキャプチャスタート処理
        ''' </summary>
        Function CaptureStart(ByVal PicObj As PictureBox) As Integer
        ''' <summary>
        ''' Webカメラキャプチャ停止処理
        ''' </summary>
        Function CaptureStop() As Integer
        ''' <summary>
        ''' スナップショット
        ''' </summary>
        Function Snap(ByVal PicObj As PictureBox) As Integer
        ''' <summary>
        ''' スナップショット
        ''' </summary>
        Function Snap2(ByRef img As Image) As Integer
        ''' <summary>
        ''' Webカメラシャットダウン処理
        ''' </summary>
        Function Shutdown() As Integer
        ''' <summary>
        ''' Webカメラのキャプチャサイズを変更する
        ''' </summary>
        Function ChangeCaptureSize(ByVal PicObj As PictureBox) As Integer
        ''' <summary>
        ''' Webカメラオーバーレイ画像を設定に設定する
        ''' </summary>
        Function SetOverlayImage(ByRef bmp As Bitmap) As Integer
        ''' <summary>
        ''' Webカメラ（PictureBoxの）カレント画面サイズを返します
        ''' </summary>
        Function _GetVideoSize(ByRef sz As Size) As Integer
        ''' <summary>デバイスの設定画面を表示する</summary>
        Function DispProperty() As Integer

    End Interface


End Namespace
