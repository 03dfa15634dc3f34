''' <summary>
''' Drives the legend menu cmsLegend over the view: which items it shows for the plots that are on,
''' and what typed values do. PressEnter sets a box's text and sends Enter. A number then changes
''' the global model, while a non-number leaves the model and the box as they were. Reset returns a
''' legend to its computed range, and the menu stays closed without a field or flux-line plot.
''' </summary>
Public Class PlotSettingsTests
    <Fact>
    Public Sub VectorPotentialLegendIsEditedAndReset()
        Using form = StartForm(DataFile("sample.i7"))
            Dim model = MainFEMAnalyser.Model
            form.btnClearAll.PerformClick()
            form.btnVectPot.PerformClick()
            form.cmsLegend.Show(form.OurView2, New Point(10, 10))
            Assert.True(form.msMinValue.Visible)
            Assert.Equal(model.LegendMin(LegendTypes.FluxLines), CDbl(form.txtMinValue.Text), 9)
            ' The computed minimum is not zero, so the typed 0 is a real change.
            Assert.NotEqual(0.0, model.LegendMin(LegendTypes.FluxLines))
            Dim before = model.ThermalColors(0.005, LegendTypes.FluxLines)
            ' The maximum is typed without Enter; the single Enter in the minimum box applies both
            ' bounds.
            form.txtMaxValue.Text = "0.02"
            PressEnter(form.txtMinValue, "0")
            Assert.Equal(0.0, model.LegendMin(LegendTypes.FluxLines))
            Assert.Equal(0.02, model.LegendMax(LegendTypes.FluxLines))
            Assert.True(model.LegendUser(LegendTypes.FluxLines))
            ' The same value gets another colour because the scale has moved.
            Assert.NotEqual(before, model.ThermalColors(0.005, LegendTypes.FluxLines))
            form.msReset.PerformClick()
            Assert.Equal(model.ValueMin(LegendTypes.FluxLines), model.LegendMin(LegendTypes.FluxLines))
            Assert.False(model.LegendUser(LegendTypes.FluxLines))
            form.cmsLegend.Close()
        End Using
    End Sub

    <Fact>
    Public Sub FluxLineCountAndVectorLengthTakeNumbersOnly()
        Using form = StartForm(DataFile("sample.i7"))
            Dim model = MainFEMAnalyser.Model
            form.btnSources.PerformClick()
            form.cmsLegend.Show(form.OurView2, New Point(10, 10))
            Assert.True(form.msFluxLines.Visible)
            Assert.True(form.msMagVector.Visible)
            ' The flux-line box starts at the default of 20.
            Assert.Equal("20", form.mstxtFluxLines.Text)
            PressEnter(form.mstxtFluxLines, "10")
            Assert.Equal(10, model.FluxLinesNumber)
            ' Setting a flux-line count also turns the flux-line plot on.
            Assert.True(PlotOf(PlotTypes.Flux_Lines).ShowPlot)
            PressEnter(form.mstxtFluxLines, "many")
            Assert.Equal(10, model.FluxLinesNumber)
            ' A non-number puts the box back to the last accepted count.
            Assert.Equal("10", form.mstxtFluxLines.Text)
            PressEnter(form.mstxtMagVector, "50")
            Assert.Equal(50.0, model.MagVectorLength)
            PressEnter(form.mstxtMagVector, "long")
            Assert.Equal(50.0, model.MagVectorLength)
            ' A non-number in a legend box leaves the legend as it was.
            PressEnter(form.txtMinValue, "low")
            Assert.Equal(0.0, model.LegendMin(LegendTypes.Bfield))
            Assert.Equal(2.0, model.LegendMax(LegendTypes.Bfield))
            form.cmsLegend.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SettingsMenuStaysClosedWithoutAFieldOrFluxPlot()
        Using form = StartForm(DataFile("sample.i7"))
            form.btnClearAll.PerformClick()
            form.btnMesh.PerformClick()
            form.cmsLegend.Show(form.OurView2, New Point(10, 10))
            ' Only the mesh is on, so the menu refuses to open.
            Assert.False(form.cmsLegend.Visible)
        End Using
    End Sub
End Class
