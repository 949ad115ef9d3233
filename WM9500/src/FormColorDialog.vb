' Shows every public static Color property except Transparent as a ListView of swatches and
' returns the one the user picks. InitForm builds a 24-pixel swatch image for each color, then an
' item for each color whose image index equals its position. Both loops must therefore walk the
' same array in the same order. OK, or a double-click, rebuilds the color from the selected item's
' name and sets SelectedColor and ResultOkay before closing.
Option Compare Text

Public Class FormColorDialog

    ''' <summary>
    ''' Stays False when the dialog closes by Cancel or without a confirmed selection.
    ''' </summary>
    Public Property ResultOkay As Boolean = False
    Public Property SelectedColor As Color = Color.Black

    Private Sub FormColorDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        InitForm()
    End Sub
    Private Sub ListViewColor_DoubleClick(sender As Object, e As EventArgs) Handles ListViewColor.DoubleClick
        ButtonOkay.PerformClick()
    End Sub

    Private Sub ButtonOkay_Click(sender As Object, e As EventArgs) Handles ButtonOkay.Click
        Dim Clr As Color
        If GetSelectedColor(Clr) = True Then
            ResultOkay = True
            SelectedColor = Clr
            Me.Close()
        End If
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        ResultOkay = False
        Me.Close()
    End Sub
    Private Sub InitForm()
        '色リストの取得
        Dim Colors As Color() = GetColorList()

        'アイテムイメージの作成と初期化
        Dim MyBmpSize As Integer = 24
        Dim ImgList As New ImageList
        ImgList.Images.Clear()
        For idx = 0 To Colors.Count - 1
            Dim Bmp As Bitmap = New Bitmap(MyBmpSize, MyBmpSize)
            Dim MyGr As Graphics = Graphics.FromImage(Bmp)
            Dim MyBr As New SolidBrush(Colors(idx))
            MyGr.FillRectangle(MyBr, 0, 0, MyBmpSize, MyBmpSize)
            ' The outline is drawn at size minus one because a rectangle outline covers one pixel
            ' past its width and height, which would fall outside the 24-pixel bitmap.
            MyGr.DrawRectangle(Pens.DarkGray, 0, 0, MyBmpSize - 1, MyBmpSize - 1)
            MyGr.Dispose()
            MyBr.Dispose()
            ImgList.Images.Add(Bmp)
        Next

        ListViewColor.Items.Clear()
        ListViewColor.SmallImageList = ImgList
        ListViewColor.View = View.SmallIcon

        '色リストの初期化と表示
        For idx = 0 To Colors.Count - 1
            Dim MyText As String = Colors(idx).Name
            Dim MyItem As New ListViewItem(MyText, idx)
            ListViewColor.Items.Add(MyItem)
        Next
    End Sub

    Private Function GetColorList() As Color()
        Dim Props() As System.Reflection.PropertyInfo = GetType(System.Drawing.Color).GetProperties(System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public)
        Dim Clrs As New List(Of Color)
        For Each P As System.Reflection.PropertyInfo In Props
            Dim Clr As Color = CType(P.GetValue(Nothing, Nothing), Color)
            ' Under Option Compare Text this name match ignores case.
            If Clr.Name <> "Transparent" Then
                Clrs.Add(Clr)
            End If
        Next
        Return Clrs.ToArray
    End Function
    Private Function GetSelectedColor(ByRef Clr As Color) As Boolean

        Dim SelectedItems As ListView.SelectedListViewItemCollection = ListViewColor.SelectedItems
        If SelectedItems.Count = 0 Then
            Return False
        End If

        Dim Name As String = SelectedItems(0).Text
        ' The item text is the color's Name, so FromName maps it back to the same named color.
        Clr = Color.FromName(Name)
        Return True
    End Function

    Private Sub ListViewColor_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewColor.SelectedIndexChanged
        ' OK is enabled only when exactly one item is selected, so the first selected item read by
        ' GetSelectedColor is the single choice.
        If ListViewColor.SelectedItems.Count = 1 Then
            ButtonOkay.Enabled = True
        Else
            ButtonOkay.Enabled = False
        End If
    End Sub
End Class
