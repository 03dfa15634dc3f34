Public Class StartTests
    <Fact>
    Public Sub StartWithModelShowsBFieldAndFluxLines()
        Using form = StartForm(DataFile("sample.i7"))
            Assert.Equal(13, MainFEMAnalyser.Model.MeshElements.Count)
            Assert.True(MainFEMAnalyser.Model.BFieldShowed())
            Assert.Equal(FlatStyle.Flat, form.btnBfield.FlatStyle)
            Assert.Equal(FlatStyle.Flat, form.btnFlux.FlatStyle)
            Assert.Equal(New ArrayList({PlotTypes.Bfield_ABS, PlotTypes.Flux_Lines}).ToArray, MainFEMAnalyser.Model.AssignButton().ToArray)
            Assert.StartsWith("Mesh Size = ", form.lblMeshElements.Text)
        End Using
    End Sub
End Class
