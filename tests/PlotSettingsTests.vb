Public Class PlotSettingsTests
    <Fact>
    Public Sub VectorPotentialLegendIsEditedAndReset()
        Using form = StartForm(DataFile("sample.i7"))
            Dim model = MainFEMAnalyser.Model
            form.bntClerAll.PerformClick()
            form.btnVectPot.PerformClick()
            form.cmsLegend.Show(form.OurView2, New Point(10, 10))
            Assert.True(form.msMinValue.Visible)
            Assert.Equal(model.LegendMin(LegendTypes.FluxLines), CDbl(form.txtMinValue.Text), 9)
            Assert.NotEqual(0.0, model.LegendMin(LegendTypes.FluxLines))
            Dim before = model.ThermalColors(0.005, LegendTypes.FluxLines)
            form.txtMaxValue.Text = "0.02"
            PressEnter(form.txtMinValue, "0")
            Assert.Equal(0.0, model.LegendMin(LegendTypes.FluxLines))
            Assert.Equal(0.02, model.LegendMax(LegendTypes.FluxLines))
            Assert.True(model.LegendUser(LegendTypes.FluxLines))
            Assert.NotEqual(before, model.ThermalColors(0.005, LegendTypes.FluxLines))
            form.msReset.PerformClick()
            Assert.Equal(model.ValueMin(LegendTypes.FluxLines), model.LegendMin(LegendTypes.FluxLines))
            Assert.False(model.LegendUser(LegendTypes.FluxLines))
            form.cmsLegend.Close()
        End Using
    End Sub
End Class
