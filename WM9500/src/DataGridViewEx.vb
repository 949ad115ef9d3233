' Wraps one WinForms DataGridView so that callers address rows and columns by the text in their
' header cells. GetRowIndex and GetColIndex turn that text into indices before most reads, writes,
' style changes and selection calls. Columns are built first, then rows are added and labelled
' through AddRowHeader, AddRow or RenumberRowHeader, because name lookups only work on rows whose
' header cell holds a value. Values move in and out as strings, converted according to each cell's
' FormattedValueType, and the input checks read them through GetData and select the offending row
' when a check fails. Most public members catch every exception, show it in a message box and
' return a default such as an empty string, Nothing, False or 0 instead of throwing. Option
' Compare Text makes the = and <> string tests here case-insensitive, while header lookups and
' searches use String.CompareTo, which it does not affect.
Option Compare Text

Public Class DataGridViewEx
    ''' <summary>
    ''' The grid that every member acts on. The constructor replaces the initial instance with the
    ''' caller's grid, so all changes appear directly in that control.
    ''' </summary>
    Private ReadOnly gridObj As New DataGridView

    ''' <summary>
    ''' Only keeps a reference to the given grid; no columns, rows or settings are changed here.
    ''' </summary>
    Public Sub New(ByVal grid As DataGridView)
        Try
            Me.gridObj = grid
        Catch ex As Exception
            ShowError("DataGridViewEx", "New()に失敗しました。", ex.Message)
        End Try
    End Sub

    'クリア
    Public Sub Clear()
        ' Removes every column and row, so all name lookups return -1 afterwards until the grid is
        ' rebuilt.
        Try
            gridObj.Columns.Clear()
            gridObj.Rows.Clear()
        Catch ex As Exception
            ShowError("DataGridViewEx", "Clear()に失敗しました。", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the message and the detail text on separate lines with an information icon; RemoveRow
    ''' is its only caller.
    ''' </summary>
    Private Sub ShowInfo(ByVal title As String, ByVal message As String, ByVal info As String)
        MessageBox.Show(String.Format("{0}{1}{2}", message, Environment.NewLine, info), title, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    ''' <summary>
    ''' Same layout with an exclamation icon. For caught exceptions the title is "DataGridViewEx"
    ''' and the detail is the exception message. For names that do not resolve the title is
    ''' "Warning" and the detail is empty.
    ''' </summary>
    Private Sub ShowError(ByVal title As String, ByVal message As String, ByVal info As String)
        MessageBox.Show(String.Format("{0}{1}{2}", message, Environment.NewLine, info), title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

#Region "追加系"
    'テキスト列追加
    Public Sub AddTextColumn(ByVal name As String, ByVal width As Integer, Optional ByVal editable As Boolean = True, Optional ByVal visible As Boolean = True, Optional ByVal sortMode As DataGridViewColumnSortMode = DataGridViewColumnSortMode.NotSortable, Optional ByVal alignment As DataGridViewContentAlignment = DataGridViewContentAlignment.MiddleLeft, Optional ByVal frozen As Boolean = False)
        Try
            ' HeaderText is also the key GetColIndex matches, so when two columns share a title
            ' only the leftmost is reachable by name. SortMode defaults to NotSortable, so header
            ' clicks do not reorder rows and row indices stay stable.
            Dim col As New DataGridViewTextBoxColumn With {
                .HeaderText = name,
                .Width = width,
                .ValueType = GetType(System.String),
                .ReadOnly = Not editable,
                .Visible = visible,
                .SortMode = sortMode
            }
            col.DefaultCellStyle.Alignment = alignment
            ' A frozen column stays in place during horizontal scrolling, and DataGridView also
            ' freezes the columns to its left.
            col.Frozen = frozen
            gridObj.Columns.Add(col)
        Catch ex As Exception
            ShowError("DataGridViewEx", "AddTextColumn()に失敗しました。", ex.Message)
        End Try
    End Sub

    'チェックボックス列追加
    Public Sub AddCheckBoxColumn(ByVal name As String, ByVal width As Integer, Optional ByVal Editable As Boolean = True)
        Try
            ' Check box cells report a Boolean formatted type. SetData, GetCellString,
            ' CheckRowNull, SearchBlankRow and ClearRow rely on that type to treat them as check
            ' boxes.
            Dim col As New DataGridViewCheckBoxColumn With {
                .HeaderText = name,
                .Width = width,
                .ReadOnly = Not Editable
            }
            gridObj.Columns.Add(col)
        Catch ex As Exception
            ShowError("DataGridViewEx", "AddCheckBoxColumn()に失敗しました。", ex.Message)
        End Try
    End Sub

    'コンボボックス列追加
    Public Sub AddComboBoxColumn(ByVal name As String, ByVal width As Integer, ByVal list As String(), Optional ByVal editable As Boolean = True, Optional ByVal visible As Boolean = True)
        Try
            ' The drop-down width comes from the widest item measured by GetMaxWidth plus 10 px.
            ' Example: items measuring 45 and 80 px give a drop-down 90 px wide.
            Dim col As New DataGridViewComboBoxColumn With {
                .HeaderText = name,
                .Width = width
            }
            col.Items.AddRange(list)
            col.ReadOnly = Not editable
            col.Visible = visible
            col.DropDownWidth = GetMaxWidth(list) + 10
            gridObj.Columns.Add(col)
        Catch ex As Exception
            ShowError("DataGridViewEx", "AddComboBoxColumn()に失敗しました。", ex.Message)
        End Try
    End Sub

    'イメージ列追加
    Public Sub AddImageColumn(ByVal name As String, ByVal width As Integer, Optional ByVal editable As Boolean = True)
        Try
            Dim col As New DataGridViewImageColumn With {
                .HeaderText = name,
                .Width = width
            }
            ' With NullValue set to Nothing, empty cells draw nothing instead of the default
            ' placeholder image, so cells cleared by ClearImageData appear blank.
            col.DefaultCellStyle.NullValue = Nothing
            col.ReadOnly = Not editable
            gridObj.Columns.Add(col)
        Catch ex As Exception
            ShowError("DataGridViewEx", "AddImageColumn()に失敗しました。", ex.Message)
        End Try
    End Sub

    'テキストセル追加
    Public Sub AddTextBoxCell(ByVal col As Integer, ByVal row As Integer, ByVal align As DataGridViewContentAlignment)
        Try
            ' Replaces whatever cell object sits at (col, row), dropping its value, style and tag,
            ' so one cell can differ from its column's type. The new cell starts at "" rather than
            ' Nothing.
            Dim cell As New DataGridViewTextBoxCell With {
                .Value = ""
            }
            cell.Style.Alignment = align
            gridObj(col, row) = cell
        Catch ex As Exception
            ShowError("DataGridViewEx", "AddTextBoxCell()に失敗しました。", ex.Message)
        End Try
    End Sub

    'コンボボックスセル追加
    Public Sub AddComboBoxCell(ByVal col As Integer, ByVal row As Integer, ByVal list() As String, ByVal align As DataGridViewContentAlignment)
        Try
            ' Same replacement, with an item list of its own that is independent of the column's
            ' list. The value starts as Nothing, which GetCellString reads as "".
            Dim cell As New DataGridViewComboBoxCell
            cell.Items.AddRange(list)
            cell.Style.Alignment = align
            gridObj(col, row) = cell
        Catch ex As Exception
            ShowError("DataGridViewEx", "AddComboBoxCell()に失敗しました。", ex.Message)
        End Try
    End Sub

    'チェックボックスセル追加
    Public Sub AddCheckBoxCell(ByVal col As Integer, ByVal row As Integer, ByVal value As Boolean)
        Try
            ' Centred and given its initial ticked state; being a check box cell, it follows the
            ' Boolean paths in SetData and GetCellString.
            Dim cell As New DataGridViewCheckBoxCell With {
                .Value = value
            }
            cell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            gridObj(col, row) = cell
        Catch ex As Exception
            ShowError("DataGridViewEx", "AddCheckBoxCell()に失敗しました。", ex.Message)
        End Try
    End Sub

    'ボタンセル追加
    Public Sub AddButtonCell(ByVal col As Integer, ByVal row As Integer, ByVal name As String)
        Try
            ' The button text is the cell value, so GetData returns it and SetData can relabel the
            ' button through the string path.
            Dim cell As New DataGridViewButtonCell With {
                .Value = name,
                .FlatStyle = FlatStyle.Standard
            }
            cell.Style.BackColor = Color.Gainsboro
            cell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            gridObj(col, row) = cell
        Catch ex As Exception
            ShowError("DataGridViewEx", "AddButtonCell()に失敗しました。", ex.Message)
        End Try
    End Sub

    'ヘッダー追加
    Public Sub AddRowHeader(ByVal row As Integer, ByVal name As String, Optional ByVal editable As Boolean = True)
        Try
            ' Rows.Add appends one row, but the header text and ReadOnly go to index row, so they
            ' reach the appended row only when row equals its index. Example: with three rows and
            ' no placeholder, AddRowHeader(3, "Total") labels the new fourth row. The name then
            ' becomes that row's key for GetRowIndex.
            gridObj.Rows.Add()
            gridObj.Rows.Item(row).HeaderCell.Value = name
            gridObj.Rows.Item(row).ReadOnly = Not editable
            ' A gray background marks rows the user cannot edit.
            If Not editable Then
                gridObj.Rows.Item(row).DefaultCellStyle.BackColor = Color.Gray
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "AddRowHeader()に失敗しました。", ex.Message)
        End Try
    End Sub
