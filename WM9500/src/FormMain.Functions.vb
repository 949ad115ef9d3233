' Gathers the main form's helpers that link the measurement-area settings, the calibration markers
' and the test monitor. GetCalibInfo turns the calibration marker range and the height and step
' controls into an AreaInfo relative to the first calibration marker. The noise-map condition
' display and GetNoiseMapRect use that area to size what is drawn. Live positions from the stereo
' camera or the dummy manipulator are made relative to the same marker, and MoveTarget adds its
' offset back before mapping to the picture. RebuildData reloads a saved measurement folder into
' MeasData and redraws the test monitor, while CalcDiffData writes a subtraction result folder
' from the current data and another folder. Under Option Compare Text, the string = and <>
' comparisons in this file ignore case.
Option Compare Text

Imports System.Convert
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsAPICodePack
Imports Microsoft.WindowsAPICodePack.DirectX.Direct3D11
Imports Microsoft.WindowsAPICodePack.DirectX.Graphics
Imports ChartDirector

Imports Plugin
Imports Plugin.PlugManager
Imports Plugin.Common


Partial Public Class FormMain
    Inherits Form

#Region "機能"
    ''' <summary>
    ''' テストログの追加
    ''' </summary>
    ''' <param name="pos">位置</param>
    ''' <param name="val">測定値</param>
    ''' <param name="unit">単位</param>
    ''' <param name="rangeError">True=レンジ外</param>
    Private Sub AddTestLog(pos As Position, val As Double, unit As String, Optional rangeError As Boolean = False)
        Dim logText As String
        ' For a sub-unit, UnitEx rescales the value to 4 digits and returns a prefix in subStr,
        ' which is written before the unit; other units are written with the raw value.
        If rangeError = False Then
            Dim subStr As String = ""
            If UnitEx.IsSubUnit(unit) Then
                val = CDbl(UnitEx.RoundValueWithoutSubStr(val, 4, subStr))
            End If
            ' The position is written in mm and the value with three decimals each, for example X
            ' 1.5 gives X:1.500; the trailing vbCrLf makes each call add its own line to the log
            ' box.
            logText = String.Format("X:{0:0.000}, Y:{1:0.000}, Z:{2:0.000} -> {3:0.000}{4} {5}", pos.Xmm, pos.Ymm, pos.Zmm, val, subStr & unit, vbCrLf)
        Else
            ' A range error ignores val and unit and writes the text Range Out in place of the
            ' value.
            logText = String.Format("X:{0:0.000}, Y:{1:0.000}, Z:{2:0.000} -> {3} {4}", pos.Xmm, pos.Ymm, pos.Zmm, "Range Out", vbCrLf)
        End If
        TextTestLog.AppendText(logText)
    End Sub

    ''' <summary>
    ''' テストログの追加（文字列値）
    ''' </summary>
    ''' <param name="pos">位置</param>
    ''' <param name="val">測定値</param>
    ''' <param name="unit">単位</param>
    Private Sub AddTestLogStr(pos As Position, val As String, unit As String)
        ' String values are written exactly as given, with no number format and no sub-unit
        ' handling, and the unit is appended directly after them.
        Dim logText As String = String.Format("X:{0:0.000}, Y:{1:0.000}, Z:{2:0.000} -> {3}{4} {5}", pos.Xmm, pos.Ymm, pos.Zmm, val, unit, vbCrLf)
        TextTestLog.AppendText(logText)
    End Sub

    ''' <summary>
    ''' システムフォルダにファイルがないか確認して追加（自動）
    ''' </summary>
    ''' <returns>0=OK</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function CheckSystemFolder() As Integer
        ' iErr keeps the first nonzero error code, and each create or copy runs only while it is
        ' still zero, so after the first failure the loop keeps iterating but does nothing more.
        Dim iErr As Integer = 0
        Dim sysFolder As String = ApplicationInfo.SystemFolder

        ' dtfol is the parent of the system folder; it is created before the system folder itself
        ' when the system folder is missing.
        Dim dtfol As String = System.IO.Directory.GetParent(sysFolder).ToString()

        ' Default files come from the System folder beside the executable.
        Dim exefol As String = System.IO.Path.Combine(Application.StartupPath, "System")

        If Not IO.Directory.Exists(sysFolder) Then
            If iErr = 0 Then iErr = FileEx.CreateFolder(dtfol, False)
            If iErr = 0 Then iErr = FileEx.CreateFolder(sysFolder, False)
        End If

        ' These names are skipped during the copy; List.Contains compares by exact, case-sensitive
        ' name and does not follow Option Compare Text.
        Dim exclude As New List(Of String)(
            {"MakerPlateInfo.csv", "ModeItems.cnf", "NardaNRA.def", "DeviceInfo.cnf"})

        Dim files() As String = System.IO.Directory.GetFiles(exefol)
        For i As Integer = 0 To files.Count - 1
            Dim fname As String = System.IO.Path.GetFileName(files(i))
            If exclude.Contains(fname) Then
                Continue For
            End If
            ' The target path swaps the executable folder text for the system folder, so
            ' StartupPath\System\a.cnf becomes sysFolder\a.cnf; a file that already exists at the
            ' target is never overwritten.
            Dim toFile As String = files(i).Replace(exefol, sysFolder)
            If Not System.IO.File.Exists(toFile) Then
                If iErr = 0 Then iErr = FileEx.CopyFile(files(i), toFile, False)
            End If
        Next

        Return iErr
    End Function
    ''' <summary>
    ''' データ確保領域の合計サイズを求める
    ''' </summary>
    ''' <returns>True=OK</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function CheckDataAllocateSize() As Boolean
        ' Builds the area from CalInfo and the current condition controls to read its total point
        ' count; the function returns True in every case.
        Dim MaxArea As New AreaInfo
        GetCalibInfo(MaxArea, CalInfo)
        Dim DataSize As Integer = MaxArea.CountTotal
        Return True
    End Function


    ''' <summary>
    ''' NoiseMapの条件指定マーカーの表示
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DispNoiseCond()
        ' Nothing is drawn before the condition picture object exists, or in view-only mode.
        If IsNothing(PictCondNoise) Then Return
        If IsViewForm = True Then
            Return
        End If

        Dim CalSize As Size = PictureCalibImage.Size
        ' Drawing is skipped while the calibration picture is under 10 pixels in either direction.
        If CalSize.Width < 10 Or CalSize.Height < 10 Then Exit Sub
        PictCondNoise.Clear()

        ' The area is rebuilt from the controls on every call, so the drawn overlay follows edits
        ' to the heights and the step.
        Dim Area As New AreaInfo
        GetCalibInfo(Area, CalInfo)
        PictCondNoise.BackgroundImage = CalInfo.BackgroundImage
        ' The map rectangle is derived from the area's counts and pitch scaled into the marker
        ' rectangle; see GetNoiseMapRect.
        PictCondNoise.NoiseMapRect = GetNoiseMapRect(Area.Surface, CalInfo, Area)
        PictCondNoise.GridColor = SysInfo.ColorGrid
        PictCondNoise.GridWidth = SysInfo.WidthGrid

        PictCondNoise.DrawCondNoise2(Area, CalSize)

        PictCondNoise.DrawOverlay()
        ' After drawing, the current heights are stored into CondInfo, and then the markers and
        ' the area button text are refreshed.
        CondInfo.Area.HeightLower = NumericCondHeightLower.Value
        CondInfo.Area.HeightUpper = NumericCondHeightUpper.Value
        DispNoiseCondMarkers()

        SetBtnExAreaSetText()

    End Sub
    ''' <summary>
    ''' NoiseMapの条件指定カーソルの表示
    ''' </summary>
    Private Sub DispNoiseCondMarkers()
        If IsViewForm = True Then
            Return
        End If

        ' The marker picture becomes a transparent child that exactly covers the cursor picture,
        ' so the crosses are drawn over the condition image.
        PictureMarker.Parent = PictCondNoise.PictureCursor
        PictureMarker.BorderStyle = PictCondNoise.PictureCursor.BorderStyle
        PictureMarker.Location = New System.Drawing.Point(0, 0)
        PictureMarker.Size = PictCondNoise.PictureCursor.Size
        PictureMarker.BackColor = Color.Transparent

        'Create a bitmap canvas
        Dim canvasWidth As Integer = PictureCalibImage.ClientSize.Width
        Dim canvasHeight As Integer = PictureCalibImage.ClientSize.Height
        Dim bmp As Bitmap
        Dim g As Graphics
        Dim p As Pen

        ' The canvas takes the calibration picture's client size, so marker pixels are placed with
        ' the same fit as that picture.
        bmp = New Bitmap(canvasWidth, canvasHeight)
        g = Graphics.FromImage(bmp)
        p = New Pen(SysInfo.ColorMarker, 2)

        ' Each marker is a circle of radius 9 with an X whose half-arm is 9·sin45° ≈ 6.36, which
        ' CType rounds to 6 pixels.
        Dim R As Integer = 9
        Dim delta As Integer = CType(R * Math.Sin(Math.PI / 180.0 * 45), Integer)
        Dim mag As Double
        Dim rect As Rectangle
        ' mag and rect give the scale and the centred offset of the background image; for example,
        ' with rect.X 20, mag 0.5 and PosX 100, the marker is drawn at x 70.
        Tools.CalculateCenterFitImageInfo(CalInfo.BackgroundImage.Size, PictureCalibImage.ClientSize, mag, rect)

        For i As Integer = 0 To CalInfo.Markers.Count - 1
            ' Hidden markers are skipped, but their index still advances, so CalInfo(i) always
            ' matches VisibleMarker(i).
            If CalInfo.VisibleMarker(i) = False Then
                Continue For
            End If

            Dim info As MarkerPointInfo = CalInfo(i)
            Dim x As Integer = CType(rect.X + info.PosX * mag, Integer)
            Dim y As Integer = CType(rect.Y + info.PosY * mag, Integer)

            g.DrawLine(p, New Point(x - delta, y - delta), New Point(x + delta, y + delta))
            g.DrawLine(p, New Point(x - delta, y + delta), New Point(x + delta, y - delta))
            g.DrawEllipse(p, x - R, y - R, R * 2, R * 2)
        Next
        ' Pen and Graphics are released here, and the bitmap is handed to BitmapEx.SetImage.
        p.Dispose()
        g.Dispose()

        BitmapEx.SetImage(PictureMarker, bmp)
    End Sub


    ''' <summary>
    ''' NoiseMapの測定領域の算出
    ''' </summary>
    ''' <param name="Area"></param>
    ''' <param name="Cal"></param>
    Private Sub GetCalibInfo(ByRef Area As AreaInfo, ByVal Cal As CalibrationInfo)

        ' The axis coordinates of marker 0 of Cal form the origin that both corners are shifted by
        ' below.
        Dim originX As Double = Cal(0).AxisX
        Dim originY As Double = Cal(0).AxisY
        Dim originZ As Double = Cal(0).AxisZ

        ' AxisRange fills the two corners of the marker range for the surface type.
        Dim cnd As AreaInfo.SurfaceType = GetSurfaceType()

        Dim FromPos As New Position
        Dim ToPos As New Position
        Cal.AxisRange(cnd, FromPos, ToPos)

        ' Both corners become relative to the first marker of Cal, as measured positions are made
        ' relative to the first marker of CalInfo.
        FromPos.Subtract(originX, originY, originZ)
        ToPos.Subtract(originX, originY, originZ)

        ' The height controls replace the coordinate on the axis normal to the surface: Z for XY,
        ' X for YZ, Y for XZ. The step control becomes the move pitch.
        Dim hLower As Double = NumericCondHeightLower.Value
        Dim hUpper As Double = NumericCondHeightUpper.Value
        Dim pitch As Double = NumericCondStep.Value

        Select Case GetSurfaceType()
            Case AreaInfo.SurfaceType.XY
                FromPos.Zmm = hLower
                ToPos.Zmm = hUpper
            Case AreaInfo.SurfaceType.YZ
                FromPos.Xmm = hLower
                ToPos.Xmm = hUpper
            Case AreaInfo.SurfaceType.XZ
                FromPos.Ymm = hLower
                ToPos.Ymm = hUpper
        End Select

        Area.Surface = GetSurfaceType()
        ' Start is floored and stop is ceiled to whole mm, so the area always encloses the range;
        ' for example, 3.4 to 17.2 becomes 3 to 18.
        Area.StartPos.Xmm = Math.Floor(FromPos.Xmm)
        Area.StartPos.Ymm = Math.Floor(FromPos.Ymm)
        Area.StartPos.Zmm = Math.Floor(FromPos.Zmm)
        Area.StopPos.Xmm = Math.Ceiling(ToPos.Xmm)
        Area.StopPos.Ymm = Math.Ceiling(ToPos.Ymm)
        Area.StopPos.Zmm = Math.Ceiling(ToPos.Zmm)
        Area.MoveStep = pitch
        Area.HeightUpper = hUpper
        Area.HeightLower = hLower
        ' The extended area settings are copied from the current condition rather than computed
        ' here.
        Area.ExArea.CopyFrom(CondInfo.Area.ExArea)

    End Sub

    ''' <summary>
    ''' テストウインド再表示
    ''' </summary>
    Private Sub RefreshTestMonitor()
        Dim AutoGrad As Boolean = CheckTestAutoGrad.Checked
        Dim StopValue As Double = GradientTest.StopValue
        Dim StartValue As Double = GradientTest.StartValue

        ' With auto gradient on, the colour scale takes the maximum and minimum of the stored data
        ' in the trace zone, but only when the first value is at least the second; otherwise the
        ' gradient's own start and stop are used.
        If AutoGrad = True Then
            Dim MaxMin() As Double
            MaxMin = MeasData.MaxMin(TraceTest.ZoneIndex1, TraceTest.ZoneIndex2)
            If MaxMin(0) >= MaxMin(1) Then
                StopValue = MaxMin(0)
                StartValue = MaxMin(1)
            End If

        End If

        DispNoiseTest(StartValue, StopValue)
    End Sub

    ''' <summary>
    ''' Peakデータ更新チェック
    ''' </summary>
    ''' <param name="NowData">更新チェックを行うデータ</param>
    ''' <param name="ZoneIndex1"></param>
    ''' <param name="ZoneIndex2"></param>
    ''' <param name="IndexX"></param>
    ''' <param name="IndexY"></param>
    ''' <param name="IndexZ"></param>
    ''' <returns>
    ''' True=データを更新する
    ''' </returns>
    Private Function CheckExceedPrevData(NowData() As Double, ZoneIndex1 As Integer, ZoneIndex2 As Integer, IndexX As Integer, IndexY As Integer, IndexZ As Integer) As Boolean
        Dim UpDate As Boolean = False

        ''結果がなしデータは更新
        If IsNothing(MeasData(IndexX, IndexY, IndexZ)) = True Then
            UpDate = True
            Return UpDate
        End If

        Dim OldPeakLevel As Double
        ' NowPeakLevel starts at Double.MinValue, so when TraceTest is Nothing or is neither trace
        ' type, an existing point is never replaced.
        Dim NowPeakLevel As Double = Double.MinValue
        OldPeakLevel = MeasData.PeakLevel(IndexX, IndexY, IndexZ, ZoneIndex1, ZoneIndex2)

        If IsNothing(TraceTest) = False Then
            If TypeOf TraceTest Is TraceWindowNardaEHP50F Then

                ' The tester peak is kept as a Double for the comparison with the stored peak.
                Dim TsTrace As Double = CType(TraceTest, TraceWindowNardaEHP50F).GetPeakValue(NowData)
                NowPeakLevel = TsTrace
            End If
            If TypeOf TraceTest Is TraceWindowSa Then
                NowPeakLevel = CType(TraceTest, TraceWindowSa).GetPeakValue(NowData)

            End If
        End If


        ' The comparison is strict, so a new peak equal to the stored one does not replace the
        ' stored data.
        If NowPeakLevel > OldPeakLevel Then
            UpDate = True
        End If

        Return UpDate
    End Function
    ''' <summary>
    ''' X,Y,Z軸の面番号を取得
    ''' </summary>
    ''' <returns></returns>
    Private Function GetSurfaceType() As AreaInfo.SurfaceType
        ' Returns XZ in every case, so the areas, map rectangles and target positions in this file
        ' are computed for the XZ plane.
        Return AreaInfo.SurfaceType.XZ
    End Function
    ''' <summary>
    ''' 測定範囲テキストCombobox選択インデックス
    ''' </summary>
    ''' <returns>0=X, 1=Y, 2=Z</returns>
    Private Function GetAxis3Type() As AreaInfo.AxisType
        ' The third axis is read from the current condition area, not from a control.
        Return CondInfo.Area.Axis3
    End Function
    ''' <summary>
    ''' 相対原点からの移動量を取得する。
    ''' </summary>
    ''' <param name="Pos"></param>
    ''' <param name="AngleDiff"></param>
    ''' <returns>
    ''' True　取得成功
    ''' </returns>
    Private Function GetRelativePosition(ByRef Pos As Position, ByRef AngleDiff As Direction) As Boolean
        Dim GetOK As Boolean = (False)
        Dim X, Y, Z As Double
        Dim camAngle As New Direction
        ' A Nothing Pos is replaced by a new Position, and because Pos is ByRef the caller
        ' receives that new object.
        If Pos Is Nothing Then Pos = New Position


        If AppInfo.LiveStereoCamera Then
            ' A result of 0 from Measure6 means success; any other code beeps, leaves GetOK False
            ' and leaves Pos with its earlier values, which are still rounded below.
            If PlugStereoCam.Measure6(X, Y, Z, camAngle) = 0 Then
                GetOK = True
                ' When a tilt transform is set, camera coordinates are converted first, so the
                ' marker origin is subtracted in the transformed frame.
                If CalInfo.IsTransform = True Then '傾斜座標変換
                    Dim OnPos As XYZ = CalInfo.TransformXZ.Transform(X, Y, Z)
                    X = OnPos.x
                    Y = OnPos.y
                    Z = OnPos.z
                End If

                Dim CalMark As MarkerPointInfo = CalInfo(0)
                Pos.Xmm = X - CalMark.AxisX
                Pos.Ymm = Y - CalMark.AxisY
                Pos.Zmm = Z - CalMark.AxisZ

                ' The angle difference is measured against the angle stored in the condition's
                ' extended area.
                AngleDiff.CopyFrom(camAngle.Diff(CondInfo.Area.ExArea.Angle))
            Else

                Beep()

            End If
        Else
            ' Without a live camera, the position comes from the dummy manipulator and the angle
            ' difference is set to zero.
            GetOK = DummyManipulator.Singleton.GetPosition(Pos)
            AngleDiff.dSet(0, 0, 0)
        End If

        ' Every path rounds to 0.001 mm, including failures; for example, 12.34567 becomes 12.346.
        Pos.Xmm = Math.Round(Pos.Xmm, 3)
        Pos.Ymm = Math.Round(Pos.Ymm, 3)
        Pos.Zmm = Math.Round(Pos.Zmm, 3)
        Return GetOK

    End Function
    ''' <summary>
    ''' テストディスプレイコンボボックスのインデックス検索
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns></returns>
    Private Function SearchTestDisplayBox(x As Integer, y As Integer) As Integer
        ' Returns -1 when no box contains the point; because the loop never stops early, the last
        ' matching index wins when boxes overlap.
        Dim index As Integer = -1

        For i As Integer = 0 To TestDisplayBarBoxes.Count - 1
            If TestDisplayBarBoxes(i).Contains(x, y) = True Then
                index = i
            End If
        Next

        Return index
    End Function

    ''' <summary>
    ''' Peak計デバイス種別を取得する
    ''' </summary>
    ''' <returns></returns>
    Private Function GetTesterType() As DeviceInfo.DeviceTypeIndex
        Dim TypeStr As String = SysInfo.TesterModel()
        Dim Type As DeviceInfo.DeviceTypeIndex = DevInfo.GetDeviceType(TypeStr)
        Return Type
    End Function
    ''' <summary>
    ''' センサー状態表示
    ''' </summary>
    ''' <param name="stat">ON=センサー ON, OFF=センサー OFF</param>
    Private Sub SetSensorStatus(stat As Boolean)
        ' Image index 0 shows the on state and 1 the off state.
        Dim index As Integer = IIf(stat = True, 0, 1)
        LabelDioStatus.ImageIndex = index
    End Sub
    ''' <summary>
    ''' マップのターゲットマーカー位置の更新
    ''' </summary>
    ''' <param name="Pos"></param>
    Private Sub MoveTarget(Pos As Position)
        Dim xx As Double = 0
        Dim yy As Double = 0
        ' Pos is relative to marker 0, so the marker's axis coordinates are added back; for
        ' example, Pos.Xmm 10 with AxisX 250 gives 260 for GetMapPosition.
        Dim cal As MarkerPointInfo = CalInfo(0)

        Dim SurfaceType As AreaInfo.SurfaceType = GetSurfaceType()
        Select Case SurfaceType
            Case AreaInfo.SurfaceType.XY
                xx = Pos.Xmm + cal.AxisX
                yy = Pos.Ymm + cal.AxisY
            Case AreaInfo.SurfaceType.YZ
                xx = Pos.Ymm + cal.AxisY
                yy = Pos.Zmm + cal.AxisZ
            Case AreaInfo.SurfaceType.XZ
                xx = Pos.Xmm + cal.AxisX
                yy = Pos.Zmm + cal.AxisZ
        End Select


        ' GetMapPosition returns a point in background-image pixels, which is then scaled and
        ' offset into the test noise picture the same way as the markers.
        Dim rslt As Point = CalInfo.GetMapPosition(SurfaceType, xx, yy, CalInfo.BackgroundImage.Size)

        Dim mag As Double
        Dim rect As Rectangle
        Tools.CalculateCenterFitImageInfo(CalInfo.BackgroundImage.Size, PictureTestNoise.ClientSize, mag, rect)

        ' Both target labels move together and are centred on the point by subtracting half their
        ' size; for example, a 20 px wide label sits at X - 10.
        For i As Integer = 0 To 1
            Dim X As Integer = CType(rect.X + rslt.X * mag, Integer)
            Dim Y As Integer = CType(rect.Y + rslt.Y * mag, Integer)
            Dim FixX As Integer = CType(X - LabelTarget(i).Width / 2.0, Integer)
            Dim FixY As Integer = CType(Y - LabelTarget(i).Height / 2.0, Integer)
            LabelTarget(i).Location = New Point(FixX, FixY)
        Next


    End Sub
    ''' <summary>
    ''' ターゲットマーカーの表示
    ''' </summary>
    ''' <param name="stat">True=表示、False=非表示</param>
    Private Sub VisibleTarget(stat As Boolean)
        ' The two labels are exclusive: label 1 shows for True, and label 0 for False.
        LabelTarget(0).Visible = Not (stat)
        LabelTarget(1).Visible = stat
    End Sub
    ''' <summary>
    ''' Trackableステータス表示
    ''' </summary>
    ''' <param name="stat">ON=Trackable ON, OFF=Trackable OFF</param>
    Private Sub SetTrackableIndicator(stat As Boolean)
        Dim index As Integer = IIf(stat = True, 0, 1)
        LabelTrackable.ImageIndex = index
    End Sub

    ''' <summary>
    ''' NoiseMapの表示領域の算出
    ''' </summary>
    ''' <param name="Surface"></param>
    ''' <param name="Cal"></param>
    ''' <returns></returns>
    ''' <remarks>CalInfoを評価している</remarks>
    Public Shared Function GetNoiseMapRect(ByVal Surface As AreaInfo.SurfaceType, ByVal Cal As CalibrationInfo, ByVal Area As AreaInfo) As Rectangle
        ' CalRect is the marker rectangle in picture pixels and DataRect is the measured axis
        ' range, so CalRect size divided by DataRect size converts mm to pixels.
        Dim CalRect As Rectangle = Cal.MarkerRect()         '座標軸の幅（表示領域）
        Dim DataRect As RectangleF = Cal.AxisRect(Surface)   '座標軸の幅（実測領域）
        Dim W, H As Double
        Dim X1, Y1, Xs, Ys As Integer

        If Area.ExArea.ExAreaEffect = False Then
            '移動ピッチが平面かつわ一定で条件指定を行っているとき
            Select Case Surface
                Case AreaInfo.SurfaceType.XY
                    W = Area.MoveStep * Area.CountX
                    H = Area.MoveStep * Area.CountY
                Case AreaInfo.SurfaceType.YZ
                    W = Area.MoveStep * Area.CountY
                    H = Area.MoveStep * Area.CountZ
                Case AreaInfo.SurfaceType.XZ
                    W = Area.MoveStep * Area.CountX
                    H = Area.MoveStep * Area.CountZ
            End Select
            ' For example, step 5 with CountX 20 gives W 100 mm; with a DataRect width of 200 and
            ' a CalRect width of 400, X1 is 200 px. Abs keeps the size nonnegative even if
            ' DataRect has a negative width or height.
            X1 = CType(Math.Abs(CalRect.Width * (W / DataRect.Width)), Integer)
            Y1 = CType(Math.Abs(CalRect.Height * (H / DataRect.Height)), Integer)
            Xs = CalRect.Left
            ' The rectangle is anchored at the left and bottom of the marker rectangle, and its
            ' top is the bottom edge minus the pixel height.
            Ys = CalRect.Bottom - Y1
        Else
            '移動ピッチが平面または立体で条件指定を行っているとき
            Select Case Surface
                Case AreaInfo.SurfaceType.XY
                    W = Area.ExArea.mXPitch * Area.CountX
                    H = Area.ExArea.mYPitch * Area.CountY
                Case AreaInfo.SurfaceType.YZ
                    W = Area.ExArea.mYPitch * Area.CountY
                    H = Area.ExArea.mZPitch * Area.CountZ
                Case AreaInfo.SurfaceType.XZ
                    W = Area.ExArea.mXPitch * Area.CountX
                    H = Area.ExArea.mZPitch * Area.CountZ
            End Select
            ' Here each axis has its own pitch, and the mXStart and mZStart offsets are converted
            ' to pixels with the same ratios before being added to the left and bottom anchors.
            Dim Ratio1 As Double = CalRect.Width / DataRect.Width
            Dim Ratio2 As Double = CalRect.Height / DataRect.Height
            X1 = CType(Math.Abs(W * Ratio1), Integer)
            Y1 = CType(Math.Abs(H * Ratio2), Integer)
            Xs = CType(CalRect.Left + Area.ExArea.mXStart * Ratio1, Integer)
            Ys = CType(CalRect.Bottom - Y1 + Area.ExArea.mZStart * Ratio2, Integer)
        End If
        Return New Rectangle(Xs, Ys, X1, Y1)
    End Function
    ''' <summary>
    ''' アボートフラグのクリア
    ''' </summary>
    Private Sub InitAbortFlag()
        ' Clears the abort flags of all five plugins.
        PlugSa.IsAbort = False
        PlugTs.IsAbort = False
        PlugDio.IsAbort = False
        PlugWebCam.IsAbort = False
        PlugStereoCam.IsAbort = False
    End Sub
    ''' <summary>
    ''' Test Monitorタブの最大化
    ''' </summary>
    ''' <param name="Maximize">True=最大化、False=元に戻す</param>
    ''' <remarks></remarks>
    Private Sub MaximizeTestMonitor(Maximize As Boolean)
        If Maximize Then
            ' Maximizing moves the status controls and the noise layout onto the form itself at
            ' fixed positions. It hides the tag, button and tab areas, so the noise layout fills
            ' the form less 40 px in width and 140 px in height.
            PanelDio.Parent = Me
            LabelTrackable.Parent = Me
            RadioTestDispEach.Parent = Me
            RadioTestDispAll.Parent = Me
            CheckPeakUpdate.Parent = Me
            LayoutTestNoise.Parent = Me

            LabelDioStatus.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            LabelTrackable.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            RadioTestDispEach.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            RadioTestDispAll.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            CheckPeakUpdate.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            PanelDio.Location = New Point(20, 40)
            LabelTrackable.Location = New Point(220, 40)
            RadioTestDispEach.Location = New Point(450, 46)
            RadioTestDispAll.Location = New Point(610, 46)
            CheckPeakUpdate.Location = New Point(880, 46)
            LayoutTestNoise.Location = New Point(20, 70)
            LayoutTestNoise.Size = New Size(Me.Width - 40, Me.Height - 140)

            GroupTag.Visible = False
            LayoutButton.Visible = False
            LayoutTag.Visible = False
            TabControl.Visible = False

        Else
            ' Restoring puts the controls back under their layout parents with top, bottom and
            ' left anchors; no locations or sizes are set here.
            PanelDio.Parent = LayoutTestProg
            LabelTrackable.Parent = LayoutTestProg
            RadioTestDispEach.Parent = LayoutTestProg
            RadioTestDispAll.Parent = LayoutTestProg
            CheckPeakUpdate.Parent = LayoutTestProg
            LayoutTestNoise.Parent = LayoutTest

            LabelDioStatus.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
            LabelTrackable.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
            RadioTestDispEach.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
            RadioTestDispAll.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
            CheckPeakUpdate.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left

            GroupTag.Visible = True
            LayoutButton.Visible = True
            LayoutTag.Visible = True
            TabControl.Visible = True

        End If
    End Sub
    ''' <summary>
    ''' データの再構築
    ''' </summary>
    ''' <param name="PathData">再構築するデータの在処</param>
    ''' <returns>0=成功</returns>
    Private Function RebuildData(PathData As String) As Integer
        Dim model As String = SysInfo.TesterModel()
        Dim mode As Integer = SysInfo(model)

        AbortTest = False

        ' The buffer is sized from the counts in CondInfo's area, so only file rows that fall on
        ' that grid can be stored below.
        Dim IndexXTotal As Integer = CondInfo.Area.CountX
        Dim IndexYTotal As Integer = CondInfo.Area.CountY
        Dim IndexZTotal As Integer = CondInfo.Area.CountZ
        '全体データをメモリ上に確保
        MeasData.Allocate(IndexXTotal, IndexYTotal, IndexZTotal)
        MeasData.SetCondInfo(CondInfo)
        MeasData.SetCalInfo(CalInfo)
        MeasData.DevType = DevType
        MeasData.MapDataExps = MapDataExps

        ClearElapsedTime()
        ClearTestLog()
        'ノイズマップの作成
        PictTestNoise = New PictureNoise(PictureTestNoise, False)    'param2:True=X軸反転
        DrawTestAxis3(0, 0, 0, False, 0)


        ' The trace window is prepared per device type. Sa receives the spectrum parameters. Ts
        ' receives the tester conditions, a zone visibility opposite to MapDataExps, and the spec
        ' line that the plugin saves to SpecLine.csv in the data folder and that is then read
        ' back.
        Select Case DevType
            Case DeviceInfo.DeviceTypeIndex.Sa
                TraceTest.Clear()
                TraceTest.SaParam = CondInfo.SaParam
                TraceTest.DispSaParam()
                TraceTest.DrawAxis()
                TraceTest.ResetZone()

            Case DeviceInfo.DeviceTypeIndex.Ts
                TraceTest.Clear()

                Dim pmode As String = CondInfo.TesterParam.ModeToString
                Dim pdet As String = CondInfo.TesterParam.DetectorToString
                Dim plowcut As String = CondInfo.TesterParam.LowCutToString
                Dim prange As String = CondInfo.TesterParam.RangeToString
                TraceTest.DispEltCond(pmode, pdet, plowcut, prange)

                TraceTest.IsViewZone = Not (MapDataExps)
                TraceTest.DrawZone()

                Dim Path As String = String.Format("{0}\{1}", PathData, "SpecLine.csv")
                PlugTs.SpecLineSave(Path, CondInfo.TesterParam.OperatingMode)
                TraceTest.SpecLine = SpecLineRead(Path)
                TraceTest.DrawAxis()
                TraceTest.ResetZone()

            Case DeviceInfo.DeviceTypeIndex.Nbm

        End Select

        Select Case DevType
            Case DeviceInfo.DeviceTypeIndex.Sa
                MeasData.IsTrace = True
            Case DeviceInfo.DeviceTypeIndex.Ts

                MeasData.IsTrace = True
            Case DeviceInfo.DeviceTypeIndex.Nbm

        End Select

        ' The first display uses the gradient's fixed range; RefreshTestMonitor at the end can
        ' switch to the data range.
        Dim DispStop As Double = GradientTest.StopValue
        Dim DispStart As Double = GradientTest.StartValue

        DispNoiseTest(DispStart, DispStop)

        Dim indexX As Integer = 0
        Dim indexY As Integer = 0
        Dim indexZ As Integer = 0
        Dim Pos As New Position

        '結果データの読込み
        Dim FileName As String = String.Format("{0}\{1}", PathData, "Result.csv")
        If IO.File.Exists(FileName) = False Then
            FileName = String.Format("{0}\{1}", PathData, "DataLog.csv")
            If IO.File.Exists(FileName) = False Then
                MsgBox(My.Resources.ResourceFormMain.Msg16)
                Return -1
            End If
        End If

        StatusLabelMsg.Text = My.Resources.ResourceFormMain.MsgStatus6
        Me.Refresh()

