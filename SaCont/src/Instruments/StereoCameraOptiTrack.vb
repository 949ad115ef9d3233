Namespace Instruments
''' <summary>
''' OptiTrack stereo camera that tracks the probe (the models of SystemInfo.cnf SensorModel). In
''' live mode the tracker answers "POS" with the probe's position and orientation,
''' "x y z pitch yaw roll" in metres and degrees, or "NONE" while it sees no pose. A project (.ttp)
''' is plain text: "#" lines are comments, "Markers x y z ..." gives the marker positions of the
''' probe's rigid body and "Offset y z" the probe tip's offset from it (metres). With LiveMode False
''' calls only log; the program takes positions from its DummyManipulator.
''' </summary>
Public Class StereoCameraOptiTrack
    Inherits OptiTrackDriverBase
    Implements IStereoCamera

    ReadOnly ModelNameArray As String() = {"MotiveTracker32", "TrackingTools32"}
    Private Link As DeviceLink
    Private ProjectFile As String = ""

    Public Property IsAbort As Boolean Implements IStereoCamera.IsAbort
    Public Shadows ReadOnly Property LiveMode As Boolean Implements IStereoCamera.LiveMode
        Get
            Return MyBase.LiveMode
        End Get
    End Property
    Public Shadows ReadOnly Property ModelName As String Implements IStereoCamera.ModelName
        Get
            Return MyBase.ModelName
        End Get
    End Property
    Public ReadOnly Property ModelCount As Integer Implements IStereoCamera.ModelCount
        Get
            Return ModelNameArray.Length
        End Get
    End Property
    Default Public ReadOnly Property ModelNameList(index As Integer) As String Implements IStereoCamera.ModelNameList
        Get
            Return ModelNameArray(index)
        End Get
    End Property

    Public Function Open(Model As String, Live As Boolean) As Integer Implements IStereoCamera.Open
        MyBase.ModelName = Model
        MyBase.LiveMode = Live
        WriteLog("Open", "Live=" & Live.ToString())
        If Live Then
            Try
                Link = New DeviceLink("StereoCameraAddress")
            Catch ex As Exception
                Logging.LogError(ex)
                Return -1
            End Try
        End If
        Return 0
    End Function

    Public Function Close() As Integer Implements IStereoCamera.Close
        WriteLog("Close")
        If Link IsNot Nothing Then Link.Close()
        Link = Nothing
        Return 0
    End Function

    Public Function Initialize() As Integer Implements IStereoCamera.Initialize
        WriteLog("Initialize")
        Return 0
    End Function

    ''' <summary>The tracker is connected when it answers a position.</summary>
    Public Function CheckCameraConnect() As Integer Implements IStereoCamera.CheckCameraConnect
        WriteLog("CheckCameraConnect")
        Dim p(5) As Double
        Return If(LiveMode, ReadPose(p), 0)
    End Function

    Public Function SetCameraSettings(CameraIndex As Integer, VideoType As Integer, Exposure As Integer, Threshold As Integer, Intensity As Integer) As Integer Implements IStereoCamera.SetCameraSettings
        WriteLog("SetCameraSettings", String.Format("{0},{1},{2},{3},{4}", CameraIndex, VideoType, Exposure, Threshold, Intensity))
        If LiveMode Then Return Send(String.Format("CAMERA {0} {1} {2} {3} {4}", CameraIndex, VideoType, Exposure, Threshold, Intensity))
        Return 0
    End Function

    Public Function LoadProject(filename As String) As Integer Implements IStereoCamera.LoadProject
        WriteLog("LoadProject", filename)
        If Not IO.File.Exists(filename) Then Return -1
        ProjectFile = filename
        If LiveMode Then Return Send("PROJECT " & String.Join(" ", IO.File.ReadAllLines(filename).Where(Function(l) Not l.StartsWith("#"))))
        Return 0
    End Function

    ''' <summary>Position in metres; mode is the calibration ball number.</summary>
    Public Function Measure(mode As Integer, ByRef xpos As Double, ByRef ypos As Double, ByRef zpos As Double) As Integer Implements IStereoCamera.Measure
        WriteLog("Measure", mode.ToString())
        If Not LiveMode Then Return 0
        Dim p(5) As Double
        Dim rc As Integer = ReadPose(p)
        If rc = 0 Then
            xpos = p(0) : ypos = p(1) : zpos = p(2)
        End If
        Return rc
    End Function

    Public Function Measure6(ByRef xpos As Double, ByRef ypos As Double, ByRef zpos As Double, ByRef pitch As Double, ByRef yaw As Double, ByRef roll As Double) As Integer Implements IStereoCamera.Measure6
        If Not LiveMode Then Return 0
        Dim p(5) As Double
        Dim rc As Integer = ReadPose(p)
        If rc = 0 Then
            xpos = p(0) : ypos = p(1) : zpos = p(2)
            pitch = p(3) : yaw = p(4) : roll = p(5)
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Saves the loaded project as filename with the rigid body given: its comments, then the
    ''' marker positions and the tip offset.
    ''' </summary>
    Public Function SetOffset(MakerPos() As Single, OffsmmY As Single, OffsmmZ As Single, filename As String) As Integer Implements IStereoCamera.SetOffset
        WriteLog("SetOffset", String.Format("{0} markers, Y={1}, Z={2}, {3}", MakerPos.Length \ 3, OffsmmY, OffsmmZ, filename))
        If ProjectFile = "" Then Return -1
        If LiveMode Then IO.File.WriteAllLines(filename, IO.File.ReadAllLines(ProjectFile).Where(Function(l) l.StartsWith("#")).Concat({
            "Markers " & String.Join(" ", MakerPos.Select(Function(v) v.ToString(Globalization.CultureInfo.InvariantCulture))),
            String.Format(Globalization.CultureInfo.InvariantCulture, "Offset {0} {1}", OffsmmY, OffsmmZ)}))
        Return 0
    End Function

    Public Function Shutdown() As Integer Implements IStereoCamera.Shutdown
        Return Close()
    End Function

    ''' <summary>Hands Cmd to the tracker; 0 when it answers "OK".</summary>
    Private Function Send(Cmd As String) As Integer
        Try
            Return If(Link.Query(Cmd) = "OK", 0, -1)
        Catch ex As Exception
            Logging.LogError(ex)
            Return -1
        End Try
    End Function

    ''' <summary>Reads "x y z pitch yaw roll" into p; 1 when the tracker gives no pose.</summary>
    Private Function ReadPose(p() As Double) As Integer
        Try
            Dim r As String = Link.Query("POS")
            If r = "NONE" Then Return 1
            Dim f() As String = r.Split(" "c)
            For i As Integer = 0 To 5
                p(i) = Double.Parse(f(i), Globalization.CultureInfo.InvariantCulture)
            Next
            Return 0
        Catch ex As Exception
            Logging.LogError(ex)
            Return 1
        End Try
    End Function
End Class
End Namespace
