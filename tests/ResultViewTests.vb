''' <summary>
''' The result views, opened as the program opens them, on a data folder written the way a
''' non-live measurement writes it (FormMain.Execute2: the grid, one DummyData trace per point,
''' then Result.csv, AllTrace.csv and System\).
''' </summary>
Public Class ResultViewTests
    ''' <summary>
    ''' Instance members of any visibility, so the tests can read a form's private controls and
    ''' fields and call its handlers; static members are not included and are fetched separately
    ''' with their own flags.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    ''' <summary>
    ''' Data folders already built in this run, keyed by the model passed to MeasuredFolder, so each
    ''' model's measurement is written once and then shared by every test that opens it.
    ''' </summary>
    Private Shared ReadOnly Folders As New Dictionary(Of String, String)

    ''' <summary>
    ''' Looks for a field and then a property of that name on the object's runtime type, then on
    ''' each base type in turn. This is needed because private members declared on a base class are
    ''' not returned for the derived type. A name found nowhere ends in an exception once the chain
    ''' passes Object.
    ''' </summary>
    Private Shared Function Member(Obj As Object, Name As String) As Object
        Dim T As Type = Obj.GetType()
        Do
            Dim F = T.GetField(Name, Flags)
            If F IsNot Nothing Then Return F.GetValue(Obj)
            Dim P = T.GetProperty(Name, Flags)
            If P IsNot Nothing Then Return P.GetValue(Obj)
            T = T.BaseType
        Loop
    End Function

    ''' <summary>
    ''' Looks up the method by name alone on the runtime type, so the named method must not be
    ''' overloaded. Arguments are passed in order, with no conversion beyond what reflection does.
    ''' </summary>
    Private Shared Function Invoke(Obj As Object, Name As String, ParamArray Args() As Object) As Object
        Return Obj.GetType().GetMethod(Name, Flags).Invoke(Obj, Args)
    End Function

    ''' <summary>The measurement's data folder: measuring mode, non-live analyser, the shipped last condition's grid.</summary>
    Private Shared Function MeasuredFolder(Optional Model As String = "") As String
        ' A cached folder is returned as it stands, so tests using the same model read the same
        ' files and must not depend on changes another test makes to them.
        If Folders.ContainsKey(Model) Then Return Folders(Model)
        ' M stays referenced after Dispose because the tester branch below calls its private
        ' Ts_Get_DbgData.
        Dim M As New FormMain : M.Dispose() ' its constructor puts the System folder in place
        Dim Sys As New SystemInfo, Cal As New CalibrationInfo, Cond As New ConditionInfo, Sa As New PluginSa
        ' Each Read returns 0 on success. The system, calibration and condition files must be
        ' readable before a grid can be built.
        Assert.Equal(0, Sys.Read())
        If Model <> "" Then Sys.TesterModel = Model
        Assert.Equal(0, Cal.Read())
        Assert.Equal(0, Cond.Read(Path.Combine(ApplicationInfo.ExecSystemFolder, ConditionInfo.LastCondFileName))) ' the shipped one
        ' With a 100 mm step and a 200 mm upper height the grid has two Y planes. The 1 to 401 MHz
        ' span over 401 points gives one point per MHz: (401000000 - 1000000) / (401 - 1) =
        ' 1000000 Hz.
        Cond.Area.MoveStep = 100
        Cond.SaParam.FreqStartHz = 1000000.0 : Cond.SaParam.FreqStopHz = 401000000.0
        Cond.Area.HeightUpper = 200 : Cond.Area.StopPos.Ymm = 200 ' two planes, as GetArea makes them
        Cond.SaParam.TracePoints = 401 ' non-live, as MeasPreProcess sets it
        ' Only a model name containing "7904A" takes the field-tester path. That path never opens
        ' the analyser and fills every point from debug data instead of a sweep.
        Dim Tester As Boolean = Model.Contains("7904A") ' the field tester's debug data, as Execute2 takes it non-live
        If Not Tester Then
            ' Opens non-live, at the system file's resource, either the configured model or the
            ' one passed in. A non-zero return fails the test before any folder is written.
            Assert.Equal(0, Sa.Open(Sys.TesterModel, Sys.VisaResourceSa, False, Plugin.Logging.Level.Silent))
            Cond.SaParam.SaModelName = Sa.ModelName ' as Execute2 sets it, with the model's own parameters
            If Sa.DefParam IsNot Nothing Then Cond.SaParam.SetDefparam(Sa.DefParam, True)
        End If
        Dim Data As New AreaData
        Dim CX As Integer = Cond.Area.CountX, CY As Integer = Cond.Area.CountY, CZ As Integer = Cond.Area.CountZ
        Data.Allocate(CX, CY, CZ)
        Data.SetCondInfo(Cond)
        Data.SetCalInfo(Cal)
        ' The device type is set before any point is stored, so each point is stored as tester
        ' data or as an analyser trace to match it.
        Data.DevType = If(Tester, DeviceInfo.DeviceTypeIndex.Ts, DeviceInfo.DeviceTypeIndex.Sa)
        ' Only the EHP-50F gets a trace master, and it carries the same SaParam as the condition,
        ' so its result view is built from that window.
        If Model = "Narda EHP-50F" Then Data.TraceMaster = New TraceWindowNardaEHP50F(New TableLayoutPanel) With {.SaParam = Cond.SaParam} ' the measuring trace window, as InitForm makes it
        ' One folder per model, with spaces removed from the name. It is deleted first so files
        ' from an earlier run cannot mix with the new ones.
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "ResultViewTests" & Model.Replace(" ", ""))
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Directory.CreateDirectory(Path.Combine(Folder, "System"))
        Cond.Tag.Model = "DUT-1"
        Cond.Write(Path.Combine(Folder, "ConditionInfo.csv"), False)
        Cond.Tag.Write(Path.Combine(Folder, "TagInfo.csv"), False)
        ' Pointing Sys.Path at the data folder makes Write put the system file in the folder's
        ' System subfolder rather than in the program's own.
        Sys.Path = Path.Combine(Folder, "System")
        Sys.Write()
        For x = 0 To CX - 1
            For y = 0 To CY - 1
                For z = 0 To CZ - 1
                    ' Each point sits at its cell centre: x * 100 + 50. Cell (2, 1, 1) lies at
                    ' (250, 150, 150) mm, which the three-cuts test reads back from the position
                    ' label.
                    Dim Pos As New Position(x * 100 + 50, y * 100 + 50, z * 100 + 50), File As String = Path.Combine(Folder, Data.CreateFileName(x, y, z))
                    If Tester Then
                        ' A new NrdData is built for every point from the form's debug text, so
                        ' all points hold the same data.
                        Dim Nrd As New NrdData(CType(Invoke(M, "Ts_Get_DbgData"), System.Text.StringBuilder))
                        Data.SetTraceNrd(x, y, z, Pos, Nrd)
                        Nrd.Write(File, True)
                    Else
                        Dim Trace() As Double = Nothing
                        ' Every point takes trace 0 from the same non-live analyser. A non-zero
                        ' return stops the build.
                        Assert.Equal(0, Sa.GetTrace(Trace, 0))
                        Data.SetData(x, y, z, Pos, Trace)
                        Data.SetDirect(x, y, z, New Direction(0, 0, 0))
                        ' Each point is written to its own file, named by CreateFileName, before
                        ' the summary files below are made from the filled grid.
                        Data(x, y, z).Write(File, True)
                    End If
                Next
            Next
        Next
        ' Result.csv and AllTrace.csv are written only after every point is in place.
        Assert.Equal(0, Data.WriteResult(Folder))
        Data.WriteAllTracesData(Folder)
        ' The folder is cached only after all the writes above succeeded. A failed build leaves no
        ' entry, so the next call starts again.
        Folders(Model) = Folder
        Return Folder
    End Function

    ''' <summary>A main window in viewer mode with the measured folder opened (MenuFileOpenData's path).</summary>
    Private Shared Function Opened(Optional Model As String = "") As FormMain
        ' The folder is built, or taken from the cache, before the window exists.
        Dim Dir As String = MeasuredFolder(Model)
        Dim Main As New FormMain
        FormMain.MyInstance = Main ' the program's one main window; the tests make several
        ' The window is shown before the folder is loaded. DoEvents then lets pending messages run
        ' before the test reads the views.
        Main.Show()
        Invoke(Main, "LoadDispTestData", Dir)
        Application.DoEvents()
        Return Main
    End Function

    ''' <summary>The main window in measuring mode, as Load starts it (the runner's process name would make Load choose the viewer).</summary>
    Private Shared Function Measuring(Optional Model As String = "") As FormMain
        Dim Main As New FormMain, Sys As New SystemInfo
        FormMain.MyInstance = Main
        Sys.Read()
        Dim Shipped As String = Sys.TesterModel ' the system configuration's model, put back once InitForm has read it
        ' In a single-line If both statements follow Then, so the system file is rewritten only
        ' when a model is given.
        If Model <> "" Then Sys.TesterModel = Model : Sys.Write()
        StartMeasuring(Main)
        ' The saved model is always written back, so later tests and starts see the configured
        ' model.
        Sys.TesterModel = Shipped : Sys.Write()
        ' IsLoaded is private and static members are excluded from Flags, so the field is read
        ' with its own flags.
        GetType(FormMain).GetField("IsLoaded", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Main, True) ' as Load ends
        Return Main
    End Function

    ''' <summary>Exit, leaving the shipped last condition for the next start.</summary>
    Private Shared Sub Leave(Main As FormMain)
        Main.Close()
        ' Deletes the last condition from the working System folder, not from ExecSystemFolder,
        ' where the shipped copy that MeasuredFolder reads is kept.
        File.Delete(Path.Combine(ApplicationInfo.SystemFolder, ConditionInfo.LastCondFileName))
    End Sub

    ''' <summary>The strongest level, of plane Y or (Y = -1) of all planes.</summary>
    Private Shared Function Strongest(Data As AreaData, Optional Y As Integer = -1) As Double
        ' Starts at Double.MinValue and skips points that are Nothing, such as deleted ones. A
        ' grid with no points left returns Double.MinValue.
        Dim Level As Double = Double.MinValue
        For x = 0 To Data.CountX - 1
            For yy = 0 To Data.CountY - 1
                For z = 0 To Data.CountZ - 1
                    ' Y < 0 takes every plane; otherwise only plane yy = Y counts.
                    If (Y < 0 OrElse yy = Y) AndAlso Data(x, yy, z) IsNot Nothing Then Level = Math.Max(Level, Data(x, yy, z).ListTrace.Max)
                Next
            Next
        Next
        Return Level
    End Function

    Private Shared Function LevelShown(R As FormResult) As Double
        Dim P = Shown(R)
        ' Fails if the point shown has been deleted, since its entry is then Nothing.
        Return R.Rd(P(0), P(1), P(2)).ListTrace.Max
    End Function

    Private Shared Function Shown(R As FormResult) As Integer()
        ' Member returns Object, and each value is converted to Integer to build the array.
        Return {Member(R, "IndexX"), Member(R, "IndexY"), Member(R, "IndexZ")}
    End Function

    Private Shared Function Text(Obj As Object, Name As String) As String
        ' The member must be a Control; the cast fails otherwise.
        Return CType(Member(Obj, Name), Control).Text
    End Function

    ''' <summary>Runs Act and answers the modal window it opens with the button named Answer (or closes it); returns that window.</summary>
    Private Shared Function Answering(Act As Action, Optional Answer As String = "OK", Optional Wait As Integer = 300) As Form
        Dim Dlg As Form = Nothing
        ' A forms timer ticks on the UI thread and so fires only while messages are pumped, which
        ' the modal loop started inside Act does.
        Dim Tm As New Timer With {.Interval = Wait}
        AddHandler Tm.Tick, Sub()
                                ' Takes the first open form that is modal. The timer keeps ticking
                                ' until one appears.
                                Dim F = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(w) w.Modal)
                                If F Is Nothing Then Return
                                ' Stopping on the first hit keeps a later modal window from being
                                ' answered too.
                                Tm.Stop() : Dlg = F
                                Dim B = F.Controls.OfType(Of Button)().FirstOrDefault(Function(c) c.Text = Answer)
                                ' A window with no button whose text equals Answer is closed
                                ' instead of clicked.
                                If B Is Nothing Then F.Close() Else B.PerformClick()
                            End Sub
        ' If Act opens no modal window, Dlg stays Nothing and the timer is disposed unfired.
        Tm.Start() : Act() : Tm.Dispose()
        Return Dlg
    End Function

    <Fact>
    Public Sub OpensOnThePlanesStrongestPointWithItsLevelTraceAndScale()
        Dim Main = Opened(), R As FormResult = Member(Main, "FormR"), Data = R.Rd
        Dim P = Shown(R), Tr = Data(P(0), P(1), P(2)).ListTrace
        ' The shown point must be the strongest both of its own plane and of the whole grid.
        Assert.Equal(Strongest(Data, P(1)), Tr.Max)
        Assert.Equal(Strongest(Data), Tr.Max)
        ' Two decimals followed by "dBm" and a trailing space, as the label is written.
        Assert.Equal(Tr.Max.ToString("0.00") & "dBm ", Text(R, "LabelResLevel"))
        Assert.Equal(Tr.ToArray(), CType(Member(R, "TraceResult"), ITraceWindow).TraceData)
        Dim Grad As GradientBar = Member(R, "GradientRes")
        Assert.InRange(Grad.StopValue - Strongest(Data), -5, 5) ' the top label is the maximum rounded
        ' a rejection range over the upper half that leaves the last point alone: the rest is still drawn
        Dim Prm = CType(Member(R, "TraceResult"), ITraceWindow).SaParam, Stp As Double = (Prm.FreqStopHz - Prm.FreqStartHz) / (Prm.TracePoints - 1)
        ' The range runs from the middle of the span up to half a step below the stop frequency,
        ' so the last point lies outside it.
        Dim Rti As New RejectTraceInfo With {.RjRngArray = {New RejectTraceInfo.RejectRng With {.Valid = True, .StartFreq = (Prm.FreqStartHz + Prm.FreqStopHz) / 2, .StopFreq = Prm.FreqStopHz - Stp / 2}}}
        R.SetRejectInfo(Rti)
        Dim Drawn As Bitmap = CType(Member(Member(R, "TraceResult"), "PictureTrace"), PictureBox).Image
        Assert.NotNull(Drawn)
        ' The redrawn image must still contain at least one yellow pixel.
        Assert.Contains(Color.Yellow.ToArgb, From x In Enumerable.Range(0, Drawn.Width) From y In Enumerable.Range(0, Drawn.Height) Select Drawn.GetPixel(x, y).ToArgb)
        Leave(Main)
    End Sub

    <Fact>
    Public Sub ConditionViewShowsTheSavedConditions()
        Dim Main = Opened(), R As FormResult = Member(Main, "FormR")
        ' The view is modal. Answering clicks OK and then returns the closed window, whose
        ' controls are still read below.
        Dim View = Answering(Sub() CType(Member(R, "ButtonCondition"), Button).PerformClick())
        Assert.IsType(Of FormConditionView)(View)
        Assert.Equal(100D, CType(Member(View, "NumericCondStep"), NumericUpDown).Value)
        Assert.Equal(200D, CType(Member(View, "NumericCondHeightUpper"), NumericUpDown).Value)
        ' The first child of Panel1 is taken as the analyser parameter panel that holds the
        ' frequency boxes.
        Dim Sa As Control = CType(Member(View, "Panel1"), Control).Controls(0)
        Assert.Equal("1 MHz", Text(Sa, "NumericTextFreqStart") & " " & Text(Sa, "ComboFreqStartUnit"))
        Assert.Equal("401 MHz", Text(Sa, "NumericTextFreqStop") & " " & Text(Sa, "ComboFreqStopUnit"))
        Leave(Main)
    End Sub

    <Fact>
    Public Sub ExtendedMapDrawsTheFlatMap()
        Dim Main = Opened(), R As FormResult = Member(Main, "FormR")
        CType(Member(R, "cmenuExtendMap2"), ToolStripMenuItem).PerformClick()
        Dim Ext As FormExtendMap = Member(R, "ExtMap")
        Assert.True(Ext.Visible)
        Assert.NotNull(Ext.BackgroundImage)
        ' Double-click shows the grid alone, fitted to the window: cells just under 41 px wide
        ' are cut to 40, so the grid stays inside.
        Ext.ClientSize = New Size(R.Rd.CountX * 41 - 1, R.Rd.CountZ * 60)
        Invoke(Ext, "FormExtendMap_DoubleClick", Ext, EventArgs.Empty)
        Assert.True(Ext.BackgroundImage.Width <= Ext.ClientSize.Width)
        Ext.Close()
        Leave(Main)
    End Sub

    <Fact>
    Public Sub ThreeCutsAndDepthIndicatorChooseThePointShown()
        Dim Main = Opened(), R As FormResult = Member(Main, "FormR"), Data = R.Rd
        ' Index 1 of the display-type list is the entry under which the three cuts are used below.
        CType(Member(R, "ComboDispType"), ComboBox).SelectedIndex = 1
        Dim Cuts As Ctl3Cuts = Member(R, "Ctl3")
        Cuts.SetArea(2, 1, 1)
        Assert.Equal({2, 1, 1}, Shown(R))
        Assert.Equal("X：250, Y：150, Z：150mm", Text(R, "LabelResPos"))
        Assert.Equal(Data(2, 1, 1).ListTrace.Max.ToString("0.00") & "dBm ", Text(R, "LabelResLevel"))
        Dim Depth As CtlDepthIndicator = Member(R, "CtlDepth"), Pic As Control = Member(Depth, "PictureBoxDepth")
        Dim Chart As Rectangle = Invoke(Depth, "GetDisplayedBitmapRect") ' the lowest plane is at the chart's foot
        ' A click two pixels above the chart's foot selects plane 0 and leaves X and Z as they
        ' were.
        Invoke(Depth, "PictureBoxDepth_MouseClick", Pic, New MouseEventArgs(MouseButtons.Left, 1, Chart.X + 2, Chart.Bottom - 2, 0))
        Assert.Equal({2, 0, 1}, Shown(R))
        ' The top row selects plane 1, the higher of the grid's two planes.
        Invoke(Depth, "PictureBoxDepth_MouseClick", Pic, New MouseEventArgs(MouseButtons.Left, 1, Chart.X + 2, Chart.Top, 0)) ' the top row is the highest plane
        Assert.Equal({2, 1, 1}, Shown(R))
        Dim XZ As Control = Member(Cuts, "PictureBoxXZ") ' a drag that leaves the section past its bottom-left corner stays on the corner cell
        ' A drag with the left button to x = -5 and 5 px below the section lands on cell X = 0, Z
        ' = 0 while Y stays 1.
        Invoke(Cuts, "PictureBoxXZ_MouseMove", XZ, New MouseEventArgs(MouseButtons.Left, 0, -5, XZ.ClientSize.Height + 5, 0))
        Assert.Equal({0, 1, 0}, Shown(R))
        Leave(Main)
    End Sub

    <Fact>
    Public Sub WorstListShowsTheMaximumOfAllTraces()
        Dim Main = Opened(), R As FormResult = Member(Main, "FormR"), Data = R.Rd
        CType(Member(R, "cmenuShowWorst"), ToolStripMenuItem).PerformClick()
        Dim Worst As Form = Member(R, "Worst")
        Dim Trace() As Double = CType(Member(Worst, "traceControl"), ITraceWindow).TraceData
        ' Checks every 50th point (0, 50, ..., 400), each against the maximum over all stored
        ' traces at that index.
        For i = 0 To Trace.Length - 1 Step 50
            Assert.Equal(Data.ArrayTraceData.Cast(Of TraceData)().Max(Function(t) t.ListTrace(i)), Trace(i))
        Next
        Worst.Close()
        Leave(Main)
    End Sub

    <Fact>
    Public Sub MoveToMaximumAndDeleteThePoint()
        Dim Main = Opened(), R As FormResult = Member(Main, "FormR"), Data = R.Rd
        CType(Member(R, "cMenuMoveToMaxPtAllPlane"), ToolStripMenuItem).PerformClick()
        Dim P = Shown(R)
        Assert.Equal(Strongest(Data), LevelShown(R))
        ' The delete confirmation is answered OK, after which the point's entry is Nothing.
        Answering(Sub() CType(Member(R, "cmenuDeleteHere"), ToolStripMenuItem).PerformClick())
        Assert.Null(Data(P(0), P(1), P(2)))
        ' Strongest skips Nothing, so the new maximum must be the strongest remaining point.
        CType(Member(R, "cMenuMoveToMaxPtAllPlane"), ToolStripMenuItem).PerformClick()
        Assert.Equal(Strongest(Data), LevelShown(R))
        ' a save that fails says so and keeps the deletion to be saved
        Dim Saved As Integer
        ' GetTempFileName creates a file, so a folder beneath it cannot be made. The error message
        ' is answered by Answering.
        Answering(Sub() Saved = R.SaveAs(Path.Combine(Path.GetTempFileName(), "Folder"))) ' a folder inside a file
        ' The failed save must return non-zero and leave flgDeleteDone set.
        Assert.True(Saved <> 0 AndAlso CBool(Member(R, "flgDeleteDone")))
        Leave(Main)
    End Sub

    <Fact>
    Public Sub UnitAndGradientScaleConvertAndFix()
        Dim Main = Opened(), R As FormResult = Member(Main, "FormR"), Data = R.Rd
        Dim Level As Double = Data(Shown(R)(0), Shown(R)(1), Shown(R)(2)).ListTrace.Max
        Dim Hi As Double = CDbl(Text(R, "TextResGradHi"))
        ' Val reads the leading number off the label. Both checks compare to one decimal place,
        ' with dBuV about dBm + 107.
        CType(Member(R, "ComboResUnit"), ComboBox).SelectedItem = "dBuV"
        Assert.Equal(Level + 107, Val(Text(R, "LabelResLevel")), 1)
        Assert.Equal(Hi + 107, CDbl(Text(R, "TextResGradHi")), 1)
        ' Limits are typed in the current unit, dBuV. After Fix the bar holds them in dBm: 20 -
        ' 106.99 = -86.99 and 60 - 106.99 = -46.99.
        CType(Member(R, "TextResGradLo"), Control).Text = "20"
        CType(Member(R, "TextResGradHi"), Control).Text = "60"
        CType(Member(R, "ButtonResFix"), Button).PerformClick()
        Dim Grad As GradientBar = Member(R, "GradientRes")
        Assert.Equal({-86.99, -46.99}, {Math.Round(Grad.StartValue, 2), Math.Round(Grad.StopValue, 2)}) ' dBuV = dBm + 106.99
        Leave(Main)
    End Sub

    <Fact>
    Public Sub ThreeDViewOnlyBehindItsOption()
        Dim Main = Opened(), R As FormResult = Member(Main, "FormR")
        Dim DispType As ComboBox = Member(R, "ComboDispType")
        ' mOptionCheck.OptionValid("3D") is read through reflection. With it false, the display
        ' list keeps two entries.
        Assert.False(GetType(FormMain).Assembly.GetType("WM9500.mOptionCheck").GetProperty("OptionValid").GetValue(Nothing, {"3D"}))
        Assert.Equal(2, DispType.Items.Count)
        Leave(Main)
    End Sub

    <Fact>
    Public Sub MultiMarkerWindowTakesTheShownTrace()
        Dim Main = Opened(), R As FormResult = Member(Main, "FormR")
        Dim Trace() As Double = CType(Member(R, "TraceResult"), ITraceWindow).TraceData
        CType(Member(R, "ButtonDispMaltipleMarkerWindow"), Button).PerformClick()
        ' The marker window is a private static field of TraceWindowSa, so one window is shared by
        ' all trace windows.
        Dim Win As SpectrumAnalyzerInterfaces.MultiMarkerSpectrumWindow = GetType(TraceWindowSa).GetField("multiMarkerWindow", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Assert.True(Win.Visible)
        Dim Markers As SpectrumAnalyzerInterfaces.DisplayMarkerInfoCollection = Nothing
        ' The handler keeps the last marker set raised, which PeakSearch fills.
        AddHandler Win.Graph.MarkerChanged, Sub(s, e) Markers = e.Markers
        Win.Graph.PeakSearch(1, 1)
        ' The marker level uses a space before "dBm", unlike the result label.
        Assert.Equal(Trace.Max.ToString("0.00") & " dBm", Markers(0).Level)
        ' a sweep from 0 Hz on the log scale: the pointer's frequency is read on the linear axis
        Dim Shown As ITraceWindow = Member(R, "TraceResult"), FromZero As New Plugin.Driver.SaParameter
        ' A start of 0 Hz has no logarithm, and switching to the log scale must still give the
        ' same frequency at x = 100.
        FromZero.CopyFrom(Shown.SaParam) : FromZero.FreqStartHz = 0
        Shown.SaParam = FromZero
        Dim Linear As String = Win.Graph.GetXValue(100)
        Win.IsLogScale = True
        Assert.Equal(Linear, Win.Graph.GetXValue(100))
        Win.Dispose()
        Leave(Main)
    End Sub

    <Fact>
    Public Sub SaParameterPanelInitialisesSendsAndReadsBackTheAnalyser()
        ' Sim's port goes into the resource below; Finally disposes it.
        Dim Sim As New StandIn("--points 501")
        Dim Main = Measuring()
        Try
            ' the analyser live, at the stand-in's address
            CType(Member(Main, "AppInfo"), ApplicationInfo).LiveSa = True
            CType(Member(Main, "SysInfo"), SystemInfo).VisaResourceSa = "TCPIP0::127.0.0.1::" & Sim.Port & "::SOCKET"
            Dim Sa As PluginSa = Member(Main, "PlugSa")
            ' Closing first makes Initialize open the analyser again, now live and at the new
            ' address.
            If Sa.IsOpen Then Sa.Close()
            Dim Panel As CtlSaParameter = Member(Main, "CtlSaParam")
            Dim Start As NumericTextBox = Member(Panel, "NumericTextFreqStart"), Ref As NumericTextBox = Member(Panel, "NumericTextSaRefLevel")
            Dim Click = Sub(Name As String) CType(Member(Panel, Name), Button).PerformClick()
            ' Initialize asks for confirmation, which is answered Yes.
            Answering(Sub() Click("ButtonInitialize"), "Yes")
            Assert.True(Sa.IsOpen AndAlso Sa.LiveMode)
            Start.Value = 10 : CType(Member(Panel, "ComboFreqStartUnit"), ComboBox).Text = "MHz" : Ref.Value = -20
            Click("ButtonSendSaParam")
            ' Changing the boxes before reading back proves that the shown values come from the
            ' analyser.
            Start.Value = 1 : Ref.Value = 0
            Click("btnGetParam")
            Assert.Equal("10 MHz", Start.Value & " " & Text(Panel, "ComboFreqStartUnit"))
            Assert.Equal(-20D, Ref.Value)
            Leave(Main)
            ' a field meter reads its panel's items one by one: the probe comes from the meter (its serial port mapped to the stand-in)
            Environment.SetEnvironmentVariable("VISA32_MAP", "ASRL3::INSTR=127.0.0.1:" & CType(Member(Main, "SysInfo"), SystemInfo).VisaResourceSa.Split(":"c)(4))
            Main = Measuring("Narda NBM-520")
            CType(Member(Main, "AppInfo"), ApplicationInfo).LiveSa = True
            CType(Member(Main, "SysInfo"), SystemInfo).VisaResourceSa = "ASRL3::INSTR"
            CType(Member(Main, "PlugSa"), PluginSa).Close()
            Panel = Member(Main, "CtlSaParam")
            Click("btnGetParam")
            ' The label tagged "Probe" must show the probe name read from the meter.
            Assert.Equal("SIM-PROBE", Panel.Controls.OfType(Of Label).First(Function(l) CStr(l.Tag) = "Probe").Text)
        Finally
            Leave(Main)
            Sim.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TagEntryTakesNoCommaAndGoesToTheTag()
        Dim Main = Measuring()
        Dim Key = Function(Box As String, C As Char)
                      Dim E As New KeyPressEventArgs(C)
                      ' TextTemp goes through the temperature and humidity handler, and every
                      ' other box through the tag handler. Handled tells whether the key was
                      ' swallowed.
                      Invoke(Main, If(Box = "TextTemp", "TextTempHumi_KeyPress", "TextTag_KeyPress"), Member(Main, Box), E)
                      Return E.Handled
                  End Function
        ' A comma is swallowed in both kinds of box; a letter or a digit passes.
        Assert.True(Key("TextModel", ","c) AndAlso Key("TextTemp", ","c))
        Assert.False(Key("TextModel", "A"c) OrElse Key("TextTemp", "2"c))
        CType(Member(Main, "TextModel"), Control).Text = "DUT-2"
        CType(Member(Main, "TextTemp"), Control).Text = "23.5"
        Dim Tag As New TagInfo
        Invoke(Main, "GetTag", Tag)
        Assert.Equal({"DUT-2", "23.5"}, {Tag.Model, Tag.Temperature})
        Leave(Main)
        ' a tag whose comment was never set is written whole
        Dim F As String = Path.GetTempFileName()
        ' A blank TagInfo writes with a 0 return, and the file holds the Himidity entry.
        Assert.Equal(0, New TagInfo().Write(F))
        Assert.Contains("Himidity", File.ReadAllText(F))
    End Sub

    <Fact>
    Public Sub StepKeepsTheHeightSpanAndSizesTheGrid()
        Dim Main = Measuring()
        Dim StepBox As NumericUpDown = Member(Main, "NumericCondStep"), Upper As NumericUpDown = Member(Main, "NumericCondHeightUpper")
        StepBox.Value = 20
        CType(Member(Main, "NumericCondHeightLower"), NumericUpDown).Value = 0
        Upper.Value = 0
        ' With lower and upper both at 0, raising the step from 20 to 50 lifts the upper height to
        ' 50.
        StepBox.Value = 50
        Assert.Equal(50D, Upper.Value)
        Dim Cond As New ConditionInfo
        Invoke(Main, "GetCond", Cond) ' what a measurement starts with
        ' GetCond must take a step of 50 and heights 0 to 50, giving one plane.
        Assert.Equal({50.0, 0, 50}, {Cond.Area.MoveStep, Cond.Area.StartPos.Ymm, Cond.Area.StopPos.Ymm})
        Assert.Equal(1, Cond.Area.CountY)
        Leave(Main)
    End Sub

    <Fact>
    Public Sub MeasuringScaleUnitAndDisplaySwitches()
        Dim Main = Measuring()
        Dim Auto As CheckBox = Member(Main, "CheckTestAutoGrad"), Lo As Control = Member(Main, "TextTestGrad1"), Hi As Control = Member(Main, "TextTestGrad5")
        Dim Grad As GradientBar = Member(Main, "GradientTest")
        CType(Member(Main, "TabControl"), TabControl).SelectedTab = Member(Main, "TabPageTest")
        ' Turning automatic scaling off shows the manual limit boxes.
        Auto.Checked = False
        Assert.True(Lo.Visible AndAlso Hi.Visible)
        ' Each box's window lies in its scale label's window, where it is seen.
        Dim Hwnd As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.Hwnd"), Native = Function(C As Control) Hwnd.GetMethod("ObjectFromHandle").Invoke(Nothing, {C.Handle})
        Assert.Same(Native(Member(Main, "LabelTestGrad1")), Hwnd.GetProperty("Parent").GetValue(Native(Lo)))
        ' Limits entered upside down are put in order: start -80, stop -40.
        Lo.Text = "-40" : Hi.Text = "-80" ' entered upside down
        Invoke(Main, "ManualGradientTest")
        Assert.Equal({-80.0, -40.0}, {Grad.StartValue, Grad.StopValue})
        ' The device type is set first, because the unit change below is checked against an
        ' analyser measurement.
        CType(Member(Main, "MeasData"), AreaData).DevType = DeviceInfo.DeviceTypeIndex.Sa ' as a measurement sets it
        CType(Member(Main, "ComboTestUnit"), ComboBox).SelectedItem = "dBuV"
        ' The scale label shows -40 + 106.99 = 66.99 dBuV, while the bar itself stays at -40 dBm.
        Assert.Equal(-40 + 106.99, Val(Text(Main, "LabelTestGrad5")), 1)
        Assert.Equal(-40.0, Grad.StopValue, 1)
        CType(Member(Main, "RadioTestDispAll"), RadioButton).Checked = True
        ' Fixing the display is allowed only when each point is shown alone.
        Assert.False(CType(Member(Main, "CheckTestDispFix"), CheckBox).Enabled)
        CType(Member(Main, "RadioTestDispEach"), RadioButton).Checked = True
        Assert.True(CType(Member(Main, "CheckTestDispFix"), CheckBox).Enabled)
        Leave(Main)
    End Sub

    <Fact>
    Public Sub NardaEHP50FResultShowsItsTraceWindow()
        Dim Main = Opened("Narda EHP-50F"), R As FormResult = Member(Main, "FormR"), Data = R.Rd, P = Shown(R)
        Dim W = Assert.IsType(Of TraceWindowNardaEHP50F)(Member(R, "TraceResult"))
        ' The window must lie wholly inside its parent's client area.
        Assert.True(W.Parent.ClientRectangle.Contains(W.Bounds), W.Bounds.ToString()) ' whole in its layout cell
        Assert.Equal(Data(P(0), P(1), P(2)).ListTrace.ToArray(), W.TraceData)
        ' The peak is taken between the window's two zone indices, and the label shows it rounded
        ' by RoundValueWithSubStr to 4, followed by the unit and a space.
        Dim Peak As Double = Data.PeakLevel(P(0), P(1), P(2), W.ZoneIndex1, W.ZoneIndex2)
        Assert.Equal(Plugin.Common.UnitEx.RoundValueWithSubStr(Peak, 4) & " " & W.StrUnit & " ", Text(R, "LabelResLevel"))
        Leave(Main)
    End Sub

    <Fact>
    Public Sub NardaEHP50FWaveformViewSweepsAndDraws()
        Dim Main = Measuring("Narda EHP-50F")
        Dim Host As Control = Member(Main, "CtlSaParam"), Panel As Control = Member(Host, "CtlNardaEHP50F")
        Dim Btn As Button = Member(Panel, "ButtonWaveform")
        ' The button's screen rectangle must lie inside the host's, so the user can see it.
        Assert.True(Host.RectangleToScreen(Host.ClientRectangle).Contains(Btn.RectangleToScreen(Btn.ClientRectangle))) ' in sight
        ' A 2000 ms wait gives the waveform view time to open before it is answered.
        Dim View = Answering(Sub() Btn.PerformClick(), Wait:=2000)
        Dim W As ITraceWindow = Member(Assert.IsType(Of FormWaveformView)(View), "TraceView")
        Assert.NotEmpty(W.TraceData)
        Leave(Main)
    End Sub

    <Fact>
    Public Sub FieldTesterResultShowsItsTraceWindow()
        Dim Main = Opened("Narda ELT-400+7904A"), R As FormResult = Member(Main, "FormR"), Data = R.Rd, P = Shown(R)
        Dim W = Assert.IsType(Of TraceWindowNrd)(Member(R, "TraceResult"))
        Dim Nrd = Data.GetTraceNrd(P(0), P(1), P(2))
        ' The window's X, Y, Z and total traces must equal the stored tester data.
        Assert.Equal({Nrd.TraceX, Nrd.TraceY, Nrd.TraceZ, Nrd.TraceS}, {W.TraceDataX, W.TraceDataY, W.TraceDataZ, W.TraceDataS})
        Dim Shot = ControlCapture.Capture2(Member(W, "PictureGrid")) ' the total trace, on screen
        ' At least one pixel of the total trace's colour must appear in the captured grid.
        Assert.Contains(W.ColorS.ToArgb, From x In Enumerable.Range(0, Shot.Width) From y In Enumerable.Range(0, Shot.Height) Select Shot.GetPixel(x, y).ToArgb)
        Dim Lab = ControlCapture.Capture2(Member(W, "LabelLevel1")) ' the top level's label, drawn beside the grid
        Assert.Contains(Color.White.ToArgb, From x In Enumerable.Range(0, Lab.Width) From y In Enumerable.Range(0, Lab.Height) Select Lab.GetPixel(x, y).ToArgb)
        Leave(Main)
    End Sub

    <Fact>
    Public Sub FrequencyCheckMarksWhatTheAntennaCannotReach()
        Dim Main = Measuring("Narda NRA-3000RX")
        Dim Panel As CtlSaParameter = Member(Main, "CtlSaParam")
        Dim Start As Control = Member(Panel, "NumericTextFreqStart"), StopF As Control = Member(Panel, "NumericTextFreqStop")
        ' The reference level box must not overlap the stop frequency box.
        Assert.False(CType(Member(Panel, "cbRefLevel"), Control).Bounds.IntersectsWith(StopF.Bounds)) ' the reference level has its own row
        CType(Start, NumericTextBox).Value = 1 : CType(Member(Panel, "ComboFreqStartUnit"), ComboBox).Text = "Hz"
        CType(StopF, NumericTextBox).Value = 100 : CType(Member(Panel, "ComboFreqStopUnit"), ComboBox).Text = "GHz"
        Dim Click = Sub(Name As String) CType(Member(Panel, Name), Button).PerformClick()
        ' With 1 Hz to 100 GHz, both ends lie outside what the antenna reaches, and both boxes
        ' turn IndianRed.
        Click("btnFreqCheck")
        Assert.Equal({Color.IndianRed, Color.IndianRed}, {Start.BackColor, StopF.BackColor})
        ' live against the NRA stand-in: a range it can reach fills the bandwidth lists from it, and
        ' the bandwidths chosen from them are sent and read back
        Dim Sim As New StandIn("nra", "NonVisaSim/nonvisa_sim.py")
        Try
            CType(Member(Main, "AppInfo"), ApplicationInfo).LiveSa = True
            ' The resource carries no SOCKET suffix.
            CType(Member(Main, "SysInfo"), SystemInfo).VisaResourceSa = "TCPIP::127.0.0.1::" & Sim.Port
            Dim Sa As PluginSa = Member(Main, "PlugSa")
            If Sa.IsOpen Then Sa.Close()
            Answering(Sub() Click("ButtonInitialize"), "Yes")
            CType(Member(Panel, "ComboFreqStartUnit"), ComboBox).Text = "MHz" : CType(Member(Panel, "ComboFreqStopUnit"), ComboBox).Text = "MHz"
            ' A 1 to 401 MHz span with the 3cm antenna lies within reach, so the check fills the
            ' bandwidth lists.
            CType(StopF, NumericTextBox).Value = 401 : CType(Member(Panel, "cbAntType"), ComboBox).Text = "3cm"
            Click("btnFreqCheck")
            Dim Rbw As Control = Member(Panel, "cbRbwUnit"), Vbw As Control = Member(Panel, "cbVbwUnit")
            Rbw.Text = "1MHz" : Vbw.Text = "30kHz"
            Click("ButtonSendSaParam")
            ' After sending, the chosen bandwidths must read back unchanged.
            Assert.Equal({"1MHz", "30kHz"}, {Rbw.Text, Vbw.Text})
        Finally
            Leave(Main)
            ' The simulator is disposed after the window closes, even when an assertion fails.
            Sim.Dispose()
        End Try
    End Sub
End Class
