''' <summary>
''' Checks that the extended area's pitch, yaw and roll survive a Write to a temporary file and a
''' Read into a fresh ConditionInfo, and that both calls return 0.
''' </summary>
Public Class ConditionTests
    <Fact>
    Public Sub ConditionFileKeepsTheExtendedAreaAngles()
        Dim c As New ConditionInfo
        c.Area.ExArea.Angle = New Direction(10.0, 20.0, 30.0)
        Dim path As String = IO.Path.GetTempFileName()
        Assert.Equal(0, c.Write(path))
        Dim r As New ConditionInfo
        Assert.Equal(0, r.Read(path, False))
        Assert.Equal(c.Area.ExArea.Angle.Pitch, r.Area.ExArea.Angle.Pitch)
        Assert.Equal(c.Area.ExArea.Angle.Yaw, r.Area.ExArea.Angle.Yaw)
        Assert.Equal(c.Area.ExArea.Angle.Roll, r.Area.ExArea.Angle.Roll)
        IO.File.Delete(path)
    End Sub
End Class
