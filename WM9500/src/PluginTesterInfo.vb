Imports Plugin.Driver

''' <summary>
''' プラグイン情報を表すクラス
''' </summary>
''' <remarks></remarks>
Public Class PluginTesterInfo
    Inherits PluginInfo

    ''' <summary>
    ''' Stores the DLL path and full class name of one tester plugin. PluginTester.FindPlugins makes
    ''' one instance per entry through CreateInstance, in the same order.
    ''' </summary>
    Public Sub New(ByVal path As String, ByVal cls As String)
        MyBase.New(path, cls)
    End Sub

    ''' <summary>
    ''' テスタープラグインを探してPluginTesterInfoオブジェクトの配列を返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FindPlugins() As PluginTesterInfo()
        Dim foundPlugins As New ArrayList
        ' The interface is matched by its full name string through GetInterface, not by comparing
        ' Type objects.
        Dim ifName As String = GetType(IMagneticFieldTester).FullName

        'プラグインが格納されたフォルダ
        Dim pluginFolder As String = _
            IO.Path.GetDirectoryName( _
                Reflection.Assembly.GetExecutingAssembly().Location)
        ' A forward slash is appended. Windows path calls accept it as a separator, so this names
        ' the plugins folder next to the running assembly.
        pluginFolder += "/plugins"

        If Not IO.Directory.Exists(pluginFolder) Then
            ' The serial PluginTester.Open lets this exception through, while the network Open
            ' logs it and returns -1. An existing but empty folder gives zero plugins instead, and
            ' ModelIndex stays -1.
            Throw New ApplicationException(String.Format(My.Resources.ResourceCommon.MsgPluginInfo1, pluginFolder))
        End If

        'フォルダにあるdllファイルを列挙
        For Each dll As String In IO.Directory.GetFiles(pluginFolder, "*.dll")
            Try
                '実装クラスを取得する
                Dim asm As Reflection.Assembly = _
                    Reflection.Assembly.LoadFrom(dll)

                Dim t As Type
                ' GetTypes throws if any type in the DLL cannot load, so the whole DLL is skipped
                ' and none of its classes are listed.
                For Each t In asm.GetTypes()
                    ' Only public, non-abstract classes implementing IMagneticFieldTester are
                    ' listed, and one DLL may add several entries.
                    If t.IsClass AndAlso t.IsPublic AndAlso _
                            Not t.IsAbstract AndAlso _
                            Not (t.GetInterface(ifName) Is Nothing) Then
                        foundPlugins.Add(New PluginTesterInfo(dll, t.FullName))
                    End If
                Next
            Catch ex As Exception
                ' Only this DLL is dropped, and the rest of the folder is still scanned. GetFiles
                ' does not promise sorted order, and PluginTester.FindModel keeps the last plugin
                ' that lists a model, so this order can decide which plugin is picked.
                Logging.LogError(ex)
            End Try
        Next dll

        ' The typed ToArray gives a PluginTesterInfo array, so the DirectCast holds. PluginTester
        ' sizes its Plugins array from this length and indexes both arrays together.
        Return DirectCast(foundPlugins.ToArray(GetType(PluginTesterInfo)), PluginTesterInfo())
    End Function

    ''' <summary>
    ''' ファイル情報に該当するテスタのオブジェクトインスタンスを生成する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateInstance() As IMagneticFieldTester
        ' The DLL is loaded by path again on each call. A class name that is not found gives
        ' Nothing from Assembly.CreateInstance, and PluginTester stores that result directly in
        ' its Plugins slot.
        Try
            Return DirectCast( _
                Reflection.Assembly.LoadFrom(Me.Location).CreateInstance(Me.ClassName), _
                IMagneticFieldTester)
        Catch
        End Try

        Return Nothing
    End Function
End Class

