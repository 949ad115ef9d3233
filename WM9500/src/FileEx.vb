' Static helpers for file and folder work, plus a routine that finds an open folder-browser dialog
' through Win32 calls and makes it show a path. Most file operations return 0 on success and -1 on
' any exception, and show the exception text in a message box only when dispErrorMessage is True,
' so callers check the integer instead of catching. Folder enumeration swallows errors and returns
' whatever it gathered. The dialog routine reads the shared fields _Owner, mForm and SelectedPath,
' which must be set before it runs. Option Compare Text makes its class-name test
' case-insensitive.
Option Compare Text

Imports System
Imports System.IO
Imports System.Drawing
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Text
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Globalization


Public Class FileEx

    ' ---------------------------------------------------------------------- --
    '  Selectの表記（ディレクトリチェンジするとき）
    ' ---------------------------------------------------------------------- --
    Public Shared SelectedPath As String
    ' ---------------------------------------------------------------------- --
    '  取得するWindowの関係  
    ' ---------------------------------------------------------------------- --
    ' "#32770" = ダイアログ用
    Enum GW
        HWNDFIRST = 0 ' 最初のウィンドウを返す
        HWNDLAST = 1  ' 最後のウィンドウを返す
        HWNDNEXT = 2  ' 取得したウィンドウを基に検索し、次の位置にあるウィンドウを返す
        HWNDPREV = 3  ' 取得したウィンドウを基に検索し、前の位置にあるウィンドウを返す
        OWNER = 4     ' 取得したウィンドウのオーナー ウィンドウを返す
        CHILD = 5     ' 取得したウィンドウの子ウィンドウを返す
        ENABLEDPOPUP = 6
    End Enum

    ' ---------------------------------------------------------------------- --
    '  ウィンドウの識別する為の記載
    ' ---------------------------------------------------------------------- --
    ' Window Class
    ' ・#32770 (ダイアログ)
    ' ----------------------------------------------------------------------
    Public Shared _Owner As IntPtr
    ''' <summary>
    ''' Must be set before FolderBrowserDialog_EnsureVisible runs; if it is Nothing, reading its
    ''' Controls throws and the routine silently does nothing.
    ''' </summary>
    Public Shared mForm As System.Windows.Forms.Form

    <DllImport("user32.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function GetDesktopWindow() As IntPtr
    End Function
    <DllImport("user32.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function GetWindow(ByVal hwnd As IntPtr, ByVal wCmd As Integer) As Integer
    End Function
    ''' <summary>
    ''' Bound to the ANSI entry point; the class name is written into the StringBuilder, and
    ''' nMaxCount includes the terminating null.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetClassNameA", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function GetClassName(ByVal hwnd As IntPtr, ByVal lpClassName As System.Text.StringBuilder, ByVal nMaxCount As Integer) As Integer
    End Function
    ''' <summary>
    ''' The MarshalAs attributes pass both strings as wide strings despite CharSet.Ansi; Nothing for
    ''' either string matches any class or title.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function FindWindowExW(ByVal hWndParent As IntPtr, ByVal hWndChildAfter As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszClass As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszWindow As String) As IntPtr
    End Function
    ''' <summary>
    ''' lParam is marshalled as a pointer to a wide string, which is how a path is handed to the
    ''' dialog.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Ansi, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function SendMessageW(ByVal hWnd As IntPtr, ByVal msg As UInt32, ByVal wParam As Integer, <MarshalAs(UnmanagedType.LPWStr)> ByVal lParam As String) As IntPtr
    End Function

    ''' <summary>
    ''' An existing folder is not an error and returns 0; CreateDirectory also builds any missing
    ''' parent folders.
    ''' </summary>
    Public Shared Function CreateFolder(ByVal pathName As String, ByVal dispErrorMessage As Boolean) As Integer
        Dim iRet = 0 ' success
        Try
            If Not Directory.Exists(pathName) Then
                System.IO.Directory.CreateDirectory(pathName)
            End If
        Catch ex As Exception
            iRet = -1
            If True = dispErrorMessage Then
                MessageBox.Show(ex.Message, "[FileEx] CreateFolder()")
            End If
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Deletes recursively and checks again after each attempt, waiting between tries while the
    ''' folder still exists. With retryCount 0 or less the loop never runs and 0 is returned without
    ''' deleting. An exception ends all retries at once.
    ''' </summary>
    Public Shared Function DeleteFolder(ByVal pathName As String, ByVal dispErrorMessage As Boolean, Optional ByVal retryCount As Integer = 1) As Integer
        Dim iRet = 0 ' success
        Try
            For i = 0 To retryCount - 1
                If Directory.Exists(pathName) Then
                    System.IO.Directory.Delete(pathName, True)
                End If
                If Not Directory.Exists(pathName) Then
                    Exit For
                End If
                Wait.bj(100)
            Next
        Catch ex As Exception
            iRet = -1
            If True = dispErrorMessage Then
                MessageBox.Show(ex.Message, "[FileEx] DeleteFolder()")
            End If
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Directory.Move fails when the target already exists or lies on another volume; MoveFolder2
    ''' can cross volumes.
    ''' </summary>
    Public Shared Function MoveFolder(ByVal PathSrc As String, ByVal PathDst As String, ByVal dispErrorMessage As Boolean) As Integer
        Dim iRet = 0 ' success
        Try
            System.IO.Directory.Move(PathSrc, PathDst)
        Catch ex As Exception
            iRet = -1
            If True = dispErrorMessage Then
                MessageBox.Show(ex.Message, "[FileEx] MoveFolder()")
            End If
        End Try
        Return iRet
    End Function

    Public Shared Function MoveFolder2(ByVal PathSrc As String, ByVal PathDst As String, ByVal dispErrorMessage As Boolean) As Integer
        Dim iRet = 0 ' success
        Try
            ' Windows shows its own error dialogs, and a user cancel raises no exception because
            ' of UICancelOption.DoNothing.
            My.Computer.FileSystem.MoveDirectory(PathSrc, PathDst, FileIO.UIOption.OnlyErrorDialogs, FileIO.UICancelOption.DoNothing)
        Catch ex As Exception
            iRet = -1
            If True = dispErrorMessage Then
                MessageBox.Show(ex.Message, "[FileEx] MoveFolder()")
            End If
        End Try
        Return iRet
    End Function


    ''' <summary>
    ''' Recursive copy. An exception in this level's file loop skips its remaining files and all its
    ''' subfolders. A failed subfolder sets -1, but the other subfolders are still tried.
    ''' </summary>
    Public Shared Function CopyFolder(ByVal PathSrc As String, ByVal PathDst As String, ByVal dispErrorMessage As Boolean) As Integer
        Dim iRet = 0 ' success
        Try
            Dim FileNameSrc As String()
            Dim FileNameDst As String
            Dim strFileName As String
            Dim i As Integer

            ' ターゲットフォルダがない場合
            If Not Directory.Exists(PathDst) Then
                ' 作成する
                System.IO.Directory.CreateDirectory(PathDst)
            End If

            ' ファイル取得
            FileNameSrc = System.IO.Directory.GetFiles(PathSrc)
            ' コピー実行
            For i = 0 To FileNameSrc.Count - 1
                strFileName = Path.GetFileName(FileNameSrc(i))
                FileNameDst = Path.Combine(PathDst, strFileName)
                ' File.Copy without overwrite throws when the target exists. The copy then stops,
                ' and files already copied stay.
                File.Copy(FileNameSrc(i), FileNameDst)
            Next
            ' Subfolders are copied the same way.
            For Each SubDir As String In Directory.GetDirectories(PathSrc)
                ' When dispErrorMessage is True, the failing inner call has already shown its own
                ' message.
                If CopyFolder(SubDir, Path.Combine(PathDst, Path.GetFileName(SubDir)), dispErrorMessage) <> 0 Then iRet = -1
            Next
        Catch ex As Exception
            iRet = -1
            If True = dispErrorMessage Then
                MessageBox.Show(ex.Message, "[FileEx] CopyFolder()")
            End If
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' No overwrite: an existing fileDst makes the copy fail and return -1.
    ''' </summary>
    Public Shared Function CopyFile(ByVal fileSrc As String, ByVal fileDst As String, ByVal dispErrorMessage As Boolean) As Integer
        Dim iRet = 0 ' success
        Try
            System.IO.File.Copy(fileSrc, fileDst)
        Catch ex As Exception
            iRet = -1
            If True = dispErrorMessage Then
                MessageBox.Show(ex.Message, "[FileEx] CopyFile()")
            End If
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' File.Delete does not throw for a missing file, so a path that does not exist still returns
    ''' 0.
    ''' </summary>
    Public Shared Function DeleteFile(ByVal filePath As String, ByVal dispErrorMessage As Boolean) As Integer
        Dim iRet = 0
        Try
            File.Delete(filePath)
        Catch ex As Exception
            iRet = -1
            If True = dispErrorMessage Then
                MessageBox.Show(ex.Message, "[FileEx] DeleteFile()")
            End If
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Walks Rank levels up. For "C:\a\b\c", Rank 2 gives "C:\a"; Rank 1 or less gives just
    ''' "C:\a\b". Going past the root makes GetParent return Nothing, so ToString throws and "" is
    ''' returned: "C:\a" with Rank 2 gives "".
    ''' </summary>
    Public Shared Function GetParentFolder(ByVal PathName As String, ByVal Rank As Integer) As String
        Try
            GetParentFolder = System.IO.Directory.GetParent(PathName).ToString
            For i As Integer = 1 To Rank - 1
                GetParentFolder = System.IO.Directory.GetParent(GetParentFolder).ToString
            Next
        Catch ex As Exception
            GetParentFolder = ""
        End Try
    End Function

    ''' <summary>
    ''' Only the last path part is parsed, using invariant culture and an exact format, so a name
    ''' with any extra character fails. A path ending in a backslash has an empty last part and
    ''' returns False.
    ''' </summary>
    Public Shared Function CheckDateFolder(ByVal PathName As String, ByVal FormatString As String) As Boolean
        Dim bRet As Boolean = True
        Try
            Dim s As String = Path.GetFileName(PathName)
            DateTime.ParseExact(s, FormatString, DateTimeFormatInfo.InvariantInfo, DateTimeStyles.None)
        Catch ex As Exception
            bRet = False
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Depth is measured by counting backslash-separated parts. For "C:\data" (2 parts),
    ''' "C:\data\x\y" (4 parts) matches Rank 2. A trailing backslash on PathName adds an empty part
    ''' and shifts the match by one. Forward slashes are not counted.
    ''' </summary>
    Public Shared Function GetFolders(ByVal PathName As String, ByVal Rank As Integer) As String()
        Dim SubFolders As String() = {}
        Dim lstSubFolders As New List(Of String)

        Try
            ' The whole subtree is collected before filtering, so the cost depends on the tree
            ' size, not on Rank.
            Dim subFoldersAll = GetAllFolders(PathName)
            Dim parentDirList() As String = PathName.Split("\")
            For i As Integer = 0 To subFoldersAll.Count - 1
                Dim thisDirList() As String = subFoldersAll(i).Split("\")
                If (thisDirList.Count - parentDirList.Count) = Rank Then
                    lstSubFolders.Add(subFoldersAll(i))
                End If
            Next
        Catch ex As Exception

        End Try
        Return lstSubFolders.ToArray
    End Function

    ''' <summary>
    ''' Depth-first, with each folder listed before its descendants. An unreadable folder yields an
    ''' empty array from GetFoldersTopOnly, so that branch is skipped rather than ending the walk.
    ''' </summary>
    Private Shared Function GetAllFolders(ByVal PathName As String) As List(Of String)
        Dim lst As New List(Of String)
        For Each s As String In GetFoldersTopOnly(PathName)
            lst.Add(s)
            lst.AddRange(GetAllFolders(s))
        Next
        Return lst
    End Function

    Public Shared Function GetFoldersTopOnly(ByVal PathName As String) As String()
        Dim SubFolders As String() = {}
        Try
            SubFolders = System.IO.Directory.GetDirectories(PathName, "*", System.IO.SearchOption.TopDirectoryOnly)
        Catch ex As Exception

        End Try
        Return SubFolders
    End Function

    Public Shared Function SelectFileOpen(ByVal InitDir As String, ByVal InitFile As String, ByVal Filter As String) As String
        ' Late-bound through Object, so member calls resolve at run time. Returns "" on cancel;
        ' InitDir must not be Nothing, since Trim would throw outside any Try.
        Dim ofd As Object = New OpenFileDialog
        Dim ret As String = ""
        Dim Value As String = InitDir
        ofd.InitialDirectory = Value.Trim
        ofd.Filter = Filter
        ofd.FilterIndex = 1
        ofd.FileName = InitFile
        If CInt(ofd.ShowDialog) = DialogResult.OK Then
            ret = ofd.FileName
        End If
        ofd.Dispose()
        Return ret
    End Function

    ''' <summary>
    ''' The added backslash keeps "C:\data2" from counting as under "C:\data". The folder itself
    ''' counts only if InDir ends with a backslash. No normalisation of ".." or "/" is done.
    ''' </summary>
    Public Shared Function IsUnderDirectory(InDir As String, OutDir As String) As Boolean
        If Not OutDir.EndsWith("\") Then OutDir += "\"
        Return InDir.StartsWith(OutDir, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Empties PathName but keeps it. Subfolders go first, then files; the first failure stops the
    ''' rest, leaving a partly cleared folder.
    ''' </summary>
    Public Shared Function ClearFolder(PathName As String, ByVal dispErrorMessage As Boolean) As Integer
        Dim iRet = 0 ' success
        Try
            ' フォルダ
            Dim fd = Directory.GetDirectories(PathName, "*", System.IO.SearchOption.TopDirectoryOnly)
            Dim ix As Integer
            For ix = 0 To fd.Length - 1
                Directory.Delete(fd(ix), True)
            Next

            ' ファイル
            Dim fl = Directory.GetFiles(PathName)
            For ix = 0 To fl.Length - 1
                File.Delete(fl(ix))
            Next
        Catch ex As Exception
            iRet = -1
            If True = dispErrorMessage Then
                MessageBox.Show(ex.Message, "[FileEx] ClearFolder()")
            End If
        End Try

        Return iRet

    End Function
    ''' <summary>
    ''' Returns free space in GiB as a fraction: 53687091200 bytes / 1073741824 gives 50. On failure
    ''' the error is logged and -1 is returned.
    ''' </summary>
    Public Shared Function RemainDiskFree(ByVal Drive As String) As Double
        Dim DI_Free As Double = -1
        Try
            ' 対象ドライブの情報取得
            Dim di As DriveInfo = New DriveInfo(Drive)
            ' 空きの大きさをGB単位で取得
            DI_Free = di.TotalFreeSpace / (1024 * 1024 * 1024)
        Catch ex As Exception
            Logging.LogError(ex)
        End Try
        Return DI_Free
    End Function

#Region "FolderBrowserDialogで選択ディレクトリを表示する"

    Public Shared Sub FolderBrowserDialog_EnsureVisible()
        ' The pause gives the dialog time to appear, so this must run while the dialog is open,
        ' not after a blocking ShowDialog returns.
        System.Threading.Thread.Sleep(500)
        Dim w As IntPtr
        Dim buf As StringBuilder = New StringBuilder(256)
        Try
            Dim ct As Control.ControlCollection = mForm.Controls
            w = GetDesktopWindow()
            ' Scans top-level windows for one owned by _Owner whose class is "#32770"; _Owner must
            ' be the owner handle the dialog was shown with.
            w = GetWindow(w, FileEx.GW.CHILD)
            Do Until w = IntPtr.Zero
                If GetWindow(w, FileEx.GW.OWNER) = _Owner Then
                    GetClassName(w, buf, 255)
                    If buf.ToString = "#32770" Then
                        Exit Do
                    End If
                End If
                w = GetWindow(w, FileEx.GW.HWNDNEXT)
            Loop
            ' No matching dialog was found, so nothing is changed.
            If w = IntPtr.Zero Then Exit Sub
            Dim wz As IntPtr = IntPtr.Zero
            Dim tz As IntPtr = IntPtr.Zero
            Dim cnt As Int32 = 0
            Do
                cnt += 1
                If cnt > 1000 Then Return
                ' Each pass moves wz to the next child and looks for a tree view inside it. When
                ' the children run out, wz becomes zero and the next pass starts from the first
                ' child again. About 1000 passes at 5 ms each bound the wait.
                wz = FileEx.FindWindowExW(w, wz, Nothing, Nothing)
                tz = FileEx.FindWindowExW(wz, IntPtr.Zero, "SysTreeView32", Nothing)
                System.Threading.Thread.Sleep(5)
            Loop While tz = IntPtr.Zero
            ' The dialog receives SelectedPath with wParam 1; the tree view gets the follow-up
            ' message only when that send returns zero.
            If FileEx.SendMessageW(w, &H46A, 1, SelectedPath) = IntPtr.Zero Then
                FileEx.SendMessageW(tz, &H7, 0, Nothing)
            End If
        Catch ex As Exception

        End Try

    End Sub

#End Region
End Class
