''' <summary>
''' Checks what CBFEMAGReader builds from the sample model in its binary .i7 and ASCII .i7a forms.
''' Both must give the same lists, node coordinates, potentials and element data, with coordinates
''' in mm. The lists are linked by index, and chain ends share the node objects. The companion
''' settings files .a7 and .a7a fill Parameters, are found beside the model or in the working
''' folder, and change what happens when they are missing.
''' </summary>
Public Class ReaderTests
    <Fact>
    Public Sub BinaryAndAsciiFormatsGiveTheSameModel()
        Dim binary = LoadModel("sample.i7")
        Dim ascii = LoadModel("sample.i7a")
        ' The same counts and settings are expected from both formats.
        For Each model In {binary, ascii}
            ' Entry 0 of each list is a placeholder, so the counts are one above the model's.
            Assert.Equal(17, model.MeshNodes.Count)
            Assert.Equal(13, model.MeshElements.Count)
            Assert.Equal(9, model.GeoPoints.Count)
            Assert.Equal(11, model.NodeChains.Count)
            Assert.Equal(4, model.GeoAreas.Count)
            Assert.Equal(3, model.SubRegions.Count)
            Assert.Equal(2, model.Windings.Count)
            Assert.Equal(760, model.Parameters.Version)
            Assert.Equal(19, model.Parameters.Num_pic)
            Assert.True(model.ASCIIFileDone)
        Next
        ' Nodes 1 to 16 and elements 1 to 12 are compared, skipping the placeholder at index 0.
        For i = 1 To 16
            Assert.Equal(CType(binary.MeshNodes(i), CBPoint).X, CType(ascii.MeshNodes(i), CBPoint).X, 6)
            Assert.Equal(CType(binary.MeshNodes(i), CBPoint).Y, CType(ascii.MeshNodes(i), CBPoint).Y, 6)
            Assert.Equal(CType(binary.MeshNodes(i), CBPoint).V_Re, CType(ascii.MeshNodes(i), CBPoint).V_Re, 9)
        Next
        For i = 1 To 12
            Dim b = CType(binary.MeshElements(i), CBMeshElement), a = CType(ascii.MeshElements(i), CBMeshElement)
            Assert.Equal(b.MeshNodes, a.MeshNodes)
            Assert.Equal(b.GeoAreaNum, a.GeoAreaNum)
            Assert.Equal(b.RelucX, a.RelucX, 9)
            Assert.Equal(b.MagY, a.MagY, 9)
        Next
    End Sub

    <Fact>
    Public Sub ReaderScalesToMmAndLinksTheLists()
        Dim model = LoadModel("sample.i7a")
        ' Node n = 4j + i + 1 lies on the 4 x 4 grid, in mm after the reader's x1000.
        Assert.Equal(15.625, CType(model.MeshNodes(1), CBPoint).X, 6)
        Assert.Equal(7.8125, CType(model.MeshNodes(1), CBPoint).Y, 6)
        Assert.Equal(39.0625, CType(model.MeshNodes(16), CBPoint).X, 6)
        Assert.Equal(31.25, CType(model.MeshNodes(16), CBPoint).Y, 6)
        ' Element 1's nodes go round one grid square: 1, 2, 6, 5.
        Assert.Equal(New List(Of Integer)({1, 2, 6, 5}), CType(model.MeshElements(1), CBMeshElement).MeshNodes)
        Assert.Equal(3, CType(model.MeshElements(5), CBMeshElement).MeshNodes.Count)
        Dim iron = CType(model.GeoAreas(1), CBGeoArea)
        ' The iron area holds elements 1 to 3, and subregion 1 holds the iron area.
        Assert.Equal(New Object() {1, 2, 3}, iron.MeshElements.ToArray)
        Assert.Equal(New Object() {1}, CType(model.SubRegions(1), CBSubregion).GeoAreas.ToArray)
        Assert.Equal("Iron", CType(model.SubRegions(1), CBSubregion).Name.Trim)
        Assert.Equal("Wdg1", CType(model.Windings(1), CBWinding).Name.Trim)
        ' An area's own points end with its node chains, whose ends are mesh nodes.
        Dim chain = CType(model.NodeChains(Math.Abs(CInt(iron.NodeChains(0)))), CBLine)
        Dim chainEnds = CType(iron.Points(iron.MeshElements.Count), CBLine).Points
        ' Assert.Same checks that the chain ends are the node objects themselves, not copies.
        Assert.Same(model.MeshNodes(chain.StartPoint), chainEnds(0))
        Assert.Same(model.MeshNodes(chain.EndPoint), chainEnds(1))
    End Sub

    <Fact>
    Public Sub MissingCompanionFiles()
        Dim folder = NewFolder()
        File.Copy(DataFile("sample.i7"), Path.Combine(folder, "lone.i7"))
        File.Copy(DataFile("sample.i7a"), Path.Combine(folder, "lone.i7a"))
        ' The reader rounds with Acc, so it is set before reading.
        MainFEMAnalyser.Acc = 1000000.0
        ' Without the .a7 the binary reader keeps nothing of the model, and there is nothing to export.
        Dim binary = New CBFEMAGReader(Path.Combine(folder, "lone.i7")).GlobalData
        Assert.False(binary.ASCIIFileDone)
        Assert.Equal(0, binary.MeshNodes.Count)
        Assert.Equal("", binary.GetData())
        ' Without the .a7a the ASCII model is read and only the settings stay unset.
        Dim ascii = New CBFEMAGReader(Path.Combine(folder, "lone.i7a")).GlobalData
        Assert.Equal(17, ascii.MeshNodes.Count)
        ' Version stays 0 because no settings file was read.
        Assert.Equal(0, ascii.Parameters.Version)
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub NamesFromTheWorkingFolderAndAFullLastPictureRow()
        Dim folder = NewFolder()
        For Each name In {"sample.i7", "sample.a7", "sample.i7a"}
            File.Copy(DataFile(name), Path.Combine(folder, name))
        Next
        ' Fifteen pictures and the background fill two rows of eight; the row after them follows.
        Dim rows = File.ReadAllLines(DataFile("sample.a7a")).ToList
        rows(5) = "        15"
        rows.RemoveAt(8)
        ' The replacement row holds the values read back below: 50 as elomega, 2 as ndf, 7 as
        ' NEQNS_VP and T as vel_flag.
        rows(8) = "  5.0000000E+01         2         7 T"
        File.WriteAllLines(Path.Combine(folder, "sample.a7a"), rows)
        Dim current = Environment.CurrentDirectory
        Try
            ' Bare file names are resolved against the working folder, which Finally restores even
            ' when an assert fails.
            Environment.CurrentDirectory = folder
            MainFEMAnalyser.Acc = 1000000.0
            Assert.True(New CBFEMAGReader("sample.i7").GlobalData.ASCIIFileDone)
            Dim settings = New CBFEMAGReader("sample.i7a").GlobalData.Parameters
            Assert.Equal(760, settings.Version)
            Assert.Equal(50.0, settings.elomega)
            Assert.Equal(2, settings.ndf)
            Assert.Equal(7, settings.NEQNS_VP)
            Assert.True(settings.vel_flag)
            Assert.Equal(20, settings.IH)
        Finally
            Environment.CurrentDirectory = current
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub OpeningAnotherModelReplacesItAndAMissingPathChangesNothing()
        Using form = StartForm(DataFile("sample.i7"))
            Dim first = MainFEMAnalyser.Model
            ' A missing file keeps the same model object.
            CallPrivate(form, "ReadNewFile", DataFile("missing.i7"))
            Assert.Same(first, MainFEMAnalyser.Model)
            CallPrivate(form, "ReadNewFile", DataFile("sample.i7a"))
            Assert.NotSame(first, MainFEMAnalyser.Model)
            Assert.Equal(DataFile("sample.i7a"), MainFEMAnalyser.Model.Filename)
            ' A newly opened model starts again with only the B field and flux lines on.
            Assert.Equal(New Object() {PlotTypes.Bfield_ABS, PlotTypes.Flux_Lines}, MainFEMAnalyser.Model.AssignButton().ToArray)
            Assert.Equal(FlatStyle.Flat, form.btnBfield.FlatStyle)
        End Using
    End Sub
End Class
