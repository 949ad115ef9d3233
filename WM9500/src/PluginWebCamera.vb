' Drives a web camera plugin, chosen by model name, for live preview and still capture into
' Windows Forms controls. Open discovers the plugins, keeps the matching one in CamObj, opens it
' and initializes it with the requested picture size. Every later call forwards to that object and
' returns 0 when none was chosen. ReOpen reuses the logging level saved by Open, and Close shuts
' the driver down through the plugin's Shutdown.
Option Compare Text
Option Explicit On

Imports Plugin.Driver

Public Class PluginWebCamera

    ' *********************************************************************************
    '  変数定義
    ' *********************************************************************************
    Private Plugins() As IWebCamera
    ''' <summary>
    ''' Stays at -1 until FindModel finds a plugin listing the model; Open returns -1 while it is
    ''' negative.
    ''' </summary>
    Private ModelIndex As Integer = (-1)
    Private CamObj As IWebCamera   ' プラグインオブジェクト
    ''' <summary>
    ''' Saved by Open for ReOpen. Until Open has run, it holds the enum's zero value.
    ''' </summary>
    Private LogLevel_ As Logging.Level

    ' *********************************************************************************
    '  機能      : プラグインを検索して組み込む
    ' *********************************************************************************
    Private Sub FindPlugins(ByVal Model As String)
        Dim infos As PluginWebCameraInfo() = PluginWebCameraInfo.FindPlugins()            ' プラグイン一覧の取得
        Array.Resize(Plugins, infos.Length)
        For p As Integer = 0 To Plugins.Length - 1          ' プラグイン毎にループ
            ' Each call replaces the plugin array with newly created instances.
            Plugins(p) = infos(p).CreateInstance()          ' プラグイン生成

        Next
        FindModel(Model)                                    ' 機種名からプラグイン検索
    End Sub

    ' *********************************************************************************
    '  機能      : Model で指定された名称のプラグインを探す。
    '             プラグインが見つかると ModelIndex にインデックス番号がセットされる
    ' *********************************************************************************
    Private Sub FindModel(ByVal Model As String)
        ModelIndex = (-1)
        For p As Integer = 0 To Plugins.Length - 1
            For m As Integer = 0 To Plugins(p).ModelCount - 1   ' プラグインがサポートする型毎にループ
                ' The comparison is case-insensitive under Option Compare Text. Only the inner
                ' loop exits, so the last plugin listing the model is the one kept.
                If Model = Plugins(p).ModelNameList(m) Then
                    ModelIndex = p
                    Exit For
                End If
            Next
        Next
    End Sub

    Public Property IsAbort As Boolean
        Set(value As Boolean)
            If IsNothing(CamObj) = False Then
                CamObj.IsAbort = value
            End If
        End Set
        Get
            Dim _isabort As Boolean
            If IsNothing(CamObj) = False Then
                _isabort = CamObj.IsAbort
            Else
                _isabort = False
            End If
            Return _isabort
        End Get
    End Property

    ' *********************************************************************************
    '  機能      : ライブモード
    '  返り値    : モード
    ' *********************************************************************************
    Public ReadOnly Property LiveMode As Boolean
        Get
            Dim _mode As Boolean = False
            If IsNothing(CamObj) = False Then
                _mode = CamObj.LiveMode
            End If
            Return _mode
        End Get
    End Property

    Public ReadOnly Property ModelName As String
        Get
            Dim _modelname As String = ""
            If IsNothing(CamObj) = False Then _modelname = CamObj.ModelName
            Return _modelname
        End Get
    End Property

    ' *********************************************************************************
    '  機能      : ウェブカメラオープン
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function Open(ByVal Model As String, ByVal PictureSize As Size, ByVal Live As Boolean, ByVal LogLevel As Plugin.Logging.Level, Optional ByRef MsgStr As String = "") As Integer
        Dim rc As Integer
        Logging.LogLevel = LogLevel
        Logging.Write("Open " & Model, Logging.Level.Errs)

        LogLevel_ = LogLevel
        FindPlugins(Model)                      ' Model で指定されたプラグインを探す。
        If (ModelIndex < 0) Then
            Return -1                          ' プラグインが見つからない場合終了する
        End If

        CamObj = Plugins(ModelIndex)
        ' Only Width and Height are filled from PictureSize; other parameter fields keep their
        ' defaults.
        Dim Param As New Plugin.Driver.WebCameraParameter   ' パラメータ設定構造体

        Param.Width = PictureSize.Width
        Param.Height = PictureSize.Height

        rc = CamObj.Open(Model, Live)           ' プラグインオープン
        Logging.Write("Open - rc=" & rc.ToString, Logging.Level.Errs)
        ' Initialize runs only after a successful Open. The log line below therefore shows Open's
        ' code when Open failed.
        If rc = 0 Then
            rc = CamObj.Initialize(Param)       ' ドライバ初期化
        End If
        Logging.Write("Initialize - rc=" & rc.ToString, Logging.Level.Errs)
        ' Any nonzero code counts as failure here, so both driver errors map to -10001 with a
        ' message; a missing model stays -1.
        If rc Then
            MsgStr = My.Resources.ResourceCommon.MsgPluginWebCamera1
            rc = -10001
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  機能      : ウェブカメラオープン
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function ReOpen(ByVal Model As String, ByVal PictureSize As Size, ByVal Live As Boolean) As Integer

        ' Opens again without closing first, using the logging level stored by the last Open.
        Return Open(Model, PictureSize, Live, LogLevel_)
    End Function

    ' *********************************************************************************
    '  機能      : クローズ
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function Close() As Integer
        Dim rc As Integer = 0
        If IsNothing(CamObj) = False Then
            ' Shutdown is used instead of a Close call. CamObj stays assigned afterwards, so later
            ' calls still reach the same object.
            rc = CamObj.Shutdown()
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function CaptureStart(ByVal PicObj As PictureBox) As Integer
        Dim rc As Integer = 0
        If IsNothing(CamObj) = False Then
            rc = CamObj.CaptureStart(PicObj)              ' キャプチャスタート
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function CaptureStop() As Integer
        Dim rc As Integer = 0
        If IsNothing(CamObj) = False Then
            rc = CamObj.CaptureStop()
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function Snap(ByVal PicObj As PictureBox) As Integer
        Dim rc As Integer = 0
        If IsNothing(CamObj) = False Then
            rc = CamObj.Snap(PicObj)
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function Snap2(ByRef img As Image) As Integer
        Dim rc As Integer = 0
        If IsNothing(CamObj) = False Then
            rc = CamObj.Snap2(img)
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function ChangeCaptureSize(ByVal PicObj As PictureBox) As Integer
        Dim rc As Integer = 0
        If IsNothing(CamObj) = False Then
            rc = CamObj.ChangeCaptureSize(PicObj)
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function GetVideoSize(ByRef sz As Size) As Integer
        Dim rc As Integer = 0
        If IsNothing(CamObj) = False Then
            ' Forwards to the plugin's _GetVideoSize, which fills sz by reference; sz is left
            ' untouched when no plugin is held.
            rc = CamObj._GetVideoSize(sz)
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  機能      : オーバーレイに描画するイメージクラスを渡す
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function SetOverlayImage(ByRef bmp As Bitmap) As Integer
        Dim rc As Integer = 0
        If IsNothing(CamObj) = False Then
            ' The bitmap is passed ByRef, so the plugin can replace the caller's reference.
            rc = CamObj.SetOverlayImage(bmp)
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Does nothing when no plugin is open, and returns no code.
    ''' </summary>
    Public Sub DispProperty()
        If IsNothing(CamObj) = False Then
            CamObj.DispProperty()
        End If
    End Sub

End Class
