Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  厳密に型指定されたリソース クラスです。これは、文字列を検索したり、
    '''  ローカライズされた文字列などを返したりするためのものです。
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class ResourceFormMain

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  このクラスで使用されているキャッシュされた ResourceManager インスタンスを返します。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("WM9500.ResourceFormMain", GetType(ResourceFormMain).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  このリソース クラスを使用して、すべての検索リソースに対し、
        '''  現在のスレッドの CurrentUICulture プロパティをオーバーライドします。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property ButtonTextTabMax() As String
            Get
                Return ResourceManager.GetString("ButtonTextTabMax", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ButtonTextTabMin() As String
            Get
                Return ResourceManager.GetString("ButtonTextTabMin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffDataErr1() As String
            Get
                Return ResourceManager.GetString("DiffDataErr1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffDataErr10() As String
            Get
                Return ResourceManager.GetString("DiffDataErr10", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffDataErr11() As String
            Get
                Return ResourceManager.GetString("DiffDataErr11", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffDataErr12() As String
            Get
                Return ResourceManager.GetString("DiffDataErr12", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffDataErr2() As String
            Get
                Return ResourceManager.GetString("DiffDataErr2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffDataErr3() As String
            Get
                Return ResourceManager.GetString("DiffDataErr3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffDataErr4() As String
            Get
                Return ResourceManager.GetString("DiffDataErr4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffDataErr5() As String
            Get
                Return ResourceManager.GetString("DiffDataErr5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffDataErr6() As String
            Get
                Return ResourceManager.GetString("DiffDataErr6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffDataErr7() As String
            Get
                Return ResourceManager.GetString("DiffDataErr7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffDataErr8() As String
            Get
                Return ResourceManager.GetString("DiffDataErr8", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffDataErr9() As String
            Get
                Return ResourceManager.GetString("DiffDataErr9", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg01() As String
            Get
                Return ResourceManager.GetString("Msg01", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg02() As String
            Get
                Return ResourceManager.GetString("Msg02", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg03() As String
            Get
                Return ResourceManager.GetString("Msg03", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg04() As String
            Get
                Return ResourceManager.GetString("Msg04", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg05() As String
            Get
                Return ResourceManager.GetString("Msg05", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg06() As String
            Get
                Return ResourceManager.GetString("Msg06", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg07() As String
            Get
                Return ResourceManager.GetString("Msg07", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg08() As String
            Get
                Return ResourceManager.GetString("Msg08", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg09() As String
            Get
                Return ResourceManager.GetString("Msg09", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg10() As String
            Get
                Return ResourceManager.GetString("Msg10", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg11() As String
            Get
                Return ResourceManager.GetString("Msg11", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg12() As String
            Get
                Return ResourceManager.GetString("Msg12", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg13() As String
            Get
                Return ResourceManager.GetString("Msg13", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg14() As String
            Get
                Return ResourceManager.GetString("Msg14", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg15() As String
            Get
                Return ResourceManager.GetString("Msg15", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg16() As String
            Get
                Return ResourceManager.GetString("Msg16", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg17() As String
            Get
                Return ResourceManager.GetString("Msg17", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Msg18() As String
            Get
                Return ResourceManager.GetString("Msg18", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgCheckStart1() As String
            Get
                Return ResourceManager.GetString("MsgCheckStart1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgCheckStart2() As String
            Get
                Return ResourceManager.GetString("MsgCheckStart2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgCheckStart3() As String
            Get
                Return ResourceManager.GetString("MsgCheckStart3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgCheckStart4() As String
            Get
                Return ResourceManager.GetString("MsgCheckStart4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgCheckStart5() As String
            Get
                Return ResourceManager.GetString("MsgCheckStart5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgClose1() As String
            Get
                Return ResourceManager.GetString("MsgClose1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgClose2() As String
            Get
                Return ResourceManager.GetString("MsgClose2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgHardChange() As String
            Get
                Return ResourceManager.GetString("MsgHardChange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgImageCopy() As String
            Get
                Return ResourceManager.GetString("MsgImageCopy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgImageSave() As String
            Get
                Return ResourceManager.GetString("MsgImageSave", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgInitFormView1() As String
            Get
                Return ResourceManager.GetString("MsgInitFormView1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgInitFormView2() As String
            Get
                Return ResourceManager.GetString("MsgInitFormView2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgInitFormView3() As String
            Get
                Return ResourceManager.GetString("MsgInitFormView3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgInitFormView4() As String
            Get
                Return ResourceManager.GetString("MsgInitFormView4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgInitFormView5() As String
            Get
                Return ResourceManager.GetString("MsgInitFormView5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgInitFormView6() As String
            Get
                Return ResourceManager.GetString("MsgInitFormView6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgInitFormView7() As String
            Get
                Return ResourceManager.GetString("MsgInitFormView7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgInitFormView8() As String
            Get
                Return ResourceManager.GetString("MsgInitFormView8", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgInitFormView9() As String
            Get
                Return ResourceManager.GetString("MsgInitFormView9", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgMapImageCopy() As String
            Get
                Return ResourceManager.GetString("MsgMapImageCopy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgOpenRestartData1() As String
            Get
                Return ResourceManager.GetString("MsgOpenRestartData1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgOpenRestartData2() As String
            Get
                Return ResourceManager.GetString("MsgOpenRestartData2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgOpenRestartData3() As String
            Get
                Return ResourceManager.GetString("MsgOpenRestartData3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgOpenRestartData4() As String
            Get
                Return ResourceManager.GetString("MsgOpenRestartData4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgOpenRestartData5() As String
            Get
                Return ResourceManager.GetString("MsgOpenRestartData5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgOverwrite() As String
            Get
                Return ResourceManager.GetString("MsgOverwrite", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgOverwrite2() As String
            Get
                Return ResourceManager.GetString("MsgOverwrite2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgSave() As String
            Get
                Return ResourceManager.GetString("MsgSave", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgStatus1() As String
            Get
                Return ResourceManager.GetString("MsgStatus1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgStatus2() As String
            Get
                Return ResourceManager.GetString("MsgStatus2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgStatus3() As String
            Get
                Return ResourceManager.GetString("MsgStatus3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgStatus4() As String
            Get
                Return ResourceManager.GetString("MsgStatus4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgStatus5() As String
            Get
                Return ResourceManager.GetString("MsgStatus5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgStatus6() As String
            Get
                Return ResourceManager.GetString("MsgStatus6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgStatus7() As String
            Get
                Return ResourceManager.GetString("MsgStatus7", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
