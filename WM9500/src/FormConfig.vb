' Lets the user view or edit the program's system settings: data folders, sensor and tester
' models, tester port, VISA resource, and display colors and line widths. The constructor fills
' the form's own SystemInfo and DeviceInfo instances through CopyFrom, so edits land there and not
' in the caller's objects. Load builds the combo lists and then puts the settings into the
' controls. Shown locks the tabs for view-only use. OK reads the controls into a fresh SystemInfo,
' validates it, writes it, and only then copies it back and sets ResultOkay for the caller to read
' after the form closes.
Option Compare Text
Imports System.IO
Imports SubroutinesForm
Imports SubroutinesProcess
Public Class FormConfig
    Private SysInfoValue As New SystemInfo
    Private DevInfoValue As New DeviceInfo
    ''' <summary>
    ''' Stays False unless OK succeeds, so closing the form any other way reports no change.
    ''' </summary>
    Private ResultOkayValue As Boolean = False

    ''' <summary>
    ''' Defaults to True, so the form is read-only unless the caller sets this to False before the
    ''' form is shown.
    ''' </summary>
    Public Property IsViewForm As Boolean = True
    Public Property SysInfo As SystemInfo
        Get
            Return SysInfoValue
        End Get
        Set(ByVal value As SystemInfo)
            SysInfoValue = value
        End Set
    End Property
    Public Property DevInfo As DeviceInfo
        Get
            Return DevInfoValue
        End Get
        Set(ByVal value As DeviceInfo)
            DevInfoValue = value
        End Set
    End Property
    Public ReadOnly Property ResultOkay As Boolean
        Get
            Return ResultOkayValue
        End Get
    End Property

    Public Sub New(ByVal sys As SystemInfo, ByVal dev As DeviceInfo)
        InitializeComponent()
        SysInfoValue.CopyFrom(sys)
        DevInfoValue.CopyFrom(dev)
        ResultOkayValue = False
    End Sub
    Private Sub FormConfig_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InitForm()
        SetCond(SysInfoValue)
    End Sub
    Private Sub FormConfig_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Only the direct children of the two tab pages are disabled. The buttons outside them
        ' stay active.
        If IsViewForm = True Then
            For Each LayoutHardwareChild In TabPageHardware.Controls
                LayoutHardwareChild.enabled = False
            Next
            For Each LayoutColorChild In TabPageIndication.Controls
                LayoutColorChild.enabled = False
            Next
        End If
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        ResultOkayValue = False
        Me.Close()
    End Sub
    Private Sub ButtonCond_Click(sender As Object, e As EventArgs) Handles ButtonCond.Click
        ' SelectFolder returns an empty string on cancel, which leaves the existing path
        ' untouched.
        Dim FolderPath = SelectFolder(TextCond.Text)
        If FolderPath <> "" Then
            TextCond.Text = FolderPath
        End If
    End Sub
    Private Sub ButtonFolder_Click(sender As Object, e As EventArgs) Handles ButtonData.Click
        Dim FolderPath = SelectFolder(TextData.Text)
        If FolderPath <> "" Then
            TextData.Text = FolderPath
        End If
    End Sub
    Private Sub ButtonOkay_Click(sender As Object, e As EventArgs) Handles ButtonOkay.Click
        Dim SysInfoNew As New SystemInfo

        ' A fresh instance is filled and checked, so a failed check or write leaves SysInfoValue
        ' as it was and the form open.
        GetCond(SysInfoNew)
        If CheckCond(SysInfoNew) = 0 Then
            ' The write result is tested against 0, the same value CheckCond uses for no errors.
            ' Any other value keeps the dialog open.
            If SysInfoNew.Write() = 0 Then
                SysInfoValue.CopyFrom(SysInfoNew)
                ResultOkayValue = True
                Me.Close()
            End If
        End If
    End Sub
    Private Sub ButtonTemp_Click(sender As Object, e As EventArgs) Handles ButtonTemp.Click
        Dim FolderPath = SelectFolder(TextTemp.Text)
        If FolderPath <> "" Then
            TextTemp.Text = FolderPath
        End If
    End Sub
    Private Sub ButtonTTPf_Click(sender As Object, e As EventArgs) Handles ButtonTTPf.Click
        Dim FolderPath = SelectFolder(TextTTPf.Text)
        If FolderPath <> "" Then
            TextTTPf.Text = FolderPath
        End If
    End Sub
    ''' <summary>
    ''' Runs on the tester-model combo's selection change. This is the only place SetEnable is
    ''' called.
    ''' </summary>
    Private Sub ComboSensorModel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboTesterModel.SelectedIndexChanged
        SetEnable()
    End Sub
    Private Sub ColorGrid_Click(sender As Object, e As EventArgs) Handles LabelColorGridColor.Click, LabelColorGridName.Click
        SelectColor(LabelColorGridColor, LabelColorGridName)
    End Sub
    Private Sub ColorMarker_Click(sender As Object, e As EventArgs) Handles LabelColorMarkerColor.Click, LabelColorMarkerName.Click
        SelectColor(LabelColorMarkerColor, LabelColorMarkerName)
    End Sub
    Private Sub ColorTargetOn_Click(sender As Object, e As EventArgs) Handles LabelColorTargetOnColor.Click, LabelColorTargetOnName.Click
        SelectColor(LabelColorTargetOnColor, LabelColorTargetOnName)
    End Sub
    Private Sub ColorTargetOff_Click(sender As Object, e As EventArgs) Handles LabelColorTargetOffColor.Click, LabelColorTargetOffName.Click
        SelectColor(LabelColorTargetOffColor, LabelColorTargetOffName)
    End Sub
    Private Sub InitForm()
        Dim SpectrumAnalyzers = {"MotiveTracker32"}

        ' The sensor list gets one fixed entry.
        ComboSensorModel.Items.Clear()
        ComboSensorModel.Items.AddRange(SpectrumAnalyzers)

        Dim SaModel = DevInfo.SaModel()
        Dim TsModel = DevInfo.TsModel()

        ' The tester list is the analyzer models when the application supports them, followed by
        ' the tester models when the option check passes. With neither, the list stays empty.
        ComboTesterModel.Items.Clear()
        If ApplicationInfo.SupportInstSA = True Then
            ComboTesterModel.Items.AddRange(SaModel)
        End If
        If mOptionCheck.OptionValid("ELT-400(w7904A)") = True Then
            ComboTesterModel.Items.AddRange(TsModel)
        End If

        ComboTesterPort.Items.Clear()
        ' Fills the port list with COM1 through COM12. The "0" format writes the number without
        ' padding, giving "COM12", not "COM012".
        For ItemNo = 1 To 12
            ComboTesterPort.Items.Add("COM" & ItemNo.ToString("0"))
        Next
    End Sub
    Private Sub SetCond(ByVal Info As SystemInfo)
        TextData.Text = Info.FolderData
        TextCond.Text = Info.FolderCond
        TextTemp.Text = Info.FolderTemp
        TextTTPf.Text = Info.FolderTTPf

        ComboSensorModel.Text = Info.SensorModel
        ComboTesterModel.Text = Info.TesterModel
        ComboTesterPort.Text = Info.TesterPort
        TextVisa.Text = Info.VisaResourceSa

        SetColor(LabelColorGridColor, LabelColorGridName, Info.ColorGrid)
        SetColor(LabelColorMarkerColor, LabelColorMarkerName, Info.ColorMarker)
        SetColor(LabelColorTargetOnColor, LabelColorTargetOnName, Info.ColorTargetOn)
        SetColor(LabelColorTargetOffColor, LabelColorTargetOffName, Info.ColorTargetOff)
        ' Assigning a stored width outside the control's minimum and maximum makes NumericUpDown
        ' throw.
        NumericWidthGrid.Value = Info.WidthGrid
        NumericWidthTarget.Value = Info.WidthTarget
        ' The off-target width only mirrors the target width. GetCond never reads it back.
        NumericWidthTargetOff.Value = NumericWidthTarget.Value
    End Sub
    ''' <summary>
    ''' Each text is trimmed, so an entry of only spaces becomes empty and fails CheckBlank or
    ''' CheckFolder.
    ''' </summary>
    Private Sub GetCond(ByRef Info As SystemInfo)
        Info.FolderData = TextData.Text.Trim()
        Info.FolderCond = TextCond.Text.Trim()
        Info.FolderTemp = TextTemp.Text.Trim()
        Info.FolderTTPf = TextTTPf.Text.Trim()

        Info.SensorModel = ComboSensorModel.Text.Trim()
        Info.TesterModel = ComboTesterModel.Text.Trim()
        Info.TesterPort = ComboTesterPort.Text.Trim()
        Info.VisaResourceSa = TextVisa.Text.Trim()

        ' Colors come from the swatch label's BackColor, which SetColor and SelectColor keep
        ' current.
        GetColor(LabelColorGridColor, Info.ColorGrid)
        GetColor(LabelColorMarkerColor, Info.ColorMarker)
        GetColor(LabelColorTargetOnColor, Info.ColorTargetOn)
        GetColor(LabelColorTargetOffColor, Info.ColorTargetOff)
        ' CInt rounds a fractional decimal to the nearest integer, with halves going to the even
        ' neighbour.
        Info.WidthGrid = CInt(NumericWidthGrid.Value)
        Info.WidthTarget = CInt(NumericWidthTarget.Value)
    End Sub
    ''' <summary>
    ''' Errors are summed over all fields and their messages joined into one box. Example: a blank
    ''' data folder plus a blank sensor model gives ErrCount 2 and a two-line message, so OK does
    ''' nothing more.
    ''' </summary>
    Private Function CheckCond(ByVal Info As SystemInfo) As Integer
        Dim ErrCount As Integer = 0
        Dim MsgStr As String = ""

        ErrCount += CheckFolder(Info.FolderData, LabelData.Text, MsgStr)
        ErrCount += CheckFolder(Info.FolderCond, LabelCond.Text, MsgStr)
        ErrCount += CheckFolder(Info.FolderTemp, LabelTemp.Text, MsgStr)
        ErrCount += CheckFolder(Info.FolderTTPf, LabelTTPf.Text, MsgStr)

        ErrCount += CheckBlank(Info.SensorModel, LabelSensorModel.Text, MsgStr)
        ErrCount += CheckBlank(Info.TesterModel, LabelTesterModel.Text, MsgStr)
        ErrCount += CheckBlank(Info.VisaResourceSa, LabelVisa.Text, MsgStr)

        If MsgStr <> "" Then
            MsgBox(MsgStr, MsgBoxStyle.Exclamation)
        End If

        Return ErrCount
    End Function
    Private Function CheckBlank(ByVal data As String, ByVal dataname As String, ByRef MsgStr As String) As Integer
        ' The result is built by assigning to the function name, so it is 0 or 1.
        CheckBlank = 0
        If data = "" Then
            MsgStr = MsgStr & String.Format(My.Resources.ResourceCommon.MsgFormConfig1, dataname) & vbNewLine
            CheckBlank += 1
        End If
    End Function
    Private Function CheckFile(ByVal filepath As String, ByVal filename As String, ByRef MsgStr As String) As Integer
        CheckFile = 0
        If filepath = "" Then
            MsgStr = MsgStr & String.Format(My.Resources.ResourceCommon.MsgFormConfig1, filename) & vbNewLine
            CheckFile += 1
        Else
            If File.Exists(filepath) = False Then
                MsgStr = MsgStr & String.Format(My.Resources.ResourceCommon.MsgFormConfig2, filename) & vbNewLine
                CheckFile += 1
            End If
        End If
    End Function
    Private Function CheckFolder(ByVal folderpath As String, ByVal foldername As String, ByRef MsgStr As String) As Integer
        CheckFolder = 0
        ' An empty path counts as one error. An existing folder counts as none.
        If folderpath = "" Then
            MsgStr = MsgStr & String.Format(My.Resources.ResourceCommon.MsgFormConfig1, foldername) & vbNewLine
            CheckFolder += 1
        Else
            If Directory.Exists(folderpath) = False Then
                ' A missing folder prompts the user. On OK, whatever CreateFolder returns is added
                ' to the count. Cancel adds 1, but no message is added to MsgStr because the
                ' prompt already told the user.
                If MsgBox(String.Format(My.Resources.ResourceCommon.MsgFormConfig3, foldername), MsgBoxStyle.OkCancel Or MsgBoxStyle.Question) = MsgBoxResult.Ok Then
                    CheckFolder += FileEx.CreateFolder(folderpath, True)
                Else
                    CheckFolder += 1
                End If
            End If
        End If
    End Function
    Private Sub SetEnable()
        Dim DeviceName = ComboTesterModel.Text
        ' VISA controls follow the result of indexing DevInfo by the device name, and port
        ' controls follow IsTs. The checks below then override these in order, so a later match
        ' wins.
        Dim EnableSa = DevInfo(DeviceName)
        Dim EnableTs = DevInfo.IsTs(DeviceName)

        LabelVisa.Enabled = EnableSa
        TextVisa.Enabled = EnableSa
        LabelTesterPort.Enabled = EnableTs
        ComboTesterPort.Enabled = EnableTs

        If EnableTs = True Then
            ' Applies only when "7904" appears after the first character. IndexOf is
            ' case-sensitive and returns 0 for a name that starts with it, so that case is
            ' skipped.
            If DeviceName.IndexOf("7904") > 0 Then
                LabelVisa.Enabled = False
                TextVisa.Enabled = False
                LabelTesterPort.Enabled = False
                ComboTesterPort.Enabled = False
            End If
        End If

        ' Under Option Compare Text, these name comparisons ignore case.
        If DeviceName = "Narda EHP-50F" Then
            LabelVisa.Enabled = False
            TextVisa.Enabled = False
            LabelTesterPort.Enabled = True
            ComboTesterPort.Enabled = True
        End If
        If DeviceName = "RFNet RF001" Then
            LabelVisa.Enabled = False
            TextVisa.Enabled = False
            LabelTesterPort.Enabled = False
            ComboTesterPort.Enabled = False
        End If
        ' The port controls are hidden whenever disabled, while the VISA controls stay visible but
        ' greyed out.
        LabelTesterPort.Visible = LabelTesterPort.Enabled
        ComboTesterPort.Visible = ComboTesterPort.Enabled
    End Sub
    Public Function SelectFolder(ByVal InitFolder As String) As String
        Dim FolderPath As String = ""
        ' The dialog is disposed explicitly after use, and it opens at the field's current path.
        Dim FolderDialog As New System.Windows.Forms.FolderBrowserDialog
        FolderDialog.Description = My.Resources.ResourceCommon.MsgFormConfig4
        FolderDialog.SelectedPath = InitFolder
        FolderDialog.ShowNewFolderButton = True
        If FolderDialog.ShowDialog() = DialogResult.OK Then
            FolderPath = FolderDialog.SelectedPath
        End If
        FolderDialog.Dispose()
        Return FolderPath
    End Function
    Private Function SelectFile(ByRef filepath As String, ByVal extension As String) As String
        Dim FilterStr As String = "All files (*.*)|*.*"

        If extension = "*.wav" Then
            FilterStr = "Wave files (*.wav)|*.wav|All files (*.*)|*.*"
        End If

        Dim FileInit As String = Path.GetDirectoryName(filepath)
        Dim FileName As String = Path.GetFileName(filepath)

        Return FileEx.SelectFileOpen(FileInit, FileName, FilterStr)
    End Function


    ''' <summary>
    ''' The label and name change only when the color dialog reports OK. Otherwise the previous
    ''' color stays.
    ''' </summary>
    Private Sub SelectColor(ByRef LabelColor As Label, ByRef LabelName As Label)
        Dim ColorDialog As New FormColorDialog

        ColorDialog.ShowDialog()
        If ColorDialog.ResultOkay = True Then
            Dim ColorItem As Color = ColorDialog.SelectedColor
            LabelColor.BackColor = ColorItem
            LabelName.Text = ColorItem.Name
        End If

        ColorDialog.Dispose()
    End Sub
    Private Sub SetColor(ByRef LabelColor As Label, ByRef LabelName As Label, ByVal clr As Color)
        LabelColor.BackColor = clr
        ' Color.Name gives the known color name, or a hex value for colors without one.
        LabelName.Text = clr.Name
    End Sub
    Private Sub GetColor(ByVal LabelColor As Label, ByRef clr As Color)
        ' When a property such as Info.ColorGrid is passed ByRef, VB copies the value back into
        ' the property after the call, so the assignment here reaches the SystemInfo.
        clr = LabelColor.BackColor
    End Sub

    ''' <summary>
    ''' Keeps the off-target width display in step with the target width whenever the user changes
    ''' it.
    ''' </summary>
    Private Sub NumericWidthTarget_ValueChanged(sender As Object, e As EventArgs) Handles NumericWidthTarget.ValueChanged
        NumericWidthTargetOff.Value = NumericWidthTarget.Value
    End Sub
End Class
