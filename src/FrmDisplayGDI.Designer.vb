<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDisplay
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            ' DISPOSE OF MANAGED RESOURCES
            OnDispose()
            components.Dispose()
        End If

        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required by the Windows Form Designer
    ''' </summary>
    ''' <remarks></remarks>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmDisplay))
        Me.btnLosses = New System.Windows.Forms.Button
        Me.btnDeMag = New System.Windows.Forms.Button
        Me.btnBfield = New System.Windows.Forms.Button
        Me.btnFlux = New System.Windows.Forms.Button
        Me.btnMaterial = New System.Windows.Forms.Button
        Me.btnGeoAreas = New System.Windows.Forms.Button
        Me.btnClearAll = New System.Windows.Forms.Button
        Me.btnVectPot = New System.Windows.Forms.Button
        Me.btnMesh = New System.Windows.Forms.Button
        Me.btnNodeChains = New System.Windows.Forms.Button
        Me.btnGeoPoints = New System.Windows.Forms.Button
        Me.btnGeoLines = New System.Windows.Forms.Button
        Me.btnNodes = New System.Windows.Forms.Button
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileExportData = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem
        Me.msPlot = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowAxisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.msCopyPicture = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.msLoadSettings = New System.Windows.Forms.ToolStripMenuItem
        Me.msSaveSettings = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SearchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.msDefinedPlots = New System.Windows.Forms.ToolStripMenuItem
        Me.msFlux = New System.Windows.Forms.ToolStripMenuItem
        Me.msShowFlux = New System.Windows.Forms.ToolStripMenuItem
        Me.msDefineFlux = New System.Windows.Forms.ToolStripMenuItem
        Me.msDeleteFlux = New System.Windows.Forms.ToolStripMenuItem
        Me.msBfield = New System.Windows.Forms.ToolStripMenuItem
        Me.msShowB = New System.Windows.Forms.ToolStripMenuItem
        Me.msDefineB = New System.Windows.Forms.ToolStripMenuItem
        Me.msDeleteB = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCalculate = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCalculateForce = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.tsStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblMouse = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblMeshElements = New System.Windows.Forms.ToolStripStatusLabel
        Me.cmsLegend = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.msFluxLines = New System.Windows.Forms.ToolStripMenuItem
        Me.mstxtFluxLines = New System.Windows.Forms.ToolStripTextBox
        Me.msMinValue = New System.Windows.Forms.ToolStripMenuItem
        Me.txtMinValue = New System.Windows.Forms.ToolStripTextBox
        Me.msMaxValue = New System.Windows.Forms.ToolStripMenuItem
        Me.txtMaxValue = New System.Windows.Forms.ToolStripTextBox
        Me.msMagVector = New System.Windows.Forms.ToolStripMenuItem
        Me.mstxtMagVector = New System.Windows.Forms.ToolStripTextBox
        Me.msNsplits = New System.Windows.Forms.ToolStripMenuItem
        Me.txtNsplits = New System.Windows.Forms.ToolStripTextBox
        Me.msReset = New System.Windows.Forms.ToolStripMenuItem
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.btnSources = New System.Windows.Forms.Button
        Me.btnPermeability = New System.Windows.Forms.Button
        Me.btnRemenence = New System.Windows.Forms.Button
        Me.btnMagPolarization = New System.Windows.Forms.Button
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.cmsLegend.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnLosses
        '
        Me.btnLosses.Location = New System.Drawing.Point(3, 467)
        Me.btnLosses.Name = "btnLosses"
        Me.btnLosses.Size = New System.Drawing.Size(108, 23)
        Me.btnLosses.TabIndex = 15
        Me.btnLosses.Tag = "12"
        Me.btnLosses.Text = "Losses"
        Me.btnLosses.UseVisualStyleBackColor = True
        '
        'btnDeMag
        '
        Me.btnDeMag.Location = New System.Drawing.Point(3, 351)
        Me.btnDeMag.Name = "btnDeMag"
        Me.btnDeMag.Size = New System.Drawing.Size(108, 23)
        Me.btnDeMag.TabIndex = 12
        Me.btnDeMag.Tag = "11"
        Me.btnDeMag.Text = "Demagnetization"
        Me.btnDeMag.UseVisualStyleBackColor = True
        '
        'btnBfield
        '
        Me.btnBfield.Location = New System.Drawing.Point(3, 322)
        Me.btnBfield.Name = "btnBfield"
        Me.btnBfield.Size = New System.Drawing.Size(108, 23)
        Me.btnBfield.TabIndex = 11
        Me.btnBfield.Tag = "8"
        Me.btnBfield.Text = "BField"
        Me.btnBfield.UseVisualStyleBackColor = True
        '
        'btnFlux
        '
        Me.btnFlux.Location = New System.Drawing.Point(3, 293)
        Me.btnFlux.Name = "btnFlux"
        Me.btnFlux.Size = New System.Drawing.Size(108, 23)
        Me.btnFlux.TabIndex = 10
        Me.btnFlux.Tag = "6"
        Me.btnFlux.Text = "Flux Lines"
        Me.btnFlux.UseVisualStyleBackColor = True
        '
        'btnMaterial
        '
        Me.btnMaterial.Location = New System.Drawing.Point(3, 206)
        Me.btnMaterial.Name = "btnMaterial"
        Me.btnMaterial.Size = New System.Drawing.Size(108, 23)
        Me.btnMaterial.TabIndex = 7
        Me.btnMaterial.Tag = "10"
        Me.btnMaterial.Text = "Material"
        Me.btnMaterial.UseVisualStyleBackColor = True
        '
        'btnGeoAreas
        '
        Me.btnGeoAreas.Location = New System.Drawing.Point(3, 90)
        Me.btnGeoAreas.Name = "btnGeoAreas"
        Me.btnGeoAreas.Size = New System.Drawing.Size(108, 23)
        Me.btnGeoAreas.TabIndex = 3
        Me.btnGeoAreas.Tag = "9"
        Me.btnGeoAreas.Text = "Geo Areas"
        Me.btnGeoAreas.UseVisualStyleBackColor = True
        '
        'btnClearAll
        '
        Me.btnClearAll.Location = New System.Drawing.Point(3, 3)
        Me.btnClearAll.Name = "btnClearAll"
        Me.btnClearAll.Size = New System.Drawing.Size(108, 23)
        Me.btnClearAll.TabIndex = 0
        Me.btnClearAll.Text = "Clear All"
        Me.btnClearAll.UseVisualStyleBackColor = True
        '
        'btnVectPot
        '
        Me.btnVectPot.Location = New System.Drawing.Point(3, 235)
        Me.btnVectPot.Name = "btnVectPot"
        Me.btnVectPot.Size = New System.Drawing.Size(108, 23)
        Me.btnVectPot.TabIndex = 8
        Me.btnVectPot.Tag = "7"
        Me.btnVectPot.Text = "Vector Potential"
        Me.btnVectPot.UseVisualStyleBackColor = True
        '
        'btnMesh
        '
        Me.btnMesh.Location = New System.Drawing.Point(3, 177)
        Me.btnMesh.Name = "btnMesh"
        Me.btnMesh.Size = New System.Drawing.Size(108, 23)
        Me.btnMesh.TabIndex = 6
        Me.btnMesh.Tag = "5"
        Me.btnMesh.Text = "Mesh"
        Me.btnMesh.UseVisualStyleBackColor = True
        '
        'btnNodeChains
        '
        Me.btnNodeChains.Location = New System.Drawing.Point(3, 148)
        Me.btnNodeChains.Name = "btnNodeChains"
        Me.btnNodeChains.Size = New System.Drawing.Size(108, 23)
        Me.btnNodeChains.TabIndex = 5
        Me.btnNodeChains.Tag = "4"
        Me.btnNodeChains.Text = "Node Chains"
        Me.btnNodeChains.UseVisualStyleBackColor = True
        '
        'btnGeoPoints
        '
        Me.btnGeoPoints.Location = New System.Drawing.Point(3, 32)
        Me.btnGeoPoints.Name = "btnGeoPoints"
        Me.btnGeoPoints.Size = New System.Drawing.Size(108, 23)
        Me.btnGeoPoints.TabIndex = 1
        Me.btnGeoPoints.Tag = "1"
        Me.btnGeoPoints.Text = "Geo Points"
        Me.btnGeoPoints.UseVisualStyleBackColor = True
        '
        'btnGeoLines
        '
        Me.btnGeoLines.Location = New System.Drawing.Point(3, 61)
        Me.btnGeoLines.Name = "btnGeoLines"
        Me.btnGeoLines.Size = New System.Drawing.Size(108, 23)
        Me.btnGeoLines.TabIndex = 2
        Me.btnGeoLines.Tag = "2"
        Me.btnGeoLines.Text = "Geo Lines"
        Me.btnGeoLines.UseVisualStyleBackColor = True
        '
        'btnNodes
        '
        Me.btnNodes.Location = New System.Drawing.Point(3, 119)
        Me.btnNodes.Name = "btnNodes"
        Me.btnNodes.Size = New System.Drawing.Size(108, 23)
        Me.btnNodes.TabIndex = 4
        Me.btnNodes.Tag = "3"
        Me.btnNodes.Text = "Nodes"
        Me.btnNodes.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.AllowMerge = False
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.msPlot, Me.HelpToolStripMenuItem, Me.msDefinedPlots, Me.mnuCalculate})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(917, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.toolStripSeparator, Me.SaveToolStripMenuItem, Me.mnuFileExportData, Me.toolStripSeparator4, Me.mnuFileExit})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Image = CType(resources.GetObject("OpenToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.OpenToolStripMenuItem.Text = "&Open"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(171, 6)
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Image = CType(resources.GetObject("SaveToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.SaveToolStripMenuItem.Text = "&Save"
        '
        'mnuFileExportData
        '
        Me.mnuFileExportData.Name = "mnuFileExportData"
        Me.mnuFileExportData.Size = New System.Drawing.Size(174, 22)
        Me.mnuFileExportData.Text = "Export Model Data"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        Me.toolStripSeparator4.Size = New System.Drawing.Size(171, 6)
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Size = New System.Drawing.Size(174, 22)
        Me.mnuFileExit.Text = "E&xit"
        '
        'msPlot
        '
        Me.msPlot.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowAxisToolStripMenuItem, Me.ToolStripSeparator1, Me.msCopyPicture, Me.ToolStripSeparator2, Me.msLoadSettings, Me.msSaveSettings})
        Me.msPlot.Name = "msPlot"
        Me.msPlot.Size = New System.Drawing.Size(56, 20)
        Me.msPlot.Text = "&Options"
        '
        'ShowAxisToolStripMenuItem
        '
        Me.ShowAxisToolStripMenuItem.CheckOnClick = True
        Me.ShowAxisToolStripMenuItem.Name = "ShowAxisToolStripMenuItem"
        Me.ShowAxisToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.ShowAxisToolStripMenuItem.Text = "Show Axis and Center"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(188, 6)
        '
        'msCopyPicture
        '
        Me.msCopyPicture.Name = "msCopyPicture"
        Me.msCopyPicture.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.msCopyPicture.Size = New System.Drawing.Size(191, 22)
        Me.msCopyPicture.Text = "&Copy Picture"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(188, 6)
        '
        'msLoadSettings
        '
        Me.msLoadSettings.Name = "msLoadSettings"
        Me.msLoadSettings.Size = New System.Drawing.Size(191, 22)
        Me.msLoadSettings.Text = "Load Settings"
        '
        'msSaveSettings
        '
        Me.msSaveSettings.Name = "msSaveSettings"
        Me.msSaveSettings.Size = New System.Drawing.Size(191, 22)
        Me.msSaveSettings.Text = "Save Settings"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsToolStripMenuItem, Me.IndexToolStripMenuItem, Me.SearchToolStripMenuItem, Me.toolStripSeparator7, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'ContentsToolStripMenuItem
        '
        Me.ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.ContentsToolStripMenuItem.Text = "&Contents"
        Me.ContentsToolStripMenuItem.Visible = False
        '
        'IndexToolStripMenuItem
        '
        Me.IndexToolStripMenuItem.Name = "IndexToolStripMenuItem"
        Me.IndexToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.IndexToolStripMenuItem.Text = "&Index"
        Me.IndexToolStripMenuItem.Visible = False
        '
        'SearchToolStripMenuItem
        '
        Me.SearchToolStripMenuItem.Name = "SearchToolStripMenuItem"
        Me.SearchToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.SearchToolStripMenuItem.Text = "&Search"
        Me.SearchToolStripMenuItem.Visible = False
        '
        'toolStripSeparator7
        '
        Me.toolStripSeparator7.Name = "toolStripSeparator7"
        Me.toolStripSeparator7.Size = New System.Drawing.Size(126, 6)
        Me.toolStripSeparator7.Visible = False
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.AboutToolStripMenuItem.Text = "&About..."
        '
        'msDefinedPlots
        '
        Me.msDefinedPlots.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msFlux, Me.msBfield})
        Me.msDefinedPlots.Name = "msDefinedPlots"
        Me.msDefinedPlots.Size = New System.Drawing.Size(42, 20)
        Me.msDefinedPlots.Text = "Plots"
        Me.msDefinedPlots.Visible = False
        '
        'msFlux
        '
        Me.msFlux.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msShowFlux, Me.msDefineFlux, Me.msDeleteFlux})
        Me.msFlux.Name = "msFlux"
        Me.msFlux.Size = New System.Drawing.Size(153, 22)
        Me.msFlux.Text = "Flux Lines Plot"
        '
        'msShowFlux
        '
        Me.msShowFlux.Name = "msShowFlux"
        Me.msShowFlux.Size = New System.Drawing.Size(116, 22)
        Me.msShowFlux.Tag = "1"
        Me.msShowFlux.Text = "Show"
        '
        'msDefineFlux
        '
        Me.msDefineFlux.Name = "msDefineFlux"
        Me.msDefineFlux.Size = New System.Drawing.Size(116, 22)
        Me.msDefineFlux.Tag = "1"
        Me.msDefineFlux.Text = "Define"
        '
        'msDeleteFlux
        '
        Me.msDeleteFlux.Name = "msDeleteFlux"
        Me.msDeleteFlux.Size = New System.Drawing.Size(116, 22)
        Me.msDeleteFlux.Tag = "1"
        Me.msDeleteFlux.Text = "Delete"
        '
        'msBfield
        '
        Me.msBfield.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msShowB, Me.msDefineB, Me.msDeleteB})
        Me.msBfield.Name = "msBfield"
        Me.msBfield.Size = New System.Drawing.Size(153, 22)
        Me.msBfield.Text = "B Field Plot"
        '
        'msShowB
        '
        Me.msShowB.Name = "msShowB"
        Me.msShowB.Size = New System.Drawing.Size(116, 22)
        Me.msShowB.Tag = "2"
        Me.msShowB.Text = "Show"
        '
        'msDefineB
        '
        Me.msDefineB.Name = "msDefineB"
        Me.msDefineB.Size = New System.Drawing.Size(116, 22)
        Me.msDefineB.Tag = "2"
        Me.msDefineB.Text = "Define"
        '
        'msDeleteB
        '
        Me.msDeleteB.Name = "msDeleteB"
        Me.msDeleteB.Size = New System.Drawing.Size(116, 22)
        Me.msDeleteB.Tag = "2"
        Me.msDeleteB.Text = "Delete"
        '
        'mnuCalculate
        '
        Me.mnuCalculate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCalculateForce})
        Me.mnuCalculate.Name = "mnuCalculate"
        Me.mnuCalculate.Size = New System.Drawing.Size(63, 20)
        Me.mnuCalculate.Text = "Calculate"
        Me.mnuCalculate.Visible = False
        '
        'mnuCalculateForce
        '
        Me.mnuCalculateForce.Name = "mnuCalculateForce"
        Me.mnuCalculateForce.Size = New System.Drawing.Size(157, 22)
        Me.mnuCalculateForce.Text = "Force in Airgap"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsStatusLabel, Me.lblMouse, Me.lblMeshElements})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 642)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(917, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'tsStatusLabel
        '
        Me.tsStatusLabel.Name = "tsStatusLabel"
        Me.tsStatusLabel.Size = New System.Drawing.Size(0, 17)
        '
        'lblMouse
        '
        Me.lblMouse.Name = "lblMouse"
        Me.lblMouse.Size = New System.Drawing.Size(902, 17)
        Me.lblMouse.Spring = True
        Me.lblMouse.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMeshElements
        '
        Me.lblMeshElements.Name = "lblMeshElements"
        Me.lblMeshElements.Size = New System.Drawing.Size(0, 17)
        '
        'cmsLegend
        '
        Me.cmsLegend.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msFluxLines, Me.msMinValue, Me.msMaxValue, Me.msMagVector, Me.msNsplits, Me.msReset})
        Me.cmsLegend.Name = "cmsLegend"
        Me.cmsLegend.Size = New System.Drawing.Size(224, 136)
        Me.cmsLegend.Text = "Plot Settings"
        '
        'msFluxLines
        '
        Me.msFluxLines.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mstxtFluxLines})
        Me.msFluxLines.Name = "msFluxLines"
        Me.msFluxLines.Size = New System.Drawing.Size(223, 22)
        Me.msFluxLines.Tag = "6"
        Me.msFluxLines.Text = "Number of Flux Lines"
        '
        'mstxtFluxLines
        '
        Me.mstxtFluxLines.Name = "mstxtFluxLines"
        Me.mstxtFluxLines.Size = New System.Drawing.Size(100, 21)
        Me.mstxtFluxLines.ToolTipText = "Press Enter To Apply New Number of Flux Lines to Plot"
        '
        'msMinValue
        '
        Me.msMinValue.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.txtMinValue})
        Me.msMinValue.Name = "msMinValue"
        Me.msMinValue.Size = New System.Drawing.Size(223, 22)
        Me.msMinValue.Text = "Legend Min Value"
        '
        'txtMinValue
        '
        Me.txtMinValue.Name = "txtMinValue"
        Me.txtMinValue.Size = New System.Drawing.Size(100, 21)
        Me.txtMinValue.ToolTipText = "Press Enter To Apply New Legend Minimum Value"
        '
        'msMaxValue
        '
        Me.msMaxValue.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.txtMaxValue})
        Me.msMaxValue.Name = "msMaxValue"
        Me.msMaxValue.Size = New System.Drawing.Size(223, 22)
        Me.msMaxValue.Text = "Legend Max Value"
        '
        'txtMaxValue
        '
        Me.txtMaxValue.Name = "txtMaxValue"
        Me.txtMaxValue.Size = New System.Drawing.Size(100, 21)
        Me.txtMaxValue.ToolTipText = "Press Enter To Apply New Legend Maximum Value"
        '
        'msMagVector
        '
        Me.msMagVector.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mstxtMagVector})
        Me.msMagVector.Name = "msMagVector"
        Me.msMagVector.Size = New System.Drawing.Size(223, 22)
        Me.msMagVector.Text = "Mag. Vector Rel. Length [%]"
        '
        'mstxtMagVector
        '
        Me.mstxtMagVector.Name = "mstxtMagVector"
        Me.mstxtMagVector.Size = New System.Drawing.Size(100, 21)
        Me.mstxtMagVector.ToolTipText = "Press Enter To Apply New Mag. Vector Rel. Length"
        '
        'msNsplits
        '
        Me.msNsplits.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.txtNsplits})
        Me.msNsplits.Name = "msNsplits"
        Me.msNsplits.Size = New System.Drawing.Size(223, 22)
        Me.msNsplits.Text = "Number of Splits"
        '
        'txtNsplits
        '
        Me.txtNsplits.Name = "txtNsplits"
        Me.txtNsplits.Size = New System.Drawing.Size(100, 21)
        '
        'msReset
        '
        Me.msReset.Name = "msReset"
        Me.msReset.Size = New System.Drawing.Size(223, 22)
        Me.msReset.Text = "Reset Legend Value"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 24)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.FlowLayoutPanel1)
        Me.SplitContainer1.Panel1MinSize = 140
        Me.SplitContainer1.Size = New System.Drawing.Size(917, 618)
        Me.SplitContainer1.SplitterDistance = 140
        Me.SplitContainer1.TabIndex = 3
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.btnClearAll)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnGeoPoints)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnGeoLines)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnGeoAreas)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnNodes)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnNodeChains)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnMesh)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnMaterial)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnVectPot)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnSources)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnFlux)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnBfield)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnDeMag)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnPermeability)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnRemenence)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnMagPolarization)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnLosses)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(140, 618)
        Me.FlowLayoutPanel1.TabIndex = 13
        '
        'btnSources
        '
        Me.btnSources.Location = New System.Drawing.Point(3, 264)
        Me.btnSources.Name = "btnSources"
        Me.btnSources.Size = New System.Drawing.Size(108, 23)
        Me.btnSources.TabIndex = 9
        Me.btnSources.Tag = "14"
        Me.btnSources.Text = "Sources"
        Me.btnSources.UseVisualStyleBackColor = True
        '
        'btnPermeability
        '
        Me.btnPermeability.Location = New System.Drawing.Point(3, 380)
        Me.btnPermeability.Name = "btnPermeability"
        Me.btnPermeability.Size = New System.Drawing.Size(108, 23)
        Me.btnPermeability.TabIndex = 13
        Me.btnPermeability.Tag = "13"
        Me.btnPermeability.Text = "Rel. Permeability"
        Me.btnPermeability.UseVisualStyleBackColor = True
        '
        'btnRemenence
        '
        Me.btnRemenence.Location = New System.Drawing.Point(3, 409)
        Me.btnRemenence.Name = "btnRemenence"
        Me.btnRemenence.Size = New System.Drawing.Size(108, 23)
        Me.btnRemenence.TabIndex = 14
        Me.btnRemenence.Tag = "15"
        Me.btnRemenence.Text = "Remanence"
        Me.btnRemenence.UseVisualStyleBackColor = True
        '
        'btnMagPolarization
        '
        Me.btnMagPolarization.Location = New System.Drawing.Point(3, 438)
        Me.btnMagPolarization.Name = "btnMagPolarization"
        Me.btnMagPolarization.Size = New System.Drawing.Size(108, 23)
        Me.btnMagPolarization.TabIndex = 16
        Me.btnMagPolarization.Tag = "16"
        Me.btnMagPolarization.Text = "Mag. Polarization"
        Me.btnMagPolarization.UseVisualStyleBackColor = True
        '
        'FrmDisplay
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(917, 664)
        Me.ContextMenuStrip = Me.cmsLegend
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.DoubleBuffered = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "FrmDisplay"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FEMAG Model Analyzer"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.cmsLegend.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnGeoLines As System.Windows.Forms.Button
    Friend WithEvents btnNodes As System.Windows.Forms.Button
    Friend WithEvents btnGeoPoints As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents btnNodeChains As System.Windows.Forms.Button
    Friend WithEvents msPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnMesh As System.Windows.Forms.Button
    Friend WithEvents btnVectPot As System.Windows.Forms.Button
    Friend WithEvents btnClearAll As System.Windows.Forms.Button
    Friend WithEvents btnMaterial As System.Windows.Forms.Button
    Friend WithEvents btnGeoAreas As System.Windows.Forms.Button
    Friend WithEvents btnFlux As System.Windows.Forms.Button
    Friend WithEvents lblMouse As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents msCopyPicture As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnBfield As System.Windows.Forms.Button
    Friend WithEvents cmsLegend As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents msFluxLines As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mstxtFluxLines As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents msMinValue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msMaxValue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msNsplits As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtMinValue As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents txtMaxValue As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents txtNsplits As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ShowAxisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msDefinedPlots As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFlux As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msBfield As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msShowFlux As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msDefineFlux As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msDeleteFlux As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msShowB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msDefineB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msDeleteB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msReset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msSaveSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnDeMag As System.Windows.Forms.Button
    Friend WithEvents btnLosses As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents msLoadSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblMeshElements As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnPermeability As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnSources As System.Windows.Forms.Button
    Friend WithEvents msMagVector As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mstxtMagVector As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents btnRemenence As System.Windows.Forms.Button
    Friend WithEvents btnMagPolarization As System.Windows.Forms.Button
    Friend WithEvents mnuCalculate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCalculateForce As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileExportData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SearchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
End Class