#End Region

#Region "設定系"
    Public Sub SetRowHeadersWidth(ByVal width As Integer)
        Try
            gridObj.RowHeadersWidth = width
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetRowHeadersWidth()に失敗しました。", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Hiding the row headers also removes their width from ResizeWidth and
    ''' GetWidthWithoutScrollBar.
    ''' </summary>
    Public Sub SetRowHeadersVisible(ByVal visible As Boolean)
        Try
            gridObj.RowHeadersVisible = visible
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetRowHeadersVisible()に失敗しました。", ex.Message)
        End Try
    End Sub

    'サイズ調整
    Public Sub ResizeWidth()
        ' Makes the control just wide enough for every visible column: visible row headers, plus
        ' visible column widths, plus the vertical scroll bar allowance, plus 2 px. Example: 40 px
        ' headers, columns of 100 and 60 px, a hidden 80 px column and a 17 px bar (counted as 18)
        ' give 40 + 160 + 18 + 2 = 220.
        Try
            'グリッド全体の幅を計算する
            Dim width As Integer = 0
            If gridObj.RowHeadersVisible Then
                width += gridObj.RowHeadersWidth
            End If
            For i As Integer = 0 To gridObj.Columns.Count - 1
                If gridObj.Columns(i).Visible Then
                    width += gridObj.Columns(i).Width
                End If
            Next

            '垂直スクロールバーの幅を求める
            Dim scrollBarWidth As Integer = GetVerticalScrollBarWidth()
            width += scrollBarWidth

            'gridObjの幅を設定する
            gridObj.Width = width + 2
        Catch ex As Exception
            ShowError("DataGridViewEx", "ResizeWidth()に失敗しました。", ex.Message)
        End Try
    End Sub

    Public Sub ResizeHeight()
        ' Same idea vertically: column header height when shown, plus every row's height (hidden
        ' rows and the placeholder included), plus the horizontal bar allowance, plus 3 px.
        ' Example: a 23 px header, four 22 px rows and no bar give 23 + 88 + 0 + 3 = 114.
        Try
            'グリッド全体の高さを計算する
            Dim height As Integer = 0
            If gridObj.ColumnHeadersVisible Then
                height += gridObj.ColumnHeadersHeight
            End If
            For i As Integer = 0 To gridObj.Rows.Count - 1
                height += gridObj.Rows.Item(i).Height
            Next

            '水平スクロールバーの高さを求める
            Dim scrollBarHeight As Integer = GetHorizontalScrollBarHeight()
            height += scrollBarHeight

            'gridObjの高さを設定する
            gridObj.Height = height + 3
        Catch ex As Exception
            ShowError("DataGridViewEx", "ResizeHeight()に失敗しました。", ex.Message)
        End Try
    End Sub

    'サイズ変更
    Public Sub ResizeColumnWidth()
        Try
            ' When the control has no width the method returns at once and leaves all column
            ' widths as they are.
            If gridObj.Width <= 0 Then
                Exit Sub
            End If
            ' The available width is the grid width minus the vertical scroll bar, the row
            ' headers when shown and a 2 px border.
            Dim width As Integer = GetWidthWithoutScrollBar() - 2

            'リサイズ前のカラム幅の配列を取得する
            Dim col(ColCount - 1) As Double
            'リサイズ前のカラム幅の合計
            Dim sum As Double = 0
            'リサイズ前のカラム幅の合計を求める
            For i As Integer = 0 To ColCount - 1
                ' Hidden columns stay 0 in col and add nothing to sum.
                If gridObj.Columns(i).Visible Then
                    col(i) = gridObj.Columns.Item(i).Width
                    sum += col(i)
                End If
            Next

            'リサイズ後のカラム幅を決定
            For i As Integer = 0 To ColCount - 1
                ' Each visible column keeps its share of the available width. Example: widths
                ' 100 and 300 with 200 px available become 50 and 150. Hidden columns keep
                ' their width, so when no column is visible nothing changes.
                If gridObj.Columns(i).Visible Then
                    col(i) = (col(i) / sum) * width
                    ' CInt rounds to the nearest integer, halves going to the even value, so the
                    ' new widths can total a pixel or so more or less than the available width.
                    gridObj.Columns(i).Width = CInt(col(i))
                End If
            Next
        Catch ex As Exception
            ShowError("DataGridViewEx", "ResizeColumnWidth()に失敗しました。", ex.Message)
        End Try
    End Sub

    'データ設定
    Public Sub SetData(ByVal colName As String, ByVal rowName As String, ByVal data As String)
        ' The cell's FormattedValueType chooses the conversion. String and Object cells take data
        ' as is, and Boolean cells parse it. Cells of any other formatted type are left unchanged
        ' and no message is shown.
        Try
            ' GetColIndex returns -1 for an unknown column. An unknown row name may instead give
            ' the placeholder's index when the grid shows a new row (see GetRowIndex).
            Dim col As Integer = GetColIndex(colName)
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 And col >= 0 Then
                Dim cellType As Type = gridObj(col, row).FormattedValueType
                If cellType Is GetType(System.String) Then
                    gridObj(col, row).Value = data
                ElseIf cellType Is GetType(System.Boolean) Then
                    ' An empty string means unchecked. Boolean.Parse accepts "True" or "False" in
                    ' any case with surrounding spaces. Any other text, such as "1", throws and is
                    ' reported by the Catch below.
                    If data.CompareTo("") = 0 Then
                        data = "False"
                    End If
                    gridObj(col, row).Value = Boolean.Parse(data)
                ElseIf cellType Is GetType(System.Object) Then
                    gridObj(col, row).Value = data
                End If
            Else
                Dim str As String = String.Format("指定のセル(Row:{0}, Col:{1})がグリッド内に見つかりませんでした。", rowName, colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetData()に失敗しました。", ex.Message)
        End Try
    End Sub

    'イメージデータ設定
    Public Sub SetImageData(ByVal colName As String, ByVal rowName As String, ByVal data As System.Drawing.Image)
        ' Stores the image object itself as the cell value without checking the cell type;
        ' GetImageData later casts it back.
        Try
            Dim col As Integer = GetColIndex(colName)
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 And col >= 0 Then
                gridObj(col, row).Value = data
            Else
                Dim str As String = String.Format("指定のセル(Row:{0}, Col:{1})がグリッド内に見つかりませんでした。", rowName, colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetImageData()に失敗しました。", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Tag holds any object next to the displayed value. SwapRows moves it along with the value,
    ''' while ClearRow leaves it in place.
    ''' </summary>
    Public Sub SetTag(ByVal colName As String, ByVal rowName As String, ByVal tag As Object)
        Try
            Dim col As Integer = GetColIndex(colName)
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 And col >= 0 Then
                gridObj(col, row).Tag = tag
            Else
                Dim str As String = String.Format("指定のセル(Row:{0}, Col:{1})がグリッド内に見つかりませんでした。", rowName, colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetTag()に失敗しました。", ex.Message)
        End Try
    End Sub

    'イメージデータクリア
    Public Sub ClearImageData(ByVal colName As String, ByVal rowName As String)
        Try
            Dim col As Integer = GetColIndex(colName)
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 And col >= 0 Then
                ' Setting Nothing rather than an empty string keeps GetCellImage's cast valid,
                ' since DirectCast of Nothing yields Nothing.
                gridObj(col, row).Value = Nothing
            Else
                Dim str As String = String.Format("指定のセル(Row:{0}, Col:{1})がグリッド内に見つかりませんでした。", rowName, colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "ClearImageData()に失敗しました。", ex.Message)
        End Try
    End Sub

    Public Sub ClearTag(ByVal colName As String, ByVal rowName As String)
        Try
            Dim col As Integer = GetColIndex(colName)
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 And col >= 0 Then
                gridObj(col, row).Tag = Nothing
            Else
                Dim str As String = String.Format("指定のセル(Row:{0}, Col:{1})がグリッド内に見つかりませんでした。", rowName, colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "ClearTag()に失敗しました。", ex.Message)
        End Try
    End Sub
#End Region


#Region "取得"
    Public Function GetData(ByVal colName As String, ByVal rowName As String) As String
        ' Returns "" for an empty cell, for a name that does not resolve and after an exception
        ' alike. Only the dialog tells these cases apart.
        Dim data As String = ""
        Try
            Dim col As Integer = GetColIndex(colName)
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 And col >= 0 Then
                data = GetCellString(col, row)
            Else
                Dim str As String = String.Format("指定のセル(Row:{0}, Col:{1})がグリッド内に見つかりませんでした。", rowName, colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "GetData()に失敗しました。", ex.Message)
        End Try
        Return data
    End Function
    ''' <summary>
    ''' Only negative indices are rejected here. An index past the end throws inside GetCellString
    ''' and is reported by the Catch, and "" is still returned.
    ''' </summary>
    Public Function GetData(ByVal col As Integer, ByVal row As Integer) As String
        Dim data As String = ""
        Try
            If row >= 0 And col >= 0 Then
                data = GetCellString(col, row)
            Else
                Dim str As String = String.Format("指定のセル(Row:{0}, Col:{1})がグリッド内に見つかりませんでした。", row, col)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "GetData()に失敗しました。", ex.Message)
        End Try
        Return data
    End Function
    ''' <summary>
    ''' Has no Try of its own, so invalid indices throw to the caller. Nothing maps to "", String
    ''' cells go through CStr, and Boolean and Object cells through ToString (a ticked check box
    ''' gives "True"). Any other formatted type yields "" even when the cell holds a value.
    ''' </summary>
    Public Function GetCellString(ByVal col As Integer, ByVal row As Integer) As String
        Dim data As String = ""
        Dim celldata As Object = gridObj(col, row).Value
        Dim cellType As Type = gridObj(col, row).FormattedValueType
        If IsNothing(celldata) Then
            data = ""
        ElseIf cellType Is GetType(System.String) Then
            data = CStr(celldata)
        ElseIf cellType Is GetType(System.Boolean) Then
            data = celldata.ToString
        ElseIf cellType Is GetType(System.Object) Then
            data = celldata.ToString
        End If
        Return data
    End Function

    'イメージデータ取得
    Public Function GetImageData(ByVal colName As String, ByVal rowName As String) As System.Drawing.Image
        ' Returns Nothing when the names do not resolve, and also when the value is not an Image,
        ' because the failed cast is caught and reported.
        Dim data As System.Drawing.Image = Nothing
        Try
            Dim col As Integer = GetColIndex(colName)
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 And col >= 0 Then
                data = GetCellImage(col, row)
            Else
                Dim str As String = String.Format("指定のセル(Row:{0}, Col:{1})がグリッド内に見つかりませんでした。", rowName, colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "GetImageData()に失敗しました。", ex.Message)
        End Try
        Return data
    End Function
    ''' <summary>
    ''' Index version of the same read: negative indices give a warning, and out-of-range indices or
    ''' a non-image value are reported through the Catch, all returning Nothing.
    ''' </summary>
    Public Function GetImageData(ByVal col As Integer, ByVal row As Integer) As System.Drawing.Image
        Dim data As System.Drawing.Image = Nothing
        Try
            If row >= 0 And col >= 0 Then
                data = GetCellImage(col, row)
            Else
                Dim str As String = String.Format("指定のセル(Row:{0}, Col:{1})がグリッド内に見つかりませんでした。", row, col)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "GetImageData()に失敗しました。", ex.Message)
        End Try
        Return data
    End Function
    Public Function GetCellImage(ByVal col As Integer, ByVal row As Integer) As System.Drawing.Image
        ' DirectCast accepts only Nothing or an actual Image. A string or Boolean value throws
        ' InvalidCastException, which this method leaves to its caller.
        Dim celldata As Object = gridObj(col, row).Value
        Dim cellType As Type = gridObj(col, row).FormattedValueType
        Return DirectCast(celldata, System.Drawing.Image)
    End Function
    Public Function GetTag(ByVal colName As String, ByVal rowName As String) As Object
        ' Returns Nothing both for a cell whose tag was never set and for a cell that could not be
        ' found.
        Dim data As Object = Nothing
        Try
            Dim col As Integer = GetColIndex(colName)
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 And col >= 0 Then
                data = gridObj(col, row).Tag
            Else
                Dim str As String = String.Format("指定のセル(Row:{0}, Col:{1})がグリッド内に見つかりませんでした。", rowName, colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "GetTag()に失敗しました。", ex.Message)
        End Try
        Return data
    End Function
#End Region
#Region "色"
    '列の色設定
    Public Sub SetColColor(ByVal colName As String, ByVal backColor As Color, ByVal foreColor As Color, ByVal useDefaultCellStyle As Boolean)
        Try
            Dim col As Integer = GetColIndex(colName)
            Dim row As Integer = 0
            If col >= 0 Then
                ' With useDefaultCellStyle the colors go on the column's default style, so rows
                ' added later get them too. Otherwise each existing cell's own Style is set. That
                ' style overrides row and column defaults but does not reach rows added
                ' afterwards.
                If useDefaultCellStyle Then
                    gridObj.Columns.Item(col).DefaultCellStyle.BackColor = backColor
                    gridObj.Columns.Item(col).DefaultCellStyle.ForeColor = foreColor
                Else
                    ' Walks every row, the new-row placeholder included.
                    While row <= gridObj.Rows.Count - 1
                        gridObj(col, row).Style.BackColor = backColor
                        gridObj(col, row).Style.ForeColor = foreColor
                        row = row + 1
                    End While
                End If
            Else
                Dim str As String = String.Format("指定の列(Col:" + colName + ")がグリッド内に見つかりませんでした。", colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetColColor()に失敗しました。", ex.Message)
        End Try
    End Sub

    '行の色設定
    Public Sub SetRowColor(ByVal rowName As String, ByVal backColor As Color, ByVal foreColor As Color, ByVal useDefaultCellStyle As Boolean)
        Try
            Dim col As Integer = 0
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 Then
                ' Row default style versus per-cell Style across all columns, hidden ones
                ' included; the same trade-off applies as in SetColColor.
                If useDefaultCellStyle Then
                    gridObj.Rows.Item(row).DefaultCellStyle.BackColor = backColor
                    gridObj.Rows.Item(row).DefaultCellStyle.ForeColor = foreColor
                Else
                    While col <= gridObj.Columns.Count - 1
                        gridObj(col, row).Style.BackColor = backColor
                        gridObj(col, row).Style.ForeColor = foreColor
                        col = col + 1
                    End While
                End If
            Else
                Dim str As String = String.Format("指定の行(Row:{0})がグリッド内に見つかりませんでした。", rowName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetRowColor()に失敗しました。", ex.Message)
        End Try
    End Sub

    'セルの色設定
    Public Sub SetCellColor(ByVal colName As String, ByVal rowName As String, ByVal backColor As Color, ByVal foreColor As Color)
        Try
            Dim col As Integer = GetColIndex(colName)
            Dim row As Integer = GetRowIndex(rowName)
            ' Sets the cell's own Style, so later default-style colors from SetColColor or
            ' SetRowColor do not override this cell.
            If col >= 0 And row >= 0 Then
                gridObj(col, row).Style.BackColor = backColor
                gridObj(col, row).Style.ForeColor = foreColor
            Else
                Dim str As String = String.Format("指定のセル(Col:{0}, Row:{1})がグリッド内に見つかりませんでした。", colName, rowName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetCellColor()に失敗しました。", ex.Message)
        End Try
    End Sub

    '行の高さ設定
    Public Sub SetRowHeight(ByVal rowName As String, ByVal height As Integer)
        Try
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 Then
                ' A changed row height also changes the total that ResizeHeight computes.
                gridObj.Rows.Item(row).Height = height
            Else
                Dim str As String = String.Format("指定の行(Row:{0})がグリッド内に見つかりませんでした。", rowName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetRowHeight()に失敗しました。", ex.Message)
        End Try
    End Sub

    '行の文字配置設定
    Public Sub SetRowTextAlign(ByVal rowName As String, ByVal align As DataGridViewContentAlignment)
        Try
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 Then
                ' Sets the row default only. Cells created by AddTextBoxCell, AddComboBoxCell,
                ' AddCheckBoxCell or AddButtonCell carry their own alignment and keep it.
                gridObj.Rows.Item(row).DefaultCellStyle.Alignment = align
            Else
                Dim str As String = String.Format("指定の行(Row:{0})がグリッド内に見つかりませんでした。", rowName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetRowTextAlign()に失敗しました。", ex.Message)
        End Try
    End Sub

    '行のWrapMode設定
    Public Sub SetRowWrapMode(ByVal rowName As String, ByVal wrap As DataGridViewTriState)
        Try
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 Then
                ' The row's wrap setting overrides the grid-wide value from SetWrapMode.
                ' AutoResizeRow can then size the row to the wrapped text.
                gridObj.Rows.Item(row).DefaultCellStyle.WrapMode = wrap
            Else
                Dim str As String = String.Format("指定の行(Row:{0})がグリッド内に見つかりませんでした。", rowName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetRowWrapMode()に失敗しました。", ex.Message)
        End Try
    End Sub

    'WrapMode設定
    Public Sub SetWrapMode(ByVal wrap As DataGridViewTriState)
        Try
            gridObj.DefaultCellStyle.WrapMode = wrap
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetWrapMode()に失敗しました。", ex.Message)
        End Try
    End Sub
#End Region

#Region "行の追加・削除・入れ替え・取得・挿入"
    '行追加
    Public Sub AddRow(ByVal row As Integer, ByVal title As String)
        Try
            Dim r As New DataGridViewRow()
            ' Rows.Insert accepts an index from 0 to Rows.Count. Rows at and after it move down
            ' one place but keep their labels. Example: inserting "x" at 2 into rows labelled 1 to
            ' 4 gives 1, 2, x, 3, 4, so numeric labels need RenumberRowHeader afterwards.
            gridObj.Rows.Insert(row, r)
            gridObj.Rows(row).HeaderCell.Value = title
        Catch ex As Exception
            ShowError("DataGridViewEx", "AddRow()に失敗しました。", ex.Message)
        End Try
    End Sub

    '行削除
    Public Sub RemoveRow(ByVal row As Integer)
        Try
            ' The uncommitted new-row placeholder cannot be removed, so in that case only an
            ' information box appears. For any other row, the rows below move up one index and
            ' keep their labels.
            If gridObj.Rows.Item(row).IsNewRow = False Then
                gridObj.Rows.RemoveAt(row)
            Else
                ShowInfo("DataGridViewEx", "この行を削除することはできません。。", "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "RemoveRow()に失敗しました。", ex.Message)
        End Try
    End Sub
    Public Sub RemoveRow(ByVal row As DataGridViewRow)
        Try
            ' Removes by row object rather than by index. Any exception the collection raises is
            ' reported through ShowError.
            gridObj.Rows.Remove(row)
        Catch ex As Exception
            ShowError("DataGridViewEx", "RemoveRow()に失敗しました。", ex.Message)
        End Try
    End Sub

    '行入れ替え
    Public Sub SwapRows(ByVal row1 As Integer, ByVal row2 As Integer)
        Try
            ' Both rows are read into detached clones before either is written, so no values are
            ' overwritten before they are copied. Only cell values and tags move; headers,
            ' heights, styles, ReadOnly flags and cell types stay in place. Example: swapping rows
            ' 0 and 2 where a column holds "x" and "z" leaves "z" in row 0 and "x" in row 2.
            Dim buf1 As DataGridViewRow = gridObj.Rows(row1).Clone
            Dim buf2 As DataGridViewRow = gridObj.Rows(row2).Clone
            GetRowData(row1, buf1)
            GetRowData(row2, buf2)
            SetRowData(row1, buf2)
            SetRowData(row2, buf1)
        Catch ex As Exception
            ShowError("DataGridViewEx", "SwapRows()に失敗しました。", ex.Message)
        End Try
    End Sub
    Public Sub GetRowData(ByVal row As Integer, ByRef rowobj As DataGridViewRow)
        Try
            Dim col As Integer = 0
            ' Copies each column's value and tag from the grid row into the same position in
            ' rowobj. rowobj needs at least Columns.Count cells, as a clone of one of this grid's
            ' rows has.
            For col = 0 To gridObj.Columns.Count - 1
                rowobj.Cells(col).Value = gridObj(col, row).Value
                rowobj.Cells(col).Tag = gridObj(col, row).Tag
            Next
        Catch ex As Exception
            ShowError("DataGridViewEx", "GetRowData()に失敗しました。", ex.Message)
        End Try
    End Sub
    Public Sub SetRowData(ByVal row As Integer, ByVal rowobj As DataGridViewRow)
        Try
            Dim col As Integer = 0
            ' Reverse of GetRowData: values and tags are written back column by column without any
            ' conversion.
            For col = 0 To gridObj.Columns.Count - 1
                gridObj(col, row).Value = rowobj.Cells(col).Value
                gridObj(col, row).Tag = rowobj.Cells(col).Tag
            Next
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetRowData()に失敗しました。", ex.Message)
        End Try
    End Sub

    'ヘッダータイトルの設定
    Public Sub SetRowTitle(ByVal row As Integer, ByVal title As String)
        Try
            ' Changes the key that GetRowIndex matches for this row.
            gridObj.Rows(row).HeaderCell.Value = title
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetRowTitle()に失敗しました。", ex.Message)
        End Try
    End Sub
#End Region

#Region " フォーカス "
    Public Sub ClearSelection()
        Try
            gridObj.ClearSelection()
        Catch ex As Exception
            ShowError("DataGridViewEx", "ClearSelection()に失敗しました。", ex.Message)
        End Try
    End Sub
    Public Sub SelectRow(ByVal rowName As String)
        Try
            ' Makes column 0 of the row the current cell, which scrolls it into view, and also
            ' selects the whole row. Nothing happens and no message appears when the name resolves
            ' to -1.
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 Then
                gridObj.CurrentCell = gridObj.Rows(row).Cells(0)
                gridObj.Rows(row).Selected = True
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SelectRow()に失敗しました。", ex.Message)
        End Try
    End Sub
    Public Sub FocusRow(ByVal row As Integer)
        Try
            ' Keeps the current column while moving to another row. With no current cell,
            ' GetCurrentColIndex shows an error and column 0 is used. Negative indices are not
            ' filtered out and throw inside the Try.
            If row < gridObj.Rows.Count Then
                Dim c As Integer = GetCurrentColIndex()
                gridObj.CurrentCell = gridObj.Rows.Item(row).Cells(c)
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "FocusRow()に失敗しました。", ex.Message)
        End Try
    End Sub
    Public Sub SelectRow(ByVal row As Integer, Optional ByVal col As Integer = 0)
        Try
            ' Unlike FocusRow this also selects the whole row. row must be below Rows.Count and
            ' col must be a valid column index.
            If row < gridObj.Rows.Count Then
                gridObj.CurrentCell = gridObj.Rows.Item(row).Cells(col)
                gridObj.Rows.Item(row).Selected = True
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SelectRow()に失敗しました。", ex.Message)
        End Try
    End Sub
    Public Sub SelectCell(ByVal colName As String, ByVal rowName As String)
        Try
            Dim col As Integer = GetColIndex(colName)
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 And col >= 0 Then
                ' DataGridView refuses a hidden cell as the current cell, so column 0 of the same
                ' row is used instead. Focus then gives the grid keyboard focus.
                If gridObj.Columns(col).Visible Then
                    gridObj.CurrentCell = gridObj(col, row)
                Else
                    gridObj.CurrentCell = gridObj(0, row)
                End If
                gridObj.Focus()
            Else
                Dim str As String = String.Format("指定のセル(Row:{0}, Col:{1})がグリッド内に見つかりませんでした。", rowName, colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SelectCell()に失敗しました。", ex.Message)
        End Try
    End Sub
#End Region

    '行ヘッダー整列
    Public Sub RenumberRowHeader()
        Try
            ' Labels rows "1", "2" and so on by position, which makes the number the lookup key:
            ' afterwards GetRowIndex("3") returns index 2. Custom titles are overwritten, and the
            ' placeholder row is numbered too.
            For i As Integer = 0 To gridObj.Rows.Count - 1
                gridObj.Rows.Item(i).HeaderCell.Value = (i + 1).ToString
            Next
        Catch ex As Exception
            ShowError("DataGridViewEx", "RenumberRowHeader()に失敗しました。", ex.Message)
        End Try
    End Sub

    '列ヘッダー整列
    Public Sub RenumberColHeader()
        Try
            ' Replaces the column titles with 1-based numbers. Later name-based column calls must
            ' then pass these numbers instead of the original titles.
            For i As Integer = 0 To gridObj.Columns.Count - 1
                gridObj.Columns.Item(i).HeaderCell.Value = (i + 1).ToString
            Next
        Catch ex As Exception
            ShowError("DataGridViewEx", "RenumberColHeader()に失敗しました。", ex.Message)
        End Try
    End Sub

#Region "編集可能設定 "
    Public Sub SetColEditable(ByVal colName As String, ByVal editable As Boolean)
        Try
            Dim col As Integer = GetColIndex(colName)
            If col >= 0 Then
                ' Pairs ReadOnly with a WhiteSmoke background. Color.Empty removes the column's
                ' own color so the inherited default shows again. SetEditable(False) on the grid
                ' still overrides an editable column.
                gridObj.Columns.Item(col).ReadOnly = Not editable
                gridObj.Columns.Item(col).DefaultCellStyle.BackColor = If(editable, Color.Empty, Color.WhiteSmoke)
            Else
                Dim str As String = String.Format("指定の列(Col:{0})がグリッド内に見つかりませんでした。", colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetColEditable()に失敗しました。", ex.Message)
        End Try
    End Sub
    Public Sub SetColVisible(ByVal colName As String, ByVal visible As Boolean)
        Try
            Dim col As Integer = GetColIndex(colName)
            If col >= 0 Then
                gridObj.Columns.Item(col).Visible = visible
            Else
                Dim str As String = String.Format("指定の列(Col:{0})がグリッド内に見つかりませんでした。", colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetColVisible()に失敗しました。", ex.Message)
        End Try
    End Sub
    Public Sub SetColWidth(ByVal colName As String, ByVal width As Integer)
        Try
            Dim col As Integer = GetColIndex(colName)
            If col >= 0 Then
                gridObj.Columns.Item(col).Width = width
            Else
                Dim str As String = String.Format("指定の列(Col:{0})がグリッド内に見つかりませんでした。", colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetColWidth()に失敗しました。", ex.Message)
        End Try
    End Sub
    Public Function GetColEditable(ByVal colName As String) As Boolean
        Dim ret As Boolean = False
        Try
            ' Returns False for an unknown column or after an error, the same as for a read-only
            ' column. Only the column's own flag is read, not the grid's or a row's.
            Dim col As Integer = GetColIndex(colName)
            If col >= 0 Then
                Return Not gridObj.Columns.Item(col).ReadOnly
            Else
                Dim str As String = String.Format("指定の列(Col:{0})がグリッド内に見つかりませんでした。", colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "GetColEditable()に失敗しました。", ex.Message)
        End Try
        Return ret
    End Function
#End Region

    '列ヘッダー等の設定
    Public Sub SetColHeadersAlignment(ByVal align As DataGridViewContentAlignment)
        Try
            gridObj.ColumnHeadersDefaultCellStyle.Alignment = align
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetColHeadersAlignment()に失敗しました。", ex.Message)
        End Try
    End Sub
    Public Sub SetColHeadersVisible(ByVal visible As Boolean)
        Try
            gridObj.ColumnHeadersVisible = visible
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetColHeadersVisible()に失敗しました。", ex.Message)
        End Try
    End Sub
    Public Sub SetColHeadersTitle(ByVal col As Integer, ByVal title As String)
        Try
            ' Changing HeaderText changes the name GetColIndex matches, so later lookups of this
            ' column must use the new title.
            gridObj.Columns.Item(col).HeaderText = title
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetColHeadersTitle()に失敗しました。", ex.Message)
        End Try
    End Sub

    'スクロールバーを除いたグリッド幅を取得
    Public Function GetWidthWithoutScrollBar() As Integer
        ' Space left for columns: the control width minus the vertical bar allowance minus the row
        ' headers when shown. Example: width 300, a visible 17 px bar (counted as 18) and 40 px
        ' headers leave 242; ResizeColumnWidth subtracts 2 more.
        Dim width As Integer = gridObj.Width
        '垂直スクロールバーの幅を求める
        width -= GetVerticalScrollBarWidth()

        '行ヘッダー幅を求める
        If gridObj.RowHeadersVisible Then
            width -= gridObj.RowHeadersWidth
        End If

        Return width
    End Function
    Public Function GetColWidthSum() As Integer
        ' Unlike ResizeWidth, hidden columns are counted and no scroll bar or border allowance is
        ' added.
        Dim width As Integer = 0
        If gridObj.RowHeadersVisible Then
            width += gridObj.RowHeadersWidth
        End If
        For i As Integer = 0 To gridObj.Columns.Count - 1
            width += gridObj.Columns(i).Width
        Next

        Return width
    End Function

    '1行おきに色を設定
    Public Sub SetAlternatingRowsColor(ByVal backColor As Color, ByVal foreColor As Color)
        Try
            ' Applies to odd-indexed rows (the second, fourth and so on). Row default colors and
            ' per-cell colors set by the other methods take precedence over it.
            gridObj.AlternatingRowsDefaultCellStyle.BackColor = backColor
            gridObj.AlternatingRowsDefaultCellStyle.ForeColor = foreColor
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetAlternatingRowsColor()に失敗しました。", ex.Message)
        End Try
    End Sub

    'Editable=Falseの列全ての色を設定
    Public Sub SetDisableColsColor(ByVal backColor As Color, ByVal foreColor As Color)
        ' Only the column's ReadOnly flag is tested, so editable columns in rows made read-only by
        ' AddRowHeader are not touched. Colors go into each existing cell's Style, so rows added
        ' later do not get them.
        Try
            Dim row As Integer = 0
            Dim col As Integer = 0
            Dim colobj As DataGridViewColumn
            For col = 0 To gridObj.Columns.Count - 1
                colobj = gridObj.Columns.Item(col)
                If colobj.ReadOnly Then
                    For row = 0 To gridObj.Rows.Count - 1
                        gridObj(col, row).Style.BackColor = backColor
                        gridObj(col, row).Style.ForeColor = foreColor
                    Next
                End If
            Next
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetDisableColsColor()に失敗しました。", ex.Message)
        End Try
    End Sub

    Public Sub SetEditable(ByVal editable As Boolean)
        Try
            ' While True, the grid-level ReadOnly overrides every column and row setting.
            gridObj.ReadOnly = Not editable
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetEditable()に失敗しました。", ex.Message)
        End Try
    End Sub

    Public Sub SetMultiSelect(ByVal flag As Boolean)
        Try
            ' With False, GetSelectedRowsIndex and GetSelectedCellsIndex return at most one entry.
            gridObj.MultiSelect = flag
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetMultiSelect()に失敗しました。", ex.Message)
        End Try
    End Sub

    Public Sub SetScrollBarType(ByVal bar As ScrollBars)
        Try
            ' The bars allowed here decide what GetVerticalScrollBarWidth and
            ' GetHorizontalScrollBarHeight find, and through them the sizes ResizeWidth and
            ' ResizeHeight set.
            gridObj.ScrollBars = bar
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetScrollBarType()に失敗しました。", ex.Message)
        End Try
    End Sub

    Public Sub SetFocus(ByVal colName As String, ByVal rowName As String)
        Try
            Dim col As Integer = GetColIndex(colName)
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 And col >= 0 Then
                ' Only marks the cell as selected; the current cell and keyboard focus do not
                ' move.
                gridObj(col, row).Selected = True
            Else
                Dim str As String = String.Format("指定のセル(Row:{0}, Col:{1})がグリッド内に見つかりませんでした。", rowName, colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            ShowError("DataGridViewEx", "SetFocus()に失敗しました。", ex.Message)
        End Try
    End Sub

#Region "セル内容に合わせてリサイズ"
    '行の高さ調整    
    Public Sub AutoResizeRow(ByVal rowName As String)
        Try
            Dim row As Integer = GetRowIndex(rowName)
            If row >= 0 Then
                ' Fits the row height to the contents of all its cells. Unlike most members,
                ' exceptions are caught without a message, so a failed resize is silent.
                gridObj.AutoResizeRow(row)
            Else
                Dim str As String = String.Format("指定の行(Row:{0})がグリッド内に見つかりませんでした。", rowName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            Dim msg As String = ex.Message
        End Try
    End Sub
    Public Sub AutoResizeColumn(ByVal colName As String)
        Try
            Dim col As Integer = GetColIndex(colName)
            If col >= 0 Then
                ' Fits the column width to its header and all its cells. Exceptions here are
                ' likewise swallowed without a message.
                gridObj.AutoResizeColumn(col)
            Else
                Dim str As String = String.Format("指定の列(Col:{0})がグリッド内に見つかりませんでした。", colName)
                ShowError("Warning", str, "")
            End If
        Catch ex As Exception
            Dim msg As String = ex.Message
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' 選択されている行のみを取得
    ''' </summary>
    ''' <returns></returns>
    Public Function GetSelectedRowsIndex() As List(Of Integer)
        Dim rows As New List(Of Integer)
        Try
            ' SelectedRows holds only rows selected as whole rows, so individually selected cells
            ' add nothing. The indices are sorted ascending whatever the selection order:
            ' selecting rows 5, 1 and 3 returns 1, 3, 5.
            Dim selectedRowslist As DataGridViewSelectedRowCollection = gridObj.SelectedRows
            For i = 0 To selectedRowslist.Count - 1
                rows.Add(selectedRowslist(i).Index)
            Next
            rows.Sort()
        Catch ex As Exception
            Dim msg As String = ex.Message
            ShowError("DataGridViewEx", "GetSelectedRowsIndex()に失敗しました。", msg)
        End Try
        Return rows
    End Function
    Public Sub GetSelectedCellsIndex(ByRef cols As List(Of Integer), ByRef rows As List(Of Integer))
        Try
            ' Fills two parallel lists with one entry per selected cell, so cols(i) and rows(i)
            ' name the same cell, in no sorted order.
            Dim selectedCellList As DataGridViewSelectedCellCollection = gridObj.SelectedCells
            ' Both lists are replaced rather than appended to, so whatever the caller passed in is
            ' discarded.
            rows = New List(Of Integer)
            cols = New List(Of Integer)
            For i = 0 To selectedCellList.Count - 1
                cols.Add(selectedCellList(i).ColumnIndex)
                rows.Add(selectedCellList(i).RowIndex)
            Next
        Catch ex As Exception
            Dim msg As String = ex.Message
            ShowError("DataGridViewEx", "GetSelectedCellsIndex()に失敗しました。", msg)
        End Try
    End Sub

    Public Function GetLastRowIndex() As Integer
        Dim row As Integer = 0
        Try
            ' Gives -1 for an empty grid. When the new-row placeholder is shown, the result is the
            ' placeholder's index.
            row = gridObj.Rows.Count - 1
        Catch ex As Exception
            Dim msg As String = ex.Message
            ShowError("DataGridViewEx", "GetLastRowIndex()に失敗しました。", msg)
        End Try
        Return row
    End Function
    Public Function GetCurrentColIndex() As Integer
        Dim col As Integer = 0
        Try
            ' With no current cell this access throws; the error is shown and 0 is returned, so a
            ' result of 0 does not prove column 0 is current.
            col = gridObj.CurrentCell.ColumnIndex
        Catch ex As Exception
            Dim msg As String = ex.Message
            ShowError("DataGridViewEx", "GetCurrentColIndex()に失敗しました。", msg)
        End Try
        Return col
    End Function
    Public Function GetCurrentRowIndex() As Integer
        Dim row As Integer = 0
        Try
            ' Same fallback: with no current row the error is shown and 0 is returned.
            row = gridObj.CurrentRow.Index
        Catch ex As Exception
            Dim msg As String = ex.Message
            ShowError("DataGridViewEx", "GetCurrentRowIndex()に失敗しました。", msg)
        End Try
        Return row
    End Function

    'Get／ReadOnly
    Public ReadOnly Property RowCount() As Integer
        Get
            ' Includes the new-row placeholder when the grid shows one.
            Return gridObj.Rows.Count
        End Get
    End Property
    Public ReadOnly Property ColCount() As Integer
        Get
            ' Counts hidden columns too; ResizeColumnWidth sizes its buffer from this value.
            Return gridObj.Columns.Count
        End Get
    End Property

#Region "入力チェック"
    '指定行にデータが無ければ NG(true)を返す
    Public Function CheckRowNull(ByVal rowName As String, Optional ByVal dispErrorMessage As Boolean = True) As Boolean
        Dim col As Integer
        ' Returns True (NG) only when every column of the row is empty after trimming, with an
        ' unchecked check box counting as empty. The first non-empty cell returns False at once,
        ' without a message. There is no Try here, so rowName must resolve to an existing row.
        Dim row As Integer = GetRowIndex(rowName)
        For col = 0 To ColCount - 1
            Dim str As String = GetData(col, row).Trim
            Dim cellType As Type = gridObj(col, row).FormattedValueType
            If cellType Is GetType(System.Boolean) Then
                ' Under Option Compare Text this also matches "false" written in any case.
                If (str = "False") Then       'CheckBoxの時
                    str = ""
                End If
            End If
            If str <> "" Then
                Return False
            End If
        Next
        If dispErrorMessage Then
            Dim str As String = String.Format("[Row = {0}] この行にはデータが存在しません。", rowName)
            ShowError("入力チェック", str, "")
            ' Selecting the row shows the user which row the message refers to.
            SelectRow(rowName)
        End If

        Return True
    End Function

    '指定された位置のデータが NullOrEmpty ならば NG(False)を返す
    Public Function CheckDataNull(ByVal colName As String, ByVal rowName As String) As Boolean
        ' Fails with a message when the trimmed value is empty. An unknown cell also yields ""
        ' through GetData, so it fails after that method's own warning. Line breaks in multi-line
        ' column titles are removed from the message.
        Dim x As String = GetData(colName, rowName)
        Dim s As String = ""
        If x.Trim.Length = 0 Then
            s = String.Format("[Row = {0}] {1}に文字を入力してください。", rowName, colName.Replace(Environment.NewLine, ""))
        End If
        If s.Length > 0 Then
            ShowError("入力チェック", s, "")
            SelectRow(rowName)
            Return False
        End If

        Return True
    End Function

    '指定された位置のデータが NullOrEmpty ならば NG(False)を返す
    Public Function CheckDataComma(ByVal colName As String, ByVal rowName As String) As Boolean
        ' Same empty test, plus rejection of any comma. Example: "a,b" fails, while " a b "
        ' passes.
        Dim x As String = GetData(colName, rowName)
        Dim s As String = ""
        If x.Trim.Length = 0 Then
            s = String.Format("[Row = {0}] {1}に文字を入力してください。", rowName, colName.Replace(Environment.NewLine, ""))
        Else
            If x.Contains(",") Then     'データにカンマが含まれるか？
                s = String.Format("[Row = {0}] {1}には、カンマは使用できません。", rowName, colName.Replace(Environment.NewLine, ""))
            End If
        End If
        If s.Length > 0 Then
            ShowError("入力チェック", s, "")
            SelectRow(rowName)
            Return False
        End If

        Return True
    End Function

    '32bit整数型で変換できるか
    Public Function CheckDataInt32(ByVal colName As String, ByVal rowName As String) As Boolean
        Dim x As String = GetData(colName, rowName)
        Dim s As String = ""
        Dim result As Integer = 0
        ' Integer.TryParse under the current culture allows surrounding spaces and a leading sign,
        ' but no decimal point or group separator, and rejects values outside the Int32 range.
        ' Examples: " -12 " passes; "1.5", "" and "3000000000" fail.
        If Integer.TryParse(x, result) = False Then
            s = String.Format("[Row = {0}] {1}に整数値を入力してください。", rowName, colName.Replace(Environment.NewLine, ""))
        End If
        If s.Length > 0 Then
            ShowError("入力チェック", s, "")
            SelectRow(rowName)
            Return False
        End If

        Return True
    End Function

    '倍精度小数点型で変換できるか
    Public Function CheckDataDouble(ByVal colName As String, ByVal rowName As String) As Boolean
        Dim x As String = GetData(colName, rowName)
        Dim s As String = ""
        Dim result As Double = 0.0
        ' Double.TryParse uses the current culture and accepts exponents and group separators, so
        ' "1e3" passes as 1000, while "" and "abc" fail.
        If Double.TryParse(x, result) = False Then
            s = String.Format("[Row = {0}] {1}に数値を入力してください。", rowName, colName.Replace(Environment.NewLine, ""))
        End If
        If s.Length > 0 Then
            ShowError("入力チェック", s, "")
            SelectRow(rowName)
            Return False
        End If

        Return True
    End Function

    '数値範囲チェック
    Public Function CheckDataRange(ByVal colName As String, ByVal rowName As String, ByVal min As Double, ByVal max As Double) As Boolean
        Dim x As String = GetData(colName, rowName)
        Dim s As String = ""
        ' Double.Parse throws on non-numeric text and nothing here catches it, so CheckDataDouble
        ' must pass first. Both bounds are inclusive: with min 0 and max 10, 10 passes and 10.5
        ' fails.
        Dim val As Double = Double.Parse(x)
        If val < min Or max < val Then
            s = String.Format("[Row = {0}] {1}が設定範囲を超えています。({2}～{3})", rowName, colName.Replace(Environment.NewLine, ""), min.ToString, max.ToString)
        End If
        If s.Length > 0 Then
            ShowError("入力チェック", s, "")
            SelectRow(rowName)
            Return False
        End If

        Return True
    End Function

    '数値の大小をチェック
    Public Function CheckDataRange(ByVal colNameSmall As String, ByVal colNameLarge As String, ByVal rowName As String) As Boolean
        Dim x1 As String = GetData(colNameSmall, rowName)
        Dim x2 As String = GetData(colNameLarge, rowName)
        Dim s As String = ""
        ' The first value must be strictly smaller than the second: 3 and 5 pass, 5 and 5 fail.
        ' Both cells need numeric text, since these Parse calls are unguarded.
        Dim val1 As Double = Double.Parse(x1)
        Dim val2 As Double = Double.Parse(x2)
        If val1 >= val2 Then
            s = String.Format("[Row = {0}] {1}＜{2}となるよう値を設定してください。", rowName, colNameSmall.Replace(Environment.NewLine, ""), colNameLarge.Replace(Environment.NewLine, ""))
        End If
        If s.Length > 0 Then
            ShowError("入力チェック", s, "")
            SelectRow(rowName)
            Return False
        End If

        Return True
    End Function
#End Region

    '指定された文字配列から、表示時の最大幅を取得
    Private Function GetMaxWidth(ByVal list As String()) As Object
        Dim max As Integer = 0
        ' Reading Handle creates the grid's window handle if it does not exist yet. Each string is
        ' measured in the grid's font with the typographic format, which adds no padding, with the
        ' layout width capped at the grid width. Widths are rounded to integers, and an empty
        ' array gives 0.
        Dim g As Graphics = Graphics.FromHwnd(gridObj.Handle)
        Dim sf As New StringFormat(StringFormat.GenericTypographic)
        For i As Integer = 0 To list.GetUpperBound(0)
            Dim width As Integer = CInt(g.MeasureString(list(i), gridObj.Font, gridObj.Width, sf).Width)
            If max < width Then
                max = width
            End If
        Next i
        g.Dispose()
        Return max
    End Function

    Public Function GetVerticalScrollBarWidth() As Integer
        'グリッド内に垂直スクロールバーが表示されているか調べ、表示されていればその幅を求める
        Dim vs As VScrollBar = DirectCast(gridObj.GetType().GetProperty("VerticalScrollBar", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic).GetValue(gridObj, Nothing), VScrollBar)
        Dim scrollBarWidth As Integer = 0
        If vs.Visible Then
            scrollBarWidth = vs.Width + 1
        End If
        Return scrollBarWidth
    End Function
    Public Function GetHorizontalScrollBarHeight() As Integer
        'グリッド内に水平スクロールバーが表示されているか調べ、表示されていればその高さを求める
        Dim vs As HScrollBar = DirectCast(gridObj.GetType().GetProperty("HorizontalScrollBar", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic).GetValue(gridObj, Nothing), HScrollBar)
        Dim scrollBarHeight As Integer = 0
        If vs.Visible Then
            scrollBarHeight = vs.Height + 1
        End If
        Return scrollBarHeight
    End Function

    '行インデックスの取得
    Public Function GetRowIndex(ByVal rowName As String) As Integer
        ' Scans rows in order and returns the first whose header text matches rowName by
        ' String.CompareTo, otherwise -1. Reaching the new-row placeholder ends the scan with the
        ' last index, so while AllowUserToAddRows is on, an unknown name resolves to the
        ' placeholder rather than -1. Every row before the match needs a header value, because
        ' ToString on a header with no value throws.
        GetRowIndex = -1
        For row As Integer = 0 To gridObj.Rows.Count - 1
            If gridObj.Rows.Item(row).IsNewRow Then
                GetRowIndex = gridObj.Rows.Count - 1
                Exit Function
            End If

            If gridObj.Rows.Item(row).HeaderCell.Value.ToString.CompareTo(rowName) = 0 Then
                GetRowIndex = row
                Exit For
            End If
        Next
    End Function

    '列インデックスの取得
    Public Function GetColIndex(ByVal colName As String) As Integer
        ' Returns the leftmost column whose header value matches by String.CompareTo, hidden
        ' columns included, or -1 when none does.
        GetColIndex = -1
        For col As Integer = 0 To gridObj.Columns.Count - 1
            If gridObj.Columns.Item(col).HeaderCell.Value.ToString.CompareTo(colName) = 0 Then
                GetColIndex = col
                Exit For
            End If
        Next
    End Function

    Public Function GetColName(ByVal col As Integer) As String
        ' Index-to-title counterpart of GetColIndex. There is no Try, so an invalid index or a
        ' header with no value throws to the caller.
        Return gridObj.Columns.Item(col).HeaderCell.Value.ToString
    End Function

    '行の数を確認
    Public Sub CheckRowCount(ByVal row As Integer, ByVal resize As Boolean)
        ' Grows the grid by at most one row: when row is past the end, one row is inserted at that
        ' index and all rows are renumbered. Example: with 5 rows, row 5 gives 6 rows labelled 1
        ' to 6, while row 7 makes Rows.Insert fail inside AddRow, which reports it.
        If row > RowCount - 1 Then
            AddRow(row, "")
            RenumberRowHeader()
            If resize Then
                ResizeWidth()
            End If
        End If
    End Sub
    '列の数を確認
    Public Sub CheckColCount(ByVal col As Integer, ByVal resize As Boolean, ByVal colName As String, ByVal colType As String, ByVal width As Integer, ByVal editable As Boolean)
        ' Adds one column of the named type only when col is past the last column. The type text
        ' is compared after ToLower; "combobox" and unknown types add nothing here, yet
        ' ResizeWidth still runs when resize is set.
        If col > ColCount - 1 Then
            Dim lowerType As String = colType.ToLower
            If lowerType.Equals("text") Then
                'テキスト列追加
                AddTextColumn(colName, width, editable)
            ElseIf lowerType.Equals("checkbox") Then
                'チェックボックス列追加
                AddCheckBoxColumn(colName, width, editable)
            ElseIf lowerType.Equals("combobox") Then
                'コンボボックス列追加
                '関数仕様が異なるため、使用するモジュールで処理
            ElseIf lowerType.Equals("image") Then
                'イメージ列追加
                AddImageColumn(colName, width, editable)
            End If
            If resize Then
                ResizeWidth()
            End If
        End If
    End Sub

    '行の追加ON/OFF設定
    Public Sub AllowUserToAddRows(ByVal flag As Boolean)
        Try
            ' Turning this on adds the uncommitted new row at the end, which RowCount,
            ' GetRowIndex, SearchRow and SearchBlankRow then take into account.
            gridObj.AllowUserToAddRows = flag
        Catch ex As Exception
            ShowError("DataGridViewEx", "AllowUserToAddRows()に失敗しました。", ex.Message)
        End Try
    End Sub

    'ユーザー操作による行のサイズ変更を許可
    Public Sub AllowUserToResizeRows(ByVal flag As Boolean)
        Try
            gridObj.AllowUserToResizeRows = flag
        Catch ex As Exception
            ShowError("DataGridViewEx", "AllowUserToResizeRows()に失敗しました。", ex.Message)
        End Try
    End Sub

#Region "指定列のデータが一致する行を検索"
    ''' <summary>
    ''' 指定列のデータが一致する行を検索する
    ''' </summary>
    ''' <param name="colName"></param>
    ''' <param name="colData"></param>
    ''' <returns></returns>
    Public Function SearchRow(ByVal colName As String, ByVal colData As String) As Integer
        ' Returns the first row whose cell in colName is Nothing, empty or equal to colData, so a
        ' blank row before the match wins. Example: values "A", "", "B" searched for "B" give 1.
        ' The scan ends at the new-row placeholder and returns its index. colName must exist,
        ' because -1 makes the cell indexer throw and there is no Try.
        SearchRow = -1
        Dim col As Integer = GetColIndex(colName)
        For row As Integer = 0 To gridObj.Rows.Count - 1
            If gridObj.Rows.Item(row).IsNewRow Then
                SearchRow = gridObj.Rows.Count - 1
                Exit Function
            End If
            Dim Data As String = gridObj.Item(col, row).Value
            If IsNothing(Data) Then
                SearchRow = row
            ElseIf Data = "" Then
                SearchRow = row
            ElseIf Data.CompareTo(colData) = 0 Then
                SearchRow = row
            End If
            If SearchRow >= 0 Then
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' 指定された複数列でand検索する
    ''' </summary>
    ''' <param name="colNames"></param>
    ''' <param name="colDatas"></param>
    ''' <returns></returns>
    Public Function SearchRow(ByVal colNames() As String, ByVal colDatas() As String) As Integer
        SearchRow = -1
        ' Names that are Nothing or not found become -1 and are skipped. If no name resolves,
        ' every row matches and the first row is returned. colDatas needs at least as many entries
        ' as colNames.
        Dim cols(colNames.Count - 1) As Integer
        For i As Integer = 0 To colNames.Count - 1
            If IsNothing(colNames(i)) Then
                cols(i) = -1
            Else
                cols(i) = GetColIndex(colNames(i))
            End If
        Next
        For row As Integer = 0 To gridObj.Rows.Count - 1
            If gridObj.Rows.Item(row).IsNewRow Then
                SearchRow = gridObj.Rows.Count - 1
                Exit Function
            End If
            ' hit stays True only when every resolved column matches. nn turns False only on a
            ' real mismatch, and the loop stops at the first failing column, so a Nothing cell met
            ' before any mismatch leaves nn True.
            Dim hit As Boolean = True
            Dim nn As Boolean = True
            For i As Integer = 0 To cols.Length - 1
                Dim c As Integer = cols(i)
                If c <> -1 Then                 '指定の列名が見つからなかった場合おかしなことになります（-1が帰ってきます）
                    Dim Data As String = gridObj.Item(c, row).Value
                    If IsNothing(Data) Then
                        hit = False
                    ElseIf Data.CompareTo(colDatas(i)) <> 0 Then
                        hit = False
                        nn = False
                    End If
                    If hit = False Then
                        Exit For
                    End If
                End If
            Next

            '比較データが空欄の時は見つからなかったことにする（最初からない時には見つかることになる）
            If hit Then
                SearchRow = row
            End If

            ' Because nn alone is enough, with columns A and B searched for "x" and "y", row
            ' (Nothing, "q") is returned, row ("x", "q") is skipped and row ("x", "y") is
            ' returned.
            If nn Then
                SearchRow = row
            End If

            If SearchRow >= 0 Then
                Exit For
            End If
        Next
    End Function
#End Region
    '空白行を検索する
    '   見つかった場合行の番号を返し、見つからない場合は -1 を返す
    Public Function SearchBlankRow() As Integer
        ' Returns the first row whose cells are all empty after trimming, with an unchecked check
        ' box counting as empty. When the placeholder is shown and no earlier row is blank, its
        ' index is returned. Example: rows ("a", False) and ("", False) give 1.
        Dim r As Integer = -1
        For row As Integer = 0 To RowCount - 1
            Dim isbuff As Boolean = True
            For col As Integer = 0 To ColCount - 1
                Dim s As String = GetData(col, row).Trim
                ' Values come through GetData, so a cell whose formatted type GetCellString does
                ' not handle counts as empty whatever it holds.
                Dim cellType As Type = gridObj(col, row).FormattedValueType
                If cellType Is GetType(System.Boolean) Then
                    If (s = "False") Then       'CheckBoxの時
                        s = ""
                    End If
                End If
                If s <> "" Then
                    isbuff = False
                End If
            Next
            If isbuff Then
                r = row
                Exit For
            End If
        Next
        Return r
    End Function

    Public Sub ClearRow(ByVal row As Integer)
        ' Resets values by formatted type: "" for string cells, False for Boolean cells and
        ' Nothing for Object cells. Cells of other types keep their value, and tags and styles are
        ' never touched. There is no Try, so an invalid row index throws to the caller.
        Dim cellType As Type
        For col As Integer = 0 To ColCount - 1
            cellType = gridObj(col, row).FormattedValueType
            If cellType Is GetType(System.String) Then
                gridObj(col, row).Value = ""
            ElseIf cellType Is GetType(System.Boolean) Then
                gridObj(col, row).Value = False
            ElseIf cellType Is GetType(System.Object) Then
                gridObj(col, row).Value = Nothing
            End If
        Next
    End Sub

    Public Sub SetFont(ByVal fnt As Font)
        ' GetMaxWidth measures in this font, so setting it before adding combo box columns makes
        ' their drop-down widths match the text.
        gridObj.Font = fnt
    End Sub


End Class
