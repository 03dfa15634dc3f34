''' <summary>
''' Checks how the options a host passes to FrmDisplay change the form. Losses mode shows the Losses
''' button in place of the B field button. The status and info texts and the relevant value appear
''' in the mesh label, the view and the export. OnlyMesh mode leaves only the mesh plot and hides
''' the settings menu. The FormLoadingFinished and SaveSettings events reach handlers that are
''' attached before the form is shown.
''' </summary>
Public Class HostOptionsTests
    <Fact>
    Public Sub LossesModeShowsTheLossesButtonAndHandsOnTextsAndEvents()
        Dim loaded = 0
        Dim saved As CBSavedPlot = Nothing
        ' The handlers are attached in beforeShow, before Show, so the single FormLoadingFinished
        ' raised while loading is counted.
        Using form = StartForm(DataFile("sample.i7"), enumFieldPlotType.Losses, "Motor A", "Load case 7", 1500,
                               Sub(f)
                                   AddHandler f.FormLoadingFinished, Sub() loaded += 1
                                   AddHandler f.SaveSettings, Sub(plot) saved = plot
                               End Sub)
            Assert.Equal(1, loaded)
            Assert.True(form.btnLosses.Visible)
            Assert.False(form.btnBfield.Visible)
            ' The status text goes before the mesh size, separated by four spaces.
            Assert.Equal("Motor A    Mesh Size = 12 el", form.lblMeshElements.Text)
            Assert.Equal("Load case 7", MainFEMAnalyser.Model.InfoText)
            form.btnLosses.PerformClick()
            Assert.True(PlotOf(PlotTypes.Losses).ShowPlot)
            ' The relevant value 1500 appears in the heading of the loss density column of the
            ' export.
            Assert.Contains("Pdens[W/kg] on 1500 rpm", MainFEMAnalyser.Model.GetData())
            form.msSaveSettings.PerformClick()
            ' SaveSettings hands over the same object as Model.Item(2), with Losses in its list of
            ' active plots.
            Assert.Same(MainFEMAnalyser.Model.Item(2), saved)
            Assert.Contains(CInt(PlotTypes.Losses), saved.PlotActivated)

            ' The info text is drawn at the top left of the view.
            form.btnClearAll.PerformClick()
            Dim darkPixelsTopLeft = Function() CountPixels(form, New Rectangle(0, 0, 100, 20), Function(c) c.GetBrightness < 0.5)
            Assert.True(darkPixelsTopLeft() > 0)
            MainFEMAnalyser.Model.InfoText = ""
            form.OurView2.RefreshControl()
            ' Emptying InfoText and redrawing leaves the top-left strip without dark pixels, so
            ' the dark pixels came from the info text.
            Assert.Equal(0, darkPixelsTopLeft())
        End Using
    End Sub

    <Fact>
    Public Sub OnlyMeshModeShowsOnlyTheMesh()
        Using form = StartForm(DataFile("sample.i7"), enumFieldPlotType.OnlyMesh)
            Assert.Equal(New Object() {PlotTypes.Mesh}, MainFEMAnalyser.Model.AssignButton().ToArray)
            Assert.Equal(FlatStyle.Flat, form.btnMesh.FlatStyle)
            For Each hidden In {form.btnBfield, form.btnFlux, form.btnVectPot, form.btnMaterial, form.btnDeMag, form.btnLosses, form.btnRemenence, form.btnPermeability, form.btnMagPolarization, form.btnSources}
                Assert.False(hidden.Visible, hidden.Text)
            Next
            Assert.False(form.msLoadSettings.Visible)
            Assert.False(form.msSaveSettings.Visible)
            Assert.True(form.btnMesh.Visible)
        End Using
    End Sub
End Class
