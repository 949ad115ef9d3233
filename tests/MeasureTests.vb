Imports System.Configuration
Imports System.Text.RegularExpressions

''' <summary>
''' Measuring from the main window, non-live: the analyser's traces come from DummyData, the probe
''' is the DummyManipulator (placed at a cell centre as a click on the test map places it) and the
''' trigger is the S key. The measuring loop runs inside the button's handler, so a timer feeds
''' the probe, the trigger and the answers to the dialogs while it runs.
''' </summary>
Public Class MeasureTests
    Implements IDisposable
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Private Main As FormMain
    ' The settings a run reads, kept to be put back: the test measures with the shipped ones.
    Private ReadOnly Settings As New Dictionary(Of String, String)
    Private ReadOnly Folders As New List(Of String)

    Private Function MainMember(Name As String) As Object
        Dim F = GetType(FormMain).GetField(Name, Flags)
        Return If(F IsNot Nothing, F.GetValue(Main), GetType(FormMain).GetProperty(Name, Flags).GetValue(Main))
    End Function

    Public Sub New()
        Directory.CreateDirectory(ApplicationInfo.SystemFolder)
        For Each N In {"SystemInfo.cnf", "ApplicationInfo.cnf", ConditionInfo.LastCondFileName}
            Dim F = Path.Combine(ApplicationInfo.SystemFolder, N)
            Settings(F) = If(File.Exists(F), File.ReadAllText(F), Nothing)
            File.Copy(Path.Combine(ApplicationInfo.ExecFolder, "System", N), F, True)
        Next
        Open()
    End Sub

    Private Sub Open()
        Main = StartMeasuring(New FormMain)
        Dim R As New FormResult With {.TopLevel = False, .FormBorderStyle = FormBorderStyle.None, .Dock = DockStyle.Fill, .AppInfo = MainMember("AppInfo")}
        MainMember("TabPageResult").Controls.Add(R) : R.Visible = True
        GetType(FormMain).GetField("FormR", Flags).SetValue(Main, R)
        If Not CType(MainMember("AppInfo"), ApplicationInfo).LiveStereoCamera Then DummyManipulator.Singleton.Open(New Position(0, 0.001, 0))
        ' A small area: 3 x 2 cells of 100 mm on the X-Z plane, one plane high.
        MainMember("NumericCondStep").Value = 100 : MainMember("NumericCondHeightUpper").Value = 100 : MainMember("NumericCondHeightLower").Value = 0
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DummyManipulator.Singleton.Close()
        Main.Dispose()
        For Each F In Folders
            If Directory.Exists(F) Then Directory.Delete(F, True)
        Next
        For Each F In Settings.Keys
            If Settings(F) IsNot Nothing Then File.WriteAllText(F, Settings(F))
        Next
    End Sub

    Private Shared Sub Key(K As Keys, Down As Boolean)
        CType(DummyManipulator.Singleton, IMessageFilter).PreFilterMessage(Message.Create(IntPtr.Zero, If(Down, &H100, &H101), New IntPtr(K), IntPtr.Zero))
    End Sub

    ''' <summary>Clicks the button named Text on the dialog that is open (a message box or FormDataName).</summary>
    Private Shared Function Answer(Text As String, Optional Name As String = Nothing) As Boolean
        For Each F As Form In Application.OpenForms
            If Not F.Modal Then Continue For
            Dim Box = F.Controls.OfType(Of TextBox).FirstOrDefault
            If Name IsNot Nothing AndAlso Box IsNot Nothing Then Box.Text = Name
            Dim B = F.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text.Replace("&", "") = Text)
            If B IsNot Nothing Then B.PerformClick() : Return True
        Next
        Return False
    End Function

    ''' <summary>Runs the steps in turn from a timer: each waits for its condition, then acts.</summary>
    Private Sub Script(ParamArray Steps() As Func(Of Boolean))
        Dim i = 0, Busy = False, Watch = Stopwatch.StartNew
        Dim T As New Timer With {.Interval = 30}
        AddHandler T.Tick, Sub()
                               If Busy Then Return
                               Busy = True
                               If i < Steps.Length AndAlso Steps(i)() Then i += 1
                               If i = Steps.Length Then T.Stop()
                               ' A run that hangs is aborted, whatever it asks, so that the test fails instead of waiting forever.
                               If Watch.Elapsed.TotalSeconds > 60 Then
                                   If MainMember("ButtonAbort").Enabled Then MainMember("ButtonAbort").PerformClick()
                                   If Not (Answer("Yes") OrElse Answer("OK") OrElse MainMember("IsMeasure")) Then T.Stop()
                               End If
                               Busy = False
                           End Sub
        T.Start()
    End Sub

    ''' <summary>Steps that measure one point at the centre of cell (X, Z) with the S key held, then release S.</summary>
    Private Function MeasurePoint(X As Integer, Z As Integer) As Func(Of Boolean)()
        Dim Data As AreaData = MainMember("MeasData")
        Return {Function()
                    If Not MainMember("ButtonAbort").Enabled Then Return False
                    DummyManipulator.Singleton.DbgPosSet(X * 100 + 50, 0.001, Z * 100 + 50) : Key(Keys.S, True) : Return True
                End Function,
                Function()
                    If Data(X, 0, Z) Is Nothing Then Return False
                    Key(Keys.S, False) : Return True
                End Function}
    End Function

    Private Function AbortSteps() As Func(Of Boolean)()
        Return {Function()
                    MainMember("ButtonAbort").PerformClick() : Return True
                End Function, Function() Answer("Yes")}
    End Function

    ''' <summary>Measures the points given as (X, Z) cells, from Start or Restart, and aborts.</summary>
    Private Function Measure(Start As Object, ParamArray Cells() As Integer) As String
        Dim Steps As New List(Of Func(Of Boolean))
        For c = 0 To Cells.Length - 1 Step 2
            Steps.AddRange(MeasurePoint(Cells(c), Cells(c + 1)))
        Next
        Steps.AddRange(AbortSteps())
        Script(Steps.ToArray)
        Start.PerformClick()
        Dim Folder As String = MainMember("PathOfTempData")
        Folders.Add(Folder)
        Return Folder
    End Function

    ''' <summary>Peak per point as Result.csv lists them: "X,Y,Z" rounded to mm -> peak.</summary>
    Private Shared Function Peaks(Folder As String) As Dictionary(Of String, Double)
        Dim Rows = File.ReadAllLines(Path.Combine(Folder, "Result.csv")).SkipWhile(Function(l) l <> "[Data]").Skip(2).Where(Function(l) l <> "")
        Return Rows.Select(Function(l) l.Split(","c)).ToDictionary(Function(f) $"{Math.Round(CDbl(f(1)))},{Math.Round(CDbl(f(3)))}", Function(f) CDbl(f(5)))
    End Function

    <Fact>
    Public Sub StartMeasuresTheTriggeredPointsAndDrawsThem()
        Dim Folder = Measure(MainMember("MenuTestStart"), 0, 0, 2, 1)
        For Each F In {"ConditionInfo.csv", "TagInfo.csv", "Result.csv", "DataLog.csv", "AllTrace.csv", "TestTime.csv", "TimeFirst.xml",
                       "X0000Y0000Z0000.csv", "X0002Y0000Z0001.csv", "System\Cal.csv", "System\SystemInfo.cnf", "System\BackgroundImage.jpg"}
            Assert.True(File.Exists(Path.Combine(Folder, F)), F)
        Next
        ' Result.csv holds each point's position and the peak of the trace taken there.
        Dim P = Peaks(Folder)
        Assert.Equal(2, P.Count)
        Dim Trace0 = File.ReadAllLines(Path.Combine(Folder, "X0000Y0000Z0000.csv")).Select(Function(l) CDbl(l)).ToArray
        Assert.Equal(401, Trace0.Length)
        Assert.Equal(Trace0.Max, P("50,50"), 3)
        Assert.True(P.ContainsKey("250,150"))
        ' DataLog.csv: [Data], then a line per stored trace (a cell swept again while S is still held adds a line of the same position).
        Dim Log = File.ReadAllLines(Path.Combine(Folder, "DataLog.csv"))
        Assert.Equal("[Data]", Log(0))
        Assert.Equal(2, Log.Skip(1).Distinct.Count)
        ' The test map shows the measured cells in the colours of the scale (the higher peak nearer red, the lower nearer blue) and the others empty.
        Dim Map As Drawing.Bitmap = CType(MainMember("PictureTestNoise"), PictureBox).Image
        Dim R As Drawing.Rectangle = MainMember("PictTestNoise").NoiseMapRect
        Dim Cell = Function(X As Integer, Z As Integer) Map.GetPixel(CInt(R.Left + (X + 0.5) * R.Width / 3), CInt(R.Bottom - (Z + 0.5) * R.Height / 2))
        Dim Hi = If(P("50,50") > P("250,150"), Cell(0, 0), Cell(2, 1)), Lo = If(P("50,50") > P("250,150"), Cell(2, 1), Cell(0, 0))
        ' (Two DummyData traces can share a peak: then the scale has no span.)
        If P("50,50") <> P("250,150") Then Assert.True(Hi.GetSaturation > 0.3 AndAlso Lo.GetSaturation > 0.3 AndAlso Hi.GetHue < Lo.GetHue, $"{Hi} {Lo}")
        Assert.Equal(Drawing.Color.White.ToArgb, Cell(1, 0).ToArgb)
        Assert.True(MainMember("ButtonSave").Enabled AndAlso MainMember("ButtonRestart").Enabled)
    End Sub

    <Fact>
    Public Sub AbortedRunRestartsInItsFolder()
        Dim Folder = Measure(MainMember("ButtonStart"), 0, 0)
        Assert.False(File.Exists(Path.Combine(Folder, "X0001Y0000Z0001.csv")))
        Assert.Equal(Folder, Measure(MainMember("ButtonRestart"), 1, 1))
        Assert.Equal({"50,50", "150,150"}, Peaks(Folder).Keys.OrderBy(Function(k) k.Length))
        Assert.Equal(2, File.ReadAllLines(Path.Combine(Folder, "DataLog.csv")).Count(Function(l) l.Contains("[Data]")))
    End Sub

    <Fact>
    Public Sub RestartDataOpensAfterTheProgramStartsAgain()
        Dim Folder = Measure(MainMember("ButtonStart"), 0, 0)
        Dim Peak = Peaks(Folder)("50,50")
        ' A run cut off before its end leaves DataLog.csv and the point files only.
        File.Delete(Path.Combine(Folder, "Result.csv")) : File.Delete(Path.Combine(Folder, "AllTrace.csv"))
        Main.Dispose()
        Open()
        Dim Choose As Func(Of Boolean) = Function()
                                             For Each F As Form In Application.OpenForms
                                                 Dim Tree = F.Controls.OfType(Of TreeView).FirstOrDefault
                                                 If Tree IsNot Nothing Then Tree.GetType.GetProperty("SelectedPath", Flags).SetValue(Tree, Folder)
                                             Next
                                             Return Answer("OK")
                                         End Function
        ' Data of another tester model is refused, and the calibration stays as it was.
        Dim SysFile = Path.Combine(Folder, "System", "SystemInfo.cnf"), CalFile = Path.Combine(Folder, "System", "Cal.csv")
        Dim SysText = File.ReadAllText(SysFile), CalText = File.ReadAllText(CalFile), Ttp As String = MainMember("CalInfo").TTPFilePath
        File.WriteAllText(SysFile, Regex.Replace(SysText, "^TesterModel, [^,]*", "TesterModel, Anritsu MS2830A", RegexOptions.Multiline))
        File.WriteAllText(CalFile, CalText.Replace("TTPFilePath, ", "TTPFilePath, Other"))
        Script(Choose, Choose)
        MainMember("MenuOpenRestartData").PerformClick()
        Assert.Equal(Ttp, MainMember("CalInfo").TTPFilePath)
        File.WriteAllText(SysFile, SysText) : File.WriteAllText(CalFile, CalText)
        Script(Choose)
        MainMember("MenuOpenRestartData").PerformClick()
        Assert.Equal(Peak, CType(MainMember("MeasData"), AreaData).GetTrace(0, 0, 0).ListTrace.Max, 3)
        Assert.True(MainMember("ButtonRestart").Enabled AndAlso Not MainMember("ButtonStart").Enabled)
        Assert.Equal(Folder.Replace("\", "/"), Measure(MainMember("ButtonRestart"), 2, 0))
        Assert.Equal(2, Peaks(Folder).Count)
    End Sub

    <Fact>
    Public Sub SaveMovesTheRunToTheNamedDataFolder()
        Dim Temp = Measure(MainMember("ButtonStart"), 1, 0)
        Dim Peak = Peaks(Temp)("150,50")
        Dim Saved = Path.Combine(CType(MainMember("SysInfo"), SystemInfo).FolderData, "R3132", "MeasureTests")
        Folders.Add(Saved)
        Script(Function() Answer("OK", "MeasureTests"))
        MainMember("ButtonSave").PerformClick()
        Assert.False(Directory.Exists(Temp))
        For Each F In {"ConditionInfo.csv", "Result.csv", "DataLog.csv", "AllTrace.csv", "TestTime.csv", "System/Cal.csv"}
            Assert.True(File.Exists(Path.Combine(Saved, F)), F)
        Next
        ' The points stay in AllTrace.csv; their own files go.
        Assert.False(File.Exists(Path.Combine(Saved, "X0001Y0000Z0000.csv")))
        Assert.Equal(Peak, Peaks(Saved)("150,50"))
        Assert.Equal(Peak, File.ReadAllLines(Path.Combine(Saved, "AllTrace.csv"))(0).Split(","c).Skip(9).Max(Function(v) CDbl(v)), 3)
        Assert.False(MainMember("ButtonSave").Enabled)
    End Sub

    ''' <summary>
    ''' Live: the analyser (the R3132; the RF001 receiver, with the 11 points of its default span and RBW), the
    ''' tracker and the DIO are their stand-ins; the tracker's probe sweeps over cell (0, 0).
    ''' </summary>
    <Fact>
    Public Sub LiveRunMeasuresTheAnalyserWhereTheTrackerIs()
        For Each Round In {("Advantest R3132", 501), ("RFNet RF001", 11), ("R&S RTM-2000", 1001)}
            Dim Sim As New StandIn("--points " & Round.Item2)
            Dim Devices = {Tracker.Start(ConfigurationManager.AppSettings("StereoCameraAddress")), UsbIo.Start(ConfigurationManager.AppSettings("DioAddress"))}
            Try
                Dim Sys = Path.Combine(ApplicationInfo.SystemFolder, "SystemInfo.cnf"), App = Path.Combine(ApplicationInfo.SystemFolder, "ApplicationInfo.cnf")
                File.WriteAllText(Sys, Regex.Replace(Regex.Replace(File.ReadAllText(Sys), "::\d+::", "::" & Sim.Port & "::"), "^TesterModel, [^,]*", "TesterModel, " & Round.Item1, RegexOptions.Multiline))
                File.WriteAllText(App, Regex.Replace(File.ReadAllText(App), "^(SA|DIO|StereoCamera|ExecuteWithInitSa), False", "$1, True", RegexOptions.Multiline))
                Main.Dispose() : Open()
                Dim Data As AreaData = MainMember("MeasData")
                Dim Started As Func(Of Boolean) = Function() MainMember("ButtonAbort").Enabled, Measured As Func(Of Boolean) = Function() Data(0, 0, 0) IsNot Nothing
                Me.Script({Started, Measured}.Concat(AbortSteps()).ToArray)
                UsbIo.Trigger = True
                MainMember("ButtonStart").PerformClick()
                Dim Folder As String = MainMember("PathOfTempData")
                Folders.Add(Folder)
                Dim Trace = File.ReadAllLines(Path.Combine(Folder, "X0000Y0000Z0000.csv")).Select(Function(l) CDbl(l)).ToArray
                Assert.Equal(Round.Item2, Trace.Length)
                Dim Row = File.ReadAllLines(Path.Combine(Folder, "Result.csv")).Last(Function(l) l <> "").Split(","c)
                Assert.True(CDbl(Row(1)) >= 0 AndAlso CDbl(Row(1)) < 100 AndAlso CDbl(Row(3)) >= 0 AndAlso CDbl(Row(3)) < 100, String.Join(",", Row))
                Assert.Equal(Trace.Max, CDbl(Row(5)), 3)
            Finally
                UsbIo.Trigger = False
                CType(MainMember("PlugSa"), PluginSa).Close() ' as the program's exit closes it
                For Each D In Devices : D.Stop() : Next
                Sim.Dispose()
            End Try
        Next
    End Sub
End Class
