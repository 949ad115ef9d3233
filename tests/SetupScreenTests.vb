Imports System.Configuration

''' <summary>
''' The set-up screens, each opened from the main window (measuring mode, non-live) as the program
''' opens it; a timer works each dialog in turn. The files of Documents\WM9500\System are put back
''' afterwards.
''' </summary>
Public Class SetupScreenTests
    Implements IDisposable
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Private ReadOnly Sys As String = ApplicationInfo.SystemFolder
    Private ReadOnly Main As FormMain
    Private ReadOnly Saved As Dictionary(Of String, Byte())

    Public Sub New()
        Main = New FormMain
        Saved = Directory.GetFiles(Sys).ToDictionary(Function(f) f, Function(f) File.ReadAllBytes(f))
        StartMeasuring(Main)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Main.Dispose()
        For Each f In Directory.GetFiles(Sys).Except(Saved.Keys) : File.Delete(f) : Next
        For Each f In Saved : File.WriteAllBytes(f.Key, f.Value) : Next
    End Sub

    ''' <summary>A field or property of Obj (or of its base classes), public or not.</summary>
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

    Private Shared Function Member(Of T)(Obj As Object, Name As String) As T
        Return DirectCast(Member(Obj, Name), T)
    End Function

    ''' <summary>A step: Act on the topmost dialog when it is a T.</summary>
    Private Shared Function Dlg(Of T As Form)(Act As Action(Of T)) As Func(Of Form, Action)
        Return Function(F) If(TypeOf F Is T, Sub() Act(DirectCast(F, T)), Nothing)
    End Function

    ''' <summary>Types a point into FormGetAxes_New (non-live, the boxes take input) and presses OK.</summary>
    Private Shared Function Axes(X As Double, Y As Double, Z As Double) As Func(Of Form, Action)
        Return Dlg(Of FormGetAxes_New)(Sub(F)
                                           Member(Of Control)(F, "TextBox_X").Text = CStr(X) : Member(Of Control)(F, "TextBox_Y").Text = CStr(Y) : Member(Of Control)(F, "TextBox_Z").Text = CStr(Z)
                                           Member(Of Button)(F, "ButtonOkay").PerformClick()
                                       End Sub)
    End Function

    ''' <summary>Closes a message box with Result; its text goes to Said.</summary>
    Private Shared Function Box(Result As DialogResult, Said As List(Of String)) As Func(Of Form, Action)
        Return Function(F)
                   If Not F.GetType().Name.StartsWith("MessageBox") Then Return Nothing
                   Said.Add(CStr(F.GetType().GetField("msgbox_text", Flags)?.GetValue(F)))
                   Return Sub() F.DialogResult = Result
               End Function
    End Function

    ''' <summary>
    ''' Clicks Item on the main window while a timer runs the steps in turn, each on the topmost
    ''' modal dialog once it is the one the step wants and the dialog's last step has returned.
    ''' A step runs outside the tick, so a dialog it opens keeps the timer going.
    ''' </summary>
    Private Sub Run(Item As String, ParamArray Steps() As Func(Of Form, Action))
        Dim i = 0, Busy As New List(Of Form), Watch = Stopwatch.StartNew()
        Dim T As New Timer With {.Interval = 100}
        AddHandler T.Tick, Sub()
                               Dim F = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal AndAlso x.Visible)
                               If F Is Nothing OrElse Busy.Contains(F) Then Return
                               If Watch.Elapsed.TotalSeconds > 30 Then F.Close() : Return
                               Dim Act = If(i < Steps.Length, Steps(i)(F), Nothing)
                               If Act Is Nothing Then Return
                               i += 1 : Busy.Add(F)
                               F.BeginInvoke(Sub()
                                                 Act()
                                                 Busy.Remove(F)
                                             End Sub)
                           End Sub
        T.Start()
        Dim Target = Member(Main, Item)
        If TypeOf Target Is ToolStripItem Then CType(Target, ToolStripItem).PerformClick() Else CType(Target, Button).PerformClick()
        T.Stop()
        Assert.Equal(Steps.Length, i)
    End Sub

    ''' <summary>
    ''' Calibration with the live web camera (its stand-in) and the non-live probe: the two marker
    ''' points, the camera image through Zoom and Capture, the ground plane from three points (the
    ''' first by OK on the empty boxes, which keeps the captured point 0, 0, 0); on close the
    ''' program saves Cal.csv and the image and takes the new calibration.
    ''' </summary>
    <Fact>
    Public Sub CalibrationSavesMarkersGroundPlaneAndCameraImage()
        Dim Cam = Camera.Start(ConfigurationManager.AppSettings("WebCameraAddress"))
        Dim Image As String = Path.Combine(ApplicationInfo.SystemFolder, "BackgroundImage.jpg")
        Dim Said As New List(Of String), Crash As String = ""
        Try
            Assert.Equal(0, CType(Member(Main, "PlugWebCam"), PluginWebCamera).Open("Logicool C920", New Size(640, 480), True, Plugin.Logging.Level.Msg))
            Run("ButtonCalib",
                Dlg(Of FormCalib)(Sub(F) Member(Of Button)(F, "ButtonCalibPos").PerformClick()),
                Dlg(Of FormCalib)(Sub(F) Member(Of Button)(F, "ButtonCalibPos").PerformClick()),
                Axes(0, 0, 0), Axes(320, 0, 210),
                Dlg(Of FormCalib)(Sub(F) Member(Of Button)(F, "BtnZoomMon").PerformClick()),
                Dlg(Of FormZoomMon)(Sub(F) Member(Of Button)(F, "BtnCapture").PerformClick()),
                Dlg(Of FormCalib)(Sub(F) Member(Of Button)(F, "ButtonSetGroundPlane").PerformClick()),
                Dlg(Of FormGrandPlaneSelect)(Sub(F)
                                                 Member(Of RadioButton)(F, "RadioSetXZplane").Checked = True
                                                 Member(Of Button)(F, "ButtonOkay").PerformClick()
                                             End Sub),
                Dlg(Of FormGetAxes_New)(Sub(F)
                                            Try
                                                Member(Of Button)(F, "ButtonOkay").PerformClick()
                                            Catch ex As Exception
                                                Crash = ex.Message : Axes(0, 0, 0)(F)() ' noted, and the point typed so that the run goes on
                                            End Try
                                        End Sub), Axes(100, 0, 0), Axes(0, 0, 100),
                Dlg(Of FormCalib)(Sub(F) Member(Of Button)(F, "ButtonClose").PerformClick()),
                Box(DialogResult.Yes, Said))
        Finally
            Cam.Stop()
        End Try
        Assert.Equal("", Crash)
        Dim Cal As New CalibrationInfo
        Assert.Equal(0, Cal.Read())
        Assert.Equal({320.0, 210.0}, {Cal(2).AxisX, Cal(2).AxisZ})
        Assert.True(Cal.IsTransform)
        Assert.True(CType(Member(Main, "CalInfo"), CalibrationInfo).IsTransform)
        Assert.NotEqual(Saved(Image), File.ReadAllBytes(Image))
    End Sub

    ''' <summary>
    ''' System configuration: OK with the VISA resource left blank is refused with its message and
    ''' saves nothing; another analyser is then saved to SystemInfo.cnf and opened.
    ''' </summary>
    <Fact>
    Public Sub ConfigRefusesABlankFieldThenSavesAndOpensTheNewAnalyser()
        Dim Cnf As String = Path.Combine(ApplicationInfo.SystemFolder, "SystemInfo.cnf")
        Dim Said As New List(Of String), Label As String = ""
        Run("MenuConfSyst",
            Dlg(Of FormConfig)(Sub(F)
                                   Label = Member(Of Control)(F, "LabelVisa").Text
                                   Member(Of Control)(F, "TextVisa").Text = ""
                                   Member(Of Button)(F, "ButtonOkay").PerformClick()
                               End Sub),
            Box(DialogResult.OK, Said),
            Dlg(Of FormConfig)(Sub(F)
                                   Assert.Equal(Saved(Cnf), File.ReadAllBytes(Cnf))
                                   Member(Of Control)(F, "TextVisa").Text = "TCPIP0::127.0.0.1::5025::SOCKET"
                                   Member(Of Control)(F, "ComboTesterModel").Text = "Anritsu MS2830A"
                                   Member(Of Button)(F, "ButtonOkay").PerformClick()
                               End Sub))
        Assert.Contains(Label, Said(0))
        Assert.Contains("TesterModel, Anritsu MS2830A", File.ReadAllText(Cnf))
        Assert.Equal("Anritsu MS2830A", CType(Member(Main, "PlugSa"), PluginSa).ModelName)
    End Sub

    ''' <summary>Marker offset with the live stereo camera (its stand-in) saves the project under a new name; loaded, it shifts the tracked position by the tip offset.</summary>
    <Fact>
    Public Sub MarkerOffsetSavesTheProject()
        Dim Trk = Tracker.Start(ConfigurationManager.AppSettings("StereoCameraAddress"))
        Dim Saved As String = Path.Combine(Path.GetTempPath(), "Offset.ttp")
        File.Delete(Saved)
        Dim Msg As String = "", Cam As PluginStereoCamera = Member(Main, "PlugStereoCam"), PosX, PosY, PosZ As Double
        Try
            Assert.Equal(0, Cam.Open("MotiveTracker32", True, Plugin.Logging.Level.Msg))
            Run("menuSetOffset",
                Dlg(Of FormSetOffset)(Sub(F)
                                          Member(Of NumericUpDown)(F, "nudOffsmmY").Value = 25
                                          Member(Of Button)(F, "btnSet").PerformClick()
                                      End Sub),
                Function(F)
                    Dim Name = F.Controls.Cast(Of Control).SelectMany(Function(x) x.Controls.Cast(Of Control).Prepend(x)).OfType(Of ComboBox).FirstOrDefault(Function(x) x.DropDownStyle = ComboBoxStyle.DropDown)
                    If Name Is Nothing Then Return Nothing
                    Return Sub()
                               Name.Text = Saved
                               F.AcceptButton.PerformClick()
                           End Sub
                End Function,
                Dlg(Of FormSetOffset)(Sub(F)
                                          Msg = Member(Of Control)(F, "lResMsg").Text
                                          Member(Of Button)(F, "btnQuit").PerformClick()
                                      End Sub))
            Assert.Equal(0, Cam.LoadProject(Saved))
            Assert.Equal(0, Cam.Measure(CalibrationInfo.BallNumType.One, PosX, PosY, PosZ))
        Finally
            Trk.Stop()
        End Try
        Assert.EndsWith("Complete!", Msg)
        Assert.Equal(50 - 25, PosY, 3)
        File.Delete(Saved)
    End Sub

    ''' <summary>Measurement control: OK hands the changed setting to the measurement.</summary>
    <Fact>
    Public Sub MeasurementControlAppliesItsSettings()
        Run("ButtonMeasureCtrl", Dlg(Of FormMeasureControl)(Sub(F)
                                                                 Member(Of CheckBox)(F, "CheckBoxMeasUntrackable").Checked = True
                                                                 Member(Of Button)(F, "ButtonOK").PerformClick()
                                                             End Sub))
        Assert.True(CType(Member(Main, "MeasureCtrlInfo"), MeasureControlInfo).MeasureAtUntrackable)
    End Sub

    ''' <summary>The extended area set in its dialog becomes the area of the condition and locks the heights to its Y range.</summary>
    <Fact>
    Public Sub ExtendedAreaBecomesTheAreaOfTheCondition()
        Run("btnExAreaSet", Dlg(Of FormAreaSetEx)(Sub(F)
                                                      Member(Of CheckBox)(F, "CheckExAreaEffect").Checked = True
                                                      Member(Of NumericTextBox)(F, "TextXStart").Value = 10.0
                                                      Member(Of NumericTextBox)(F, "TextYStop").Value = 50.0
                                                      Member(Of Button)(F, "ButtonOK").PerformClick()
                                                  End Sub))
        Dim Ex As AreaInfoEx = CType(Member(Main, "CondInfo"), ConditionInfo).Area.ExArea
        Assert.True(Ex.ExAreaEffect)
        Assert.Equal({10.0, 50.0}, {Ex.mXStart, Ex.mYStop})
        Assert.Equal(50D, Member(Of NumericUpDown)(Main, "NumericCondHeightUpper").Value)
        Assert.False(Member(Of NumericUpDown)(Main, "NumericCondHeightUpper").Enabled)
    End Sub

    ''' <summary>The Conditions picture draws the background and its grid scaled as the calibration markers are: the grid's far corner lies where their scale puts it.</summary>
    <Fact>
    Public Sub ConditionPictureScalesAsTheMarkers()
        Dim P As PictureBox = Member(Main, "PictureCalibImage"), Grid As Rectangle = Member(Member(Main, "PictCondNoise"), "NoiseMapRect")
        Dim Mag As Double, Fit As Rectangle
        Tools.CalculateCenterFitImageInfo(P.Image.Size, P.ClientSize, Mag, Fit)
        Dim Shown As New Bitmap(P.Width, P.Height)
        P.DrawToBitmap(Shown, New Rectangle(0, 0, P.Width, P.Height))
        Dim X = CInt(Fit.X + Grid.Right * Mag), Y = CInt(Fit.Y + Grid.Bottom * Mag)
        Assert.Contains(Enumerable.Range(-2, 5).SelectMany(Function(i) Enumerable.Range(-2, 5).Select(Function(j) Shown.GetPixel(X + i, Y + j).GetBrightness())), Function(b) b < 0.9)
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersion()
        Dim Version As String = ""
        Run("MenuHelpAbout", Dlg(Of FormAbout)(Sub(F)
                                                   Version = Member(Of Control)(F, "LabelVersion").Text
                                                   Member(Of Button)(F, "ButtonOK").PerformClick()
                                               End Sub))
        Assert.Contains(GetType(FormMain).Assembly.GetName().Version.ToString(), Version)
    End Sub

    ''' <summary>
    ''' Rejection ranges (opened on a result, as the program enables the item once data is shown):
    ''' saved sorted by start, and a range typed the wrong way round is kept but switched off.
    ''' </summary>
    <Fact>
    Public Sub RejectionRangesAreSavedSortedAndAReversedOneOff()
        Dim R As New FormResult With {.TopLevel = False, .AppInfo = Member(Main, "AppInfo")}
        GetType(FormMain).GetField("FormR", Flags).SetValue(Main, R)
        Member(Of ToolStripItem)(Main, "menuNRInfoEdit").Enabled = True
        File.Delete(Path.Combine(ApplicationInfo.SystemFolder, "RejectionRange.csv"))
        Run("menuNRInfoEdit", Dlg(Of FormRejectionRange)(Sub(F)
                                                             Dim G As DataGridView = Member(F, "dgNrInfo")
                                                             G.Rows.Add(Nothing, True, "300M", "250M", "reversed")
                                                             G.Rows.Add(Nothing, True, "100M", "200M", "FM")
                                                             Member(Of Button)(F, "ButtonOkay").PerformClick()
                                                         End Sub))
        Assert.Equal({"False", "True, 100000000, 200000000, FM", "False, 300000000, 250000000, reversed"},
                     File.ReadAllLines(Path.Combine(ApplicationInfo.SystemFolder, "RejectionRange.csv")))
        ' a note with a comma in it is read back whole
        Dim Note As String = ""
        Run("menuNRInfoEdit", Dlg(Of FormRejectionRange)(Sub(F)
                                                             Member(Of DataGridView)(F, "dgNrInfo").Rows(0).Cells(4).Value = "FM, broadcast"
                                                             Member(Of Button)(F, "ButtonOkay").PerformClick()
                                                         End Sub))
        Run("menuNRInfoEdit", Dlg(Of FormRejectionRange)(Sub(F)
                                                             Note = CStr(Member(Of DataGridView)(F, "dgNrInfo").Rows(0).Cells(4).Value)
                                                             Member(Of Button)(F, "ButtonCancel").PerformClick()
                                                         End Sub))
        Assert.Equal("FM, broadcast", Note)
    End Sub
End Class
