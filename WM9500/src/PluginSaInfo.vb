Imports Plugin.Driver

''' <summary>
''' プラグイン情報を表すクラス
''' </summary>
''' <remarks></remarks>
Public Class PluginSaInfo
    Inherits PluginInfo


    ''' <summary>
    ''' Holds one SA plugin found by FindPlugins: the DLL path and the full name of a class in it,
    ''' which CreateInstance later reads back through Location and ClassName.
    ''' </summary>
    Public Sub New(ByVal path As String, ByVal cls As String)
        MyBase.New(path, cls)
    End Sub

    ''' <summary>
    ''' SAプラグインを探して、情報納めたPluginInfoオブジェクトの配列を返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FindPlugins() As PluginSaInfo()
        Dim foundPlugins As New ArrayList
        Dim ifName As String = GetType(ISpectrumAnalyzer).FullName

        'プラグインが格納されたフォルダ
        Dim pluginFolder As String = _
            IO.Path.GetDirectoryName( _
                Reflection.Assembly.GetExecutingAssembly().Location)
        ' The plugins folder sits beside the executing assembly. A missing folder throws instead
        ' of giving an empty array, so callers must be ready for ApplicationException.
        pluginFolder += "/plugins"
        If Not IO.Directory.Exists(pluginFolder) Then
            Throw New ApplicationException(String.Format(My.Resources.ResourceCommon.MsgPluginInfo1, pluginFolder))
        End If

        'フォルダにあるdllファイルを列挙
        For Each dll As String In IO.Directory.GetFiles(pluginFolder, "*.dll")
            ' A failure while loading or scanning one DLL, such as a file that is not a .NET
            ' assembly, is logged, and the scan moves on to the next file.
            Try
                '実装クラスを取得する
                Dim asm As Reflection.Assembly = _
                    Reflection.Assembly.LoadFrom(dll)

                Dim t As Type
                For Each t In asm.GetTypes()
                    If t.IsClass AndAlso t.IsPublic AndAlso _
                            Not t.IsAbstract AndAlso _
                            Not (t.GetInterface(ifName) Is Nothing) Then
                        foundPlugins.Add(New PluginSaInfo(dll, t.FullName))
                    End If
                Next
            Catch ex As Exception
                Logging.LogError(ex)
            End Try
        Next dll

        ' ToArray with the element type builds a real PluginSaInfo array, so the cast holds, and
        ' no matches give an empty array rather than Nothing.
        Return DirectCast(foundPlugins.ToArray(GetType(PluginSaInfo)), PluginSaInfo())
    End Function

    ''' <summary>
    ''' ファイル情報に該当するSAのオブジェクトインスタンスを生成する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateInstance() As ISpectrumAnalyzer
        ' Any exception is swallowed, and a class name that is not found also gives Nothing, so
        ' the caller sees Nothing rather than an error.
        Try
            Return DirectCast( _
                Reflection.Assembly.LoadFrom(Me.Location).CreateInstance(Me.ClassName), _
                ISpectrumAnalyzer)
        Catch
        End Try

        Return Nothing
    End Function

End Class
