Imports SpectrumAnalyzerInterfaces

Public Class SpectrumAnalyzerInterfacesTests
  <Fact>
  Public Sub MarkersExportedAreImportedAndBadFileGivesNone()
    Dim path As String = IO.Path.GetTempFileName()
    Dim markers As New MarkerInfoCollection()
    markers.Add(1, 40600000)
    markers.Add(2, 1500000)
    Assert.True(markers.Export(path))
    Assert.Equal(markers, MarkerInfoCollection.Import(path))
    ' Truncated JSON: the test requires Import to return an empty collection, not throw.
    File.WriteAllText(path, "[{""Frequency"":")
    Assert.Empty(MarkerInfoCollection.Import(path))
    ' The temporary file is deleted only when every assertion above passes.
    File.Delete(path)
  End Sub
End Class
