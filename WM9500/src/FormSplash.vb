Imports System.Globalization

Public NotInheritable Class FormSplash

#Region "メンバー"

    '------------------------------------------------------
    ' メンバー
    '------------------------------------------------------

#End Region

#Region "イベント"

    '------------------------------------------------------
    ' イベント
    '------------------------------------------------------
    ''' <summary>
    ''' Form_Load
    ''' </summary>
    Private Sub FormSplash_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim currentCulture As CultureInfo = CultureInfo.CurrentUICulture
        ' Applicaiton Title
        Me.ApplicationTitle.Text = My.Resources.ResourceCommon.MsgFormSplash1
        ' Version
        Me.Version.Text = String.Format(My.Resources.ResourceCommon.MsgFormSplash2, My.Application.Info.Version.ToString)
        ' Copyright
        Me.Copyright.Text = My.Application.Info.Copyright
    End Sub

#End Region

#Region "メソッド"

    '------------------------------------------------------
    ' メソッド
    '------------------------------------------------------
    ''' <summary>
    ''' ログ追加
    ''' </summary>
    Public Sub AddLog(LogStr As String, Optional LineFeed As Boolean = True)
        Logging.Write(LogStr, Logging.Level.Msg)
        ' Without a line feed, "...  " is appended so the next entry continues on the same line.
        Dim nlCode As String = IIf(LineFeed, vbCrLf, "...  ")
        LabelLog.Text &= LogStr & nlCode
        ' The short pause and DoEvents let the label repaint before control returns to the caller.
        Threading.Thread.Sleep(50)
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' ログクリア
    ''' </summary>
    Public Sub ClearLog()
        LabelLog.Text = ""
        ' Pumps messages so the cleared label is redrawn at once.
        System.Windows.Forms.Application.DoEvents()
    End Sub

#End Region

End Class
