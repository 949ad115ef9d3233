' Lets the user edit a trace-visible flag and up to MaxInfo reject frequency ranges, saved as a
' CSV in the system folder. Load reads the file into InfoValue and Shown copies it into the grid.
' OK copies the grid back, drops incomplete rows, sorts by start frequency and writes the file,
' and DialogResult is set to OK only if the write succeeds. Callers read the results through Info,
' ValidNum and TraceVisible.
Option Compare Text
Option Strict On
Option Explicit On

Imports Plugin.Common.UnitEx

Public Class FormRejectionRange

    Public Const MaxInfo As Integer = 100 ' 定義筆數

    Public ReadOnly Property Info() As RejectTraceInfo.RejectRng()
        Get
            Return InfoValue
        End Get
    End Property
    Private InfoValue() As RejectTraceInfo.RejectRng

    Public ReadOnly Property ValidNum() As Integer
        Get
            Return Vldn
        End Get
    End Property
    Private Vldn As Integer = 0
    Public Property TraceVisible As Boolean = False

    Private Const FName As String = "RejectionRange.csv"

    Private Sub FormRejectionRange_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Fixes the width and the minimum height, but lets the height grow.
        MinimumSize = Size
        MaximumSize = New Size(Size.Width, 99999)
        Read()
    End Sub

    Private Sub FormRejectionRange_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        SetInfo()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        ' Cancel reads nothing from the grid and writes no file, so InfoValue keeps what Read
        ' loaded.
        DialogResult = DialogResult.None
        Close()
    End Sub

    Private Sub ButtonOkay_Click(sender As Object, e As EventArgs) Handles ButtonOkay.Click
        GetInfo()
        Sort()
        ' If the write fails, the error is shown and the dialog stays open with the user's edits
        ' still in the grid.
        Try
            Write()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub DgNrInfo_Validated(sender As Object, e As EventArgs) Handles dgNrInfo.RowValidated
        ' Once the row count passes MaxInfo, adding rows is turned off. Deleting a row turns it
        ' back on.
        If dgNrInfo.Rows.Count > MaxInfo Then
            dgNrInfo.AllowUserToAddRows = False
        End If
    End Sub

    Private Sub DgNrInfo_UserDeletedRow(sender As Object, e As DataGridViewRowEventArgs) Handles dgNrInfo.UserDeletedRow
        dgNrInfo.AllowUserToAddRows = True
    End Sub

    Public Sub SetInfo()
        cbTraceVisible.Checked = TraceVisible
        dgNrInfo.Rows.Clear()
        ' InfoValue is never Nothing here because Read always leaves at least an empty array.
        ' Column 0 is not filled.
        If InfoValue.Length > 0 Then
            For i As Integer = 0 To InfoValue.Length - 1
                dgNrInfo.Rows.Add()


                dgNrInfo.Rows(i).Cells(1).Value = InfoValue(i).Valid
                ' Frequencies are shown through AddSubUnit, and CFreq reverses this with
                ' RemoveSubUnit when reading the grid.
                dgNrInfo.Rows(i).Cells(2).Value = AddSubUnit(InfoValue(i).StartFreq, "")
                dgNrInfo.Rows(i).Cells(3).Value = AddSubUnit(InfoValue(i).StopFreq, "")

                dgNrInfo.Rows(i).Cells(4).Value = InfoValue(i).note

            Next
        End If
    End Sub

    Public Sub GetInfo()
        ' 指定輸入Rejection Trace的值
        TraceVisible = cbTraceVisible.Checked
        ReDim InfoValue(-1)

        If dgNrInfo.RowCount <> 0 Then
            Dim al As New List(Of RejectTraceInfo.RejectRng)
            For i As Integer = 0 To dgNrInfo.RowCount - 1
                Dim row As DataGridViewRow = dgNrInfo.Rows(i)
                Dim rnd As New RejectTraceInfo.RejectRng

                ' For an unticked new row, Celd returns "False" rather than "", so CBool does not
                ' fail.
                rnd.Valid = CBool(Celd(row.Cells(1)))
                rnd.StartFreq = CFreq(Celd(row.Cells(2)))
                rnd.StopFreq = CFreq(Celd(row.Cells(3)))
                rnd.note = Celd(row.Cells(4))

                ' A blank frequency cell becomes 0, so any row without a stop frequency is
                ' dropped. A reversed range such as start 2, stop 1 is kept but unticked.
                If rnd.StartFreq >= 0.0# AndAlso rnd.StopFreq > 0.0# Then
                    If rnd.StartFreq > rnd.StopFreq Then
                        rnd.Valid = False ' Validチェックをはずす
                    End If
                    al.Add(rnd)
                End If
            Next
            InfoValue = al.ToArray
        End If
    End Sub

    Private Sub Write()
        ' ValidNum is recounted here from the ticked rows that are written.
        Vldn = 0
        Try
            Dim sbData As New List(Of String)
            sbData.Add(TraceVisible.ToString)
            For i As Integer = 0 To InfoValue.Length - 1
                With Info(i)
                    If .Valid Then Vldn += 1

                    ' Each line looks like "True, 1000, 2000, note", after a first line that holds
                    ' TraceVisible.
                    Dim line As String = String.Format("{0}, {1}, {2}, {3}", .Valid, .StartFreq, .StopFreq, .note)
                    sbData.Add(line)
                End With
            Next
            ' Read must use the same encoding. Any failure is passed to the caller and the file is
            ' left as it was.
            IO.File.WriteAllLines(IO.Path.Combine(ApplicationInfo.SystemFolder, FName), sbData.ToArray, System.Text.Encoding.Default)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub Read()
        Vldn = 0
        ReDim InfoValue(-1)
        ' A missing file or a parse error is silently ignored. Entries parsed before the failure
        ' stay, and later ones keep default values.
        Try
            Dim lines() As String = IO.File.ReadAllLines(IO.Path.Combine(ApplicationInfo.SystemFolder, FName), System.Text.Encoding.Default)
            TraceVisible = CBool(lines(0))
            ' There is one entry for each line after the header, so a file with only the header
            ' gives an empty array.
            ReDim InfoValue(lines.Length - 2)
            For i As Integer = 1 To lines.Length - 1 'haeder 0 skip
                ' Splitting into at most 4 fields keeps any commas inside the note. Trim removes
                ' the space that Write puts after each comma.
                Dim lnCsv() As String = lines(i).Split(New Char() {","c}, 4)
                With InfoValue(i - 1)
                    .Valid = CBool(lnCsv(0))
                    .StartFreq = CDbl(lnCsv(1))
                    .StopFreq = CDbl(lnCsv(2))
                    .note = lnCsv(3).Trim
                    If .Valid Then Vldn += 1
                End With
            Next

        Catch ex As Exception
        End Try
    End Sub

    ' ソート
    Private Sub Sort()
        ' Exchange sort by ascending StartFreq. For example, starts 5,1,3 become 1,5,3 after the
        ' first swap and 1,3,5 after the next.
        Dim lg As Integer = InfoValue.Length
        Dim rd As RejectTraceInfo.RejectRng
        For i As Integer = 0 To lg - 1
            For j As Integer = i + 1 To lg - 1
                If InfoValue(i).StartFreq > InfoValue(j).StartFreq Then
                    rd = InfoValue(i)
                    InfoValue(i) = InfoValue(j)
                    InfoValue(j) = rd
                End If
            Next
        Next
    End Sub

    Private Function Celd(ByVal Cel As DataGridViewCell) As String
        Dim ReString As String = ""
        ' Boolean cells default to "False" so that CBool always gets a value it can parse.
        If Cel.ValueType.Name = "Boolean" Then ReString = "False"
        If Cel.Value IsNot Nothing Then ReString = Cel.Value.ToString()
        Celd = ReString
    End Function

    Private Function CFreq(strF As String) As Double
        Dim Freq As Double = 0.0#
        ' A null or empty cell gives frequency 0, which GetInfo treats as "not set".
        If strF IsNot Nothing AndAlso strF <> "" Then
            Freq = RemoveSubUnit(strF)
        End If
        CFreq = Freq
    End Function

End Class
