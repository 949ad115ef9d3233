Namespace Driver
    ''' <summary>
    ''' Webカメラの初期化パラメータ (キャプチャサイズ)
    ''' </summary>
    Public Class WebCameraParameter
        ''' <summary>
        ''' Width and Height both start at 0 and accept any Integer unchecked.
        ''' </summary>
        Public Property Width As Integer
        Public Property Height As Integer
    End Class
End Namespace