''' <summary>
''' Uses the same discovery scheme for classes that implement IDio. Each plugin kind scans the whole
''' folder on its own, so one DLL can appear in the lists of several kinds.
''' </summary>
Public Class PluginDioInfo
    Inherits PluginInfo

    Public Sub New(ByVal path As String, ByVal cls As String)
        MyBase.New(path, cls)
    End Sub

    ''' <summary>
    ''' DIOプラグインを探してPluginDioInfoオブジェクトの配列を返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FindPlugins() As PluginDioInfo()
        Dim foundPlugins As New ArrayList
        Dim ifName As String = GetType(IDio).FullName

        'プラグインが格納されたフォルダ
        Dim pluginFolder As String = _
            IO.Path.GetDirectoryName( _
                Reflection.Assembly.GetExecutingAssembly().Location)
        pluginFolder += "/plugins"

        ' The check is repeated in every kind, so each FindPlugins call fails on its own when the
        ' folder is missing.
        If Not IO.Directory.Exists(pluginFolder) Then
            Throw New ApplicationException(String.Format(My.Resources.ResourceCommon.MsgPluginInfo1, pluginFolder))
        End If

        'フォルダにあるdllファイルを列挙
        For Each dll As String In IO.Directory.GetFiles(pluginFolder, "*.dll")
            Try
                '実装クラスを取得する
                Dim asm As Reflection.Assembly = _
                    Reflection.Assembly.LoadFrom(dll)

                Dim t As Type
                ' Nested public classes report IsPublic as False, so only top-level public types
                ' can qualify here.
                For Each t In asm.GetTypes()
                    If t.IsClass AndAlso t.IsPublic AndAlso _
                            Not t.IsAbstract AndAlso _
                            Not (t.GetInterface(ifName) Is Nothing) Then
                        foundPlugins.Add(New PluginDioInfo(dll, t.FullName))
                    End If
                Next
            Catch ex As Exception
                Logging.LogError(ex)
            End Try
        Next dll

        ' Returns an empty array, not Nothing, when no DIO classes are found.
        Return DirectCast(foundPlugins.ToArray(GetType(PluginDioInfo)), PluginDioInfo())
    End Function

    ''' <summary>
    ''' ファイル情報に該当するDIOのオブジェクトインスタンスを生成する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateInstance() As IDio
        ' Returns Nothing if loading, creating or casting fails.
        Try
            Return DirectCast( _
                Reflection.Assembly.LoadFrom(Me.Location).CreateInstance(Me.ClassName), _
                IDio)
        Catch
        End Try

        Return Nothing
    End Function
End Class

''' <summary>
''' Web camera counterpart of the classes above. Its results depend on the same plugins folder and
''' the same DLLs.
''' </summary>
Public Class PluginWebCameraInfo
    Inherits PluginInfo

    Public Sub New(ByVal path As String, ByVal cls As String)
        MyBase.New(path, cls)
    End Sub

    ''' <summary>
    ''' Webカメラプラグインを探してPluginWebCameraInfoオブジェクトの配列を返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FindPlugins() As PluginWebCameraInfo()
        Dim foundPlugins As New ArrayList
        Dim ifName As String = GetType(IWebCamera).FullName

        'プラグインが格納されたフォルダ
        Dim pluginFolder As String = _
            IO.Path.GetDirectoryName( _
                Reflection.Assembly.GetExecutingAssembly().Location)
        pluginFolder += "/plugins"

        ' As in the other kinds, the missing folder path is formatted into the resource message of
        ' the ApplicationException.
        If Not IO.Directory.Exists(pluginFolder) Then
            Throw New ApplicationException(String.Format(My.Resources.ResourceCommon.MsgPluginInfo1, pluginFolder))
        End If

        'フォルダにあるdllファイルを列挙
        For Each dll As String In IO.Directory.GetFiles(pluginFolder, "*.dll")
            Try
                '実装クラスを取得する
                Dim asm As Reflection.Assembly = _
                    Reflection.Assembly.LoadFrom(dll)

                Dim t As Type
                For Each t In asm.GetTypes()
                    ' A listed class still needs a public parameterless constructor, because
                    ' CreateInstance is called with only the class name. Without one,
                    ' CreateInstance returns Nothing.
                    If t.IsClass AndAlso t.IsPublic AndAlso _
                            Not t.IsAbstract AndAlso _
                            Not (t.GetInterface(ifName) Is Nothing) Then
                        foundPlugins.Add(New PluginWebCameraInfo(dll, t.FullName))
                    End If
                Next
            Catch ex As Exception
                Logging.LogError(ex)
            End Try
        Next dll

        ' Entries follow the order of the DLL files, then the type order inside each DLL.
        Return DirectCast(foundPlugins.ToArray(GetType(PluginWebCameraInfo)), PluginWebCameraInfo())
    End Function

    ''' <summary>
    ''' ファイル情報に該当するWebカメラのオブジェクトインスタンスを生成する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateInstance() As IWebCamera
        ' Returns Nothing if loading, creating or casting fails.
        Try
            Return DirectCast( _
                Reflection.Assembly.LoadFrom(Me.Location).CreateInstance(Me.ClassName), _
                IWebCamera)
        Catch
        End Try

        ' Nothing is the only failure signal here. Unlike the scan in FindPlugins, no error is
        ' logged.
        Return Nothing
    End Function
