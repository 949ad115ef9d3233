Public Class PluginDriversTests
    ''' <summary>
    ''' Every analyser model that PluginSa finds in plugins/ runs the measuring loop of FormMain
    ''' non-live: Open, Setup, Sweep, CheckSweepComplete until complete, Close.
    ''' </summary>
    <Fact>
    Public Sub EveryAnalyserModelRunsTheNonLiveMeasuringLoop()
        Dim Infos = PluginSaInfo.FindPlugins()
        Assert.Equal(7, Infos.Select(Function(i) IO.Path.GetFileName(i.Location)).Distinct.Count)
        Assert.Single(PluginTesterInfo.FindPlugins())
        Dim Failed As New List(Of String)
        For Each Info In Infos
            Dim Drv = Info.CreateInstance()
            For m As Integer = 0 To Drv.ModelCount - 1
                Dim Model As String = Drv.ModelNameList(m)
                Try
                    Dim Sa As New PluginSa
                    Assert.Equal(0, Sa.Open(Model, "TCPIP0::127.0.0.1::5025::SOCKET", False, Plugin.Logging.Level.Silent))
                    Dim Prm As New SaParameter
                    If Sa.DefParam IsNot Nothing Then Prm.SetDefparam(Sa.DefParam, True)
                    Prm.SaModelName = Model
                    Prm.SetDefaults()
                    Sa.SetDefaults(Prm)
                    Assert.Equal(0, Sa.Setup(Prm))
                    Assert.Equal(0, Sa.Sweep(Prm.TraceMode, Prm.SweepCount))
                    Dim Done As Boolean = False
                    For Poll As Integer = 1 To 250
                        Assert.Equal(0, Sa.CheckSweepComplete(Done))
                        If Done Then Exit For
                        Threading.Thread.Sleep(20)
                    Next
                    Assert.True(Done, "sweep never completes")
                    Assert.Equal(0, Sa.Close())
                Catch ex As Exception
                    Failed.Add(Model & ": " & ex.ToString)
                End Try
            Next
        Next
        Assert.True(Failed.Count = 0, String.Join(vbLf, Failed))
        ' a model that no plugin lists is refused, also after a listed one was opened
        Dim Again As New PluginSa
        Assert.Equal(0, Again.Open(Infos(0).CreateInstance().ModelNameList(0), "TCPIP0::127.0.0.1::5025::SOCKET", False, Plugin.Logging.Level.Silent))
        Assert.Equal(-1, Again.Open("No Such Analyser", "TCPIP0::127.0.0.1::5025::SOCKET", False, Plugin.Logging.Level.Silent))
    End Sub

    ''' <summary>
    ''' A value written under another spelling is stored under the enum's own name, which Read
    ''' turns back into the same value.
    ''' </summary>
    <Fact>
    Public Sub SaParameterStoresAliasesUnderTheirOwnNames()
        Dim p As New SaParameter With {.Detector = SaParameter.DetectorType.PEAK_POS, .TraceMode = SaParameter.TraceModeType.VideoAverage}
        Dim ms As New MemoryStream
        Dim sw As New StreamWriter(ms)
        p.Write(sw) : sw.Flush()
        Dim Written As String = Text.Encoding.UTF8.GetString(ms.ToArray)
        Assert.Contains(", Positive,", Written)
        Assert.Contains(", Average,", Written)
        ms.Position = 0
        Dim q As New SaParameter
        q.Read(New StreamReader(ms))
        Assert.Equal(SaParameter.DetectorType.Positive, q.Detector)
        Assert.Equal(SaParameter.TraceModeType.Average, q.TraceMode)
    End Sub
End Class
