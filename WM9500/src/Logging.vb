' Appends timestamped messages to one file per day under the user's Documents folder, filtered by
' a shared level and by the StopFlg bit mask. StartLog sets the level, prunes old files through
' DeleteLog and writes a header; Write does the filtering and the locked append every other helper
' goes through. Nothing here creates the log folder, and Write stays silent when it is missing.
Imports System.Text
Imports System.Reflection
Imports System.IO
Public Class Logging
#Region "ログ出力レベル"
  ''' <summary>
  ''' Order matters: lower values are more severe, and Write keeps a message only when its level is
  ''' not above LogLevel. With Warn set, Errs and Warn are written and Msg is skipped; Silent turns
  ''' everything off.
  ''' </summary>
  Public Enum Level
    Silent
    Errs
    Warn
    Msg
  End Enum
  Private Shared LogLevel_ As Level = Level.Msg
  Public Shared Property LogLevel As Level
    Get
      Return LogLevel_
    End Get
    Set(value As Level)
      LogLevel_ = value
    End Set
  End Property
  Public Shared Function ToStr(ByVal lvl As Level) As String
    Return System.Enum.GetName(GetType(Level), lvl)
  End Function
  Public Shared Function FromStr(ByVal lvl As String) As Level
    Dim slist = System.Enum.GetNames(GetType(Level))
    ' GetNames lists names in value order and the values run 0 to 3, so the index is the level; an
    ' unknown name gives -1, which as LogLevel skips every Write.
    Return Array.IndexOf(Of String)(slist, lvl)
  End Function
#End Region

  'ログ出力の有効無効
  Private Shared StopFlg As UInteger = 0

  'ログ出力先ディレクトリ
  Private Shared ReadOnly LogDir As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\WM9500\Log"
  'ログ出力初期化で算出してしまえば結合する必要がない
  Private Shared ReadOnly LogFileName As String = Path.Combine(LogDir, Now.ToString("yyyyMMdd") + ".log")

  '排他処理用オブジェクト
  Private Shared ReadOnly SyncLockObj As New Object

#Region "クラス初期化・終了時に呼んでおく"
  Public Shared Sub DeleteLog(ByVal nDay As Integer)
    Logging.Write("DeleteLog-Start")
    Try
      Dim files() As String = Directory.GetFiles(LogDir, "*.log")
      For Each logFile In files
        '指定日数より前のファイルを消す
        Dim s As DateTime = File.GetCreationTime(logFile)
        ' TimeSpan.Days counts whole days, so with nDay = 7 a file goes at 8 days; one failure
        ' ends the loop.
        If (Now.Subtract(s).Days > nDay) Then
          Logging.Write("DeleteLog - " + logFile)
          File.Delete(logFile)
        End If
      Next logFile
    Catch ex As Exception
    End Try
    Logging.Write("DeleteLog-ENd")
  End Sub

  Public Shared Sub StartLog(ByVal Lvl As Level, ByVal DelDy As Integer)
    LogLevel = Lvl
    DeleteLog(DelDy)
    Dim myAssembly As Assembly = Assembly.GetExecutingAssembly()
    Logging.Write("============================================================================")
    Logging.Write("        File = " + myAssembly.GetName().Name)
    Logging.Write("============================================================================")
    Logging.Write("     Version = " + myAssembly.GetName().Version.ToString())
    Logging.Write("   TimeStamp = " + File.GetLastWriteTime(myAssembly.Location).ToString("yyyy/MM/dd_HH:mm:ss"))
    Logging.Write("        Path = " + Assembly.GetExecutingAssembly.Location)
    Logging.Write("       Debug = " + System.Diagnostics.Debugger.IsAttached.ToString())
    Logging.Write("         Arg = " + Environment.CommandLine)
    Logging.Write("============================================================================")
    Logging.Write("Prog Start : " + Logging.UseMemory)
  End Sub

#End Region

#Region "ログの出力"
  'ログとして落とすメッセージを投げる
  Public Shared Sub Write(ByVal MsgStr As String, Optional ByVal State As Level = Level.Msg)
    Try
      If LogLevel_ = Level.Silent Then Exit Sub
      If StopFlg <> 0 Then Exit Sub 'ストップフラグが立っている場合は記録しない
      If (State > LogLevel_) Then Exit Sub '小さいほうが重大なので全部記録

      If Directory.Exists(LogDir) Then
        Dim msg As String = Format(Now(), "dd HH:mm:ss.fff") + " " + MsgStr + ControlChars.CrLf
        SyncLock (SyncLockObj)
          File.AppendAllText(LogFileName, msg, System.Text.Encoding.Default)
        End SyncLock
      End If
    Catch ex As Exception
    End Try
  End Sub

  'メソッド名称の取得
  Private Shared Function GetSubName() As String
    ' Frame 0 is this function and frame 1 WriteSub, so frame 2 is the method that called
    ' WriteSub.
    Dim strName As String = New System.Diagnostics.StackFrame(2).GetMethod().Name
    Return (strName + ":")
  End Function

  'ログとして落とすメッセージを投げる
  Public Shared Sub WriteSub(ByVal msgstr As String)
    Logging.Write(GetSubName() + msgstr + "  : " + Logging.UseMemory)
  End Sub

#End Region

#Region "ログの便利系関数"
  'エラーをログに出力する関数
  Public Shared Sub LogError(ByVal ex As Exception)
    ' Clears every stop bit, so errors are written and logging stays resumed afterwards.
    StopFlg = 0
    Write("Error Msg : " + ex.Message, Level.Errs)
    Write("      Sub : " + ex.TargetSite?.Name, Level.Errs)
    Write("      Src : " + ex.Source, Level.Errs)
    Write("      Stk : " + ex.StackTrace, Level.Errs)
  End Sub

  ' ログ出力の停止・再開
  Public Shared Sub LogStop(ByVal bn As Integer)
    ' Each bn is one bit, and Write skips while any bit is set. Example: bn = 3 sets value 8.
    StopFlg = StopFlg Or CUInt(2 ^ bn)
  End Sub
  Public Shared Sub LogStart(ByVal bn As Integer)
    ' Clears the bit for bn; other bits stay, and clearing a bit that is not set changes nothing.
    StopFlg = StopFlg And Not CUInt(2 ^ bn)
  End Sub

  '改行記号をエスケープシーケンスに置き換え
  Public Shared Function StrDelim(ByVal msg As String) As String
    Return (msg.Replace(ControlChars.Cr, "\r").Replace(ControlChars.Lf, "\n"))
  End Function


#End Region

#Region "GetMemoryStatus"
  ' メモリ使用状況 
  Public Shared Function UseMemory() As String
    ' Managed heap bytes over 1,048,576 with two decimals, e.g. 5,242,880 bytes gives 5.00MiB.
    Return ((GC.GetTotalMemory(False) / (1024 * 1024)).ToString("F2") + "MiB")
  End Function
#End Region

#Region "バイナリデータの文字列化"
  Public Shared Function StrAscii(ByVal Bin() As Byte, Optional ByVal kugiri As String = ",") As String
    ' Each byte becomes two uppercase hex digits, e.g. {1, 255} gives 01,FF.
    Dim ss As String() = Array.ConvertAll(Of Byte, String)(Bin, Function(byt) byt.ToString("X2"))
    Return (String.Join(kugiri, ss))
  End Function
#End Region
End Class
