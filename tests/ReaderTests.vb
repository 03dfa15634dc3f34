Public Class ReaderTests
    <Fact>
    Public Sub BinaryAndAsciiFormatsGiveTheSameModel()
        MainFEMAnalyser.Acc = 1000000.0
        Dim binary As CBGlobal = New CBFEMAGReader(DataFile("sample.i7")).GlobalData
        Dim ascii As CBGlobal = New CBFEMAGReader(DataFile("sample.i7a")).GlobalData
        For Each model In {binary, ascii}
            Assert.Equal(17, model.MeshNodes.Count)
            Assert.Equal(13, model.MeshElements.Count)
            Assert.Equal(9, model.GeoPoints.Count)
            Assert.Equal(4, model.GeoAreas.Count)
            Assert.Equal(760, model.Parameters.Version)
        Next
        For i = 1 To 16
            Assert.Equal(CType(binary.MeshNodes(i), CBPoint).X, CType(ascii.MeshNodes(i), CBPoint).X, 6)
            Assert.Equal(CType(binary.MeshNodes(i), CBPoint).Y, CType(ascii.MeshNodes(i), CBPoint).Y, 6)
            Assert.Equal(CType(binary.MeshNodes(i), CBPoint).V_Re, CType(ascii.MeshNodes(i), CBPoint).V_Re, 9)
        Next
        ' Node 1 sits at (15.625, 7.8125) mm after the reader's scaling to mm.
        Assert.Equal(15.625, CType(ascii.MeshNodes(1), CBPoint).X, 6)
        Assert.Equal(7.8125, CType(ascii.MeshNodes(1), CBPoint).Y, 6)
    End Sub
End Class
