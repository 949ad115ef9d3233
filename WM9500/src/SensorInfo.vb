''' <summary>
''' Holds the NoiseUnit.Series a sensor reports in; Clear sets it to dBm and CopyFrom takes another
''' instance's value.
''' </summary>
Public Class SensorInfo
    Private UnitTypeValue As NoiseUnit.Series
    Public Property UnitType As NoiseUnit.Series
        Get
            Return UnitTypeValue
        End Get
        Set(ByVal value As NoiseUnit.Series)
            UnitTypeValue = value
        End Set
    End Property

    Public Sub Clear()
        UnitTypeValue = NoiseUnit.Series.dBm
    End Sub

    Public Sub CopyFrom(ByVal Value As SensorInfo)
        UnitTypeValue = Value.UnitTypeValue
    End Sub

    Public Sub Write(ByVal Strm As System.IO.StreamWriter)

    End Sub

    ''' <summary>
    ''' Resets the unit to dBm through Clear.
    ''' </summary>
    Public Sub Read(ByVal Strm As System.IO.StreamReader)
        Clear()


    End Sub
End Class
