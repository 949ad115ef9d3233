' Dialog for moving, copying or deleting a result data folder, chosen by the combo box index (0
' move, 1 copy, 2 delete). The FromData and ToDir fields hold the chosen folders, and the text
' boxes are refreshed from them on activation and after each browse. Execute first requires
' Result.csv in the source folder and, except for delete, a target folder. It then builds the
' destination as the target plus the source folder's own name and hands the work to FileEx.
' Failures are logged and reported with a message naming the operation.
Option Compare Text

Imports System.IO
Imports System.Threading

Public Class FormDataTool
    ''' <summary>
    ''' The source starts at the application's document folder; the target starts empty, so move and
    ''' copy are refused until one is chosen.
    ''' </summary>
    Private FromData As String = ApplicationInfo.DocFolder
    Private ToDir As String = ""


    Private Sub FormDataTool_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' ComboBoxの描画モードをカスタムにする
        cbMode.DrawMode = DrawMode.OwnerDrawFixed

        ' 最初の項目を選択
        cbMode.SelectedIndex = 0
    End Sub

    Private Sub FormDataTool_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        tbFromData.Text = FromData
        tbToDir.Text = ToDir
    End Sub
    Private Sub BtnFrom_Click(sender As Object, e As EventArgs) Handles btnFrom.Click
        tbFromData.Text = ""
        ' Refresh repaints the cleared box right away, before the modal folder browser blocks the
        ' UI thread.
        tbFromData.Refresh()
        SelectFrom()
    End Sub


    Private Sub BtnTo_Click(sender As Object, e As EventArgs) Handles btnTo.Click
        tbToDir.Text = ""
        tbToDir.Refresh()
        SelectTo()
    End Sub

    Private Sub BtnExec_Click(sender As Object, e As EventArgs) Handles btnExec.Click
        Execute()
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ' ComboBoxの SelectedIndexChanged イベントハンドラ
    Private Sub CbMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbMode.SelectedIndexChanged
        ' Delete needs no target, so the target box and its browse button are disabled for that
        ' mode.
        Dim IsDelete As Boolean = (cbMode.SelectedIndex = 2)
        tbToDir.Enabled = Not (IsDelete)
        btnTo.Enabled = Not (IsDelete)
    End Sub

    ' ComboBoxの DrawItem イベントハンドラ
    Private Sub CbMode_DrawItem(sender As Object, e As DrawItemEventArgs) Handles cbMode.DrawItem

        Dim combo As ComboBox = TryCast(sender, ComboBox)
        If (combo Is Nothing) Then
            Return
        End If

        ' 背景を描画
        e.DrawBackground()

        ' 項目が選択されているかどうかに応じて文字色を決定
        ' DrawItemStateによる処理を優先
        If (e.Index >= 0) Then
            ' Both Using objects are disposed after each item, and the text is centered in the
            ' item bounds.
            Using sf As New StringFormat() With {.LineAlignment = StringAlignment.Center, .Alignment = StringAlignment.Center}, normalBrush As New SolidBrush(combo.ForeColor)
            Dim foreBrush As Brush = normalBrush ' 通常の文字色
            If ((e.State And DrawItemState.Selected) = DrawItemState.Selected) Then
                ' 選択されている場合はシステムの色を使用 (オプション)
                foreBrush = SystemBrushes.HighlightText
            End If

            ' テキストを描画
            e.Graphics.DrawString(combo.Items(e.Index).ToString(), combo.Font, foreBrush, e.Bounds, sf)
            End Using
        End If

    End Sub

    Private Sub SelectFrom()

        ' A cancelled browse returns "", which leaves the previous FromData in place.
        Dim SelectedPath As String = FolderBrowserDialogShow(FromData)
        If (SelectedPath <> "") Then
            FromData = SelectedPath
        End If
        tbFromData.Text = FromData
    End Sub
    Private Sub SelectTo()
        Dim SelectedPath As String = FolderBrowserDialogShow(ToDir)
        If (SelectedPath <> "") Then
            ToDir = SelectedPath
        End If
        tbToDir.Text = ToDir
    End Sub

    Private Sub Execute()
        ' Only a folder holding Result.csv is accepted as a result data folder.
        If (Not (CheckResultDataFolder(FromData))) Then
            MessageBox.Show(My.Resources.ResourceFormMain.Msg01)
            Return
        End If
        If (cbMode.SelectedIndex <> 2 AndAlso String.IsNullOrEmpty(ToDir)) Then
            MessageBox.Show("Choose a target folder.")
            Return
        End If
        ' msg is set before each operation so the Catch block can say which one failed.
        Dim msg As String = ""
        Try
            ' For example, FromData "C:\Docs\Run1" and ToDir "D:\Backup" give "D:\Backup\Run1"; in
            ' delete mode this value is built but unused.
            Dim ToData As String = Path.Combine(ToDir, Path.GetFileName(FromData))
            Select Case cbMode.SelectedIndex
                Case 0
                    msg = "Data Move Error."
                    FileEx.MoveFolder(FromData, ToData, True)
                Case 1
                    msg = "Data Copy Error."
                    FileEx.CopyFolder(FromData, ToData, True)
                Case 2
                    msg = "Data Delete Error."
                    ' Delete runs only after an explicit OK; Cancel ends silently.
                    Dim ret As MsgBoxResult = MsgBox(My.Resources.ResourceCommon.MsgDeleteData, MsgBoxStyle.OkCancel, "Data Tool")
                    If (ret = MsgBoxResult.Ok) Then
                        FileEx.DeleteFolder(FromData, True, 1)
                    End If

            End Select

        Catch ex As Exception
            Logging.LogError(ex)
            MsgBox(msg + vbCrLf + "    error : " + ex.Message, MsgBoxStyle.OkOnly, "Data Tool")
        End Try

    End Sub


    Private Function FolderBrowserDialogShow(ByRef DefForder As String) As String
        Dim ret As String = ""
        Using FolderBrowserDialog1 As New FolderBrowserDialog
        ' 上部に表示する説明テキストを指定する
        FolderBrowserDialog1.Description = "Choose your save files path."
        ' An empty or missing folder falls back to My Documents as the starting selection.
        If (Directory.Exists(DefForder)) Then
            FolderBrowserDialog1.SelectedPath = DefForder
        Else
            ' 選択済みのパスを指定する
            FolderBrowserDialog1.SelectedPath =
                    Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If

        Logging.Write("SelectedPath=" + FolderBrowserDialog1.SelectedPath, Logging.Level.Msg)

        ' These FileEx fields are set before the background thread running
        ' FileEx.FolderBrowserDialog_EnsureVisible starts, because ShowDialog then blocks this
        ' thread.
        FileEx._Owner = Me.Handle
        FileEx.mForm = Me
        FileEx.SelectedPath = FolderBrowserDialog1.SelectedPath
        ' As a background thread, it does not keep the process alive after the application exits.
        Dim mThread As New Thread(AddressOf FileEx.FolderBrowserDialog_EnsureVisible) With {
            .IsBackground = True
        }
        mThread.Start()

        ' ダイアログを表示する
        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.OK Then
            ret = FolderBrowserDialog1.SelectedPath
        Else
            ret = ""
        End If
        End Using
        Return ret
    End Function
    Private Function CheckResultDataFolder(PathName As String) As Boolean
        Dim aResult As Boolean = False
        ' Result.csv is looked for only directly inside the folder, not in its subfolders.
        Dim CsvFile As String = Path.Combine(PathName, "Result.csv")   ' Csvファイル名

        aResult = File.Exists(CsvFile)

        Return (aResult)
    End Function


End Class
