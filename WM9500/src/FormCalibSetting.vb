' Lets the user choose one-ball or multi-ball calibration for a CalibrationInfo held by the form.
' Load shows the stored BallNum in the radio buttons. OK reads the buttons into a scratch instance
' and validates it, and only then copies it into CalInfo and sets ResultOkay, which callers check
' after the form closes.
Option Compare Text

Public Class FormCalibSetting

    Public Property CalInfo() As CalibrationInfo
        Get
            Return CalInfoValue
        End Get
        Set(ByVal value As CalibrationInfo)
            CalInfoValue = value
        End Set
    End Property

    Private CalInfoValue As New CalibrationInfo

    Public ReadOnly Property ResultOkay() As Boolean
        Get
            Return ResultOkayValue
        End Get
    End Property

    ''' <summary>
    ''' Stays False unless OK passes validation, so closing by Cancel or by the window's close box
    ''' reports no change.
    ''' </summary>
    Private ResultOkayValue As Boolean = False

    Public Sub New(ByVal Info As CalibrationInfo)

        InitializeComponent()

        ' 設定情報をコピーする
        CalInfoValue.CopyFrom(Info)

    End Sub

    Private Sub FormCalibSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitForm()
        ' InitForm runs first as a default, and SetCond then overrides the radio choice with the
        ' stored BallNum.
        SetCond(Me.CalInfo)
    End Sub

    Private Sub ButtonOkay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOkay.Click
        Dim Info As New CalibrationInfo
        ' Edits go into a scratch copy, so a failed check leaves CalInfo untouched and the form
        ' open.
        Info.CopyFrom(Me.CalInfo)
        GetCond(Info)
        Dim Val As Integer = CheckCond()
        If Val = 0 Then
            CalInfoValue.CopyFrom(Info)
            ResultOkayValue = True
            Me.Close()
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ResultOkayValue = False
        Me.Close()
    End Sub
    Private Sub InitForm()
        RadioBallOne.Checked = True
    End Sub

    Private Sub SetCond(ByVal Info As CalibrationInfo)

        ' For example, BallNum = Some gives False here, so RadioBallSome is checked.
        Dim Val As Boolean = IIf(Info.BallNum = CalibrationInfo.BallNumType.One, True, False)
        If Val = True Then
            RadioBallOne.Checked = True
        Else
            RadioBallSome.Checked = True
        End If

    End Sub

    Private Sub GetCond(ByRef Info As CalibrationInfo)

        If RadioBallOne.Checked = True Then
            Info.BallNum = CalibrationInfo.BallNumType.One
        Else
            Info.BallNum = CalibrationInfo.BallNumType.Some
        End If

    End Sub
    Private Function CheckCond() As Integer

        Dim ErrCount As Integer = 0
        Dim MesStr As String = ""

        'チェックを記述する

        If RadioBallOne.Checked = False And RadioBallSome.Checked = False Then
            ErrCount += 1
        End If

        If MesStr <> "" Then
            MsgBox(MesStr, MsgBoxStyle.Exclamation)
        End If

        Return ErrCount

    End Function
End Class
