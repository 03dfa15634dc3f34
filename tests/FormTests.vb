''' <summary>
''' Drives the main display form as a user would and checks the effect on the shared
''' MainFEMAnalyser.Model, the plots that PlotOf finds and the pixels of the rendered view. Each
''' test opens the sample binary model through StartForm, which resets the global state first. It
''' then presses buttons and menu items, or sends input events to the form's protected handlers
''' through Fire. Drop builds the file-drop event for the drag-and-drop test. Several tests press
''' Clear All first, so that only the plots they switch on afterwards decide what is drawn, listed
''' or saved.
''' </summary>
Public Class FormTests
    ''' <summary>
    ''' Wraps the paths as a FileDrop list, with every effect allowed, none chosen yet, and zero key
    ''' state and position.
    ''' </summary>
    Private Shared Function Drop(ParamArray files() As String) As DragEventArgs
        Return New DragEventArgs(New DataObject(DataFormats.FileDrop, files), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
    End Function

    <Fact>
    Public Sub DroppedModelIsOpenedAndOtherFilesRefused()
        Using form = StartForm(DataFile("sample.i7"))
            Dim first = MainFEMAnalyser.Model
            ' A lone .a7a is refused: the effect stays None and dropping it leaves the same model
            ' object in place.
            Dim refused = Drop(DataFile("sample.a7a"))
            Fire(form, "OnDragEnter", refused)
            Assert.Equal(DragDropEffects.None, refused.Effect)
            Fire(form, "OnDragDrop", refused)
            Assert.Same(first, MainFEMAnalyser.Model)
            ' With an .i7a among the dropped files the drop is accepted and that file becomes the
            ' model, even though an .a7a comes first.
            Dim accepted = Drop(DataFile("sample.a7a"), DataFile("sample.i7a"))
            Fire(form, "OnDragEnter", accepted)
            Assert.Equal(DragDropEffects.All, accepted.Effect)
            Fire(form, "OnDragDrop", accepted)
            Assert.Equal(DataFile("sample.i7a"), MainFEMAnalyser.Model.Filename)
        End Using
    End Sub

    <Fact>
    Public Sub PlotButtonsToggleTheirPlotAndClearAllTurnsAllOff()
        Using form = StartForm(DataFile("sample.i7"))
            form.btnClearAll.PerformClick()
            Dim legends As New List(Of PlotTypes)
            For Each button In form.FlowLayoutPanel1.Controls.OfType(Of Button)()
                ' Clear All and hidden buttons are skipped; every other button's Tag holds its
                ' PlotTypes value as an integer.
                If button Is form.btnClearAll OrElse Not button.Visible Then Continue For
                Dim type = CType(CInt(button.Tag), PlotTypes)
                button.PerformClick()
                ' A pressed button is shown flat with green text while its plot is on.
                Assert.Equal(FlatStyle.Flat, button.FlatStyle)
                Assert.True(PlotOf(type).ShowPlot, type.ToString)
                Assert.Equal(Color.Green, button.ForeColor)
                If PlotOf(type).ShowLegend Then legends.Add(type)
            Next
            ' Only these plot types, in button order, turn their legend on when switched on.
            Assert.Equal({PlotTypes.Vector_Potential, PlotTypes.Sources, PlotTypes.Bfield_ABS, PlotTypes.Demagnetization, PlotTypes.Permeability, PlotTypes.Remanence, PlotTypes.MagPolarization}, legends.ToArray)
            Assert.True(PlotOf(PlotTypes.Sources).PlotObjectType.Contains("MagVector"))
            Assert.True(PlotOf(PlotTypes.Remanence).PlotObjectType.Contains("MagVector"))
            Using picture = form.Get_Picture()
                ' The exported picture has exactly the size of the view control.
                Assert.Equal(form.OurView2.Size, picture.Size)
            End Using
            form.btnMesh.PerformClick()
            ' Pressing an active button again turns its plot off and restores the standard style.
            Assert.False(PlotOf(PlotTypes.Mesh).ShowPlot)
            Assert.Equal(FlatStyle.Standard, form.btnMesh.FlatStyle)
            form.btnClearAll.PerformClick()
            ' AssignButton lists the plot types that are on, so it is empty after Clear All.
            Assert.Empty(MainFEMAnalyser.Model.AssignButton())
            Assert.All(form.FlowLayoutPanel1.Controls.OfType(Of Button)(), Sub(b) Assert.Equal(FlatStyle.Standard, b.FlatStyle))
        End Using
    End Sub

    <Fact>
    Public Sub MouseReadoutShowsTheFieldsOfTheElementUnderTheCursor()
        Using form = StartForm(DataFile("sample.i7"))
            For Each button In {form.btnDeMag, form.btnMagPolarization, form.btnPermeability, form.btnRemenence}
                button.PerformClick()
            Next
            ' ScreenCoord turns model millimetres into view pixels; (19.5, 11.7) lies inside
            ' element 1, whose fields the readout is expected to show.
            Dim screen = CType(CallPrivate(form.OurView2, "ScreenCoord", 19.5F, 11.7F), CPoint)
            Fire(form.OurView2, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, CInt(screen.X), CInt(screen.Y), 0))
            Dim text = form.lblMouse.Text
            Assert.StartsWith(" x= 19.", text)
            Assert.Contains("y=11.", text)
            ' |B| = sqrt(0.25² + 0.75²) ≈ 0.7906. Br and Bt match B projected along and across the
            ' direction from the origin to the point: (0.25·19.5 + 0.75·11.7) / 22.74 ≈ 0.6002 and
            ' (0.75·19.5 − 0.25·11.7) / 22.74 ≈ 0.5145.
            Assert.Contains("|B|=0.7906 T,   Br=0.6002 T,   Bt=0.5145 T,   MeshID=1", text)
            Assert.Contains("-H=", text)
            Assert.Contains("|J|=0.7898 T", text)
            Assert.Contains("r=1024", text)
            Assert.Contains("|Mr|=0 mT", text)
            form.btnClearAll.PerformClick()
            Fire(form.OurView2, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, CInt(screen.X), CInt(screen.Y), 0))
            ' With no field plot on, the readout drops the field values and keeps only the
            ' position.
            Assert.DoesNotContain("|B|", form.lblMouse.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ShowAxisDrawsTheAxisArrows()
        Using form = StartForm(DataFile("sample.i7"))
            form.btnClearAll.PerformClick()
            form.ShowAxisToolStripMenuItem.PerformClick()
            Assert.True(form.OurView2.ShowAxis)
            ' With every plot cleared, the test expects pure red only from the axis arrows, so the
            ' count falls to zero once they are hidden.
            Dim redPixels = Function() CountPixels(form, New Rectangle(Point.Empty, form.OurView2.Size), Function(c) c.ToArgb = Color.Red.ToArgb)
            Assert.True(redPixels() > 0)
            form.ShowAxisToolStripMenuItem.PerformClick()
            Assert.False(form.OurView2.ShowAxis)
            Assert.Equal(0, redPixels())
        End Using
    End Sub

    <Fact>
    Public Sub CopyPicturePutsTheViewOnTheClipboard()
        Using form = StartForm(DataFile("sample.i7"))
            ' Mono's clipboard does not hand images back, so the test sees the copy replace the
            ' clipboard's text and checks the picture the copy is made from.
            Clipboard.SetText("before")
            form.msCopyPicture.PerformClick()
            Assert.False(Clipboard.ContainsText())
            Using picture = CType(form.Get_Picture(), Bitmap)
                Assert.Equal(form.OurView2.Size, picture.Size)
                ' A centre pixel that is not white shows that the view drew the model into the
                ' picture.
                Assert.NotEqual(Color.White.ToArgb, picture.GetPixel(picture.Width \ 2, picture.Height \ 2).ToArgb)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SavedSettingsSurviveAnotherModelAndAreRestored()
        Using form = StartForm(DataFile("sample.i7"))
            Dim model = MainFEMAnalyser.Model
            form.btnRemenence.PerformClick()
            model.FluxLinesNumber = 10
            model.MagVectorLength = 50
            model.LegendMin(LegendTypes.Bfield) = 0.5
            model.LegendMax(LegendTypes.Bfield) = 1.5
            form.OurView2.ZoomFactor = 3
            form.OurView2.TransX = 40
            form.OurView2.TransY = 20
            ' The saved settings hold Remanence on, together with the B field and flux lines that
            ' are on from the start.
            form.msSaveSettings.PerformClick()

            ' Opening another model brings back the default of 20 flux lines and turns the
            ' Remanence button off.
            CallPrivate(form, "ReadNewFile", DataFile("sample.i7a"))
            model = MainFEMAnalyser.Model
            Assert.Equal(20, model.FluxLinesNumber)
            Assert.Equal(FlatStyle.Standard, form.btnRemenence.FlatStyle)

            ' Loading applies the settings saved from the first model to the new one, including
            ' the view's zoom and shift.
            form.msLoadSettings.PerformClick()
            Assert.Equal(10, model.FluxLinesNumber)
            Assert.Equal(50.0, model.MagVectorLength)
            Assert.Equal(1.5, model.LegendMax(LegendTypes.Bfield))
            Assert.Equal(0.5, model.LegendMin(LegendTypes.Bfield))
            Assert.Equal(FlatStyle.Flat, form.btnRemenence.FlatStyle)
            Assert.Equal(FlatStyle.Flat, form.btnBfield.FlatStyle)
            Assert.True(PlotOf(PlotTypes.Remanence).ShowPlot)
            Assert.True(PlotOf(PlotTypes.Flux_Lines).ShowPlot)
            Assert.Equal(3, form.OurView2.ZoomFactor)
            Assert.Equal(40.0F, form.OurView2.TransX)
            Assert.Equal(20.0F, form.OurView2.TransY)
        End Using
    End Sub

    <Fact>
    Public Sub ExportTableListsNodesAndElements()
        Using form = StartForm(DataFile("sample.i7"))
            ' The text is split on either line ending, so the checks do not depend on which one
            ' GetData writes.
            Dim lines = MainFEMAnalyser.Model.GetData().Split({vbCrLf, vbLf}, StringSplitOptions.None)
            Assert.Equal("NODES PROPERTIES", lines(0))
            Assert.Equal("Nr." & vbTab & "X [mm]" & vbTab & "Y [mm]" & vbTab & "Rad [mm]" & vbTab & "Angle [rad]" & vbTab & "Vre [V/m]", lines(1))
            Assert.StartsWith("1" & vbTab & "15.625" & vbTab & "7.8125" & vbTab, lines(2))
            Dim mesh = Array.IndexOf(lines, "MESH PROPERTIES")
            ' Two title lines and 16 node rows are followed by two more lines, which puts the mesh
            ' title at index 20.
            Assert.Equal(2 + 16 + 2, mesh)
            ' Element rows start two lines below the mesh title; field 2 is element 1's area of
            ' 7.8125² = 61.035 mm².
            Dim element1 = lines(mesh + 2).Split(vbTab(0))
            Assert.Equal({"1", "Iron"}, element1.Take(2).ToArray)
            Assert.Equal(61.035, CDbl(element1(2)), 3)
            Assert.Equal("(1 2 6 5 )", element1(8))
            ' Element 4 lies in an air area and element 12 in a coil area.
            Assert.Equal("Air", lines(mesh + 2 + 3).Split(vbTab(0))(1))
            Assert.Equal("Coil", lines(mesh + 2 + 11).Split(vbTab(0))(1))
        End Using
    End Sub
End Class
