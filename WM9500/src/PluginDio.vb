' Wraps a digital I/O driver plugin behind a fixed set of calls that return 0 on success and a
' negative code on failure. Open finds the plugin for a model name and opens it. The chosen
' instance is kept in DioObj, and every other member forwards to it. Before a successful Open,
' each member returns 0, False or does nothing. ReOpen and GetTrigger reuse the stored log level
' to close and reopen the driver, and GetTrigger retries a failed read this way until it gives up
' with an exception.
Option Compare Text
Option Explicit On

Imports Plugin.Driver

Public Class PluginDio

    ' *********************************************************************************
    '  変数定義
    ' *********************************************************************************
    Private Plugins() As IDio
    ''' <summary>
    ''' Stays at -1 while no plugin lists the requested model; FindModel sets it and Open reads it.
    ''' </summary>
    Private ModelIndex As Integer = (-1)
    Private DioObj As IDio      ' プラグインオブジェクト
    ''' <summary>
    ''' Remembered from Open so that ReOpen and the GetTrigger retry loop reopen at the same logging
    ''' level.
    ''' </summary>
    Private LogLevel_ As Logging.Level

    ' *********************************************************************************
    '  機能      : プラグインを検索して組み込む
    ' *********************************************************************************
    Private Sub FindPlugins(ByVal Model As String)
        ' Each call builds a fresh instance for every discovered plugin and replaces the previous
        ' array, so earlier instances are no longer held here; with no plugins the array is empty
        ' and ModelIndex stays -1.
        Dim infos As PluginDioInfo() = PluginDioInfo.FindPlugins()      ' プラグイン一覧の取得
        Array.Resize(Plugins, infos.Length)
        For p As Integer = 0 To Plugins.Length - 1          ' プラグイン毎にループ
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
            ' A Nothing entry is skipped and the search goes on with the next plugin.
            If (Plugins(p) Is Nothing) Then Continue For                ' Missing Assemblyがあった場合に NULL が入っている
            For m As Integer = 0 To Plugins(p).ModelCount - 1      ' プラグインがサポートする型毎にループ
                ' Option Compare Text makes this match case-insensitive. Exit For leaves only the
                ' model loop, so later plugins are still searched and the last match wins: if
                ' plugins 0 and 2 both list the model, ModelIndex ends as 2.
                If Model = Plugins(p).ModelNameList(m) Then            ' 型が指定されたものでなかった場合は次へ
                    ModelIndex = p
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Before Open has chosen a plugin, the getter returns False and the setter is dropped.
    ''' </summary>
    Public Property IsAbort As Boolean
        Set(value As Boolean)
            If IsNothing(DioObj) = False Then
                DioObj.IsAbort = value
            End If
        End Set
        Get
            Dim _isabort As Boolean
            If IsNothing(DioObj) = False Then
                _isabort = DioObj.IsAbort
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
            If IsNothing(DioObj) = False Then
                _mode = DioObj.LiveMode
            End If
            Return _mode
        End Get
    End Property

    ' *********************************************************************************
    '  機能      : ドライバオープン
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function Open(ByVal Model As String, ByVal Live As Boolean, ByVal LogLevel As Logging.Level, Optional ByRef MsgStr As String = "") As Integer
        Dim rc As Integer = 0
        Logging.LogLevel = LogLevel
        Logging.Write("Open " & Model, Logging.Level.Errs)

        LogLevel_ = LogLevel
        Try
            FindPlugins(Model)                      ' Model で指定されたプラグインを探す。
            If (ModelIndex < 0) Then
                Return -1                          ' プラグインが見つからない場合終了する
            End If

            DioObj = Plugins(ModelIndex)
            rc = DioObj.Open(Model, Live)           ' プラグインオープン

            ' An Integer used as a condition is True for any nonzero value, so a driver code of 3
            ' or -5 becomes -10001 with a message, while "model not found" stays -1.
            If rc Then
                MsgStr = My.Resources.ResourceCommon.MsgPluginDio1
                rc = -10001
            End If
        Catch ex As System.Reflection.ReflectionTypeLoadException
            For Each _ex As System.Exception In ex.LoaderExceptions
                Logging.Write(_ex.GetType.Name & " - " & _ex.Message, Logging.Level.Errs)
            Next
            rc = -1
        End Try
        Return rc
    End Function

    ' *********************************************************************************
    '  機能      : クローズ
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function Close() As Integer
        Dim rc As Integer = 0
        If IsNothing(DioObj) = False Then
            rc = DioObj.Close()                 ' プラグインオブジェクト破棄
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  機能      : ドライバオープン
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function ReOpen(ByVal Model As String, ByVal Live As Boolean, Optional ByRef MsgStr As String = "") As Integer
        Dim rc As Integer = 0

        Dim ReOpenFlg As Boolean = False

        If IsNothing(DioObj) = False Then
            ' Option Compare Text makes this comparison case-insensitive. When the model is
            ' unchanged, ReOpen returns 0 without touching the driver, even if Live differs.
            If DioObj.ModelName <> Model Then
                ReOpenFlg = True
            End If
            If ReOpenFlg = False Then
                Return rc
            End If
        End If

        ' When no plugin is open yet, Close returns 0, so ReOpen falls through to a plain Open.
        If rc = 0 Then
            rc = Close()
        End If
        If rc = 0 Then
            rc = Open(Model, Live, LogLevel_, MsgStr)
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  機能      : レーザーをセットする
    '  返り値    : =0:正常  <0:エラー
    '  機能説明  : ON/OFF
    ' *********************************************************************************
    Public Function SetLed(ByVal stat As Boolean) As Integer
        Dim rc As Integer = 0
        If IsNothing(DioObj) = False Then
            rc = DioObj.SetLed(stat)                  ' LED設定
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  機能      : DIO0を参照する
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function GetTrigger(ByRef stat As Boolean) As Integer
        Dim rc As Integer = 0
        If IsNothing(DioObj) = False Then
            rc = DioObj.GetTrigger(stat)
            ' On a failed read the driver is closed, the thread waits 100 ms, and the driver is
            ' reopened and read again. Between attempts it waits 500 ms. The counter starts at 5,
            ' so the fifth failed attempt raises instead of returning.
            If rc Then
                Logging.Write("PluginDio:GetTrigger() Status error.", Logging.Level.Msg)
                Dim retry As Integer = 5
                Do
                    Close()
                    System.Threading.Thread.Sleep(100)
                    ' The model and live mode are read from the old object after it is closed. If
                    ' Open finds the model again, it replaces DioObj with a newly created
                    ' instance.
                    rc = Open(DioObj.ModelName, DioObj.LiveMode, LogLevel_)
                    If rc = 0 Then
                        rc = DioObj.GetTrigger(stat)
                    End If
                    If rc = 0 Then
                        Exit Do
                    End If
                    retry = retry - 1
                    If retry = 0 Then
                        ' Err.Raise throws, so once retries are used up the caller gets an
                        ' exception rather than a return code.
                        Err.Raise(-2147220504, "PluginDio", "DIO Status error.")
                    End If
                    System.Threading.Thread.Sleep(500)
                Loop
            End If
        End If
        Return rc
    End Function

    Public Sub DioReOpen()


    End Sub

End Class
