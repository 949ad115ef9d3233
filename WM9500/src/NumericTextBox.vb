' A TextBox that keeps a Double clamped to Minimum..Maximum and rewrites its text from that value.
' Keys other than digits, minus, dot and backspace are dropped. Up/Down and the mouse wheel step
' the value by Increment, after first re-reading the typed text. Enter and validation commit the
' text, or restore the last good value if it will not parse. ValueChanged fires only when the
' stored value actually differs. The IME is turned off and cannot be re-enabled.
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class NumericTextBox : Inherits TextBox

#Region "Property"
    Private NumericValue As Double

    Public Property Increment As Double = 1
    Public Property Maximum As Double = Double.MaxValue
    Public Property Minimum As Double = Double.MinValue

    Public Property DecimalPlaceFix As Boolean = False
    Public Property DecimalPlaces As UInteger = 0


#End Region

#Region "Event"
    Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region "Method"
    Public Property Value() As Double
        Get
            Return Me.NumericValue
        End Get
        Set(value As Double)

            Dim newValue As Double = value

            ' Clamping runs before rounding, and Minimum is checked second, so it wins if it
            ' exceeds Maximum; with Maximum 10, setting 12.3 stores 10.
            If newValue > Me.Maximum Then
                newValue = Me.Maximum
            End If

            If newValue < Me.Minimum Then
                newValue = Me.Minimum
            End If

            ' Math.Round uses banker's rounding: with DecimalPlaces 2, 3.14159 shows "3.14", and
            ' with 0 places 2.5 becomes 2.
            If DecimalPlaceFix = True Then
                newValue = Math.Round(newValue, CInt(Me.DecimalPlaces))
                Dim displayFormat As String = String.Format("F{0}", Me.DecimalPlaces)
                MyBase.Text = newValue.ToString(displayFormat)
            Else
                ' The text is rewritten on every set, even when the value is unchanged, so stray
                ' typing is normalised.
                MyBase.Text = newValue.ToString()
            End If

            ' Compared after clamping and rounding, so setting the same number twice raises no
            ' event.
            If newValue <> Me.NumericValue Then
                Me.NumericValue = newValue
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End If


        End Set
    End Property
#End Region

#Region "override Property Text"
    ''' <summary>
    ''' Setting text goes through Value; a string that fails to parse is ignored, leaving both text
    ''' and value as they were.
    ''' </summary>
    Public Overloads Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(value As String)

            Dim number As Double = 0
            If Double.TryParse(value, number) Then
                Me.Value = number
            End If
        End Set
    End Property

#End Region

    Public Sub New()
        MyBase.New()
        MyBase.ImeMode = System.Windows.Forms.ImeMode.Disable
    End Sub

    Public Overloads Property ImeMode() As System.Windows.Forms.ImeMode
        Get
            Return MyBase.ImeMode
        End Get
        Set(ByVal Value As System.Windows.Forms.ImeMode)
        End Set
    End Property

    ''' <summary>
    ''' On unparseable text, such as "1-2", it re-assigns the stored number, which rewrites the box
    ''' with the last good value.
    ''' </summary>
    Private Sub ValidateValue()
        Dim number As Double = 0
        If Double.TryParse(Me.Text, number) Then
            Me.Value = number
        Else
            Me.Value = Me.NumericValue
        End If
    End Sub

#Region "override Method"
    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)

        Select Case e.KeyChar
            Case "0"c To "9"c
                Exit Select
            Case "-"c, "."c, ControlChars.Back
                Exit Select
            Case Else
                e.Handled = True
        End Select
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)

        ' Read-only boxes still get base key handling but never step.
        If MyBase.ReadOnly Then Exit Sub

        Select Case e.KeyCode
            Case Keys.Up
                ' Validates first, so stepping starts from what was typed: text 5 with Increment 1
                ' becomes 6, capped at Maximum.
                Me.ValidateValue()
                Me.Value += Me.Increment
                Exit Select
            Case Keys.Down
                Me.ValidateValue()
                Me.Value -= Me.Increment
                Exit Select
            Case Keys.Enter
                Me.ValidateValue()
                Exit Select
        End Select
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        MyBase.OnMouseWheel(e)

        If MyBase.ReadOnly Then Exit Sub

        ' Only the sign of Delta counts, so each wheel event moves exactly one Increment.
        Dim change As Double = CDbl(IIf((e.Delta > 0), Me.Increment, -Me.Increment))
        Me.ValidateValue()
        Me.Value += change
    End Sub

    Protected Overrides Sub OnValidating(e As CancelEventArgs)
        MyBase.OnValidating(e)
        ' Losing focus commits or reverts the typed text.
        Me.ValidateValue()
    End Sub
#End Region

End Class
