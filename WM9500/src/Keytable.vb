' Keeps a settings file of name, separator, value lines both as raw lines in strFD and as a
' name-to-value table in hashFD, so values can change without losing comments or layout. The Key
' setter rewrites matching lines through CangeVal or appends one through AddVal, and Save writes
' strFD back only after such a change. Option Compare Text makes = here case-insensitive, so a
' value differing only in case is not stored.
Option Compare Text
Imports System.Collections.Generic
Imports System.Text
Imports System.IO

Public Class KeyTable
  'パス
  Private ReadOnly KeyFile As String = ""
  Private ReadOnly strSeparator As String() = {}
  '元データ
  Private ReadOnly strFD As List(Of String) = New List(Of String)()
  'ハッシュデータ
  Private ReadOnly hashFD As Hashtable = New Hashtable()
  Private Changed As Boolean = False
  ''' <summary>
  ''' A missing file also makes Load throw but leaves this False, so the first Save creates the
  ''' file.
  ''' </summary>
  Private LoadFailed As Boolean = False


  Private Const cmt1 As String = "    ;"
  Private Const cmt2 As String = vbTab & ";"

  '/******************************************************************************/
  '/* 機  能    : コンストラクタ                                                 */
  '/* 機能説明  :                                                                */
  '/* 変更履歴  : V1.0.00  2015/1/01                                             */
  '/******************************************************************************/
  Public Sub New(ByVal FilePath As String, Optional ByVal Separator As String = " =")
    KeyFile = FilePath
    ' This String.Split overload takes a String array, so the single separator is wrapped in one.
    strSeparator = {Separator}
    Call Load()
  End Sub

  '/******************************************************************************/
  '/* 機  能    : ハッシュ                                                       */
  '/* 機能説明  :                                                                */
  '/* 変更履歴  : V1.0.00  2015/1/01                                             */
  '/******************************************************************************/
  Default Public Property Key(ByVal Name As String) As String
    Get
      Try
        ' A missing name yields Nothing rather than throwing; VB's = treats Nothing as equal to an
        ' empty string, so callers see it as empty.
        Return (CType(hashFD(Name), String))
      Catch ex As Exception
        Return ("")
      End Try
    End Get
    Set(ByVal value As String)
      Dim Nowvla As String = ""
      Try
        Nowvla = CType(hashFD(Name), String)
      Catch ex As Exception
      End Try
      If (value = Nowvla) Then Exit Property
      ' An empty current value also takes the append path, so a name listed with no value gets a
      ' second line, which wins on the next Load.
      If (Nowvla = "") Then
        AddVal(Name, value) '新規追加
      Else
        CangeVal(Name, Nowvla, value) '行変更
      End If
    End Set
  End Property
  Public Function GetKey(ByVal Name As String, Optional ByVal Def As String = "") As String
    Dim st = Key(Name)
    ' Writing the default marks the table changed, so the next Save adds it to the file.
    If (st = "") Then
      'デフォルトがあればそれを返す
      st = Def
      ' デフォルト値が設定されている場合は書き込んでおく
      If (Def <> "") Then
        Key(Name) = Def
      End If
    End If
    Return (st)
  End Function

