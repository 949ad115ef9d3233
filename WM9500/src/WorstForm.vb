' Text comparison makes the unit lookup in GetYUnitIndex case-insensitive. A tool window takes the
' traces in an AreaData and merges them into one worst-case trace, keeping the largest value at
' each point. It then draws that trace in a spectrum-analyzer trace control, next to two pulldowns
' for the X scale and the Y unit. The constructors build the layout and can preselect the
' pulldowns, either from flags or from a parent FormResult. Show checks the data, configures the
' control in SetData, builds the merged trace, pushes it in SetTrace, and only then displays the
' form. Pulldown changes update the control and are raised again as events, and zone changes from
' the control are passed on.
Option Compare Text

Friend NotInheritable Class WorstForm
    Inherits Form

    Public Event ZoneChanged As ITraceWindow.ZoneChangedEventHandler
    Public Event XScaleChanged As EventHandler(Of String)
    Public Event YUnitChanged As EventHandler(Of String)

    Private ReadOnly traceControl As ITraceWindow
    Private ReadOnly xScalePulldown As ComboBox = New ComboBox
    Private ReadOnly yUnitPulldown As ComboBox = New ComboBox

    Public Sub New()
        Text = My.Resources.ResourceCommon.WorstFormText
        Size = New Size(440, 440)
        ShowIcon = False
        Dim layout = New TableLayoutPanel With {.Dock = DockStyle.Fill}
        ' The fill layout is added to Controls before the top-docked pulldown panel, so the panel
        ' takes its strip first and the layout fills what remains.
        traceControl = New TraceWindowSa(layout)
        Controls.Add(layout)
        InitializePulldownsPanel()
        AddHandler traceControl.ZoneChanged, Sub(i1, i2)
                                                 RaiseEvent ZoneChanged(i1, i2)
                                             End Sub
    End Sub

    Public Sub New(log As Boolean, unit As String)
        Me.New()

        Dim index As Integer = 0
        If log Then index = 1 ' 0: Linear, 1: Log

        ' If the index moves away from its default 0, the handler attached in InitializePulldown
        ' fires, so the trace control picks up the scale now.
        Me.xScalePulldown.SelectedIndex = index
        ' An unknown or Nothing unit falls back to index 0, dBm.
        Me.yUnitPulldown.SelectedIndex = GetYUnitIndex(unit)
    End Sub

    Public Sub New(parent As FormResult)
        Me.New()

        ' If there is no parent or no trace window, both pulldowns stay at Linear and dBm.
        Dim tw = parent?.GetTraceWindow()
        Dim multiMarker = parent?.GetMultipleMarkerButton()

        Me.xScalePulldown.SelectedIndex = If(tw?.IsFreqLogScale, 1, 0)
        Me.yUnitPulldown.SelectedIndex = GetYUnitIndex(tw?.StrUnit)

        ' ﾏﾙﾁﾏｰｶｰボタンは既存パネル内に悪さするので最後に配置
        If multiMarker IsNot Nothing Then
            ' The only FlowLayoutPanel here is the pulldown panel. Adding the button to it takes
            ' the button out of its container on the parent form.
            For Each c As Control In Me.Controls
                If TypeOf c Is FlowLayoutPanel _
                    Then c.Controls.Add(multiMarker)
            Next
        End If
    End Sub
    Public Overloads Sub Show(owner As IWin32Window,
                              data As AreaData,
                              index1 As Integer, index2 As Integer)
        If data Is Nothing Then
            Throw New ArgumentNullException(NameOf(data))
        End If

        SetData(data, index1, index2)
        Dim trace = CreateWorstTrace(data?.ArrayTraceData)
        SetTrace(data, trace)
        MyBase.Show(owner)
    End Sub

    Private Sub SetData(data As AreaData,
                        index1 As Integer, index2 As Integer)
        ' On an unsupported device the message is shown and the control is left unconfigured, but
        ' Show still opens the form.
        If data.DevType <> DeviceInfo.DeviceTypeIndex.Sa OrElse InstUnit.Kind <> InstUnit.iKind.Sa Then
            MessageBox.Show(Me, "Not supported instrument.", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        With traceControl
            .SaParam = data.CondInfo.SaParam
            ' With no unit selected, the unit from InstUnit.MeasUnit is used instead.
            If yUnitPulldown?.SelectedItem Is Nothing Then
                .StrUnit = InstUnit.MeasUnit
            Else
                .StrUnit = yUnitPulldown.SelectedItem
            End If
            .ZoneIndex1 = index1
            .ZoneIndex2 = index2
            .SetRejectInfo(data.RTI)
            .DispSaParam()
            ' The control is cleared after configuration, so SetTrace draws onto an empty display.
            .Clear()
        End With
    End Sub

    Private Sub SetTrace(data As AreaData, trace As TraceData)
        If data.DevType <> DeviceInfo.DeviceTypeIndex.Sa OrElse InstUnit.Kind <> InstUnit.iKind.Sa Then
            Return
        End If

        With traceControl
            ' No traces, or only null lists, give an empty merged trace, so the display is just
            ' cleared.
            If trace Is Nothing OrElse trace.Count = 0 Then
                .Clear()
                Return
            End If

            '   SA：ListTraceの値をセットする
            '   THM：意味のある値はMaxの値のみのため、配列の先頭にMaxの値が入ったものをセットする
            Dim ary() As Double = If(InstUnit.Kind = InstUnit.iKind.THM1176, {trace.THMValue()}, trace.ListTrace.ToArray)
            .TraceData = ary
            .ReDraw()
        End With
    End Sub

    ''' <summary>
    ''' Takes the maximum at each index, and the result is as long as the longest list. For example,
    ''' {1,5} and {3,2,7} give {3,5,7}.
    ''' </summary>
    Private Function CreateWorstTrace(traceObjects(,,) As TraceData) As TraceData
        Dim listTrace As New List(Of Double)
        Dim trace As New TraceData(listTrace)

        If traceObjects Is Nothing Then Return trace

        ' For Each visits every cell of the three-dimensional array. Null traces and null lists
        ' are skipped.
        For Each t As TraceData In traceObjects
            Dim listTraceSub = t?.ListTrace
            If listTraceSub Is Nothing Then Continue For

            For count As Integer = 0 To listTraceSub.Count - 1
                If count < listTrace.Count Then
                    listTrace(count) = Math.Max(listTrace(count), listTraceSub(count))
                Else
                    listTrace.Add(listTraceSub(count))
                End If
            Next
        Next

        Return trace
    End Function

#Region "Pulldowns"
    ''' <summary>
    ''' If an argument is missing, the instance is returned untouched. The index is set to 0 before
    ''' the handler is attached, so this first selection fires nothing.
    ''' </summary>
    Private Function InitializePulldown(instance As ComboBox, handler As EventHandler, ParamArray items() As String) As ComboBox
        If instance Is Nothing OrElse
                handler Is Nothing OrElse
                items.Length = 0 Then
            Return instance
        End If

        With instance
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(items)
            .SelectedIndex = 0
            AddHandler .SelectedIndexChanged, handler
        End With
        Return instance
    End Function

    Private Function InitializeXScalePulldown() As ComboBox
        ' The item order sets the index meaning used by the constructors and the handler: 0 for
        ' Linear, 1 for Log.
        Return InitializePulldown(Me.xScalePulldown, AddressOf XScalePulldown_SelectedIndexChanged, "Linear", "Log")
    End Function
    Private Function InitializeYUnitPulldown() As ComboBox
        ' dBm comes first, so it is the fallback index 0 in GetYUnitIndex.
        Return InitializePulldown(Me.yUnitPulldown, AddressOf YUnitPulldown_SelectedIndexChanged, "dBm", "dBuV", "dBuA")
    End Function
    Private Function InitializePulldownsPanel() As FlowLayoutPanel
        Dim panel As New FlowLayoutPanel With {.Dock = DockStyle.Top,
                                               .AutoSize = True}
        panel.Controls.AddRange({InitializeXScalePulldown(), InitializeYUnitPulldown()})
        Me.Controls.Add(panel)
        Return panel
    End Function

    ''' <summary>
    ''' Returns the first item that matches case-insensitively, for example "DBUV" gives 1, and
    ''' returns 0 if nothing matches.
    ''' </summary>
    Private Function GetYUnitIndex(s As String) As Integer
        Dim c As ComboBox.ObjectCollection = Me.yUnitPulldown?.Items
        Dim count As Integer? = c?.Count
        If count IsNot Nothing Then
            For i As Integer = 0 To count.Value - 1
                If c(i) = s Then Return i
            Next
        End If

        Return 0
    End Function

    Private Sub XScalePulldown_SelectedIndexChanged(sender As Object, e As EventArgs)
        If sender Is Nothing OrElse Not (TypeOf sender Is ComboBox) Then Return

        With DirectCast(sender, ComboBox)
            Me.traceControl.IsFreqLogScale = (1 = .SelectedIndex)
            RaiseEvent XScaleChanged(Me, .SelectedItem)
        End With
    End Sub
    Private Sub YUnitPulldown_SelectedIndexChanged(sender As Object, e As EventArgs)
        If sender Is Nothing OrElse Not (TypeOf sender Is ComboBox) Then Return

        Dim pulldown As ComboBox = DirectCast(sender, ComboBox)
        With traceControl
            ' The unit is set before DispSaParam so the display refresh shows it.
            .StrUnit = pulldown.SelectedItem
            .DispSaParam()
        End With
        RaiseEvent YUnitChanged(Me, pulldown.SelectedItem)
    End Sub
#End Region
End Class
