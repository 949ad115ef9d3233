''' <summary>
''' Modal dialog that preselects a radio button from the caller's flag and, on OK, stores whether
''' the XZ-plane option was chosen, read afterward through TransformChecked.
''' </summary>
Public Class FormGrandPlaneSelect

    Public ReadOnly Property TransformChecked() As Boolean
        Get
            Return TransformSelect
        End Get
    End Property
    ''' <summary>
    ''' Cancel leaves this at the constructor's value, so TransformChecked then reports the original
    ''' choice.
    ''' </summary>
    Dim TransformSelect As Boolean
    Public Sub New(IsTransform As Boolean)
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        TransformSelect = IsTransform
    End Sub

    Private Sub FormCalibSetting_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' False selects RadioDefaultGP.
        If TransformSelect = True Then
            RadioSetXZplane.Checked = True
        Else
            RadioDefaultGP.Checked = True
        End If
    End Sub

    Private Sub ButtonOkay_Click(sender As Object, e As EventArgs) Handles ButtonOkay.Click
        TransformSelect = RadioSetXZplane.Checked
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
