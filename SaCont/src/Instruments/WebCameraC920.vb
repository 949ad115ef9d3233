Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Namespace Instruments
''' <summary>
''' Web camera that views the object under test. In live mode the camera answers "FRAME w h" with
''' the byte count of one JPEG frame of that size, and then the frame. While capturing, a frame is
''' shown about ten times a second in the PictureBox, scaled to it, under the overlay image. With
''' LiveMode False calls only log.
''' </summary>
Public Class WebCameraC920
    Implements IWebCamera

    ReadOnly ModelNameArray As String() = {"Logicool C920"}
    Private ModelNameValue As String = ""
    Private LiveModeValue As Boolean = True
    Private Link As DeviceLink
    Private CaptureSize As New Size(640, 480)
    Private Overlay As Bitmap
    Private CaptureBox As PictureBox
    Private WithEvents CaptureTimer As New Timer With {.Interval = 100}

    Public Property IsAbort As Boolean Implements IWebCamera.IsAbort
    Public ReadOnly Property LiveMode As Boolean Implements IWebCamera.LiveMode
        Get
            Return LiveModeValue
        End Get
    End Property
    Public ReadOnly Property ModelName As String Implements IWebCamera.ModelName
        Get
            Return ModelNameValue
        End Get
    End Property
    Public ReadOnly Property ModelCount As Integer Implements IWebCamera.ModelCount
        Get
            Return ModelNameArray.Length
        End Get
    End Property
    Default Public ReadOnly Property ModelNameList(index As Integer) As String Implements IWebCamera.ModelNameList
        Get
            Return ModelNameArray(index)
        End Get
    End Property

    Public Function Open(Model As String, Live As Boolean) As Integer Implements IWebCamera.Open
        ModelNameValue = Model
        LiveModeValue = Live
        Logging.Write(String.Format("[{0}] Open Live={1}", Model, Live), Logging.Level.Msg)
        If Live Then
            Try
                Link = New DeviceLink("WebCameraAddress")
            Catch ex As Exception
                Logging.LogError(ex)
                Return -1
            End Try
        End If
        Return 0
    End Function

    Public Function Close() As Integer Implements IWebCamera.Close
        Logging.Write(String.Format("[{0}] Close", ModelNameValue), Logging.Level.Msg)
        CaptureStop()
        If Link IsNot Nothing Then Link.Close()
        Link = Nothing
        Return 0
    End Function

    ''' <summary>Sets the capture size; in live mode the camera must give a frame of it.</summary>
    Public Function Initialize(prm As WebCameraParameter) As Integer Implements IWebCamera.Initialize
        CaptureSize = New Size(prm.Width, prm.Height)
        Logging.Write(String.Format("[{0}] Initialize {1}x{2}", ModelNameValue, prm.Width, prm.Height), Logging.Level.Msg)
        If Not LiveModeValue Then Return 0
        Dim Frame As Image = Nothing
        Dim rc As Integer = Snap2(Frame)
        If rc = 0 AndAlso Frame.Size <> CaptureSize Then rc = -1
        If Frame IsNot Nothing Then Frame.Dispose()
        Return rc
    End Function

    Public Function CaptureStart(PicObj As PictureBox) As Integer Implements IWebCamera.CaptureStart
        CaptureBox = PicObj
        If LiveModeValue Then CaptureTimer.Start()
        Return 0
    End Function

    Public Function CaptureStop() As Integer Implements IWebCamera.CaptureStop
        CaptureTimer.Stop()
        Return 0
    End Function

    Private Sub CaptureTimer_Tick(sender As Object, e As EventArgs) Handles CaptureTimer.Tick
        If Snap(CaptureBox) <> 0 Then CaptureStop()
    End Sub

    ''' <summary>Shows a frame in PicObj, scaled to its client area, with the overlay on top.</summary>
    Public Function Snap(PicObj As PictureBox) As Integer Implements IWebCamera.Snap
        Dim Frame As Image = Nothing
        If Not LiveModeValue Then Return 0
        Dim rc As Integer = Snap2(Frame)
        If rc <> 0 Then Return rc
        Dim sz As Size = If(PicObj.ClientSize.IsEmpty, CaptureSize, PicObj.ClientSize)
        Dim Shown As New Bitmap(sz.Width, sz.Height)
        Using g As Graphics = Graphics.FromImage(Shown)
            g.DrawImage(Frame, 0, 0, sz.Width, sz.Height)
            If Overlay IsNot Nothing Then g.DrawImage(Overlay, 0, 0, sz.Width, sz.Height)
        End Using
        Frame.Dispose()
        Dim Old As Image = PicObj.Image
        PicObj.Image = Shown
        ' Only a frame this camera showed before is disposed, never the caller's own image.
        If Old IsNot Nothing AndAlso Old.Tag Is Me Then Old.Dispose()
        Shown.Tag = Me
        Return 0
    End Function

    ''' <summary>One frame at the capture size, without the overlay.</summary>
    Public Function Snap2(ByRef img As Image) As Integer Implements IWebCamera.Snap2
        If Not LiveModeValue Then Return 0
        Try
            Dim n As Integer = CInt(Link.Query(String.Format("FRAME {0} {1}", CaptureSize.Width, CaptureSize.Height)))
            Using ms As New MemoryStream(Link.ReadBytes(n)), Jpeg As Image = Image.FromStream(ms)
                img = New Bitmap(Jpeg)
            End Using
            Return 0
        Catch ex As Exception
            Logging.LogError(ex)
            Return -1
        End Try
    End Function

    Public Function Shutdown() As Integer Implements IWebCamera.Shutdown
        Return Close()
    End Function

    ''' <summary>Frames are scaled to PicObj's size from the next one on.</summary>
    Public Function ChangeCaptureSize(PicObj As PictureBox) As Integer Implements IWebCamera.ChangeCaptureSize
        CaptureBox = PicObj
        Return 0
    End Function

    ''' <summary>Keeps a copy: callers dispose bmp after the call.</summary>
    Public Function SetOverlayImage(ByRef bmp As Bitmap) As Integer Implements IWebCamera.SetOverlayImage
        If Overlay IsNot Nothing Then Overlay.Dispose()
        Overlay = If(bmp Is Nothing, Nothing, New Bitmap(bmp))
        Return 0
    End Function

    Public Function _GetVideoSize(ByRef sz As Size) As Integer Implements IWebCamera._GetVideoSize
        sz = CaptureSize
        Return 0
    End Function

    ''' <summary>The camera has no settings page here.</summary>
    Public Function DispProperty() As Integer Implements IWebCamera.DispProperty
        Logging.Write(String.Format("[{0}] DispProperty", ModelNameValue), Logging.Level.Msg)
        Return 0
    End Function
End Class
End Namespace
