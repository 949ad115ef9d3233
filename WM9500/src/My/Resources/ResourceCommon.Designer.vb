Namespace My.Resources
    
    '''<summary>
    '''  厳密に型指定されたリソース クラスです。これは、文字列を検索したり、
    '''  ローカライズされた文字列などを返したりするためのものです。
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class ResourceCommon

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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("WM9500.ResourceCommon", GetType(ResourceCommon).Assembly)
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

        Friend Shared ReadOnly Property ApplicationInfoCompanyName() As String
            Get
                Return ResourceManager.GetString("ApplicationInfoCompanyName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ApplicationInfoDescription() As String
            Get
                Return ResourceManager.GetString("ApplicationInfoDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ApplicationInfoTitle() As String
            Get
                Return ResourceManager.GetString("ApplicationInfoTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ApplicationInfoVersion() As String
            Get
                Return ResourceManager.GetString("ApplicationInfoVersion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib01() As String
            Get
                Return ResourceManager.GetString("FormCalib01", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib02() As String
            Get
                Return ResourceManager.GetString("FormCalib02", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib03() As String
            Get
                Return ResourceManager.GetString("FormCalib03", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib04() As String
            Get
                Return ResourceManager.GetString("FormCalib04", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib05() As String
            Get
                Return ResourceManager.GetString("FormCalib05", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib06() As String
            Get
                Return ResourceManager.GetString("FormCalib06", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib07() As String
            Get
                Return ResourceManager.GetString("FormCalib07", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib08() As String
            Get
                Return ResourceManager.GetString("FormCalib08", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib09() As String
            Get
                Return ResourceManager.GetString("FormCalib09", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib10() As String
            Get
                Return ResourceManager.GetString("FormCalib10", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib11() As String
            Get
                Return ResourceManager.GetString("FormCalib11", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib12() As String
            Get
                Return ResourceManager.GetString("FormCalib12", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib13() As String
            Get
                Return ResourceManager.GetString("FormCalib13", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib14() As String
            Get
                Return ResourceManager.GetString("FormCalib14", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib15() As String
            Get
                Return ResourceManager.GetString("FormCalib15", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib16() As String
            Get
                Return ResourceManager.GetString("FormCalib16", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib17() As String
            Get
                Return ResourceManager.GetString("FormCalib17", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib18() As String
            Get
                Return ResourceManager.GetString("FormCalib18", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib19() As String
            Get
                Return ResourceManager.GetString("FormCalib19", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib20() As String
            Get
                Return ResourceManager.GetString("FormCalib20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib21() As String
            Get
                Return ResourceManager.GetString("FormCalib21", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib22() As String
            Get
                Return ResourceManager.GetString("FormCalib22", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormCalib23() As String
            Get
                Return ResourceManager.GetString("FormCalib23", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgCalibrationInfo1() As String
            Get
                Return ResourceManager.GetString("MsgCalibrationInfo1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgCalibrationInfo2() As String
            Get
                Return ResourceManager.GetString("MsgCalibrationInfo2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgCtlSaParameter1() As String
            Get
                Return ResourceManager.GetString("MsgCtlSaParameter1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgCtlSaParameter2() As String
            Get
                Return ResourceManager.GetString("MsgCtlSaParameter2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgDeleteData() As String
            Get
                Return ResourceManager.GetString("MsgDeleteData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormConfig1() As String
            Get
                Return ResourceManager.GetString("MsgFormConfig1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormConfig2() As String
            Get
                Return ResourceManager.GetString("MsgFormConfig2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormConfig3() As String
            Get
                Return ResourceManager.GetString("MsgFormConfig3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormConfig4() As String
            Get
                Return ResourceManager.GetString("MsgFormConfig4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormDataName1() As String
            Get
                Return ResourceManager.GetString("MsgFormDataName1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormDataName2() As String
            Get
                Return ResourceManager.GetString("MsgFormDataName2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormGetAxes1() As String
            Get
                Return ResourceManager.GetString("MsgFormGetAxes1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormResult1() As String
            Get
                Return ResourceManager.GetString("MsgFormResult1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormResult2() As String
            Get
                Return ResourceManager.GetString("MsgFormResult2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormResult3() As String
            Get
                Return ResourceManager.GetString("MsgFormResult3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormResult4() As String
            Get
                Return ResourceManager.GetString("MsgFormResult4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormResult5() As String
            Get
                Return ResourceManager.GetString("MsgFormResult5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormResult6() As String
            Get
                Return ResourceManager.GetString("MsgFormResult6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormResult7() As String
            Get
                Return ResourceManager.GetString("MsgFormResult7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormResult8() As String
            Get
                Return ResourceManager.GetString("MsgFormResult8", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormSplash1() As String
            Get
                Return ResourceManager.GetString("MsgFormSplash1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgFormSplash2() As String
            Get
                Return ResourceManager.GetString("MsgFormSplash2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgImageProcessing1() As String
            Get
                Return ResourceManager.GetString("MsgImageProcessing1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgPluginDio1() As String
            Get
                Return ResourceManager.GetString("MsgPluginDio1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgPluginInfo1() As String
            Get
                Return ResourceManager.GetString("MsgPluginInfo1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgPluginSa1() As String
            Get
                Return ResourceManager.GetString("MsgPluginSa1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgPluginSa2() As String
            Get
                Return ResourceManager.GetString("MsgPluginSa2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgPluginSa3() As String
            Get
                Return ResourceManager.GetString("MsgPluginSa3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgPluginStereoCamera1() As String
            Get
                Return ResourceManager.GetString("MsgPluginStereoCamera1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgPluginWebCamera1() As String
            Get
                Return ResourceManager.GetString("MsgPluginWebCamera1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgSound1() As String
            Get
                Return ResourceManager.GetString("MsgSound1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MsgSystemInfo1() As String
            Get
                Return ResourceManager.GetString("MsgSystemInfo1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RF001Chk1() As String
            Get
                Return ResourceManager.GetString("RF001Chk1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RF001Chk2() As String
            Get
                Return ResourceManager.GetString("RF001Chk2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RF001Chk3() As String
            Get
                Return ResourceManager.GetString("RF001Chk3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TraceWindowNrd1() As String
            Get
                Return ResourceManager.GetString("TraceWindowNrd1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorstFormText() As String
            Get
                Return ResourceManager.GetString("WorstFormText", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