#Region "トレース等の読込み"
        ' A nonzero trace-read result ends the rebuild only when the all-trace file exists in the
        ' folder; otherwise it is ignored and the per-point files are read below.
        Dim ret As Integer = MeasData.ReadAllTracesData(PathData, Nothing)    '生成ツールでは開始日付指定無効とする
        If ret <> 0 AndAlso IO.File.Exists(IO.Path.Combine(PathData, AreaData.cALLTRACE)) Then Return ret

#End Region


        ' Resetting ret means an ignored trace-read error neither stops the read loop nor becomes
        ' the return value.
        ret = 0
        '読込み 


        Using sr As New System.IO.StreamReader(FileName, System.Text.Encoding.Default)

            Dim tag As String = ""
            While (True)
                Dim readBuff As String = sr.ReadLine()

                ' The loop ends at end of file; empty lines and lines that start with # after
                ' trimming are skipped.
                If readBuff Is Nothing OrElse ret <> 0 Then
                    Exit While
                End If
                If readBuff.Length = 0 Then
                    Continue While
                End If

                readBuff = readBuff.Trim()
                If readBuff.StartsWith("#") Then
                    Continue While
                End If

                ' A bracketed line sets the current section, and only lines under Data are parsed;
                ' the tag match ignores case because of Option Compare Text.
                If readBuff.StartsWith("[") And readBuff.EndsWith("]") Then

                    tag = readBuff.Substring(1, readBuff.Length - 2)
                    Continue While
                ElseIf tag = "Data" Then
                    ' Fields 1 to 3 are X, Y and Z in mm, and field 0 is not used here;
                    ' Double.Parse reads them with the current culture.
                    Dim record As String() = readBuff.Split(",")                        'データ部


                    Pos.Xmm = Double.Parse(record(1).Trim())
                    Pos.Ymm = Double.Parse(record(2).Trim())
                    Pos.Zmm = Double.Parse(record(3).Trim())


                    ' Rows whose position is not found on the condition grid are skipped, and a
                    ' found index selects the per-point file named by CreateFileName.
                    If CondInfo.Area.SearchDataIndex(Pos, indexX, indexY, indexZ) Then

                        ' Each point's own file in PathData is read as a spectrum trace for Sa or
                        ' as tester data for Ts; other device types store nothing.
                        Select Case DevType
                            Case DeviceInfo.DeviceTypeIndex.Sa
                                Dim t As New TraceData
                                Dim fileName1 As String = MeasData.CreateFileName(indexX, indexY, indexZ)
                                Dim path1 As String = String.Format("{0}\{1}", PathData, fileName1)
                                t.Read(path1, True)

                                MeasData.SetData(indexX, indexY, indexZ, Pos, t)
                            Case DeviceInfo.DeviceTypeIndex.Ts
                                Dim d As New NrdData
                                Dim fileName2 As String = MeasData.CreateFileName(indexX, indexY, indexZ)
                                Dim path As String = String.Format("{0}\{1}", PathData, fileName2)
                                d.Read(path, True)

                                MeasData.SetTraceNrd(indexX, indexY, indexZ, Pos, d)
                        End Select
                    End If


                End If
            End While
        End Using

        RefreshTestMonitor()

        ' The axes are drawn at the indices last left by SearchDataIndex.
        Me.DrawTestAxis3(indexX, indexY, indexZ, False, 0)

        StatusLabelMsg.Text = My.Resources.ResourceFormMain.MsgStatus7
        Return ret
    End Function
    ''' <summary>
    ''' LEDのオン/オフ
    ''' </summary>
    ''' <param name="switch">True=LEDオン, False=LEDオフ</param>
    ''' <returns>0=成功</returns>
    ''' <remarks></remarks>
    Private Function LedSwitch(switch As Boolean) As Integer
        Dim rtn As Integer = 0
        ' Turning the LED on reloads the camera project from the fix file and applies the settings
        ' it holds.
        If switch = True Then
            Dim sw As New Stopwatch
            sw.Start()
            If rtn = 0 Then rtn = PlugStereoCam.LoadProject(TTProject.FixFilePath)
            sw.Stop()

        Else
            Dim Level As Integer = 4 '強度
            Dim Index As Integer = 1 'オン回数
            Dim Active As Integer = 200 '消灯時間
            Dim Wait As Integer = 0 '次のオン動作までの待ち時間

            'FixFilePathに設定されているfixファイルにある設定を反映するので、
            '一旦、消灯に必要な適当パラメータを設定してから、消灯に向かう
            If rtn = 0 Then rtn = PlugStereoCam.SetCameraSettings(0, Level, Index, Active, Wait)
            ' Camera 1 receives the same values as camera 0, and only when camera 0 succeeded.
            If rtn = 0 Then rtn = PlugStereoCam.SetCameraSettings(1, Level, Index, Active, Wait)
        End If

        ' The indicator turns green-yellow for on or dark gray for off only on success; on failure
        ' a warning box appears and the colour is left as it was.
        If rtn = 0 Then
            If switch = True Then
                LabelLedIndicator.BackColor = Drawing.Color.GreenYellow
            Else
                LabelLedIndicator.BackColor = Drawing.Color.DarkGray
            End If
            LabelLedIndicator.Refresh()
        End If


        If rtn <> 0 Then
            MessageBox.Show(My.Resources.ResourceFormMain.Msg17, "LED Control", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        Return rtn
    End Function
    ''' <summary>
    ''' 測定制御フォーム表示処理
    ''' </summary>
    Private Sub FormMeasureControlProcess()
        Dim mcInfo As New MeasureControlInfo

        ' The dialog edits a copy, so MeasureCtrlInfo changes only when OK is pressed.
        mcInfo.CopyFrom(MeasureCtrlInfo)
        Using mcfrm As New FormMeasureControl(mcInfo) With {.StartPosition = FormStartPosition.CenterParent}

        If mcfrm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            MeasureCtrlInfo.CopyFrom(mcInfo)

            ' In LED-off mode, LedSwitch turns the LEDs off; otherwise the project is reloaded
            ' directly, without LedSwitch's indicator update or error message.
            If MeasureCtrlInfo.LedOffMode Then
                LedSwitch(False)
            Else
                PlugStereoCam.LoadProject(TTProject.FixFilePath)

            End If
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Parses each line as an x,y pair, including the first line, with CDbl in the current culture.
    ''' A file of one line or none gives Nothing. A failure is logged and returns Nothing if it
    ''' happens before the list exists, or the points read so far if it happens during parsing.
    ''' </summary>
    Public Function SpecLineRead(Path As String) As List(Of System.Drawing.PointF)
        Dim speclist As List(Of PointF) = Nothing
        Try


            Dim lines As String() = System.IO.File.ReadAllLines(Path, System.Text.Encoding.Default)
            If lines.Length > 1 Then
                speclist = New List(Of PointF)


                For i As Integer = 0 To lines.Length - 1
                    Dim ss As String() = lines(i).Split(",")
                    Dim cs As New PointF(CDbl(ss(0)), CDbl(ss(1)))
                    speclist.Add(cs)
                Next

            End If


        Catch ex As Exception

            LogError(ex)

        End Try
        Return speclist
    End Function

    ''' <summary>
    ''' 指定されたフォルダの計測データと現在のデータの差分をとり、差分データフォルダを作成する
    ''' </summary>
    ''' <param name="Data1Folder"></param>
    ''' <returns>差分データフォルダのパス</returns>
    ''' <remarks></remarks>
    Private Function CalcDiffData(ByVal Data1Folder As String) As String
        Dim rtfol As String = ""
        Dim rD1 As AreaData = FormR.Rd
        Dim rD2 As AreaData = New AreaData
        rD2.DevType = DiffGetDevType(Data1Folder)

        '機種の比較。違っている場合はエラーを発生する
        If rD1.DevType <> rD2.DevType Then
            ' A device type mismatch shows a message and raises an error before the Try, so the
            ' error reaches the caller instead of being caught below.
            MsgBox(My.Resources.ResourceFormMain.DiffDataErr1, vbCritical)
            Err.Raise(vbObjectError + 1001, "DiffDataRead", "")
        End If

        Try
            DiffDataRead(Data1Folder, rD2) '差分D1データをrD2に読み込む
            CheckDiffData(rD1, rD2)        '差分の整合性をチェック
            '差分データフォルダの作成
            rtfol = System.IO.Path.Combine(SysInfo.FolderData, "DiffTemp")
            MakeFolder(rtfol)
            '差分データフォルダのクリア後，差分データフォルダに今の計測データをコピーする
            CopyDiffFiles(rtfol)

            '単位はdB
            Select Case InstUnit.Kind
                ' The subtraction routine is chosen by instrument kind, and NBM520 and ELT400
                ' share one routine; other kinds leave the copied files unchanged.
                Case InstUnit.iKind.NormalSA, InstUnit.iKind.NRA_SA
                    MakeDiffDataSA(rtfol, rD1, rD2)
                Case InstUnit.iKind.NBM520
                    MakeDiffDataELT400(rtfol, rD1, rD2)
                Case InstUnit.iKind.ELT400
                    MakeDiffDataELT400(rtfol, rD1, rD2)
                Case InstUnit.iKind.ELTw7904
                    MakeDiffDataTS(rtfol, rD1, rD2)
            End Select


            'タグの更新
            Dim head As String = System.IO.Path.GetFileName(PathOfMeasData)
            Dim td2 As String = System.IO.Path.GetFileName(Data1Folder)
            Dim wtag As TagInfo = New TagInfo
            wtag.CopyFrom(rD1.CondInfo.Tag)
            If wtag.Comment <> "" Then
                wtag.Comment = "As a result of subtraction =  <" & head & "> － <" & td2 & ">" & vbCrLf & wtag.Comment
            Else

                wtag.Comment = "As a result of subtraction =  <" & head & "> － <" & td2 & ">"
            End If
            wtag.Write(System.IO.Path.Combine(rtfol, "TagInfo.csv"), False)

        Catch ex As Exception
            ' An exception inside the Try is not rethrown; the path is reset to its initial value
            ' and returned.
            rtfol = ""

        End Try
        Return rtfol


    End Function

#End Region

End Class
