Namespace Global.Microsoft.WindowsAPICodePack.DirectX.Controls
    ''' <summary>
    ''' Surface of the 3D view (Form3Ddisp): the swap chain is bound to its window handle. Each paint
    ''' calls Render when one is set; Form3Ddisp sets it to Nothing before it disposes the control.
    ''' </summary>
    Public Class DirectControl : Inherits UserControl

        Public Property Render As Action

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            If Render IsNot Nothing Then Render.Invoke()
            MyBase.OnPaint(e)
        End Sub
    End Class
End Namespace
