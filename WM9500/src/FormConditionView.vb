''' <summary>
''' Shows the measurement condition for one tester model. The constructor works out the device type,
''' places the matching parameter control in Panel1, then fills the general area fields from
''' Cond.Area. When the extended area is on, gbExArea takes GroupBox2's place and shows the extended
''' range as labels.
''' </summary>
Public Class FormConditionView
    Private ReadOnly CtlSaParam As CtlSaParameter = Nothing
    Private ReadOnly CtlElt As CtlElt400 = Nothing
    Public Sub New(ByVal Cond As ConditionInfo, ByVal TesterModel As String)
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        Dim dev As New DeviceInfo
        Dim DevType As DeviceInfo.DeviceTypeIndex

        '機種に該当するデバイスを調べる
        Call dev.Read(False)
        ' If the model has no device type, a model containing "7904A" is treated as Ts and any
        ' other as Sa, so None never reaches the Select below.
        DevType = dev.GetDeviceType(TesterModel)
        If DevType = DeviceInfo.DeviceTypeIndex.None Then
            If TesterModel.Contains("7904A") Then
                'BED500
                DevType = DeviceInfo.DeviceTypeIndex.Ts
            Else
                '未登録 かつ 未接続の場合はスペアナと判断
                DevType = DeviceInfo.DeviceTypeIndex.Sa
            End If
        End If
        GroupBox1.Text = TesterModel
        Select Case DevType
            Case DeviceInfo.DeviceTypeIndex.Sa
                Dim SaCtrl As New PluginSa
                SaCtrl.CreateObject(TesterModel, "", False, "")
                ' DefParamVal is saved here and restored below, so that SetDefparam (called only
                ' when the plugin has a non-empty DefParam) cannot change the condition's saved
                ' values.
                Dim Bk As String() = Cond.SaParam.DefParamVal
                If Not IsNothing(SaCtrl.DefParam) AndAlso SaCtrl.DefParam.Length > 0 Then
                    Cond.SaParam.SetDefparam(SaCtrl.DefParam, True)
                End If
                Cond.SaParam.DefParamVal = Bk
                CtlSaParam = New CtlSaParameter(SaCtrl, Cond.SaParam, False)
                CtlSaParam.SetSaPalam(Cond.SaParam)
                Panel1.Controls.Add(CtlSaParam)
                CtlSaParam.Show()
            Case DeviceInfo.DeviceTypeIndex.Ts
                CtlElt = New CtlElt400(Cond.TesterParam)
                Panel1.Controls.Add(CtlElt)
                CtlElt.Show()
        End Select

        '一般設定
        NumericCondStep.Value = Cond.Area.MoveStep
        NumericCondHeightUpper.Value = Cond.Area.HeightUpper
        NumericCondHeightLower.Value = Cond.Area.HeightLower

        '拡張エリア
        If Cond.Area.ExArea.ExAreaEffect = True Then
            GroupBox2.Visible = False
            gbExArea.Visible = True
            ' gbExArea is moved onto GroupBox2's position, so the extended view fills the same
            ' spot.
            gbExArea.Location = GroupBox2.Location

            lbStep.Text = Cond.Area.MoveStep.ToString
            lbStartX.Text = Cond.Area.ExArea.mXStart.ToString
            lbStopX.Text = Cond.Area.ExArea.mXStop.ToString
            lbStartZ.Text = Cond.Area.ExArea.mZStart.ToString
            lbStopZ.Text = Cond.Area.ExArea.mZStop.ToString
            lbStartY.Text = Cond.Area.ExArea.mYStart.ToString
            lbStopY.Text = Cond.Area.ExArea.mYStop.ToString
            gbAngleCheck.Enabled = Cond.Area.ExArea.AngleCheck
            ' The angle labels are filled only when AngleCheck is set. Otherwise they keep their
            ' designer text inside a disabled group.
            If Cond.Area.ExArea.AngleCheck = True Then
                lbInitPitch.Text = Cond.Area.ExArea.mXPitch.ToString
                lbRangePitch.Text = Cond.Area.ExArea.mXCheckR.ToString
                lbInitRoll.Text = Cond.Area.ExArea.mZPitch.ToString
                lbRangeRoll.Text = Cond.Area.ExArea.mZCheckR.ToString
                lbInitYaw.Text = Cond.Area.ExArea.mYPitch.ToString
                lbRangeYaw.Text = Cond.Area.ExArea.mYCheckR.ToString
            End If
        End If

        MyBase.Select()
    End Sub
End Class
