' Shows one model file in a window. The model is loaded into the shared MainFEMAnalyser.Model, and
' plot layers are switched on and off by a panel of buttons whose Tag holds a plot number.
' ReadNewFile replaces the model and keeps the saved-plot slots of the previous one. It then
' resets every button and switches on a default set of layers. Mouse moves over the view are
' turned into per-element readings in the status bar. The context menu edits legend ranges and
' saved view slots, and menu items export the picture or the data. Each change ends by calling
' RefreshControl on whichever view the constructor set up, OurView1 or OurView2.
Imports System.IO
Imports System.Text


Public Class FrmDisplay

    Dim colorarray As New Collections.ArrayList

    ''' <summary>
    ''' Chooses which view every refresh, picture and axis call goes to; the constructor sets it to
    ''' the opposite of its UseOPENGL argument before any view is touched.
    ''' </summary>
    Dim museGDI As Boolean = True
    Friend WithEvents OurView1 As OurViewGDI
    Friend WithEvents OurView2 As OurViewGDI

    ''' <summary>
    ''' Raised with the captured image and the model's whole saved-plot array, so the receiver gets
    ''' the picture and the view slots together.
    ''' </summary>
    Public Event Define_Picture(ByVal image As Image, ByVal savedplots() As CBSavedPlot)
    Public Event SaveSettings(ByVal savedplots As CBSavedPlot)
    Public Event FormLoadingFinished()

    ''' <summary>
    ''' Decides which buttons the constructor hides, whether Load marks the Mesh button, and whether
    ''' ShowSavedPlots does anything at all.
    ''' </summary>
    Dim mFieldPlotType As enumFieldPlotType = enumFieldPlotType.Normal
    ''' <summary>
    ''' Prefix for the mesh-size text in the status bar; when it is empty, only the mesh size is
    ''' shown.
    ''' </summary>
    Dim mTextToStatusBar As String = ""


    ''' <summary>
    ''' Does nothing when the file does not exist, so a bad path leaves the current model and
    ''' buttons unchanged.
    ''' </summary>
    Private Sub ReadNewFile(ByVal filename As String)
        If IO.File.Exists(filename) Then
            'Save the old Settings

            If Not (MainFEMAnalyser.Model Is Nothing) AndAlso Not (MainFEMAnalyser.Model.SavedPlots Is Nothing) Then

                ' Snapshots the slots of the model being replaced, before Model is reassigned;
                ' doing this later would copy from the new model. If the old model had no
                ' SavedPlots, MainFEMAnalyser.Savedplots keeps whatever it held before.
                ReDim MainFEMAnalyser.Savedplots(0 To MainFEMAnalyser.Model.SavedPlots.Length - 1)

                Dim ii As Integer
                For ii = 0 To MainFEMAnalyser.Model.SavedPlots.Length - 1
                    If Not (MainFEMAnalyser.Model.Item(ii) Is Nothing) Then
                        ' Each non-empty slot is wrapped in a new CBSavedPlot built from the old
                        ' entry, and empty slots stay Nothing so that slot indexes still line up.
                        MainFEMAnalyser.Savedplots(ii) = New CBSavedPlot(MainFEMAnalyser.Model.Item(ii))
                    Else
                        MainFEMAnalyser.Savedplots(ii) = Nothing
                    End If
                Next

            End If

            ' The reader is used only for its GlobalData, which becomes the new shared model, and
            ' is dropped right after.
            Dim freader As New CBFEMAGReader(filename)

            MainFEMAnalyser.Model = freader.GlobalData
            ' Carries the snapshot into the new model, so view slots survive a file change.
            MainFEMAnalyser.Model.SavedPlots = MainFEMAnalyser.Savedplots
            freader = Nothing

            MainFEMAnalyser.Model.CenterFixed = MainFEMAnalyser.isCentered

            ' Cleared here, so the constructor sets InfoText only after this call returns.
            MainFEMAnalyser.Model.InfoText = ""

            'Update The Picture
            btnClearAll_Click(Me, Nothing)

            'HF Field Plots
            If Not MainFEMAnalyser.Model.MeshElements Is Nothing AndAlso MainFEMAnalyser.Model.MeshElements.Count > 1 Then
                ' btnClearAll has just set every button to Standard. Each Button_Click flips its
                ' button, so B-field and flux lines end up Flat (shown).
                Button_Click(Me.btnBfield, Nothing)
                ' With two or more mesh elements, as for Count = 2, the field layers are shown.
                ' With zero or one element only the node chains are shown.
                Button_Click(Me.btnFlux, Nothing)
            Else
                Button_Click(Me.btnNodeChains, Nothing)
            End If

            ' Called directly so that the title and the mesh-size label update at once, without
            ' waiting for an Activated event.
            FrmDisplay_Activated(Me, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' RelevantValue defaults to Double.MinValue when the caller gives none, and it is stored on
    ''' the model unchanged.
    ''' </summary>
    Public Sub New(ByVal Filename As String,
                   ByVal UseOPENGL As Boolean,
                   ByVal Centerfixed As Boolean,
                   ByVal FieldPlotType As enumFieldPlotType,
                   ByVal TextToStatusBar As String,
                   ByVal InfoText As String,
                   Optional ByVal RelevantValue As Double = Double.MinValue)

        ' These fields are stored before InitializeComponent and before ReadNewFile, because
        ' ReadNewFile and the later visibility block read them.
        mTextToStatusBar = TextToStatusBar
        mFieldPlotType = FieldPlotType
        MainFEMAnalyser.isCentered = Centerfixed

        museGDI = Not UseOPENGL
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add new Information
        Me.Icon = My.Resources.FEMModelAnalyzer.SmartFEM

        ' Only OurView2 is created in this method; both branches set up the same position, size,
        ' zoom and legend menu before docking the view into the right panel.
        If Not museGDI Then
            OurView1.Location = New Point(150, 24)
            OurView1.Name = "OurView1"
            OurView1.Size = New Size(758, 576)
            OurView1.TabIndex = 3
            OurView1.Text = "OurView1"
            OurView1.TransX = 0.0F
            OurView1.TransY = 0.0F
            OurView1.ZoomFactor = 1
            OurView1.ContextMenuStrip = Me.cmsLegend
            Me.SplitContainer1.Panel2.Controls.Add(OurView1)
            OurView1.Dock = DockStyle.Fill
            Me.DoubleBuffered = False
        Else
            OurView2 = New OurViewGDI()
            OurView2.Location = New Point(150, 24)
            OurView2.Name = "OurView2"
            OurView2.Size = New Size(758, 576)
            OurView2.TabIndex = 3
            OurView2.Text = "OurView2"
            OurView2.TransX = 0.0F
            OurView2.TransY = 0.0F
            OurView2.ZoomFactor = 1
            OurView2.ContextMenuStrip = Me.cmsLegend
            Me.SplitContainer1.Panel2.Controls.Add(OurView2)
            OurView2.Dock = DockStyle.Fill
            Me.DoubleBuffered = True
        End If
        ' Keeps the left button panel 150 pixels wide, which matches the 150 x-offset given to the
        ' view.
        Me.SplitContainer1.SplitterDistance = 150
        ' The file is read after the view exists, because ReadNewFile's button clicks and refresh
        ' calls go to the view.
        ReadNewFile(Filename)
        If Not MainFEMAnalyser.Model Is Nothing Then
            ' Set after ReadNewFile because that call blanks InfoText on the new model.
            MainFEMAnalyser.Model.InfoText = InfoText
            MainFEMAnalyser.Model.RelevantValue = RelevantValue
        End If

        ' Normal hides only Losses. OnlyMesh hides every field button and both settings items, and
        ' draws the mesh alone. Losses hides the field buttons and shows Losses.
        If mFieldPlotType = enumFieldPlotType.Normal Then
            Me.btnLosses.Visible = False

        ElseIf mFieldPlotType = enumFieldPlotType.OnlyMesh Then
            Me.btnMaterial.Visible = False
            Me.btnDeMag.Visible = False
            Me.btnFlux.Visible = False
            Me.btnVectPot.Visible = False
            Me.btnBfield.Visible = False

            Me.btnLosses.Visible = False
            Me.btnRemenence.Visible = False
            Me.btnPermeability.Visible = False
            Me.btnMagPolarization.Visible = False
            Me.btnSources.Visible = False
            Me.msLoadSettings.Visible = False
            Me.msSaveSettings.Visible = False

            If Not MainFEMAnalyser.Model Is Nothing Then
                MainFEMAnalyser.Model.Clear_all_Plots()
                MainFEMAnalyser.Model.DrawThisPlot(PlotTypes.Mesh, True)
            End If

        ElseIf mFieldPlotType = enumFieldPlotType.Losses Then
            Me.btnDeMag.Visible = False

            Me.btnFlux.Visible = False
            Me.btnVectPot.Visible = False
            Me.btnBfield.Visible = False
            Me.btnSources.Visible = False
            Me.btnRemenence.Visible = False
            Me.btnLosses.Visible = True
            Me.btnPermeability.Visible = False
            Me.btnMagPolarization.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Loads only the first dropped file whose extension is .i7 or .i7a, compared
    ''' case-insensitively, so ".I7A" counts; any other files dropped with it are ignored.
    ''' </summary>
    Private Sub MDISmartFEM_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop

        Dim strInDir As String

        strInDir = ""
        Dim File, strExtension As String
        For Each File In CType(e.Data.GetData(DataFormats.FileDrop), String())
            strExtension = Path.GetExtension(File)

            ' Or evaluates both sides; since both are plain string compares, this only costs a
            ' second compare.
            If strExtension.ToUpper = (".i7").ToUpper Or strExtension.ToUpper = (".i7a").ToUpper Then
                strInDir = File
                Exit For
            End If

        Next File

        If strInDir <> "" Then
            ReadNewFile(strInDir)
        End If

    End Sub

    Private Sub MDISmartFEM_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragEnter

        ' Drops that carry no file list leave Effect untouched, and a list with no matching
        ' extension gets None, so DragDrop only fires for files it can load.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim dodrop As Boolean = False
            Dim File, strExtension As String
            For Each File In CType(e.Data.GetData(DataFormats.FileDrop), String())
                strExtension = Path.GetExtension(File)

                If strExtension.ToUpper = (".i7").ToUpper Or strExtension.ToUpper = (".i7a").ToUpper Then
                    dodrop = True
                    Exit For
                End If

            Next File
            If dodrop = True Then
                e.Effect = DragDropEffects.All
            Else
                e.Effect = DragDropEffects.None
            End If

        End If
    End Sub

    ''' <summary>
    ''' Also called by ReadNewFile. It rebuilds the title from the loaded file name and repaints the
    ''' view.
    ''' </summary>
    Private Sub FrmDisplay_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If Not (MainFEMAnalyser.Model Is Nothing) Then
            Me.Text = "FEMAG Model Analyzer" & " - " & MainFEMAnalyser.Model.Filename
        Else
            Me.Text = "FEMAG Model Analyzer"
        End If

        If Not museGDI Then
            OurView1.RefreshControl()
        Else
            OurView2.RefreshControl()
        End If


        ' The label shows Count - 1 elements and only when that is above zero; for example Count =
        ' 501 gives "Mesh Size = 500 el", while Count = 1 clears the label.
        If Not MainFEMAnalyser.Model Is Nothing AndAlso Not MainFEMAnalyser.Model.MeshElements Is Nothing AndAlso MainFEMAnalyser.Model.MeshElements.Count - 1 > 0 Then
            If mTextToStatusBar <> "" Then
                Me.lblMeshElements.Text = mTextToStatusBar & "    Mesh Size = " & MainFEMAnalyser.Model.MeshElements.Count - 1 & " el"
            Else
                Me.lblMeshElements.Text = "Mesh Size = " & MainFEMAnalyser.Model.MeshElements.Count - 1 & " el"
            End If

        Else
            Me.lblMeshElements.Text = ""
        End If
    End Sub

    Private Sub FrmDisplay_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Uses the bare file name as the title and ignores mTextToStatusBar, unlike the Activated
    ''' handler.
    ''' </summary>
    Private Sub FrmDisplay_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        If Not MainFEMAnalyser.Model Is Nothing Then
            Me.Text = MainFEMAnalyser.Model.Filename
        End If

        If Not MainFEMAnalyser.Model Is Nothing AndAlso Not MainFEMAnalyser.Model.MeshElements Is Nothing AndAlso MainFEMAnalyser.Model.MeshElements.Count > 0 Then
            Me.lblMeshElements.Text = "Mesh Size = " & MainFEMAnalyser.Model.MeshElements.Count - 1 & " el"
        End If
    End Sub

    ''' <summary>
    ''' The view is refreshed first. Paint handlers and margins are then set on every panel button
    ''' before the active ones are marked.
    ''' </summary>
    Private Sub FrmDisplay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not museGDI Then
            OurView1.RefreshControl()
        Else
            OurView2.RefreshControl()
        End If

        For Each ctrl As System.Windows.Forms.Control In FlowLayoutPanel1.Controls
            If TypeOf ctrl Is Button Then
                AddHandler CType(ctrl, Button).Paint, AddressOf Me.ButtonPaint

                CType(ctrl, Button).Margin = New Padding(15, 10, 15, 5)
            End If
        Next ctrl

        ' AssignButton's entries are compared as integers against each button's Tag. With no model
        ' the empty list skips the marking loop.
        Dim AcctiveButtons As New Collections.ArrayList
        If Not MainFEMAnalyser.Model Is Nothing Then
            AcctiveButtons = MainFEMAnalyser.Model.AssignButton()
        End If

        If AcctiveButtons.Count > 0 Then
            Dim ii As Integer
            For ii = 0 To AcctiveButtons.Count - 1
                For Each ctrl As System.Windows.Forms.Control In FlowLayoutPanel1.Controls
                    If TypeOf ctrl Is Button Then

                        ' The designer stores Tags as strings such as "12", which are converted
                        ' here. btnClearAll has no Tag, so it reads as 0.
                        Dim PlotNumber As Integer = CType((CType(ctrl, Button).Tag), Integer)

                        ' In OnlyMesh mode the Mesh button is marked whatever the entry is, and
                        ' each inner scan stops at the first button it marks.
                        If mFieldPlotType = enumFieldPlotType.OnlyMesh AndAlso PlotNumber = PlotTypes.Mesh Then
                            CType(ctrl, Button).FlatStyle = FlatStyle.Flat
                            Exit For
                        ElseIf PlotNumber = CType(AcctiveButtons(ii), Integer) Then
                            CType(ctrl, Button).FlatStyle = FlatStyle.Flat
                            Exit For
                        End If

                    End If
                Next

            Next

        End If

        ' Saved slots are applied after the buttons are marked, so a stored slot replaces the
        ' layers marked above.
        Draw_SavedPlots()

        ' Raised last, so listeners see a form whose model, buttons and saved view are already
        ' applied.
        RaiseEvent FormLoadingFinished()

    End Sub

    Private Sub OnDispose()
        For Each ctrl As System.Windows.Forms.Control In FlowLayoutPanel1.Controls
            If TypeOf ctrl Is Button Then
                RemoveHandler CType(ctrl, Button).Paint, AddressOf Me.ButtonPaint
            End If
        Next ctrl
    End Sub

    ''' <summary>
    ''' Colours a button green while it is Flat, which is how a shown layer is marked, and black
    ''' otherwise. The colour is set inside Paint, so it follows every style change on the next
    ''' repaint.
    ''' </summary>
    Private Sub ButtonPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If TypeOf sender Is Button Then
            If CType(sender, Button).FlatStyle = FlatStyle.Flat Then
                CType(sender, Button).ForeColor = Color.Green
            Else
                CType(sender, Button).ForeColor = Color.Black
            End If

        End If
    End Sub

    ''' <summary>
    ''' Walks the slots downward and skips slot 0. Each ShowSavedPlots clears all layers first, so
    ''' when slots 2 and 1 both exist, slot 1 is applied last and its layers, size and zoom remain.
    ''' </summary>
    Public Sub Draw_SavedPlots()
        If Not MainFEMAnalyser.Model Is Nothing AndAlso Not MainFEMAnalyser.Model.SavedPlots Is Nothing Then
            Dim ii As Integer
            For ii = MainFEMAnalyser.Model.SavedPlots.Length - 1 To 1 Step -1
                If Not MainFEMAnalyser.Model.Item(ii) Is Nothing Then
                    ShowSavedPlots(ii)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Resets both the model's plots and every button's style, so the buttons and the model agree
    ''' that nothing is shown.
    ''' </summary>
    Private Sub btnClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearAll.Click
        If Not MainFEMAnalyser.Model Is Nothing Then
            MainFEMAnalyser.Model.Clear_all_Plots()
        End If

        For Each ctrl As System.Windows.Forms.Control In FlowLayoutPanel1.Controls
            If TypeOf ctrl Is Button Then
                CType(ctrl, Button).FlatStyle = FlatStyle.Standard
            End If
        Next ctrl


        If Not museGDI Then
            OurView1.RefreshControl()
        Else
            OurView2.RefreshControl()
        End If
    End Sub

    ''' <summary>
    ''' The Tag string becomes the PlotTypes value; for example, a Tag of "3" asks the model to draw
    ''' plot type 3. The button's style is then flipped, so a second click shows it as off again.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBfield.Click, btnMaterial.Click, btnFlux.Click, btnGeoAreas.Click, btnDeMag.Click, btnVectPot.Click, btnNodes.Click, btnNodeChains.Click, btnMesh.Click, btnGeoLines.Click, btnGeoPoints.Click, btnLosses.Click, btnRemenence.Click, btnPermeability.Click, btnMagPolarization.Click, btnSources.Click
        Dim buttonnumber As Integer = CType((CType(sender, Button).Tag), Integer)

        If Not MainFEMAnalyser.Model Is Nothing Then
            MainFEMAnalyser.Model.DrawThisPlot(CType(buttonnumber, PlotTypes), True)
        End If

        If CType(sender, Button).FlatStyle = FlatStyle.Flat Then
            CType(sender, Button).FlatStyle = FlatStyle.Standard
        Else
            CType(sender, Button).FlatStyle = FlatStyle.Flat
        End If

        ' Forces an immediate repaint so that ButtonPaint recolours the button before the slower
        ' view refresh.
        CType(sender, Button).Refresh()

        If Not museGDI Then
            OurView1.RefreshControl()
        Else
            OurView2.RefreshControl()
        End If
    End Sub

    Private Sub OurView1_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles OurView1.MouseClick
        OurView1.Focus()
    End Sub

    ''' <summary>
    ''' Handles both views. Each shown quantity reuses the element picked by the first one, so
    ''' MeshElementSelect is called once per move unless it returns -1.
    ''' </summary>
    Private Sub OurView1_MousePosChanged(ByVal mousex As Double, ByVal mousey As Double) Handles OurView1.MousePositionChanged, OurView2.MousePositionChanged
        Dim sb As New StringBuilder
        Dim MeshElementIndex As Integer = -1

        If MainFEMAnalyser.Model Is Nothing Then Exit Sub


        If MainFEMAnalyser.Model.BFieldShowed Then
            MeshElementIndex = MainFEMAnalyser.Model.MeshElementSelect(mousex, mousey, 1)

            ' Polar models report radial and tangential components; any other motion type reports
            ' x and y. All values are rounded to 4 decimals.
            If MainFEMAnalyser.Model.MotionType = enumMotionType.Polar Then
                Dim tmpstring As String = "   |B|={0} T,   Br={1} T,   Bt={2} T,   MeshID={3}"
                Dim thisstring As String = String.Format(tmpstring, Math.Round(MainFEMAnalyser.Model.MousePickMeshElementBField(MeshElementIndex), 4), Math.Round(MainFEMAnalyser.Model.MousePickMeshElementBField_R(MeshElementIndex), 4), Math.Round(MainFEMAnalyser.Model.MousePickMeshElementBField_T(MeshElementIndex), 4), MeshElementIndex)
                sb.Append(thisstring)
            Else
                Dim tmpstring As String = "   |B|={0} T,   Bx={1} T,   By={2} T,   MeshID={3}"
                Dim thisstring As String = String.Format(tmpstring, Math.Round(MainFEMAnalyser.Model.MousePickMeshElementBField(MeshElementIndex), 4), Math.Round(MainFEMAnalyser.Model.MousePickMeshElementBField_X(MeshElementIndex), 4), Math.Round(MainFEMAnalyser.Model.MousePickMeshElementBField_Y(MeshElementIndex), 4), MeshElementIndex)
                sb.Append(thisstring)
            End If

        End If

        If MainFEMAnalyser.Model.DemagnetizationShowed Then
            If MeshElementIndex = -1 Then
                MeshElementIndex = MainFEMAnalyser.Model.MeshElementSelect(mousex, mousey, 1)
            End If

            sb.Append("   -H=" & Math.Round(MainFEMAnalyser.Model.MousePickMeshElementHc(MeshElementIndex), 4) & " kA/m")

        End If

        If MainFEMAnalyser.Model.MagPolarizationShowed Then
            If MeshElementIndex = -1 Then
                MeshElementIndex = MainFEMAnalyser.Model.MeshElementSelect(mousex, mousey, 1)
            End If

            sb.Append("   |J|=" & Math.Round(MainFEMAnalyser.Model.MousePickMeshElementJField(MeshElementIndex), 4) & " T")

        End If


        If MainFEMAnalyser.Model.LossesShowed Then
            If MeshElementIndex = -1 Then
                MeshElementIndex = MainFEMAnalyser.Model.MeshElementSelect(mousex, mousey, 1)
            End If

            sb.Append("   P=" & Math.Round(MainFEMAnalyser.Model.MousePickMeshElementPout(MeshElementIndex), 4) & " W/kg")
            sb.Append("   MeshID=" & MeshElementIndex.ToString)
        End If

        If MainFEMAnalyser.Model.PermeabilityShowed Then
            If MeshElementIndex = -1 Then
                MeshElementIndex = MainFEMAnalyser.Model.MeshElementSelect(mousex, mousey, 1)
            End If

            sb.Append("   " & CConstants.MicroString & "r=" & Math.Round(MainFEMAnalyser.Model.MousePickMeshElementMuer(MeshElementIndex), 4))

        End If

        If MainFEMAnalyser.Model.RemanenceShowed Then
            If MeshElementIndex = -1 Then
                MeshElementIndex = MainFEMAnalyser.Model.MeshElementSelect(mousex, mousey, 1)
            End If

            If MainFEMAnalyser.Model.MotionType = enumMotionType.Polar Then
                Dim tmpstring As String = "   |Mr|={0} mT,   Mr_r={1} mT,   Mr_t={2} mT,   MeshID={3}"
                Dim thisstring As String = String.Format(tmpstring, Math.Round(MainFEMAnalyser.Model.MousePickMeshElementMr(MeshElementIndex), 4), Math.Round(MainFEMAnalyser.Model.MousePickMeshElementMr_R(MeshElementIndex), 4), Math.Round(MainFEMAnalyser.Model.MousePickMeshElementMr_T(MeshElementIndex), 4), MeshElementIndex)
                sb.Append(thisstring)
            Else
                Dim tmpstring As String = "   |Mr|={0} mT,   Mr_x={1} mT,   Mr_y={2} mT,   MeshID={3}"
                Dim thisstring As String = String.Format(tmpstring, Math.Round(MainFEMAnalyser.Model.MousePickMeshElementMr(MeshElementIndex), 4), Math.Round(MainFEMAnalyser.Model.MousePickMeshElementMr_X(MeshElementIndex), 4), Math.Round(MainFEMAnalyser.Model.MousePickMeshElementMr_Y(MeshElementIndex), 4), MeshElementIndex)
                sb.Append(thisstring)
            End If
        End If

        ' Coordinates are printed as given, unrounded, followed by whatever readings were
        ' collected; with no layer that has a reading shown, only x and y appear.
        Me.lblMouse.Text = " x= " & CStr(mousex) & "mm                      y=" & CStr(mousey) & "mm" & sb.ToString
        Me.lblMouse.Invalidate()

        sb = Nothing
    End Sub

    ''' <summary>
    ''' Returns Nothing in OpenGL mode or when the view has zero width or height, so callers must
    ''' check the result.
    ''' </summary>
    Public Function Get_Picture() As Image
        If Not museGDI Then
            Return Nothing
        Else
            Dim c As Rectangle
            If OurView2.Width <> 0 And OurView2.Height <> 0 Then
                Dim bmp As New Bitmap(OurView2.Width, OurView2.Height)
                ' Only the DPI metadata changes: a 758×576 view still gives a 758×576 pixel
                ' bitmap, tagged as 300 dpi.
                bmp.SetResolution(300, 300)
                c = New Rectangle(0, 0, OurView2.Width, OurView2.Height)
                OurView2.DrawToBitmap(bmp, c)
                Return bmp
            Else
                Return Nothing
            End If
        End If
    End Function

    Public Sub Copy_Graph_To_Clipboard()
        Dim tmpImage As Image
        tmpImage = Get_Picture()
        If Not tmpImage Is Nothing Then
            ' Clipboard errors are ignored, and the bitmap is disposed in both cases. The clipboard
            ' gets its own copy, since Mono keeps the object it is handed rather than a copy.
            Try
                Clipboard.Clear()
                Clipboard.SetImage(New Bitmap(tmpImage))
            Catch ex As Exception

            End Try
            tmpImage.Dispose()
            tmpImage = Nothing
        End If

    End Sub

    Private Sub CopyToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msCopyPicture.Click
        Copy_Graph_To_Clipboard()
    End Sub

    ''' <summary>
    ''' Mirrors the menu item's checked state onto whichever view is in use.
    ''' </summary>
    Private Sub ShowAxisToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowAxisToolStripMenuItem.Click
        If ShowAxisToolStripMenuItem.Checked = True Then
            If museGDI Then
                OurView2.ShowAxis = True
            Else
                OurView1.ShowAxis = True
            End If

        Else
            If museGDI Then
                OurView2.ShowAxis = False
            Else
                OurView1.ShowAxis = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Acts only on Enter. If the parsed text equals the value tested below, the box is reset to
    ''' the model's current count before it is parsed again and stored.
    ''' </summary>
    Private Sub mstxtFluxLines_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles mstxtFluxLines.KeyPress
        If e.KeyChar = Chr(Keys.Return) Then
            e.Handled = True
            Dim myvalue As Double = MathNew.FormatString(CType(sender, System.Windows.Forms.ToolStripTextBox).Text)
            If myvalue = -10000000000.0 Then
                CType(sender, System.Windows.Forms.ToolStripTextBox).Text = MainFEMAnalyser.Model.FluxLinesNumber
            End If

            MainFEMAnalyser.Model.FluxLinesNumber = MathNew.FormatString(CType(sender, System.Windows.Forms.ToolStripTextBox).Text)

            If Not museGDI Then
                OurView1.RefreshControl()
            Else
                OurView2.RefreshControl()
            End If
        End If

        e = Nothing
    End Sub

    Private Sub mstxtMagVector_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles mstxtMagVector.KeyPress
        If e.KeyChar = Chr(Keys.Return) Then
            e.Handled = True

            ' Negative lengths are refused by putting the current length back into the box; zero
            ' and positive values are accepted.
            Dim myvalue As Double = MathNew.FormatString(CType(sender, System.Windows.Forms.ToolStripTextBox).Text)
            If myvalue < 0 Then
                CType(sender, System.Windows.Forms.ToolStripTextBox).Text = MainFEMAnalyser.Model.MagVectorLength
            End If

            MainFEMAnalyser.Model.MagVectorLength = MathNew.FormatString(CType(sender, System.Windows.Forms.ToolStripTextBox).Text)

            If Not museGDI Then
                OurView1.RefreshControl()
            Else
                OurView2.RefreshControl()
            End If
        End If

        e = Nothing
    End Sub

    ''' <summary>
    ''' Every repaint of the form also refreshes the view, so a resize or an uncovered window
    ''' repaints the plot.
    ''' </summary>
    Private Sub FrmDisplay_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If Not museGDI Then
            OurView1.RefreshControl()
        Else
            OurView2.RefreshControl()
        End If
    End Sub

    ''' <summary>
    ''' Scans the panel in order and fills the menu boxes from the first shown layer of each kind.
    ''' The first shown layer that has a legend decides which legend the min, max and split boxes
    ''' edit.
    ''' </summary>
    Private Sub cmsLegend_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsLegend.Opening
        Dim FluxPlot As Boolean = False
        Dim MagVector As Boolean = False
        Dim BoundaryPlot As Boolean = False
        Dim legendtype As Integer

        Dim MyButtonNumber As Integer
        For Each ctrl As System.Windows.Forms.Control In FlowLayoutPanel1.Controls
            If TypeOf ctrl Is Button Then
                MyButtonNumber = CType((CType(ctrl, Button).Tag), Integer)
                If CType(ctrl, Button).FlatStyle = FlatStyle.Flat And MyButtonNumber = PlotTypes.Flux_Lines And FluxPlot = False Then
                    FluxPlot = True
                    Me.mstxtFluxLines.Text = MainFEMAnalyser.Model.FluxLinesNumber
                End If

                If CType(ctrl, Button).FlatStyle = FlatStyle.Flat And (MyButtonNumber = PlotTypes.Sources Or MyButtonNumber = PlotTypes.Remanence) And MagVector = False Then
                    MagVector = True
                    Me.mstxtMagVector.Text = MainFEMAnalyser.Model.MagVectorLength
                End If

                If BoundaryPlot = False And CType(ctrl, Button).FlatStyle = FlatStyle.Flat And (MyButtonNumber = PlotTypes.Bfield_ABS Or MyButtonNumber = PlotTypes.Vector_Potential Or MyButtonNumber = PlotTypes.Demagnetization Or MyButtonNumber = PlotTypes.Losses Or MyButtonNumber = PlotTypes.Permeability Or MyButtonNumber = PlotTypes.Sources Or MyButtonNumber = PlotTypes.Remanence Or MyButtonNumber = PlotTypes.MagPolarization) Then
                    BoundaryPlot = True

                    Select Case MyButtonNumber
                        Case PlotTypes.Vector_Potential
                            legendtype = LegendTypes.FluxLines
                        Case PlotTypes.Bfield_ABS
                            legendtype = LegendTypes.Bfield
                        Case PlotTypes.Demagnetization
                            legendtype = LegendTypes.H
                        Case PlotTypes.Losses
                            legendtype = LegendTypes.P
                        Case PlotTypes.Permeability
                            legendtype = LegendTypes.Permeability
                        Case PlotTypes.Sources
                            legendtype = LegendTypes.I_Souren
                        Case PlotTypes.Remanence
                            legendtype = LegendTypes.Br
                        Case PlotTypes.MagPolarization
                            legendtype = LegendTypes.J
                    End Select

                    Me.txtMinValue.Text = MainFEMAnalyser.Model.LegendMin(legendtype)
                    ' The two Tags pass state to txtMinMax_KeyDown and msReset: the min box keeps
                    ' the plot number to redraw, the max box keeps the legend index.
                    Me.txtMinValue.Tag = MyButtonNumber
                    Me.txtMaxValue.Text = MainFEMAnalyser.Model.LegendMax(legendtype)
                    Me.txtMaxValue.Tag = legendtype
                    Me.txtNsplits.Text = MainFEMAnalyser.Model.LegendNsplits(legendtype)

                End If

            End If
        Next

        Me.msFluxLines.Visible = FluxPlot
        Me.msMagVector.Visible = MagVector
        Me.msMinValue.Visible = BoundaryPlot
        Me.msMaxValue.Visible = BoundaryPlot
        Me.msReset.Visible = BoundaryPlot
        ' The split-count item stays hidden even though its box is filled above.
        Me.msNsplits.Visible = False

        e.Cancel = False
        ' The menu opens only when flux lines or a layer with a legend are shown. Sources and
        ' Remanence also set BoundaryPlot, so the vector-length item never opens on its own.
        If FluxPlot = False And BoundaryPlot = False Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Both boxes are parsed whichever one received Enter, so editing the minimum also stores the
    ''' shown maximum. The legend is then marked as user-set.
    ''' </summary>
    Private Sub txtMinMax_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMinValue.KeyPress, txtMaxValue.KeyPress
        If e.KeyChar = Chr(Keys.Return) Then
            e.Handled = True

            Dim myvalue As Double = MathNew.FormatString(CType(sender, System.Windows.Forms.ToolStripTextBox).Text)

            ' If the edited text parses to this value, both boxes are restored from the model
            ' before being stored, which leaves the range unchanged.
            If myvalue = -10000000000.0 Then
                Me.txtMinValue.Text = MainFEMAnalyser.Model.LegendMin(CType(Me.txtMaxValue.Tag, Integer))
                Me.txtMaxValue.Text = MainFEMAnalyser.Model.LegendMax(CType(Me.txtMaxValue.Tag, Integer))
            End If

            MainFEMAnalyser.Model.LegendMin(CType(Me.txtMaxValue.Tag, Integer)) = MathNew.FormatString(Me.txtMinValue.Text)
            MainFEMAnalyser.Model.LegendMax(CType(Me.txtMaxValue.Tag, Integer)) = MathNew.FormatString(Me.txtMaxValue.Text)
            MainFEMAnalyser.Model.LegendUser(CType(Me.txtMaxValue.Tag, Integer)) = True
            ' Depends on the Tags written in cmsLegend_Opening; the menu must have opened with a
            ' legend layer before this handler is used.
            MainFEMAnalyser.Model.DrawThisPlot(CType(Me.txtMinValue.Tag, PlotTypes), False)

            If Not museGDI Then
                OurView1.RefreshControl()
            Else
                OurView2.RefreshControl()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets the legend whose index cmsLegend_Opening left in the max box's Tag, then repaints.
    ''' </summary>
    Private Sub msReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msReset.Click
        'Reset the Values
        MainFEMAnalyser.Model.ResetLegend(CType(Me.txtMaxValue.Tag, Integer))
        If Not museGDI Then
            OurView1.RefreshControl()
        Else
            OurView2.RefreshControl()
        End If
    End Sub

    ''' <summary>
    ''' The menu item's Tag selects the slot. The window size and the view's zoom and translation
    ''' are stored with it.
    ''' </summary>
    Private Sub msDefinePlot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msDefineFlux.Click, msDefineB.Click
        Dim id As Integer = CType(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag, Integer)

        MainFEMAnalyser.Model.DefineSavedPlot(id, Me.Height, Me.Width, OurView2.ZoomFactor, OurView2.TransX, OurView2.TransY)
    End Sub

    Private Sub msDeletePlot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msDeleteFlux.Click, msDeleteB.Click
        Dim id As Integer = CType(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag, Integer)

        MainFEMAnalyser.Model.DeleteSavedPlot(id)
    End Sub

    Private Sub msShowPlot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msShowFlux.Click, msShowB.Click
        Dim id As Integer = CType(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag, Integer)
        ShowSavedPlots(id)
    End Sub

    ''' <summary>
    ''' Ignored in OnlyMesh mode, and when the slot is empty. Otherwise all layers are cleared
    ''' first, so only the slot's layers end up shown.
    ''' </summary>
    Public Sub ShowSavedPlots(ByVal plotnumber As Integer)

        'Turn Off Plot Type Only Mesh
        If mFieldPlotType = enumFieldPlotType.OnlyMesh Then Exit Sub

        'Get Saved Plot
        If MainFEMAnalyser.Model.SavedPlots Is Nothing Then Exit Sub
        If MainFEMAnalyser.Model.Item(plotnumber) Is Nothing Then Exit Sub

        'Als Zuerst Clear All
        btnClearAll.PerformClick()

        'Jetzt Show Saved Plot im Model Class ausführen
        MainFEMAnalyser.Model.ShowSavedPlot(plotnumber)

        'Jetzt button-Stych Setzen
        If Not MainFEMAnalyser.Model.Item(plotnumber) Is Nothing AndAlso Not MainFEMAnalyser.Model.Item(plotnumber).PlotActivated Is Nothing Then
            Dim i As Integer
            For i = 0 To MainFEMAnalyser.Model.Item(plotnumber).PlotActivated.Length - 1
                For Each ctrl As System.Windows.Forms.Control In FlowLayoutPanel1.Controls
                    If TypeOf ctrl Is Button Then
                        Dim FieldPlotIndex As Integer = CType((CType(ctrl, Button).Tag), Integer)

                        If FieldPlotIndex = MainFEMAnalyser.Model.Item(plotnumber).PlotActivated(i) Then
                            If CType(ctrl, Button).FlatStyle = FlatStyle.Flat Then
                                Exit For
                            Else
                                ' Button_Click flips the style and also draws the layer. Setting
                                ' Flat afterwards makes the final state certain, and buttons
                                ' already Flat are skipped, so no layer is switched off.
                                Me.Button_Click(CType(ctrl, Button), Nothing)
                                CType(ctrl, Button).FlatStyle = FlatStyle.Flat
                                Exit For
                            End If
                        End If

                    End If
                Next
            Next
        End If

        ' Window size and view transform are restored last, after the layers, so the redraw uses
        ' the stored zoom and offsets.
        Me.Height = MainFEMAnalyser.Model.Item(plotnumber).Height
        Me.Width = MainFEMAnalyser.Model.Item(plotnumber).Width
        OurView2.ZoomFactor = MainFEMAnalyser.Model.Item(plotnumber).ZoomFactor
        OurView2.ZoomFactorOld = MainFEMAnalyser.Model.Item(plotnumber).ZoomFactorOld
        OurView2.TransX = MainFEMAnalyser.Model.Item(plotnumber).TransX
        OurView2.TransY = MainFEMAnalyser.Model.Item(plotnumber).TransY

    End Sub

    ''' <summary>
    ''' Enables Show and Delete only for occupied slots. Slot 1 drives the flux items and slot 2 the
    ''' B items; other slots are looped over but change nothing.
    ''' </summary>
    Private Sub msDefinedPlots_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msDefinedPlots.Click
        Dim ii As Integer
        For ii = 1 To MainFEMAnalyser.Model.SavedPlots.Length - 1
            Dim bvalue As Boolean = True
            If MainFEMAnalyser.Model.Item(ii) Is Nothing Then bvalue = False
            Select Case ii
                Case 1
                    Me.msShowFlux.Enabled = bvalue
                    Me.msDeleteFlux.Enabled = bvalue
                Case 2
                    Me.msShowB.Enabled = bvalue
                    Me.msDeleteB.Enabled = bvalue
            End Select
        Next
    End Sub

    'Code for Pictures
    Private Sub msDefinePicture_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpImage As Image

        If Not museGDI Then
            OurView1.RefreshControl()
        Else
            OurView2.RefreshControl()
        End If

        Copy_Graph_To_Clipboard()
        MainFEMAnalyser.Model.DefineSavedPlot(1, Me.Height, Me.Width, OurView2.ZoomFactor, OurView2.TransX, OurView2.TransY)
        Try
            tmpImage = Clipboard.GetImage
        Catch ex As Exception
            tmpImage = Nothing
        End Try

        If Not tmpImage Is Nothing Then
            RaiseEvent Define_Picture(tmpImage, MainFEMAnalyser.Model.SavedPlots)
        End If
    End Sub

    ''' <summary>
    ''' Load and Save both use slot 2, so saving overwrites what loading shows.
    ''' </summary>
    Private Sub msLoadSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msLoadSettings.Click
        ShowSavedPlots(2)
    End Sub

    Private Sub msSaveSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msSaveSettings.Click

        MainFEMAnalyser.Model.DefineSavedPlot(2, Me.Height, Me.Width, OurView2.ZoomFactor, OurView2.TransX, OurView2.TransY)

        ' Passes the freshly stored slot 2 to listeners so they can keep it.
        RaiseEvent SaveSettings(MainFEMAnalyser.Model.Item(2))

    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim about As New AboutBox
        about.ShowDialog()
    End Sub

    Private Sub mnuFileExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Exports only non-empty data. The text is put on the clipboard first, ignoring clipboard
    ''' errors, and is then offered for saving as a file.
    ''' </summary>
    Private Sub mnuFileExportData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileExportData.Click
        If Not MainFEMAnalyser.Model Is Nothing Then
            Dim strData As String = MainFEMAnalyser.Model.GetData()
            If strData <> "" Then
                Dim result As DialogResult
                Dim filename As String
                Dim sfd As SaveFileDialog

                Try
                    Clipboard.Clear()
                    Clipboard.SetText(strData)
                Catch ex As Exception

                End Try

                sfd = New SaveFileDialog
                sfd.InitialDirectory = MainFEMAnalyser.LastOpenFolder
                sfd.DefaultExt = ".txt"
                sfd.Title = "Export Plot Data"
                sfd.Filter = "Text File(*.txt)|*.txt|All Files (*.*)|*.*"
                filename = ""
                result = sfd.ShowDialog()
                If result = Windows.Forms.DialogResult.OK Then
                    ' The chosen folder is remembered before writing, so it is kept even if the
                    ' write fails.
                    MainFEMAnalyser.LastOpenFolder = Path.GetDirectoryName(sfd.FileName)
                    filename = sfd.FileName
                    Try
                        ' False overwrites an existing file instead of appending to it.
                        My.Computer.FileSystem.WriteAllText(filename, strData, False)
                    Catch ex As Exception
                        MainFEMAnalyser.DisplayText("Error by Saving Data!", False, MessageBoxIcon.Hand)
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts in the last folder used when one is known, and reads the chosen file through the same
    ''' path as a drag and drop.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        Dim result As DialogResult
        Dim ofd As New OpenFileDialog

        If MainFEMAnalyser.LastOpenFolder <> "" Then
            ofd.InitialDirectory = MainFEMAnalyser.LastOpenFolder
        End If
        ofd.Multiselect = False
        ofd.DefaultExt = ".i7"
        ofd.Title = "Load FEMAG Model Data"
        ofd.Filter = "FEMAG Model File (*.i7, *.i7a)|*.i7;*.i7a|All Files (*.*)|*.*"
        result = ofd.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            MainFEMAnalyser.LastOpenFolder = Path.GetDirectoryName(ofd.FileName)
            ReadNewFile(ofd.FileName)
        End If
    End Sub

End Class
