''' <summary>
''' A dialog that polls a trigger input and a measured position every 100 ms and lets the user
''' accept the current point as the axis coordinates. Each timer tick runs MeasurePoint. It reads
''' the trigger from the DIO plugin or the dummy manipulator, and a position from the stereo camera
''' (converted by TransformXZ when given) or from the dummy. When the trigger is on and the point is
''' trackable, it stores the point through SetData and enables OK. OK copies the stored point into
''' AxisX/Y/Z through GetData and sets ResultOkay. Closing stops polling and remembers the location
''' for the next Load.
''' </summary>
Public Class FormGetAxes_New

	' 01234567890123456789012345678901234567890123456789012345678901234567890123456789
	'	FormGetAxes_New.vb
	'
	'----------------------------------------------------------------------

	''' <summary>定数・変数</summary>
	Private ReadOnly PlugDio As PluginDio				' プラグイン

	Private ReadOnly PlugStereoCam As PluginStereoCamera		' プラグイン

	Private FlgFirstShow As Boolean = True

	Private ClosingLocation As Point
	''' <summary>
	''' When Nothing, camera coordinates are used unchanged.
	''' </summary>
	Private ReadOnly TransformXZ As TransformLeftHandedXZ = Nothing	' ステレオカメラの座標系をパルスモータの座標系に
	''' <summary>
	''' Holds the last accepted point; only SetData writes it and only GetData reads it.
	''' </summary>
	Private ReadOnly Pos As New Position

	''''''''' とりあえず今の所プロパティ
	Public Property Title As String
	Public Property AxisX As Double = 0.0#
	Public Property AxisY As Double = 0.0#
	Public Property AxisZ As Double = 0.0#
	Public Property CalBallNum As CalibrationInfo.BallNumType = CalibrationInfo.BallNumType.Some
	Public Property ResultOkay As Boolean = False

	''' <summary>コンストラクタ</summary>
	Public Sub New(ByVal Dio As PluginDio, ByVal SCam As PluginStereoCamera,
				   Optional ByVal Transformer As TransformLeftHandedXZ = Nothing)
		' この呼び出しはデザイナで必要です。
		InitializeComponent()

		' 初期化を InitializeComponent() 呼び出しの後で追加します。

		PlugDio = Dio								' プラグイン
		PlugStereoCam = SCam						' プラグイン

		TransformXZ = Transformer

		' OK stays disabled until a trackable point is seen with the trigger on, unless Load
		' enables it in simulation mode.
		ButtonOkay.Enabled = False

	End Sub

	''' <summary>FormGetAxes_New(Load)</summary>
	Private Sub FormGetAxes_Load(sender As Object, e As EventArgs) Handles MyBase.Load			'***** FormGetAxes_New(Load) *****

		'*** ラベルのセット ***

		Dim Str As String = CStr(String.Format(My.Resources.ResourceCommon.MsgFormGetAxes1, Title))		' ラベルのメッセージ
		LabelMessage.Text = Str

		'*** ラベルのセット ***
		TimerMeasure.Interval = 100
		TimerMeasure.Enabled = True
		' The first show centres on the parent; later shows of the same instance reopen where
		' FormClosing left the form.
		If FlgFirstShow Then
			FlgFirstShow = False
			StartPosition = FormStartPosition.CenterParent
		Else
			StartPosition = FormStartPosition.Manual
			Location = ClosingLocation
		End If

		' Without a live camera nothing is measured, so the boxes become editable and OK is
		' allowed at once.
		If Not PlugStereoCam.LiveMode Then
			TextBox_X.ReadOnly = False												' 測定位置のＸの読み取り専用を解除
			TextBox_Y.ReadOnly = False												' 測定位置のＹの読み取り専用を解除
			TextBox_Z.ReadOnly = False												' 測定位置のＺの読み取り専用を解除
			ButtonOkay.Enabled = True												' OKボタンを利用可
		End If

	End Sub

	Private Sub FormGetAxes_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing ' ***** FormGetAxes_FormClosing() *****
		TimerMeasure.Enabled = False											' 測定タイマー

		ButtonOkay.BackColor = BackColor										' OKボタンの背景色
		ButtonOkay.Enabled = False												' OKボタンを無効

		TextBox_X.Text = ""														' 測定値Ｘのテキストボックス
		TextBox_Y.Text = ""														' 測定値Ｙのテキストボックス
		TextBox_Z.Text = ""														' 測定値Ｚのテキストボックス

		' Read back by the next Load to restore the position.
		ClosingLocation = Location
	End Sub

	Private Sub ButtonOkay_Click(sender As Object, e As EventArgs) Handles ButtonOkay.Click						'****** ButtonOkay_Click(OKコマンドボタン) *****
		GetData()
		' Set before Close so the caller can read the outcome after the dialog returns.
		ResultOkay = True
		Close()																	' クローズ
	End Sub

	Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click					'****** ButtonCancel_Click(キャンセルコマンドボタン) *****
		ResultOkay = False
		Close()																	' クローズ
	End Sub

	Private Sub TimerMeasure_Tick(sender As Object, e As EventArgs) Handles TimerMeasure.Tick
		' Stopped during the measurement so a slow call cannot overlap the next tick; any
		' exception is logged and polling resumes.
		TimerMeasure.Enabled = False											' 測定タイマー
		Try
			Dim State_OnOff As Boolean = False
			MeasurePoint(State_OnOff)

		Catch ex As Exception
			Logging.LogError(ex)
		End Try

		TimerMeasure.Enabled = True											' 測定タイマー
	End Sub

	''' <summary>SetData（表示をセットする）</summary>
	Public Sub SetData(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)					'***** SetData（表示をセットする） *****
		Pos.Xmm = X															' 座標データX
		Pos.Ymm = Y															' 座標データY
		Pos.Zmm = Z															' 座標データZ
		TextBox_X.Text = X.ToString("0.000  ")								' 軸Xテキスト
		TextBox_Y.Text = Y.ToString("0.000  ")								' 軸Yテキスト
		TextBox_Z.Text = Z.ToString("0.000  ")								' 軸Zテキスト

	End Sub

	Private Sub GetData()																					'***** GetData(データの取り出し) *****
		AxisX = Pos.Xmm						' 軸Xの座標
		AxisY = Pos.Ymm						' 軸Yの座標
		AxisZ = Pos.Zmm						' 軸Zの座標

		If Not PlugStereoCam.LiveMode Then										'↓ダミー
			' In simulation mode a number typed in a box overrides Pos; an empty or non-numeric
			' box keeps Pos. Values shown by SetData keep only three decimals.
			Dim Val As Double
			If Double.TryParse(TextBox_X.Text, Val) Then AxisX = Val			' 軸Xテキスト	'変更22/3/26
			If Double.TryParse(TextBox_Y.Text, Val) Then AxisY = Val			' 軸Yテキスト	'変更22/3/26
			If Double.TryParse(TextBox_Z.Text, Val) Then AxisZ = Val			' 軸Zテキスト	'変更22/3/26
			AxisX = Math.Round(AxisX, 5)										' X座標	小数点以下5桁
			AxisY = Math.Round(AxisY, 5)										' Y座標	小数点以下5桁
			AxisZ = Math.Round(AxisZ, 5)										' Z座標	小数点以下5桁
		End If

	End Sub

	''' <summary>
	''' stat returns the trigger state; a nonzero trigger result forces it False.
	''' </summary>
	Private Function MeasurePoint(ByRef stat As Boolean) As Integer

		Dim mResult% = 0

		If Not PlugDio.LiveMode Then
			stat = DummyManipulator.GetTriggerState()
		Else
			mResult% = PlugDio.GetTrigger(stat)
			If mResult% <> 0 Then
				stat = False
			End If
		End If

		' Image 0 shows on, image 1 shows off.
		LabelDioStatus.ImageIndex = IIf(stat, 0, 1)

		Dim Trackable = False
		Dim X, Y, Z As Double
		' This local shadows the field, so a measurement reaches the field only through SetData.
		Dim Pos As New Position
		If PlugStereoCam.LiveMode Then
			mResult = PlugStereoCam.Measure(Me.CalBallNum, X, Y, Z)
			If mResult = 0 Then
				Trackable = True
				If TransformXZ IsNot Nothing Then
					Dim xyz = TransformXZ.Transform(X, Y, Z)
					Pos = New Position(xyz.x, xyz.y, xyz.z)
				Else
					Pos = New Position(X, Y, Z)
				End If
			End If
		Else
			Trackable = DummyManipulator.Singleton.GetPosition(Pos)
		End If

		LabelTrackable.ImageIndex = IIf(Trackable, 0, 1)


		' While the trigger is off the button is left as it was, so OK stays enabled with the last
		' stored point.
		If stat Then
			If Trackable Then
				' Five decimals, e.g. 1.2345678 becomes 1.23457, matching GetData's rounding.
				Pos.Xmm = Math.Round(Pos.Xmm, 5)
				Pos.Ymm = Math.Round(Pos.Ymm, 5)
				Pos.Zmm = Math.Round(Pos.Zmm, 5)
				SetData(Pos.Xmm, Pos.Ymm, Pos.Zmm)

				ButtonOkay.BackColor = Color.DeepSkyBlue
				ButtonOkay.Enabled = True
				ButtonOkay.Focus()
			Else
				ButtonOkay.BackColor = BackColor
				ButtonOkay.Enabled = False

			End If
		End If
		' In live camera mode this is the camera result, overwriting the trigger result; otherwise
		' it is the trigger result.
		Return mResult
	End Function

End Class
