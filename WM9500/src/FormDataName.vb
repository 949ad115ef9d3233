' Shows a dialog that asks for a data name and turns it into a folder path under the parent folder
' given to the constructor. On OK, the name is trimmed and checked for characters that Windows
' forbids in file and folder names. When overwrite checking is on, it is also checked against
' existing folders. Only when both checks pass is the combined path stored in DataFolderPath and
' the dialog closed with OK, so callers should read DataFolderPath only after that result.
Option Compare Text

Imports System.IO

Public Class FormDataName
    Private ReadOnly ParentFolder As String
    Private DataFolder As String
    ''' <summary>
    ''' ReadOnly still allows the constructor to replace this default with the caller's value.
    ''' </summary>
    Private ReadOnly CheckOverwrite As Boolean = True

    Public ReadOnly Property DataFolderPath As String
        Get
            Return DataFolder
        End Get
    End Property

    Public Sub New(ParentFolder As String, DataName As String, Optional _CheckOverwrite As Boolean = True)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.ParentFolder = ParentFolder
        TextBoxDataName.Text = DataName
        CheckOverwrite = _CheckOverwrite

    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Dim msg As String = ""
        Dim strDataName As String = TextBoxDataName.Text.Trim
        Dim strDataFolder As String = ""

        ' A blank or all-space name is ignored silently and the dialog stays open.
        If (strDataName = "") Then
            Return
        End If
        If (msg = "") Then
            ' ファイルやフォルダに使用出来ない文字列が含まれていないか
            Dim invalidChars() As String = {"\", "/", ":", "*", "?", """", "<", ">", "|"}

            Dim ResultStr As String = ""
            ' Every forbidden character found is collected, so "a/b:c" yields " / :" and the
            ' message ends with "( / : )".
            For idx As Integer = 0 To invalidChars.Length - 1
                If strDataName.Contains(invalidChars(idx)) Then
                    ResultStr = ResultStr + " " + invalidChars(idx)
                End If
            Next
            If (ResultStr <> "") Then
                msg = My.Resources.ResourceCommon.MsgFormDataName1 + "(" + ResultStr + " )"
            End If

        End If
        If (msg = "") Then
            strDataFolder = Path.Combine(ParentFolder, strDataName)
            ' With checking disabled, an existing folder is accepted and its path is returned
            ' as-is.
            If (CheckOverwrite = True AndAlso Directory.Exists(strDataFolder)) Then
                msg = My.Resources.ResourceCommon.MsgFormDataName2
            End If
        End If

        If (msg <> "") Then
            MsgBox(msg, MsgBoxStyle.Exclamation)
            Return
        End If

        ' DataFolder is assigned only here, so it stays Nothing after a cancel or a rejected name.
        DataFolder = strDataFolder
        Me.DialogResult = DialogResult.OK

    End Sub
    Private Sub TextBoxDataName_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxDataName.KeyDown
        ' Enter only moves focus to OK; the user still has to click it or press Enter again on the
        ' button.
        If (e.KeyCode = Keys.Enter) Then
            Me.ButtonOK.Focus()
        End If
    End Sub

End Class
