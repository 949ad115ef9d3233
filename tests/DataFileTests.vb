''' <summary>
''' The File menu's data-file jobs, clicked on a main window in viewer mode (the mode the
''' program takes under any process name but WM9500, as here), on a data folder written the
''' way a non-live measurement writes it. A timer answers the program's dialogs in turn.
''' </summary>
Public Class DataFileTests
    Implements IClassFixture(Of DataFolder)
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Private ReadOnly Data As DataFolder
    Private Main As FormMain
    Private ReadOnly Work As String
    Private Shared ReadOnly Seen As New List(Of String)

    Public Sub New(Data As DataFolder)
        Me.Data = Data
        Work = Path.Combine(Data.Parent, "Work")
    End Sub

    ''' <summary>The measured data, opened from File, Open data on a main window in viewer mode.</summary>
    Private Sub Open()
        If Not Directory.Exists(Data.Folder) Then Data.Make()
        If Directory.Exists(Work) Then Directory.Delete(Work, True)
        Directory.CreateDirectory(Work)
        Main = New FormMain
        Main.Show()
        Using Answer(Data.Folder)
            Click("MenuFileOpenData")
        End Using
    End Sub

    Friend Shared Function Member(Obj As Object, Name As String) As Object
        Dim T As Type = Obj.GetType()
        Do
            Dim F = T.GetField(Name, Flags)
            If F IsNot Nothing Then Return F.GetValue(Obj)
            Dim P = T.GetProperty(Name, Flags)
            If P IsNot Nothing Then Return P.GetValue(Obj)
            T = T.BaseType
        Loop
    End Function

    Private Sub Click(Item As String)
        CType(Member(Main, Item), ToolStripItem).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Answers each modal dialog that opens with the next answer: a folder dialog takes it as its
    ''' folder, a file or name dialog as its name, a message box as the button to press; then the
    ''' dialog's default button is pressed. Nothing, or no answer left, takes the default button.
    ''' A print preview first has its toolbar's Print button pressed.
    ''' </summary>
    Private Shared Function Answer(ParamArray Answers() As String) As IDisposable
        Dim Left As New Queue(Of String)(Answers)
        Dim T As New Timer With {.Interval = 100}
        Seen.Clear()
        AddHandler T.Tick,
            Sub()
                Dim F As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal AndAlso x.Visible)
                If F Is Nothing Then Return
                Seen.Add(F.Text)
                Dim Bar = F.Controls.OfType(Of ToolBar).FirstOrDefault()
                If Bar IsNot Nothing Then Bar.GetType().GetMethod("OnButtonClick", Flags).Invoke(Bar, {New ToolBarButtonClickEventArgs(Bar.Buttons(0))})
                Dim Text As String = If(Left.Count > 0, Left.Dequeue(), Nothing)
                Dim Dlg = F.GetType().GetField("owner", Flags)?.GetValue(F)
                If TypeOf Dlg Is FolderBrowserDialog Then
                    DirectCast(Dlg, FolderBrowserDialog).SelectedPath = Text
                    F.DialogResult = DialogResult.OK
                    Return
                End If
                Dim Box = F.Controls.Cast(Of Control).FirstOrDefault(Function(c) TypeOf c Is TextBox OrElse (TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle <> ComboBoxStyle.DropDownList))
                If Text IsNot Nothing AndAlso Box IsNot Nothing Then Box.Text = Text
                Dim Press = If(F.Controls.OfType(Of Button).FirstOrDefault(Function(b) Box Is Nothing AndAlso b.Text = Text), If(F.AcceptButton, F.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "OK")))
                If Press Is Nothing Then F.Close() Else Press.PerformClick()
            End Sub
        T.Start()
        Return T
    End Function

    Private Function Result() As FormResult
        Return Member(Main, "FormR")
    End Function

    Private Shared Function Png(Bmp As Bitmap) As Byte()
        Using Ms As New MemoryStream
            Bmp.Save(Ms, Imaging.ImageFormat.Png)
            Return Ms.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub OpenDataShowsTheMeasuredMap()
        Open()
        Assert.Equal(Data.Folder, Member(Main, "PathOfMeasData"))
        Dim Rd As AreaData = Result().Rd
        Assert.Equal(3, Rd.CountX)
        Assert.Equal(Data.Measured(1, 0, 2).ListTrace, Rd(1, 0, 2).ListTrace)
        Main.Close()
    End Sub

    <Fact>
    Public Sub SaveAsReopensToTheSameMap()
        Open()
        Dim Map As Byte() = Png(Result().GetMapImage())
        Dim Copy As String = Path.Combine(Data.Parent, "SavedAs")
        Using Answer("SavedAs")
            Click("MenuFileSaveAs")
        End Using
        Assert.Equal(Copy, Member(Main, "PathOfMeasData"))
        Assert.True(File.Exists(Path.Combine(Copy, "System", "SystemInfo.cnf")))
        Using Answer(Copy)
            Click("MenuFileOpenData")
        End Using
        Assert.Single(Seen)
        Assert.Equal(Map, Png(Result().GetMapImage()))
        Main.Close()
        Directory.Delete(Copy, True)
    End Sub

    <Fact>
    Public Sub SaveHeaderDataAndSaveWriteTheTag()
        Open()
        Member(Main, "TextModel").Text = "EUT-1"
        Using Answer()
            Click("MenuFileSaveHeaderData")
        End Using
        Assert.Contains("EUT-1", File.ReadAllText(Path.Combine(Data.Folder, "TagInfo.csv")))
        Member(Main, "TextLot").Text = "Lot-2"
        Using Answer("OK")
            Click("MenuFileSave")
        End Using
        Assert.Contains("Lot-2", File.ReadAllText(Path.Combine(Data.Folder, "TagInfo.csv")))
        Main.Close()
    End Sub

    ''' <summary>In measuring mode (a viewer has the condition menus off).</summary>
    <Fact>
    Public Sub ConditionFileSavesAndLoads()
        Main = StartMeasuring(New FormMain)
        Dim Cond As String = Path.Combine(Path.GetTempPath(), "DataFileTestsCond.csv")
        Dim StepBox As NumericUpDown = Member(Main, "NumericCondStep")
        StepBox.Value = 70
        Using Answer(Cond)
            Click("MenuFileSaveCond")
        End Using
        StepBox.Value = 50
        Using Answer(Cond)
            Click("MenuFileOpenCond")
        End Using
        Assert.Equal(70D, StepBox.Value)
        Main.Dispose()
        File.Delete(Cond)
    End Sub

    ''' <summary>The command line of the viewer once it runs (Mono names the process it starts mono-sgen); the viewer is stopped.</summary>
    Private Shared Function StopViewer() As String
        For i = 1 To 100
            For Each P In Process.GetProcesses()
                Dim Args As String = ""
                Try
                    Args = File.ReadAllText($"/proc/{P.Id}/cmdline")
                Catch
                End Try
                If Args.Contains("WM9500viewer.exe") Then
                    P.Kill()
                    Return Args
                End If
            Next
            Threading.Thread.Sleep(100)
        Next
        Return ""
    End Function

    <Fact>
    Public Sub OpenInNewWindowStartsTheViewerOnTheFolder()
        Open()
        Using Answer(Data.Folder)
            Click("MenuFileOpenNew")
        End Using
        Assert.Contains(Data.Folder, StopViewer())
        Main.Close()
    End Sub

    <Fact>
    Public Sub DifferenceWithItselfIsZeroEverywhere()
        Open()
        Using Answer(Data.Folder)
            Click("MenuFileOpenDiff")
        End Using
        Dim Diff As String = Path.Combine(CType(Member(Main, "SysInfo"), SystemInfo).FolderData, "DiffTemp")
        Assert.Contains(Diff, StopViewer())
        Using Answer(Diff)
            Click("MenuFileOpenData")
        End Using
        Assert.Equal(Enumerable.Repeat(0.0, 401), Result().Rd(1, 0, 2).ListTrace)
        Main.Close()
        Directory.Delete(Diff, True)
    End Sub

    <Fact>
    Public Sub ExportTraceWritesTheTraces()
        Open()
        Using Answer(Work)
            Click("MenuExportTrace")
        End Using
        ' The first sample is at the start frequency of the header, the last at its stop.
        Dim Lines = File.ReadAllLines(Directory.GetFiles(Path.Combine(Work, "TraceData")).First())
        Assert.Equal({CDbl(Lines(0).Split(","c)(1)), CDbl(Lines(1).Split(","c)(1))}, {CDbl(Lines(4).Split(","c)(0)), CDbl(Lines.Last().Split(","c)(0))})
        ' an NBM export that cannot be written says so
        Dim Nbm As New AreaData(Result().Rd)
        Nbm.CondInfo.SaParam.SaModelName = "Narda NBM-520"
        Assert.NotEqual(0, Nbm.ExportAllTracesCsv(Path.Combine(Work, "NoSuchFolder"), "V/m"))
        Main.Close()
    End Sub

    <Fact>
    Public Sub PdfReportIsWritten()
        Open()
        Dim Pdf As String = Path.Combine(Work, "Report.pdf")
        Using Answer(Pdf)
            Click("menuPdfOut")
        End Using
        Assert.StartsWith("%PDF", File.ReadAllText(Pdf))
        Main.Close()
    End Sub

    <Fact>
    Public Sub ScreenAndMapImagesGoToFilesAndTheClipboard()
        Open()
        Dim Screen As String = Path.Combine(Work, "Screen.bmp"), Map As String = Path.Combine(Work, "Map.bmp"), Marked As String = Path.Combine(Work, "Marked.bmp")
        Using Answer(Screen)
            Click("MenuFileImage")
        End Using
        Using Answer(Map)
            Click("MenuFileNoiseMap")
        End Using
        Using Answer(Marked)
            CType(Member(Result(), "cmenuSaveImageWithMarker"), ToolStripItem).PerformClick()
        End Using
        Clipboard.Clear()
        Using Answer()
            Click("MenuFileClipboard")
        End Using
        Assert.True(Clipboard.ContainsImage())
        Assert.Equal(Main.ClientSize, Image.FromFile(Screen).Size)
        Assert.Equal(Png(Result().GetMapImage()), Png(New Bitmap(Map)))
        Assert.True(File.Exists(Marked))
        Main.Close()
    End Sub

    ''' <summary>The preview's print goes to the default printer, here the CUPS PDF queue that writes ~/PDF.</summary>
    <Fact>
    Public Sub PrintWritesThePage()
        Open()
        Dim Out As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Directory.CreateDirectory(Out)
        Dim Old = Directory.GetFiles(Out)
        Using Answer()
            Click("MenuFilePrint")
        End Using
        Dim Pdf As String = Nothing
        For i = 1 To 300
            Pdf = Directory.GetFiles(Out, "*.pdf").Except(Old).FirstOrDefault()
            If Pdf IsNot Nothing Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Main.Close()
        Assert.NotNull(Pdf)
        File.Delete(Pdf)
    End Sub

    <Fact>
    Public Sub BackgroundImageIsReplaced()
        Open()
        Dim Img As String = Path.Combine(Work, "Back.jpg")
        Dim Back As Bitmap = Result().Rd.CalInfo.BackgroundImage.Clone
        Graphics.FromImage(Back).Clear(Color.Navy)
        Back.Save(Img, Imaging.ImageFormat.Jpeg)
        Using Answer(Img, "Yes")
            Click("MenuChangeBackGroundImage")
        End Using
        ' It goes where the data's background is read from, and the data reopened shows it.
        Assert.Equal(File.ReadAllBytes(Img).Length, New FileInfo(Path.Combine(Data.Folder, "System", "BackgroundImage.jpg")).Length)
        Using Answer(Data.Folder)
            Click("MenuFileOpenData")
        End Using
        Dim Shown = Result().Rd.CalInfo.BackgroundImage.GetPixel(10, 10)
        Assert.True(Shown.B > 100 AndAlso Shown.R < 30, Shown.ToString())
        Main.Close()
    End Sub
End Class

''' <summary>
''' A data folder as a non-live measurement leaves it (FormMain.Execute2: a 3 x 1 x 3 grid of 100 mm
''' on X-Z, one DummyData trace per point as the non-live analyser gives it, then the point files,
''' Result.csv, AllTrace.csv and System\), written by the program's own writers.
''' </summary>
Public Class DataFolder
    Implements IDisposable
    Public ReadOnly Parent As String = Path.Combine(Path.GetTempPath(), "DataFileTestsData")
    Public ReadOnly Folder As String = Path.Combine(Parent, "Measured")
    Public Measured As AreaData

    Public Sub Make()
        Dim Sys As String = Path.Combine(Application.StartupPath, "System")
        Dim Cond As New ConditionInfo
        With Cond.Area
            .Surface = AreaInfo.SurfaceType.XZ : .MoveStep = 100
            .StartPos = New Position(0, 0, 0) : .StopPos = New Position(300, 100, 300) : .HeightUpper = 100
        End With
        Cond.SaParam.FreqStartHz = 1000000.0 : Cond.SaParam.FreqStopHz = 401000000.0 : Cond.SaParam.TracePoints = 401
        Measured = New AreaData
        Measured.Allocate(3, 1, 3)
        Measured.SetCondInfo(Cond)
        Measured.CalInfo.Read(Sys)
        Measured.DevType = DeviceInfo.DeviceTypeIndex.Sa
        If Directory.Exists(Parent) Then Directory.Delete(Parent, True)
        Directory.CreateDirectory(Path.Combine(Folder, "System"))
        File.Copy(Path.Combine(Sys, "SystemInfo.cnf"), Path.Combine(Folder, "System", "SystemInfo.cnf"))
        For x = 0 To 2
            For z = 0 To 2
                Dim Trace As New TraceData
                Trace.Read(Path.Combine(Application.StartupPath, "DummyData", $"Trace{x * 3 + z:00}.csv"), True)
                Measured.SetData(x, 0, z, New Position(x * 100 + 50, 50, z * 100 + 50), Trace)
                Measured.SetDirect(x, 0, z, New Direction(0, 0, 0))
                Measured(x, 0, z).Write(Path.Combine(Folder, Measured.CreateFileName(x, 0, z)), True)
            Next
        Next
        Assert.Equal(0, Measured.WriteResult(Folder))
        Measured.WriteAllTracesData(Folder)

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Parent) Then Directory.Delete(Parent, True)
    End Sub
End Class
