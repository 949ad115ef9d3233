Imports System.Threading

Public Class StartTests
    ''' <summary>
    ''' A first start (the shipped LastCondition.csv copied to the system folder) comes up in
    ''' measuring mode, and File, Exit saves the last condition.
    ''' </summary>
    <Fact>
    Public Sub StartsInMeasuringModeAndExitSavesTheLastCondition()
        Dim LastCond As String = Path.Combine(ApplicationInfo.SystemFolder, ConditionInfo.LastCondFileName)
        If File.Exists(LastCond) Then File.Delete(LastCond)
        Dim Flags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim Main As FormMain = StartMeasuring(New FormMain)
        Dim Member = Function(Name As String) GetType(FormMain).GetProperty(Name, Flags).GetValue(Main)
        Assert.True(Member("ButtonStart").Enabled)

        File.Delete(LastCond)
        Member("MenuFileExit").PerformClick()
        Assert.True(Main.IsDisposed)
        Assert.True(File.Exists(LastCond))

        ' these models start as well
        Dim Sys As New SystemInfo
        Sys.Read()
        Dim Shipped As String = Sys.TesterModel
        Try
            For Each Model In {"Narda THM1176", "Anritsu MS2661B", "R&S RTM-2000", "Keysight MXR"}
                Sys.TesterModel = Model : Sys.Write()
                StartMeasuring(New FormMain).Dispose()
            Next
        Finally
            Sys.TesterModel = Shipped : Sys.Write()
        End Try
    End Sub

    ''' <summary>The exception of a failed start is logged, also one that Mono gives no TargetSite.</summary>
    <Fact>
    Public Sub AFailedStartIsLogged()
        Assert.Null(Record.Exception(Sub() Plugin.Logging.LogError(New OverflowException())))
    End Sub

    ''' <summary>
    ''' Non-live, the arrow keys move the probe and S is the trigger.
    ''' </summary>
    <Fact>
    Public Sub KeysMoveTheDummyProbeAndSTriggers()
        Dim Keyboard As IMessageFilter = DummyManipulator.Singleton()
        Dim Press = Sub(Key As Keys, Msg As Integer) Keyboard.PreFilterMessage(Message.Create(IntPtr.Zero, Msg, New IntPtr(Key), IntPtr.Zero))
        Dim Pos As New Position(0, 0, 0)
        DummyManipulator.Singleton().Open(Pos)
        Press(Keys.Right, &H100) : Press(Keys.S, &H100)
        Thread.Sleep(50)
        Assert.True(DummyManipulator.GetTriggerState())
        Press(Keys.Right, &H101) : Press(Keys.S, &H101)
        DummyManipulator.Singleton().Close()
        Assert.False(DummyManipulator.GetTriggerState())
        Assert.True(Pos.Xmm > 0)
    End Sub
End Class
