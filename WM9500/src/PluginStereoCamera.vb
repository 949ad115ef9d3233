' Drives a stereo camera through a plugin chosen by model name and reports every result as an
' integer code, 0 on success. Open creates the plugin instances, keeps the matching one in CamObj,
' then opens, initializes and checks the camera. Any failure in those steps is collapsed into
' -10001 with a message. Callers are expected to load a project before measuring; IsProjLoaded and
' IsOpen record that state, and Open, Close and LoadProject reset it. Measure and Measure6 scale
' the plugin's coordinates by 1000 before returning them, and each forwarding call returns 0 when
' no plugin is held.
Option Compare Text
Option Explicit On

Imports System.IO
Imports Plugin.Driver


Public Class PluginStereoCamera

    ' *********************************************************************************
    '  変数定義
    ' *********************************************************************************
    Private Plugins() As IStereoCamera
    Private ModelIndex As Integer = (-1)
    Private CamObj As IStereoCamera   ' プラグインオブジェクト

    ''' <summary>
    ''' Set only by a LoadProject that succeeds with a plugin present; cleared by Open, by Close,
    ''' and at the start of every load attempt.
    ''' </summary>
    Private _IsProjLoaded As Boolean = False

    ''' <summary>
    ''' Becomes True only when Open fully succeeds and is cleared by Close; a failed Open does not
    ''' clear it.
    ''' </summary>
    Public IsOpen As Boolean = False

    ' *********************************************************************************
    '  機能      : プラグインを検索して組み込む
    ' *********************************************************************************
    Private Sub FindPlugins(ByVal Model As String)
        Dim infos As PluginStereoCameraInfo() = PluginStereoCameraInfo.FindPlugins()            ' プラグイン一覧の取得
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
            For m As Integer = 0 To Plugins(p).ModelCount - 1   ' プラグインがサポートする型毎にループ
                ' The comparison is case-insensitive under Option Compare Text. Exit For leaves
                ' only the inner loop, so a later plugin listing the same model overrides an
                ' earlier one.
                If Model = Plugins(p).ModelNameList(m) Then
                    ModelIndex = p
                    Exit For
                End If
            Next
        Next
    End Sub

    Public ReadOnly Property IsProjLoaded() As Boolean
        Get
            Return _IsProjLoaded
        End Get
    End Property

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

    ''' <summary>
    ''' Returns an empty string until a plugin has been chosen.
    ''' </summary>
    Public ReadOnly Property ModelName As String
        Get
            Dim _modelname As String = ""
            If IsNothing(CamObj) = False Then
                _modelname = CamObj.ModelName
            End If
            Return _modelname
        End Get
    End Property

    ' *********************************************************************************
    '  機能      : ステレオカメラオープン
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function Open(ByVal Model As String, ByVal Live As Boolean, ByVal LogLevel As Logging.Level, Optional ByRef MsgStr As String = "") As Integer
        Dim rc As Integer

        ' Plugins are rebuilt on every Open. Together with Close emptying the array, this means no
        ' instance list survives between sessions.
        FindPlugins(Model)                      ' Model で指定されたプラグインを探す。
        If (ModelIndex < 0) Then
            Return -1                          ' プラグインが見つからない場合終了する
        End If

        CamObj = Plugins(ModelIndex)
        Logging.LogLevel = LogLevel
        Logging.Write("StereoCamera.Open : Open" & Model, Logging.Level.Errs)

        ' The three steps run in order, and each runs only if the previous one returned 0: open,
        ' then Initialize, then CheckCameraConnect.
        rc = CamObj.Open(Model, Live)           ' プラグインオープン
        If rc <> 0 Then
            Logging.Write("StereoCamera.Open : Open Error rc=" & rc.ToString, Logging.Level.Errs)
        End If
        If rc = 0 Then
            ' Times Initialize so that its duration is written to the log along with its result.
            Dim start As New Stopwatch()
            Dim endtime As Long
            endtime = 7000
            start.Start()
            Logging.Write("StereoCamera.Open : Initialize", Logging.Level.Msg)
            rc = CamObj.Initialize()
            If rc <> 0 Then
                Logging.Write("StereoCamera.Open : Initialize Error rc=" & rc.ToString, Logging.Level.Errs)
            End If
            start.Stop()
            Logging.Write("StereoCamera.Open : Initialize rc=" & rc.ToString & ", Time=" & start.ElapsedMilliseconds.ToString, Logging.Level.Msg)
            If endtime < start.ElapsedMilliseconds Then
            End If
        End If
        If rc = 0 Then
            Logging.Write("StereoCamera.Open : CheckCameraConnect", Logging.Level.Msg)
            rc = CamObj.CheckCameraConnect()
            If rc <> 0 Then
                Logging.Write("StereoCamera.Open : CheckCameraConnect Error rc=" & rc.ToString, Logging.Level.Errs)
            End If
        End If
        ' Any nonzero code from the three steps, whether positive or negative, is reported as
        ' -10001; a missing model returned -1 earlier instead.
        If (rc <> 0) Then
            MsgStr = My.Resources.ResourceCommon.MsgPluginStereoCamera1
            rc = -10001
        End If
        ' A freshly opened camera never counts as having a project, even if one was loaded before.
        _IsProjLoaded = False
        If rc = 0 Then
            IsOpen = True
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  機能      : クローズ
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function Close() As Integer
        Dim rc As Integer = 0

        IsOpen = False
        Logging.Write("StereoCamera.Close : Close", Logging.Level.Msg)
        If IsNothing(CamObj) = False Then
            rc = CamObj.Close()                 ' プラグインオブジェクト破棄
        End If
        _IsProjLoaded = False
        For Each ppp As IStereoCamera In Plugins
        Next
        ' Leaves an empty plugin array. CamObj still holds the closed object, so the forwarding
        ' members keep calling into it until the next Open.
        ReDim Plugins(-1)
        Return rc
    End Function

    ' *********************************************************************************
    '  機能      : カメラの設定を行う
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function SetCameraSettings(ByVal CameraIndex As Integer, _
                                            ByVal VideoType As Integer, _
                                            ByVal Exposure As Integer, _
                                            ByVal Threshold As Integer, _
                                            ByVal Intensity As Integer) As Integer
        Dim rc As Integer = 0
        If IsNothing(CamObj) = False Then
            rc = CamObj.SetCameraSettings(CameraIndex, VideoType, Exposure, Threshold, Intensity)
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  機能      : プロジェクトファイルの読込
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function LoadProject(ByVal FilePath As String) As Integer
        Dim rc As Integer = 0
        Try
            ' If the file is missing, nothing is loaded and 0 is returned, with IsProjLoaded left
            ' as it was.
            If File.Exists(FilePath) Then           '　ファイル存在?
                If IsNothing(CamObj) = False Then
                    ' Cleared before the call so that a failed or throwing load leaves the flag
                    ' False.
                    _IsProjLoaded = False
                    Logging.Write("StereoCamera.LoadProject : LoadProject(" & FilePath & ")", Logging.Level.Msg)
                    rc = CamObj.LoadProject(FilePath)
                    If rc <> 0 Then
                        Logging.Write("StereoCamera.LoadProject : Error rc=" & rc.ToString, Logging.Level.Errs)
                    End If
                End If
                If rc = 0 AndAlso IsNothing(CamObj) = False Then
                    _IsProjLoaded = True
                End If
            End If
        Catch ex As Exception
            ' Any exception, whether from the file check or from the plugin, becomes -1.
            rc = -1
        End Try
        Return (rc)
    End Function

    ' *********************************************************************************
    '  機能      : 計測する
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function Measure(ByVal ball As CalibrationInfo.BallNumType, ByRef x As Double, ByRef y As Double, ByRef z As Double) As Integer
        Dim rc As Integer = 0
        If IsNothing(CamObj) = False Then
            ' BallNumType.One maps to 1, and every other value maps to 0.
            Dim BallNo As Integer = IIf(ball = CalibrationInfo.BallNumType.One, 1, 0)
            Try
                rc = CamObj.Measure(BallNo, x, y, z)
                If rc <> 0 Then
                    Logging.Write("StereoCamera.Measure : Error rc=" & rc.ToString, Logging.Level.Errs)
                End If
            Catch ex As Exception
                Logging.LogError(ex)
                ' A thrown exception is reported as the positive code 103, not as a negative
                ' error.
                rc = 103
            End Try
        End If
        If (rc = 0) Then
            ' Non-finite coordinates turn an otherwise successful result into -2, and the values
            ' are then returned unscaled.
            If Double.IsNaN(x) Or Double.IsInfinity(x) Then rc = -2
            If Double.IsNaN(y) Or Double.IsInfinity(y) Then rc = -2
            If Double.IsNaN(z) Or Double.IsInfinity(z) Then rc = -2
        End If
        If rc <> 0 Then Return rc
        ' Scales each coordinate by 1000, for example 0.0125 becomes 12.5. With no plugin, rc
        ' stays 0 and the caller's own values are scaled.
        x = x * 1000
        y = y * 1000
        z = z * 1000
        Return rc
    End Function

    Public Function SetOffset(ByVal MakerPos() As Single, _
                              ByVal Offsmm As Single, _
                              ByVal OffsAxis As String, _
                              ByVal filename As String) As Integer
        Dim rc As Integer = 0
        If IsNothing(CamObj) = False Then
            ' CSng converts the axis text to Single, and it throws InvalidCastException if the
            ' text is not numeric.
            rc = CamObj.SetOffset(MakerPos, Offsmm, CSng(OffsAxis), filename)
            If rc <> 0 Then
                Logging.Write("StereoCamera.SetOffset : Error rc=" & rc.ToString, Logging.Level.Errs)
            End If
        End If
        Return rc
    End Function

    ' *********************************************************************************
    '  機能      : 計測する
    '  返り値    : =0:正常  <0:エラー
    ' *********************************************************************************
    Public Function Measure6(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef DirectAngle As Direction) As Integer
        Dim rc As Integer = 0
        Dim da1 As Double
        Dim da2 As Double
        Dim da3 As Double
        If IsNothing(CamObj) = False Then
            Try
                ' Unlike Measure, this path does not check the results for NaN or infinity.
                rc = CamObj.Measure6(x, y, z, da1, da2, da3)
                If rc <> 0 Then
                    Logging.Write("StereoCamera.Measure6 : Error rc=" & rc.ToString, Logging.Level.Errs)
                End If
                If rc = 0 Then
                    x = x * 1000
                    y = y * 1000
                    z = z * 1000
                    ' The second and third angles are handed to dSet in swapped order relative to
                    ' the plugin's output: da1, da3, da2.
                    DirectAngle.dSet(da1, da3, da2)
                End If
            Catch ex As Exception
                Logging.LogError(ex)
                ' After an exception, all outputs are zeroed, so callers never see partial values
                ' with code 103.
                x = 0
                y = 0
                z = 0
                DirectAngle.dSet(0, 0, 0)
                rc = 103
            End Try
        End If
        Return rc
    End Function

End Class