#Region "セーブロード"
  '/******************************************************************************/
  '/* 機  能    : セーブ                                                         */
  '/* 機能説明  :                                                                */
  '/* 変更履歴  : V1.0.00  2015/1/01                                             */
  '/******************************************************************************/
  Public Sub Save()
    Try
      ' If the write throws, Changed stays set so a later Save tries again; the error is not
      ' reported. A file that exists but could not be loaded is never overwritten.
      If (Changed) AndAlso Not LoadFailed Then
        File.WriteAllLines(KeyFile, strFD.ToArray(), System.Text.Encoding.Default)
      End If
      Changed = False
    Catch ex As Exception
    End Try
  End Sub
  '/******************************************************************************/
  '/* 機  能    : ロード                                                         */
  '/* 機能説明  :                                                                */
  '/* 変更履歴  : V1.0.00  2015/1/01                                             */
  '/******************************************************************************/
  Public Sub Load()
    Try
      ' Encoding.Default matches Save, so a load and save use the same encoding.
      Dim AllLine As String() = File.ReadAllLines(KeyFile, System.Text.Encoding.Default)
      strFD.AddRange(AllLine) 'ファイルの中身をコピーする
      For Each Line In AllLine
        Try
          Line = Line.Trim
          If (Line <> "") AndAlso (Not (Line.First() = ";")) Then 'コメント行以外
            ' Example with the default separator: "Speed = 100    ; max" splits into "Speed" and "
            ' 100    ; max"; the marker at index 4 leaves " 100", stored as Speed -> 100, and a
            ' later line with the same name overwrites it.
            Dim SpLine As String() = Line.Split(strSeparator, StringSplitOptions.None) 'XはYから
            If (SpLine.Length > 1) Then
              Dim p1 As Integer = SpLine(1).IndexOf(cmt1)  'コメントを分離する
              If (p1 < 0) Then p1 = SpLine(1).IndexOf(cmt2)
              If (p1 > 1) Then
                SpLine(1) = SpLine(1).Substring(0, p1)
              End If
              hashFD(SpLine(0).Trim()) = SpLine(1).Trim()
            End If
          End If
        Catch ex As Exception
        End Try
      Next Line
    Catch ex As Exception
      LoadFailed = File.Exists(KeyFile)
    End Try
  End Sub
#End Region

#Region "ファイルの変更"
  ''' <summary>
  ''' Rewrites every line starting with the name and a space, replacing the old value inside the
  ''' value text so its spacing stays. Example: "Speed = 100    ; max" set to 200 becomes "Speed =
  ''' 200", a tab, "; max", since a kept comment is rejoined with the tab marker.
  ''' </summary>
  Private Sub CangeVal(ByVal Name As String, ByVal Nowvla As String, ByVal value As String)
    Changed = True
    '登録内容も変える
    hashFD(Name) = value
    Dim nm As String = Name + " "
    For i As Integer = 0 To strFD.Count - 1
      If (strFD(i).IndexOf(nm) = 0) Then
        Dim SpLine As String() = strFD(i).Split(strSeparator, StringSplitOptions.None)
        Dim vls As String() = SpLine(1).Split({cmt1, cmt2}, StringSplitOptions.None)
        vls(0) = vls(0).Replace(Nowvla, value)
        If (vls.Length = 2) Then
          strFD(i) = SpLine(0) + strSeparator(0) + vls(0) + cmt2 + vls(1)
        Else
          strFD(i) = SpLine(0) + strSeparator(0) + vls(0)
        End If
      End If
    Next
  End Sub
  ''' <summary>
  ''' Appends name, separator and value with no padding, e.g. "Speed =200" for the default
  ''' separator.
  ''' </summary>
  Private Sub AddVal(ByVal Name As String, ByVal value As String)
    Changed = True
    hashFD(Name) = value
    strFD.Add(Name + strSeparator(0) + value)
  End Sub
#End Region

  ''' <summary>
  ''' Parses the current lines, added and changed ones included, as Load does, returning names and
  ''' values as equal-length arrays in file order with duplicates kept; on an outer failure the
  ''' ByRef arguments are left unchanged.
  ''' </summary>
  Public Sub GetEditData(ByRef sItem As String(), ByRef sData As String())
    Dim litem As List(Of String) = New List(Of String)()
    Dim ldata As List(Of String) = New List(Of String)()
    Try
      For Each Line In strFD
        Try
          Line = Line.Trim
          If (Line <> "") AndAlso (Not (Line.First() = ";")) Then 'コメント行以外
            Dim SpLine As String() = Line.Split(strSeparator, StringSplitOptions.None) 'XはYから
            If (SpLine.Length > 1) Then
              Dim p1 As Integer = SpLine(1).IndexOf(cmt1)  'コメントを分離する
              If (p1 < 0) Then p1 = SpLine(1).IndexOf(cmt2)
              If (p1 > 1) Then
                SpLine(1) = SpLine(1).Substring(0, p1)
              End If
              litem.Add(SpLine(0).Trim())
              ldata.Add(SpLine(1).Trim())
            End If
          End If
        Catch ex As Exception
        End Try
      Next Line
      sItem = litem.ToArray()
      sData = ldata.ToArray()
    Catch ex As Exception
    End Try
  End Sub
End Class
