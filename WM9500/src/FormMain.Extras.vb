' These members of the main form link measurement state held in shared objects (CondInfo,
' MeasData, CalInfo, SysInfo) to the UI: status-bar angle checks, context-menu image copy and
' save, folder choice, THM1176 view selection, opening the SA or tester plug-in, and test
' positioning from the noise picture. The folder dialog depends on call order: FileEx fields are
' filled before a helper thread starts, and that thread runs while the modal dialog is open. Both
' THM1176 selection handlers update MeasData, then refresh the monitor and redraw at the current
' X/Y/Z indices.
Option Compare Text
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Xml.Serialization
Imports System.Threading
Imports System.Math

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナーで必要です。

    Private Function DispOrientation(ByVal success As Boolean, ByVal AngleDiff As Direction) As Boolean
        ' Ret starts True and becomes False when data is missing or any axis is out of tolerance,
        ' so the caller gets one pass/fail result.
        Dim Ret As Boolean = True
        If success = True AndAlso AngleDiff IsNot Nothing Then
            ' The three-section format forces a sign on non-zero values, for example 3 shows as
            ' "+3", -12 as "-12" and 0 as "0".
            StatusLabelPitch.Text = String.Format("Pitc(X):{0:+##0;-##0;0}", AngleDiff.Pitch)
            StatusLabelYaw.Text = String.Format("Yaw(Y):{0:+##0;-##0;0}", AngleDiff.Yaw)
            StatusLabelRoll.Text = String.Format("Roll(Z):{0:+##0;-##0;0}", AngleDiff.Roll)
            ' Each axis compares its absolute deviation with its own limit, for example limit 5
            ' and pitch -7 gives 7 > 5, so the label turns red. All three axes are checked even
            ' after one fails, so every label gets the right colour.
            If Abs(AngleDiff.Pitch) <= CondInfo.Area.ExArea.AgCheckR.Pitch Then
                StatusLabelPitch.ForeColor = Color.Black
            Else
                Ret = False
                StatusLabelPitch.ForeColor = Color.Red
            End If
            If Abs(AngleDiff.Roll) <= CondInfo.Area.ExArea.AgCheckR.Roll Then
                StatusLabelRoll.ForeColor = Color.Black
            Else
                Ret = False
                StatusLabelRoll.ForeColor = Color.Red
            End If
            If Abs(AngleDiff.Yaw) <= CondInfo.Area.ExArea.AgCheckR.Yaw Then
                StatusLabelYaw.ForeColor = Color.Black
            Else
                Ret = False
                StatusLabelYaw.ForeColor = Color.Red
            End If
        Else
            ' Without a valid direction, dashes replace the angles and the check counts as failed.
            StatusLabelPitch.Text = "Pitc(X): ---"
            StatusLabelYaw.Text = "Yaw(Y): ---"
            StatusLabelRoll.Text = "Roll(Z): ---"
            Ret = False
        End If
        Return Ret
    End Function

    Private Sub MenuNRInfoEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuNRInfoEdit.Click
        ' The edited ranges are only applied when FormR exists, so the dialog is not even opened
        ' otherwise.
        If FormR Is Nothing Then Exit Sub

        Dim Fm As New FormRejectionRange
        If Fm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim rs As New RejectTraceInfo
            ' Array.Clone makes a shallow copy, so FormR receives its own array rather than the
            ' dialog's Info array.
            rs.RjRngArray = DirectCast(Fm.Info.Clone(), RejectTraceInfo.RejectRng())
            rs.TraceVisible = Fm.TraceVisible
            FormR.SetRejectInfo(rs)
        End If
    End Sub

    Private Sub CmenuSaveImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmenuSaveImage.Click
        ' The control that opened the context menu decides which image is used.
        Dim SrcCtrl As Control = DirectCast(ContextMenuStrip1.SourceControl, Control)
        Dim bmp As Bitmap = Nothing
        ' Pending messages are handled first so the menu can close and repaint before any capture.
        Application.DoEvents()

        Select Case SrcCtrl.Name
            Case Else
                NOP()
        End Select

        If bmp Is Nothing Then Exit Sub

        Try
            Dim msgText As String = My.Resources.ResourceFormMain.MsgImageSave
            Dim imageFilePath As String

            ' An empty path means the file dialog was cancelled, so nothing is saved.
            imageFilePath = SelectFileImageWrite("")
            If imageFilePath = "" Then Exit Sub

            bmp.Save(imageFilePath)
            bmp.Dispose()
            MsgBox(msgText, MsgBoxStyle.Information)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CmenuCopyImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmenuCopyImage.Click
        Dim SrcCtrl As Control = DirectCast(ContextMenuStrip1.SourceControl, Control)
        Dim bmp As Bitmap = Nothing
        Application.DoEvents()

        Select Case SrcCtrl.Name
            ' The whole form is copied through ToClipBoard, which leaves bmp Nothing, so no
            ' message is shown from this method.
            Case "FormMain"
                ToClipBoard()
            Case NameOf(Me.TabControl)
                bmp = ControlCapture.Capture0(Me.TabControl)
            Case Else
                NOP()
        End Select

        ' The clipboard call and the confirmation only run when a capture produced a bitmap.
        If bmp Is Nothing Then Exit Sub

        Try
            Dim msgText As String = My.Resources.ResourceFormMain.MsgImageCopy
            ' Not disposed: Mono's clipboard keeps the bitmap itself, not a copy.
            Clipboard.SetImage(bmp)
            MsgBox(msgText, MsgBoxStyle.Information)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the folder the user chose, or "" on cancel. The dialog starts at DefForder when it
    ''' exists, otherwise at the Personal (My Documents) folder.
    ''' </summary>
    Private Function FolderBrowserDialogShow(ByRef DefForder As String) As String
        Dim rtn As String = ""
        Dim fbd As New FolderBrowserDialog

        fbd.Description = "Choose your save files path."

        If Directory.Exists(DefForder) Then
            fbd.SelectedPath = DefForder
        Else
            fbd.SelectedPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
        End If

        Dim selectedPath As String = fbd.SelectedPath

        Logging.Write("SelectedPath=" + selectedPath, Logging.Level.Msg)


        ' These shared FileEx fields must be set before the thread below starts, because the
        ' thread's method reads them.
        FileEx._Owner = Me.Handle
        FileEx.mForm = Me
        FileEx.SelectedPath = selectedPath

        ' The helper runs alongside the modal dialog, and IsBackground keeps it from holding the
        ' process open.
        Dim th As New Thread(New ThreadStart(AddressOf FileEx.FolderBrowserDialog_EnsureVisible))
        th.IsBackground = True
        th.Start()

        If fbd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            rtn = fbd.SelectedPath
        Else
            rtn = ""
        End If

        Return rtn

    End Function

    Private Sub CbMapDataNrd_IndexCanged(sender As Object, e As EventArgs) Handles CbMapDataNrd.SelectedIndexChanged
        ' The handler only acts when traces exist and the instrument is a THM1176.
        If nowTrace.Count = 0 OrElse InstUnit.Kind <> InstUnit.iKind.THM1176 Then
            Exit Sub
        End If

        MeasData.Axis = CbMapDataNrd.Text
        If Not IsNothing(TraceTest) Then
            TraceTest.DataTitle = CbMapDataNrd.Text
        End If

        RefreshTestMonitor()
        DrawTestAxis3(MeasData.CurrentIndexX, MeasData.CurrentIndexY, MeasData.CurrentIndexZ, False, 0)
    End Sub

    Private Sub CbSelMethodTHM_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbSelMethodTHM.SelectedIndexChanged
        If nowTrace.Count = 0 OrElse InstUnit.Kind <> InstUnit.iKind.THM1176 Then
            Exit Sub
        End If

        MeasData.Method = Me.cbSelMethodTHM.Text
        If Not IsNothing(TraceTest) Then
            ' The trace title still comes from CbMapDataNrd, so it shows the axis selection and
            ' not the method.
            TraceTest.DataTitle = CbMapDataNrd.Text
        End If

        RefreshTestMonitor()
        DrawTestAxis3(MeasData.CurrentIndexX, MeasData.CurrentIndexY, MeasData.CurrentIndexZ, False, 0)
    End Sub

    ''' <summary>
    ''' Returns False after showing a message when the open call returns non-zero. It returns True
    ''' when the device is already open, opens successfully, or is of another type. Passing mode
    ''' False forces a non-live open.
    ''' </summary>
    Public Function OpenSaTs(Optional mode As Boolean = True) As Boolean
        Dim name As String = SysInfo.TesterModel
        Dim Msg As String = ""
        Dim live As Boolean = True

        Select Case DevType
            Case DeviceInfo.DeviceTypeIndex.Sa
                live = AppInfo.LiveSa
            Case DeviceInfo.DeviceTypeIndex.Ts
                live = AppInfo.LiveTester
            Case Else
                NOP()
        End Select

        If Not mode Then
            live = False
        End If

        Select Case DevType
            Case DeviceInfo.DeviceTypeIndex.Sa
                If PlugSa.IsOpen = False Then
                    Dim ret As Integer
                    ' One tester model is opened on TesterPort, and every other model on the VISA
                    ' resource string.
                    If name = "Narda EHP-50F" Then
                        ret = PlugSa.Open(name, SysInfo.TesterPort, live, Logging.LogLevel, Msg)
                    Else
                        ret = PlugSa.Open(name, SysInfo.VisaResourceSa, live, Logging.LogLevel, Msg)
                    End If
                    If ret <> 0 Then
                        MsgBox("SA Open Error  " + Msg, MsgBoxStyle.Critical, "SA Open Error")
                        Return False
                    End If
                End If
            Case DeviceInfo.DeviceTypeIndex.Ts
                If PlugTs.IsOpen = False Then
                    ' The tester plug-in always connects to the fixed endpoint localhost:50000.
                    Dim ret As Integer = PlugTs.Open(name, "localhost:50000", live, Msg)
                    If ret <> 0 Then
                        MsgBox("Tester Open Error  " + Msg, MsgBoxStyle.Critical, "Tester Open Error")
                        Return False
                    End If
                End If
            Case Else
                NOP()
        End Select

        Return True
    End Function

    Private Sub PictureTestNoise_Click(sender As Object, e As EventArgs) Handles PictureTestNoise.Click
        ' In live mode clicks are ignored, so the debug manipulator position is only set from a
        ' still image.
        If PlugStereoCam.LiveMode = True Then
            Return
        End If
        Dim me1 As MouseEventArgs = DirectCast(e, System.Windows.Forms.MouseEventArgs)
        Dim clientSize As Size = PictureTestNoise.ClientSize
        Dim imageSize As Size = PictureTestNoise.Image.Size
        ' This mirrors zoom-style fitting: the smaller ratio scales the image and the leftover
        ' space is split evenly. For a 400x300 client and a 200x200 image, scale = min(2, 1.5) =
        ' 1.5 and the offsets are X 50 and Y 0.
        Dim scaleX = CDbl(clientSize.Width) / CDbl(imageSize.Width)
        Dim scaleY = CDbl(clientSize.Height) / CDbl(imageSize.Height)
        Dim scale = System.Math.Min(scaleX, scaleY)
        Dim offsetX = (clientSize.Width - imageSize.Width * scale) / 2
        Dim offsetY = (clientSize.Height - imageSize.Height * scale) / 2

        ' The noise map rectangle, in image pixels, is mapped into client coordinates so that it
        ' can be compared with the mouse position.
        Dim r As Rectangle = PictTestNoise.NoiseMapRect
        Dim r_Left = CInt(offsetX + r.Left * scale)
        Dim r_Right = CInt(offsetX + r.Right * scale)
        Dim r_Top = CInt(offsetY + r.Top * scale)
        Dim r_Bottom = CInt(offsetY + r.Bottom * scale)

        Dim r2 As New Rectangle(r_Left, r_Top, r_Right - r_Left, r_Bottom - r_Top)

        Dim cX As Integer = MeasData.CountX
        Dim cY As Integer = MeasData.CountZ
        ' The fraction across the map selects a column, for example cX = 10 and s = 0.37 gives
        ' column 3. Clicks outside the map give out-of-range indices.
        Dim s As Double = CDbl(me1.X - r2.Left) / CDbl(r2.Width)
        Dim i_x As Integer = CInt(Int(cX * s))

        ' Rows are counted up from the map's bottom edge, and the vertical grid size is CountZ.
        Dim t As Double = CDbl(r2.Bottom - me1.Y) / CDbl(r2.Height)
        Dim i_y As Integer = CInt(Int(cY * t))

        ' The cell centre is the first axis position plus (index + 0.5) steps, for example
        ' AxisX(0) = 0, step 2 and i_x = 3 gives 7.
        Dim offsetXmm As Double = CalInfo.AxisX(0) + (i_x + 0.5) * CondInfo.Area.MeasStepX
        Dim offsetZmm As Double = CalInfo.AxisZ(0) + (i_y + 0.5) * CondInfo.Area.MeasStepZ

        DummyManipulator.Singleton().DbgPosSet(offsetXmm, Double.MinValue, offsetZmm)

    End Sub

    Private Sub MenuFile_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile.DropDownOpening
        MenuFileSave.Visible = True
        MenuFileSaveAs.Visible = True
        ' Save and Save As are always shown, but only enabled once PathOfMeasData holds a path.
        Dim b As Boolean = (PathOfMeasData <> "")
        Me.MenuFileSave.Enabled = b
        Me.MenuFileSaveAs.Enabled = b
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base Dispose runs even if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
