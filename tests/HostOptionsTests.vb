Public Class HostOptionsTests
    <Fact>
    Public Sub InfoTextAndRelevantValueReachTheModel()
        Using form = StartForm(DataFile("sample.i7"), enumFieldPlotType.Losses, "", "Load case 7", 1500)
            Assert.Equal("Load case 7", MainFEMAnalyser.Model.InfoText)
            form.btnLosses.PerformClick()
            Assert.Contains("Pdens[W/kg] on 1500 rpm", MainFEMAnalyser.Model.GetData())
        End Using
    End Sub
End Class
