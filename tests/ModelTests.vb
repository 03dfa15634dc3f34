''' <summary>
''' Checks the numbers the model derives from the sample mesh, loaded by LoadModel into the global
''' MainFEMAnalyser.Model. Element centres, areas and fields are checked after
''' Calculate_Inductances. The value range of each legend, element picking, flux-line levels and the
''' colour scale are checked as well. Further tests cover legend reset and the MathNew helpers.
''' Element casts an entry of the untyped MeshElements list. angleRAD and the reader round with
''' MainFEMAnalyser.Acc, so the tests set it before use.
''' </summary>
Public Class ModelTests
    Private Shared Function Element(ByVal model As CBGlobal, ByVal index As Integer) As CBMeshElement
        Return CType(model.MeshElements(index), CBMeshElement)
    End Function

    <Fact>
    Public Sub FieldOfEachElementComesFromItsNodePotentials()
        Dim model = LoadModel("sample.i7")
        ' Fields and the legend value ranges are read only after Calculate_Inductances has run on
        ' the loaded model.
        model.Calculate_Inductances()
        Dim e1 = Element(model, 1)
        ' Element 1 has nodes 1, 2, 6 and 5, on a grid of 7.8125 mm from (15.625, 7.8125). Its
        ' centre is therefore (19.53125, 11.71875) and its area 7.8125² = 61.03515625.
        Assert.Equal(19.53125, e1.ElementCenter.X, 4)
        Assert.Equal(11.71875, e1.ElementCenter.Y, 4)
        Assert.Equal(61.03515625, e1.ElementSurfaceArea, 6)
        ' Element 5 is a triangle on half of one grid square: 61.03515625 / 2.
        Assert.Equal(30.517578125, Element(model, 5).ElementSurfaceArea, 6)
        Assert.Equal(0.25, e1.Bx, 6)
        Assert.Equal(0.75, e1.By, 6)
        ' B_ABS = sqrt(0.25² + 0.75²) = 0.790569.
        Assert.Equal(0.790569, e1.B_ABS, 5)
        Assert.Equal(1.030776, Element(model, 3).B_ABS, 5)
        Assert.Equal(0.0, e1.Hc)
        ' E4 is magnetised 1 T along y while B has 0.75 T along y: a 0.25 T shortfall.
        Dim magnet = Element(model, 4)
        Assert.Equal(1000.0, magnet.Mag_Sum)
        Dim r = magnet.RelucX
        ' Hc is in kA/m.
        Assert.Equal(0.25 / 0.0000012566370614359173 / 1000 * r, magnet.Hc, 3)
        ' J = B - mue0 H with H = (B - M) / mue0 * reluctivity.
        Assert.Equal(Math.Sqrt((0.25 * (1 - r)) ^ 2 + (0.75 + 0.25 * r) ^ 2), magnet.J_ABS, 6)
        ' The B field range equals the B_ABS of elements 1 and 3, the lowest and highest in the
        ' sample.
        Assert.Equal(0.790569, model.ValueMin(LegendTypes.Bfield), 5)
        Assert.Equal(1.030776, model.ValueMax(LegendTypes.Bfield), 5)
        Assert.Equal(1.0, model.ValueMin(LegendTypes.Permeability))
        Assert.Equal(1024.0, model.ValueMax(LegendTypes.Permeability))
        Assert.Equal(-4.0, model.ValueMin(LegendTypes.I_Souren))
        Assert.Equal(0.0, model.ValueMax(LegendTypes.I_Souren))
        ' An element whose area number carries a sign takes its depth from the same area.
        Dim folder = NewFolder()
        Dim rows = File.ReadAllLines(DataFile("sample.i7a"))
        ' Writes a right-aligned -3 into the ten characters from column 21 of row 122, which the
        ' assert below reads back as element 12's area number.
        rows(122) = rows(122).Substring(0, 20) & "        -3" & rows(122).Substring(30)
        File.WriteAllLines(Path.Combine(folder, "signed.i7a"), rows)
        Dim signed = New CBFEMAGReader(Path.Combine(folder, "signed.i7a")).GlobalData
        ' The signed model is made the global one before its calculation, as LoadModel does for
        ' the others.
        MainFEMAnalyser.Model = signed
        signed.Calculate_Inductances()
        Assert.Equal(-3, Element(signed, 12).GeoAreaNum)
        Assert.Equal(Element(model, 12).B_ABS, Element(signed, 12).B_ABS, 6)
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub SolverRefinesItsFirstSolution()
        ' The tiny first pivot loses x(1) in the first elimination, so a refinement pass runs.
        Dim a(2, 2), x(2) As Double
        ' The system 1e-20·x1 + x2 = 1 and x1 + x2 = 2 has x1 and x2 both within 1e-20 of 1. The
        ' arrays are 1-based, so index 0 of a, of the right side {0, 1, 2} and of x goes unused.
        a(1, 1) = 1.0E-20 : a(1, 2) = 1 : a(2, 1) = 1 : a(2, 2) = 1
        MathNew.Gaussian_Elimination_Method_Iteration(a, {0, 1, 2}, x, 0)
        Assert.Equal(1.0, x(1), 9)
        Assert.Equal(1.0, x(2), 9)
    End Sub

    <Fact>
    Public Sub PickingFindsTheElementUnderThePoint()
        Dim model = LoadModel("sample.i7")
        ' (19.5, 11.7) lies in element 1's square. (10, 10) lies left of the grid's first x of
        ' 15.625, and (20, 40) lies above its last y of 31.25, so both give -1.
        Assert.Equal(1, model.MeshElementSelect(19.5, 11.7))
        Assert.Equal(3, model.MeshElementSelect(35.0, 10.0))
        Assert.Equal(11, model.MeshElementSelect(38.0, 30.0))
        Assert.Equal(12, model.MeshElementSelect(33.0, 30.0))
        Assert.Equal(-1, model.MeshElementSelect(10.0, 10.0))
        Assert.Equal(-1, model.MeshElementSelect(20.0, 40.0))
    End Sub

    <Fact>
    Public Sub FluxLinesFollowEvenlySpacedPotentialLevels()
        Dim model = LoadModel("sample.i7")
        model.DrawThisPlot(PlotTypes.Flux_Lines, True)
        Assert.Equal(73, PlotOf(PlotTypes.Flux_Lines).PlotObjectIndex.Count)
        ' Setting the count redraws the plot; with one line its single level is the midpoint of
        ' the flux-line range.
        model.FluxLinesNumber = 1
        Dim plot = PlotOf(PlotTypes.Flux_Lines)
        Assert.True(plot.ShowPlot)
        Dim level = (model.ValueMin(LegendTypes.FluxLines) + model.ValueMax(LegendTypes.FluxLines)) / 2
        Dim checkedPoints = 0
        Dim drawn = model.DrawObjects.IndexOf(plot)
        For Each index As Integer In plot.PlotObjectIndex
            For Each line As IBObjectType In CType(model, IBDrawObject).ObjectToDraw(index, "FluxLine", drawn)
                For Each p As CBPoint In line.Points
                    If p.X <= 31.25 Then
                        ' For x ≤ 31.25 the potential is 9/512 − 0.00075x + 0.00025y. Its slopes
                        ' per mm, times 1000 for metres, match element 1's By = 0.75 and Bx =
                        ' 0.25, and every drawn point there must lie on the level.
                        Assert.Equal(level, 9 / 512 - 0.00075 * p.X + 0.00025 * p.Y, 7)
                        checkedPoints += 1
                    End If
                Next
            Next
        Next
        ' More than two points must fall in that part, so the check cannot pass with the line
        ' missing it.
        Assert.True(checkedPoints > 2)
    End Sub

    <Fact>
    Public Sub ThermalColorsSpanTheLegendRange()
        Dim model = LoadModel("sample.i7")
        ' With the initial legend of 0 to 2, the scale runs blue, cyan, green, yellow, red at 0,
        ' 0.5, 1, 1.5 and 2. Values outside it take the end colours, so -1 is blue and 3 is red.
        Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb, model.ThermalColors(-1, LegendTypes.Bfield).ToArgb)
        Assert.Equal(Color.FromArgb(0, 255, 255).ToArgb, model.ThermalColors(0.5, LegendTypes.Bfield).ToArgb)
        Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb, model.ThermalColors(1.0, LegendTypes.Bfield).ToArgb)
        Assert.Equal(Color.FromArgb(255, 255, 0).ToArgb, model.ThermalColors(1.5, LegendTypes.Bfield).ToArgb)
        Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb, model.ThermalColors(3, LegendTypes.Bfield).ToArgb)
        ' With min equal to max, a value at the bound gives red and a value below it gives blue.
        model.LegendMin(LegendTypes.Bfield) = 1
        model.LegendMax(LegendTypes.Bfield) = 1
        Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb, model.ThermalColors(1, LegendTypes.Bfield).ToArgb)
        Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb, model.ThermalColors(0.5, LegendTypes.Bfield).ToArgb)
    End Sub

    <Fact>
    Public Sub UserLegendStaysUntilResetAndComputedLegendFollowsTheData()
        Dim model = LoadModel("sample.i7")
        model.Calculate_Inductances()
        ' The B field legend starts user-set at 0..2; the others follow the computed range.
        Assert.Equal(0.0, model.LegendMin(LegendTypes.Bfield))
        Assert.Equal(2.0, model.LegendMax(LegendTypes.Bfield))
        Assert.Equal(1024.0, model.LegendMax(LegendTypes.Permeability))
        ' Reset clears the user flag and takes the B_ABS range computed above.
        model.ResetLegend(LegendTypes.Bfield)
        Assert.False(model.LegendUser(LegendTypes.Bfield))
        Assert.Equal(0.790569, model.LegendMin(LegendTypes.Bfield), 5)
        Assert.Equal(1.030776, model.LegendMax(LegendTypes.Bfield), 5)
    End Sub

    <Fact>
    Public Sub AnglesAndNumbersFromText()
        MainFEMAnalyser.Acc = 1000000.0
        ' angleRAD returns the direction from the first point to the second in 0..2π, so (−1, −1)
        ' gives 5π/4, not −3π/4.
        Assert.Equal(Math.PI / 4, MathNew.angleRAD(0, 0, 1, 1), 12)
        Assert.Equal(5 * Math.PI / 4, MathNew.angleRAD(0, 0, -1, -1), 12)
        ' x values equal after rounding to 1/Acc count as vertical.
        Assert.Equal(Math.PI / 2, MathNew.angleRAD(1, 0, 1.0000000001, 5), 12)
        Assert.Equal(3 * Math.PI / 2, MathNew.angleRAD(1, 5, 1, 0), 12)
        ' Equal points give 0; angleD gives degrees in −180..180, so the same direction becomes
        ' −135.
        Assert.Equal(0.0, MathNew.angleRAD(2, 2, 2, 2))
        Assert.Equal(-135.0, MathNew.angleD(0, 0, -1, -1), 9)
        ' Both decimal separators are read, and text that is no number gives -1e10.
        Assert.Equal(2.5, MathNew.FormatString("2.5"))
        Assert.Equal(2.5, MathNew.FormatString("2,5"))
        Assert.Equal(-10000000000.0, MathNew.FormatString("abc"))
    End Sub
End Class