End Class

''' <summary>
''' Stereo camera counterpart, with the same folder, filter and failure handling as the other kinds.
''' </summary>
Public Class PluginStereoCameraInfo
    Inherits PluginInfo

    Public Sub New(ByVal path As String, ByVal cls As String)
        MyBase.New(path, cls)
    End Sub

    ''' <summary>
    ''' ステレオカメラプラグインを探してPluginStereoCameraInfoオブジェクトの配列を返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FindPlugins() As PluginStereoCameraInfo()
        Dim foundPlugins As New ArrayList
        Dim ifName As String = GetType(IStereoCamera).FullName

        'プラグインが格納されたフォルダ
        Dim pluginFolder As String = _
            IO.Path.GetDirectoryName( _
                Reflection.Assembly.GetExecutingAssembly().Location)
        pluginFolder += "/plugins"

        If Not IO.Directory.Exists(pluginFolder) Then
            Throw New ApplicationException(String.Format(My.Resources.ResourceCommon.MsgPluginInfo1, pluginFolder))
        End If

        'フォルダにあるdllファイルを列挙
        For Each dll As String In IO.Directory.GetFiles(pluginFolder, "*.dll")
            Try
                '実装クラスを取得する
                Dim asm As Reflection.Assembly = _
                    Reflection.Assembly.LoadFrom(dll)

                Dim t As Type
                ' A DLL that holds several matching classes adds one entry for each, all sharing
                ' the same path.
                For Each t In asm.GetTypes()
                    If t.IsClass AndAlso t.IsPublic AndAlso _
                            Not t.IsAbstract AndAlso _
                            Not (t.GetInterface(ifName) Is Nothing) Then
                        foundPlugins.Add(New PluginStereoCameraInfo(dll, t.FullName))
                    End If
                Next
            Catch ex As Exception
                Logging.LogError(ex)
            End Try
        Next dll

        ' Returns an empty array, not Nothing, when no stereo camera classes are found.
        Return DirectCast(foundPlugins.ToArray(GetType(PluginStereoCameraInfo)), PluginStereoCameraInfo())
    End Function

    ''' <summary>
    ''' ファイル情報に該当するステレオカメラのオブジェクトインスタンスを生成する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateInstance() As IStereoCamera
        ' Returns Nothing if loading, creating or casting fails.
        Try
            Return DirectCast( _
                Reflection.Assembly.LoadFrom(Me.Location).CreateInstance(Me.ClassName), _
                IStereoCamera)
        Catch
        End Try

        ' The caller must check for Nothing before use, because load, creation and cast failures
        ' all end here without a log entry.
        Return Nothing
    End Function
End Class
