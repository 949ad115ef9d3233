' Lets the user write a copy of a stereo-camera project with new rigid-body and sensor offsets. On
' load, marker-plate definitions are read from a CSV file into MakerPlateList, and the combo box
' shows their names. Choosing a plate fills the project-file label from that plate's entry. The
' Set button asks for a save name, loads the chosen project into PSC, and passes it the offsets
' built from the plate entry and the Y/Z spinners. It then always reloads NowTpp_ so PSC ends on
' the current project. Option Compare Text makes the string comparisons below case-insensitive.
Option Compare Text
Imports System.IO
Imports System.Text


Public Class FormSetOffset

    Private _PSC As PluginStereoCamera

    ''' <summary>
    ''' Current project path; the setter of NowTpp also derives TTPpath, so assign through the
    ''' property, not this field.
    ''' </summary>
    Private NowTpp_ As String = ""
    ''' <summary>
    ''' Folder that the file dialogs open in, and the base that relative project names are combined
    ''' with.
    ''' </summary>
    Private TTPpath As String = ""
    Const cMakerPlateInfo As String = "MakerPlateInfo.csv"

    Private ReadOnly MakerPlateList As New List(Of String)
    ''' <summary>
    ''' Raw CSV line of the selected plate, later split to read its project name, count and offset
    ''' pairs.
    ''' </summary>
    Private NowMakerPlateInfo As String = ""

    Property PSC() As PluginStereoCamera
        Get
            Return _PSC
        End Get
        Set(ByVal value As PluginStereoCamera)
            _PSC = value
        End Set
    End Property

    Property NowTpp() As String
        Get
            Return NowTpp_
        End Get
        Set(ByVal value As String)
            NowTpp_ = value
            TTPpath = Path.GetDirectoryName(value)
        End Set
    End Property

    Private Sub FormSetRigitbody_Load(sender As Object, e As EventArgs) Handles Me.Load
        MakerPlateInfoRead()
    End Sub

    Private Sub CbMakerPlate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbMakerPlate.SelectedIndexChanged
        ' Combo items were added in MakerPlateList order, so SelectedIndex indexes the same entry.
        Dim nowStr As String = MakerPlateList(cbMakerPlate.SelectedIndex)
        If NowMakerPlateInfo <> nowStr Then
            NowMakerPlateInfo = nowStr
            ' The second CSV field is the project file; a line with fewer than two fields throws
            ' here.
            lProjectFile.Text = NowMakerPlateInfo.Split(","c)(1).Trim
        End If
    End Sub

    Private Sub BtnOpenTpp_Click(sender As Object, e As EventArgs) Handles btnOpenTpp.Click
        lResMsg.Text = ""
        Dim od As New OpenFileDialog With {
            .CheckFileExists = True,
            .DefaultExt = "ttp",
            .FileName = lProjectFile.Text,
            .Filter = "TTP|*.ttp|ALL|*.*",
            .InitialDirectory = TTPpath,
            .RestoreDirectory = True
        }
        If od.ShowDialog() = DialogResult.OK Then
            lProjectFile.Text = od.FileName
        End If
    End Sub

    Private Sub BtnSet_Click(sender As Object, e As EventArgs) Handles btnSet.Click
        lResMsg.Text = ""
        ChangOffset()
    End Sub

    Private Sub BtnQuit_Click(sender As Object, e As EventArgs) Handles btnQuit.Click
        Me.Close()
    End Sub

    Private Function GetTtpFileName() As String
        Dim res As String = ""
        Dim SaveDialog As New SaveFileDialog With {
            .CheckPathExists = True,
            .DefaultExt = "ttp",
            .FileName = "",
            .Filter = "TTP|*.ttp|ALL|*.*",
            .InitialDirectory = TTPpath,
            .RestoreDirectory = True,
            .OverwritePrompt = True
        }
        If SaveDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            res = SaveDialog.FileName
        End If
        Application.DoEvents()
        Return res
    End Function

    Private Sub ChangOffset()
        Dim SaveFilename As String = GetTtpFileName()
        If SaveFilename <> "" Then
            Try
                ' Path.Combine returns the label text unchanged when it is already a full path, as
                ' after picking a file.
                Dim Tpp_nowPrj As String = Path.Combine(TTPpath, lProjectFile.Text)

                If (PSC.LoadProject(Tpp_nowPrj) <> 0) Then
                    ' Leaving here still runs Finally, which reloads the current project.
                    Exit Sub
                End If

                Dim StrMpi() As String = NowMakerPlateInfo.Split(","c)
                ' The third field gives the plate count; pairs of values follow from the fourth
                ' field on.
                Dim makerPlateCount As Integer = CInt(StrMpi(2))
                ' Three values per plate (X, Y, Z), e.g. "P,a.ttp,2,10,20,30,40" gives
                ' {0.01,0,0.02,0.03,0,0.04}.
                Dim rigitbodyOffsetList(makerPlateCount * 3 - 1) As Single
                For i As Integer = 0 To makerPlateCount - 1
                    Dim idx As Integer = (i * 2)
                    rigitbodyOffsetList(i * 3 + 0) = CSng(StrMpi(idx + 3)) / 1000
                    rigitbodyOffsetList(i * 3 + 1) = 0
                    rigitbodyOffsetList(i * 3 + 2) = CSng(StrMpi(idx + 4)) / 1000
                Next

                ' Spinner values are divided by 1000 and negated before being passed on.
                Dim senserOffsetY As Single = -CSng(nudOffsmmY.Value / 1000)
                Dim senserOffsetZ As Single = -CSng(nudOffsmmZ.Value / 1000)
                PSC.SetOffset(rigitbodyOffsetList, senserOffsetY, senserOffsetZ, SaveFilename)
                lResMsg.Text = "Save " & Path.GetFileName(SaveFilename) & " - Complete!"
            Catch ex As Exception
                Logging.LogError(ex)
                MsgBox(ex.Message)
            Finally
                ' Restores PSC to the project that was loaded before, whether saving succeeded,
                ' failed or was skipped.
                PSC.LoadProject(NowTpp_)
            End Try
        End If
    End Sub
    Private Sub MakerPlateInfoRead()
        Try
            Dim MakerPlateInfoFile As String = Path.Combine(ApplicationInfo.ExecSystemFolder, cMakerPlateInfo)
            Dim mpLines() As String = File.ReadAllLines(MakerPlateInfoFile, Encoding.Default)

            MakerPlateList.Clear()

            ' A file with fewer than 9 lines, counting blank and comment lines, leaves the list
            ' and combo empty.
            If mpLines.Length >= 9 Then
                For Each l As String In mpLines
                    Dim l2 As String = l.Trim
                    ' Blank lines and lines starting with ';' are ignored.
                    If l2 <> "" AndAlso l2.First <> ";"c Then
                        MakerPlateList.Add(l2)
                    End If
                Next
            End If

            If MakerPlateList.Count > 0 Then
                cbMakerPlate.Items.Clear()
                For Each d As String In MakerPlateList
                    Dim nm As String = d.Split(","c)(0).Trim
                    cbMakerPlate.Items.Add(nm)
                Next
                ' Selecting the first item raises SelectedIndexChanged, which fills the project
                ' label.
                cbMakerPlate.SelectedIndex = 0
            End If
        Catch ex As Exception
            Logging.LogError(ex)
        End Try
    End Sub
End Class
