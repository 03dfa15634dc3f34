' Holds a loaded finite-element model in indexed ArrayLists (geometry points and lines, mesh nodes
' and elements, node chains, geo areas, subregions and windings) whose items refer to one another
' by list index, with most scans starting at index 1. The Add and AddXToY methods are called while
' the data is read, and they also widen the coordinate bounding box and the per-value-index minima
' and maxima that become the default legend ranges. Calculate_Inductances then derives each
' element's centre, area, potential and radial and tangential field once, until ASCIIFileDone is
' set False. DrawThisPlot keeps a CBPlotSettings per requested plot type in mDrawObjects and
' builds flux lines and magnetization vectors on demand, while the IBDrawObject members hand the
' renderer bounds, legends and coloured items. Saved plots snapshot and restore the legend,
' flux-line and vector settings, and the arc routines sample the field along a circle.
Imports System.Text

''' <summary>
''' Implements IBDrawObject, through which a renderer reads the bounds, centre, legends, plot
''' settings and the items to draw.
''' </summary>
Class CBGlobal
    'Holds name General data from the Data structure, and global data
    Implements IBDrawObject

    Private mFileName As String
    'Min and max values of the X,Y coordinates of the model
    Private mMaxX As Double = -30000              ' to calculate the MinMax of x-axis
    Private mMinX As Double = 30000
    Private mMinY As Double = 30000               'Similar to minX but for Y-axis
    Private mMaxY As Double = -30000              'Similar to MaxX but for Y-axis
    ''' <summary>
    ''' Both arrays are sized 0..10 in New and indexed by LegendTypes values or by the raw indices 3
    ''' and 4 used in Calculate_Inductances; ValuesBoundingBox only widens them, so they hold the
    ''' extremes of every value fed in since construction.
    ''' </summary>
    Private mValueMax As Double()                 'maximum of each plotted value, by value index
    Private mValueMin As Double()                 'minimum of each plotted value, by value index
    ''' <summary>
    ''' mPlotTypes is dimensioned 0..mNplots, so any PlotTypes value passed to DrawThisPlot must lie
    ''' in 0..16 or the store into mPlotTypes throws.
    ''' </summary>
    Private mNplots As Integer = 16           'number of plot options
    '     the maxima an minima of the global data (which can differ from the default settings of mMaxx etc.)
    '     the maxima and minima can be modified by the user
    Private mGeoPoints As ArrayList                'Index on points. the array follows CBPoint structure
    Private mGeoObjects As ArrayList               'index on Lines. the array follows CBLine structure
    Private mMeshNodes As ArrayList                'index on Nodes of the mesh. the array follows CBPoint structure
    ''' <summary>
    ''' AddNodeChain writes chains at caller-given positions and pads gaps with Nothing, so unlike
    ''' the other lists this one can hold Nothing between valid entries; AddNodeChainToGeoArea
    ''' records on each chain the areas on its two sides.
    ''' </summary>
    Private mNodeChains As ArrayList               'index a node chain. the array follows CBLine structure (contains the node pointers and the Object pointers)
    Private mMeshElements As ArrayList            'index on Elements in the mesh. the array follows CBMeshElement Structure
    Private mGeoAreas As ArrayList                 'index on GeoAreas in the model. the array follows CBGeoArea Structure
    Private mSubregions As ArrayList               'index on Subregions in the model. the array follows CBSubregion Structure
    Private mWindings As ArrayList                 'index on Winding in the model. the array follows CBWinding Structure
    Private mVariables As CBVariables
    Private mParameters As CBParameters
    Private mFluxLines As ArrayList                 'Flux lines that can be present in the model
    Private mMagVectorLines As ArrayList         'Magnetization vectors that can be present in the model
    ''' <summary>
    ''' Holds CBPlotSettings objects; DrawThisPlot reuses an existing entry whose type matches, and
    ''' the FluxLinesNumber and MagVectorLength setters remove an entry and let DrawThisPlot append
    ''' a replacement.
    ''' </summary>
    Private mDrawObjects As ArrayList             ' to calculate the drawing objects (Global index, max, min, )
    ''' <summary>
    ''' Set by Calculate_Inductances after its full pass and cleared only by setting ASCIIFileDone
    ''' to False, so repeated plot requests do not recompute the field.
    ''' </summary>
    Private mBFieldCalcDone As Boolean = False    'true if the calculation of Br Bt B for all meshelements is done(will be done only once because of the multiple calls
    Private mASCIIFileDone As Boolean = False     'true if the ASCIIfile has been passed through once(when varloading)
    Private mPlotTypes() As PlotTypes             'stores the different button clicks ( e.g. BField, ...)
    ''' <summary>
    ''' DefineSavedPlot names slots 1 and 2; slot 0 is allocated but not filled by the code in this
    ''' class.
    ''' </summary>
    Private mSavedPlots() As CBSavedPlot         'stores the saved plots
    Private mLegendMax() As Double           'So user is allowed to overwrite default values
    Private mLegendMin() As Double           'So user is allowed to overwrite default values
    ''' <summary>
    ''' While an entry is True, ValuesBoundingBox leaves the matching legend limits alone, so limits
    ''' typed by the user or preset in New survive further data loading.
    ''' </summary>
    Private mLegendUser() As Boolean        'True if the user changes the min or the max
    ''' <summary>
    ''' Number of legend divisions per value index, 10 by default; only stored and handed out
    ''' through LegendNsplits.
    ''' </summary>
    Private mLegendNsplits() As Integer
    Private mFluxLinesNumber As Integer = 20
    ''' <summary>
    ''' Percentage multiplier for magnetization arrows: Draw_MagnetizationVectors multiplies the
    ''' scaled vector by Length / 100 · 1000, so the default 100 gives a factor of 1000.
    ''' </summary>
    Private mMagVectorLength As Double = 100  'The length of the magnetization vectors in % of the original ( rounder)
    Private mLoading As Boolean = False
    ''' <summary>
    ''' When True, Center returns the origin and Diameter the largest absolute coordinate, instead
    ''' of values taken from the bounding-box midpoint.
    ''' </summary>
    Private mCenterFixed As Boolean = False
    Private mRotationAngle As Double            'Rotation angle in Cartesian Coordinates

    Sub New()
        'initialize the main data of the model
        mGeoPoints = New ArrayList
        mGeoObjects = New ArrayList
        mMeshNodes = New ArrayList
        mNodeChains = New ArrayList
        mMeshElements = New ArrayList
        mGeoAreas = New ArrayList
        mSubregions = New ArrayList
        mWindings = New ArrayList
        mVariables = New CBVariables
        mParameters = New CBParameters
        mDrawObjects = New ArrayList
        ' Left as Nothing so DrawThisPlot builds flux lines and magnetization vectors only when
        ' those plots are first requested.
        mFluxLines = Nothing
        mMagVectorLines = Nothing
        ' ReDim with an upper bound gives 17 slots, indices 0 to 16.
        ReDim mPlotTypes(mNplots)
        ' Index 0 of the value ranges is not seeded by the loop and stays 0; indices 1 to 10 start
        ' inverted at 30000 / -30000 so the first real value replaces them.
        ReDim mValueMin(10)
        ReDim mValueMax(10)
        For i = 1 To 10
            mValueMin(i) = 30000
            mValueMax(i) = -30000
        Next
        ReDim mLegendMin(10)
        ReDim mLegendMax(10)
        ReDim mLegendUser(10)
        ReDim mLegendNsplits(10)
        ' Legend limits start inverted as well, with 10 divisions and no user override, so they
        ' follow the data range until the user or a preset changes them.
        For i = 1 To 10
            mLegendMin(i) = 30000
            mLegendMax(i) = -30000
            mLegendNsplits(i) = 10
            mLegendUser(i) = False
        Next

        ' Three slots, 0 to 2, matching the plot indices DefineSavedPlot uses.
        ReDim mSavedPlots(2)
        ' The B-field legend is preset to 0..2 and flagged as user-set, which stops
        ' ValuesBoundingBox from replacing it with the computed B range; calling ResetLegend on
        ' this index clears both.
        mLegendMin(LegendTypes.Bfield) = 0.0   'B Field
        mLegendMax(LegendTypes.Bfield) = 2.0   'B Field
        mLegendUser(LegendTypes.Bfield) = True

        mBFieldCalcDone = False
        mASCIIFileDone = False
        mInfoText = ""
    End Sub

    ''' <summary>
    ''' Only flips ShowPlot off; the CBPlotSettings objects and their object lists stay in
    ''' mDrawObjects, so showing a plot again reuses them without rebuilding.
    ''' </summary>
    Sub Clear_all_Plots()
        'Clear all the plots
        Dim i As Integer
        For i = 0 To mDrawObjects.Count - 1
            CType(mDrawObjects(i), IBPlot).ShowPlot = False
        Next
    End Sub

    ''' <summary>
    ''' Copies the range gathered by ValuesBoundingBox into the legend and clears the user flag, so
    ''' later data updates move the legend again. For example, after B values between 0.1 and 1.7
    ''' have been seen, resetting the B-field index replaces the 0..2 preset with 0.1..1.7.
    ''' </summary>
    Sub ResetLegend(ByVal ValueIndex As Integer)
        If ValueIndex <> LegendTypes.Bfield Or True = True Then
            'redefine the default values of the Legend max and min
            mLegendMax(ValueIndex) = mValueMax(ValueIndex)
            mLegendMin(ValueIndex) = mValueMin(ValueIndex)

        Else
            'Make the default legend for B field 0-2 Tesla
            mLegendMax(ValueIndex) = 2
            mLegendMin(ValueIndex) = 0
        End If
        mLegendUser(ValueIndex) = False
    End Sub

    ''' <summary>
    ''' Returns the TypeOfPlot of every visible plot in mDrawObjects order; an empty list means
    ''' nothing is shown. Each entry must implement IBPlot or the cast throws.
    ''' </summary>
    Function AssignButton() As ArrayList
        'purpose find the menus that have to be checked
        Dim i As Integer
        Dim ListMenuItems As New ArrayList
        For i = 0 To mDrawObjects.Count - 1
            If CType(mDrawObjects(i), IBPlot).ShowPlot Then ListMenuItems.Add(CType(mDrawObjects(i), IBPlot).TypeOfPlot)
        Next
        Return ListMenuItems
    End Function

    ''' <summary>
    ''' Like the six functions after it, scans mDrawObjects and returns True as soon as a visible
    ''' plot of one type is found; VB's And does not short-circuit, so both operands are read for
    ''' every entry. Only the compared PlotTypes value differs between them.
    ''' </summary>
    Function BFieldShowed() As Boolean
        'purpose find the menus that have to be checked
        Dim i As Integer
        For i = 0 To mDrawObjects.Count - 1
            If CType(mDrawObjects(i), IBPlot).ShowPlot And CType(mDrawObjects(i), IBPlot).TypeOfPlot = PlotTypes.Bfield_ABS Then Return True
        Next
        Return False
    End Function

    Function DemagnetizationShowed() As Boolean
        'purpose find the menus that have to be checked
        Dim i As Integer
        For i = 0 To mDrawObjects.Count - 1
            If CType(mDrawObjects(i), IBPlot).ShowPlot And CType(mDrawObjects(i), IBPlot).TypeOfPlot = PlotTypes.Demagnetization Then Return True
        Next
        Return False
    End Function

    Function LossesShowed() As Boolean
        'purpose find the menus that have to be checked
        Dim i As Integer
        For i = 0 To mDrawObjects.Count - 1
            If CType(mDrawObjects(i), IBPlot).ShowPlot And CType(mDrawObjects(i), IBPlot).TypeOfPlot = PlotTypes.Losses Then Return True
        Next
        Return False
    End Function

    Function SourcesShowed() As Boolean
        'purpose find the menus that have to be checked
        Dim i As Integer
        For i = 0 To mDrawObjects.Count - 1
            If CType(mDrawObjects(i), IBPlot).ShowPlot And CType(mDrawObjects(i), IBPlot).TypeOfPlot = PlotTypes.Sources Then Return True
        Next
        Return False
    End Function

    Function PermeabilityShowed() As Boolean
        'purpose find the menus that have to be checked
        Dim i As Integer
        For i = 0 To mDrawObjects.Count - 1
            If CType(mDrawObjects(i), IBPlot).ShowPlot And CType(mDrawObjects(i), IBPlot).TypeOfPlot = PlotTypes.Permeability Then Return True
        Next
        Return False
    End Function

    Function RemanenceShowed() As Boolean
        'purpose find the menus that have to be checked
        Dim i As Integer
        For i = 0 To mDrawObjects.Count - 1
            If CType(mDrawObjects(i), IBPlot).ShowPlot And CType(mDrawObjects(i), IBPlot).TypeOfPlot = PlotTypes.Remanence Then Return True
        Next
        Return False
    End Function

    Function MagPolarizationShowed() As Boolean
        'purpose find the menus that have to be checked
        Dim i As Integer
        For i = 0 To mDrawObjects.Count - 1
            If CType(mDrawObjects(i), IBPlot).ShowPlot And CType(mDrawObjects(i), IBPlot).TypeOfPlot = PlotTypes.MagPolarization Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Captures the current display state into slot Plotindex of mSavedPlots: flux-line count,
    ''' vector length, zoom and translation, the full legend arrays, the size passed in and the list
    ''' of plot types currently shown. ShowSavedPlot later restores the line, vector and legend
    ''' parts.
    ''' </summary>
    Sub DefineSavedPlot(ByVal Plotindex As Integer, ByVal height As Integer, ByVal width As Integer, ByVal ZoomFactor As Integer, ByVal TransX As Single, ByVal TransY As Single)
        Dim i As Integer
        Dim ActivatedPlot As ArrayList
        Dim SavedPlot As New CBSavedPlot

        ' Reads through the properties, whose getters return the backing fields without side
        ' effects; only their setters trigger a redraw.
        SavedPlot.FluxLinesNumber = FluxLinesNumber
        SavedPlot.MagVectorLength = MagVectorLength
        SavedPlot.ZoomFactor = ZoomFactor
        SavedPlot.TransX = TransX
        SavedPlot.TransY = TransY

        ' The snapshot gets its own arrays filled element by element, so later legend edits do not
        ' show up in the saved plot.
        ReDim SavedPlot.LegendMax(mLegendMax.Length - 1)
        ReDim SavedPlot.LegendMin(mLegendMin.Length - 1)
        ReDim SavedPlot.LegendUser(mLegendUser.Length - 1)

        For i = 0 To mLegendMax.Length - 1
            SavedPlot.LegendMax(i) = mLegendMax(i)
            SavedPlot.LegendMin(i) = mLegendMin(i)
            SavedPlot.LegendUser(i) = mLegendUser(i)
        Next

        SavedPlot.Height = height
        SavedPlot.Width = width

        ' Visible plot types are stored as integers in mDrawObjects order.
        ActivatedPlot = New ArrayList
        For i = 0 To mDrawObjects.Count - 1
            If CType(mDrawObjects(i), IBPlot).ShowPlot Then
                ActivatedPlot.Add(CInt(CType(mDrawObjects(i), IBPlot).TypeOfPlot))
            End If
        Next

        ' With no visible plot the bound is -1, which gives a zero-length array and lets CopyTo
        ' copy nothing without error.
        ReDim SavedPlot.PlotActivated(ActivatedPlot.Count - 1)

        ActivatedPlot.CopyTo(SavedPlot.PlotActivated)

        Dim Plotname As String = ""
        ' Only indices 1 and 2 get a name; any other index leaves it empty, and an index above 2
        ' then fails on the array access below unless SavedPlots was replaced by a larger array.
        Select Case Plotindex
            Case 1 : Plotname = "Flux Lines Plot"
            Case 2 : Plotname = "B Field Plot"
        End Select
        SavedPlot.Name = Plotname

        ' The array can be Nothing only after the SavedPlots setter stored Nothing; it is then
        ' recreated with slots 0 to 2.
        If mSavedPlots Is Nothing Then ReDim mSavedPlots(2)

        If mSavedPlots(Plotindex) Is Nothing Then
            mSavedPlots(Plotindex) = New CBSavedPlot
        End If

        mSavedPlots(Plotindex) = SavedPlot
        ActivatedPlot = Nothing : SavedPlot = Nothing
    End Sub

    Sub DeleteSavedPlot(ByVal Plotindex As Integer)
        mSavedPlots(Plotindex) = Nothing
    End Sub
    ''' <summary>
    ''' Restores the flux-line count, vector length and legend limits of a saved plot; zoom,
    ''' translation, size and the activated plot list stay in the snapshot for the caller to read.
    ''' The slot must be filled, otherwise the first line throws.
    ''' </summary>
    Sub ShowSavedPlot(ByVal Plotindex As Integer)
        ' Assigning through the properties rather than the fields runs their setters, which
        ' discard and rebuild the flux-line plot and the first source or remanence plot with the
        ' restored values while keeping their visibility.
        FluxLinesNumber = mSavedPlots(Plotindex).FluxLinesNumber
        MagVectorLength = mSavedPlots(Plotindex).MagVectorLength

        ' A snapshot without legend arrays leaves the current legend untouched.
        If Not mSavedPlots(Plotindex).LegendUser Is Nothing Then
            ' The loop runs over the saved length, so a snapshot longer than the current legend
            ' arrays would index past them; snapshots made by DefineSavedPlot have the same length
            ' as the current arrays.
            For i = 0 To mSavedPlots(Plotindex).LegendUser.Length - 1
                mLegendMax(i) = mSavedPlots(Plotindex).LegendMax(i)
                mLegendMin(i) = mSavedPlots(Plotindex).LegendMin(i)
                mLegendUser(i) = mSavedPlots(Plotindex).LegendUser(i)

                ' Limits that were not user-set in the snapshot are recomputed from the present
                ' data range by ResetLegend, so only user-chosen limits come back verbatim.
                If mSavedPlots(Plotindex).LegendUser(i) = False Then
                    ResetLegend(i)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Replacing the array changes where DefineSavedPlot writes; storing Nothing makes
    ''' DefineSavedPlot recreate three slots on its next call.
    ''' </summary>
    Property SavedPlots() As CBSavedPlot()
        Get
            Return mSavedPlots
        End Get
        Set(ByVal value As CBSavedPlot())
            mSavedPlots = value
        End Set
    End Property

    ''' <summary>
    ''' Indexed access to one saved-plot slot; reading an unfilled slot returns Nothing.
    ''' </summary>
    Property Item(ByVal index As Integer) As CBSavedPlot
        Get
            Return mSavedPlots(index)
        End Get
        Set(ByVal value As CBSavedPlot)
            mSavedPlots(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Builds one arrow per magnetized mesh element, starting at the element centre and pointing
    ''' along its magnetization, all scaled by one common factor. It reads ElementCenter and
    ''' Mag_Sum, so Calculate_Inductances must have run first, which DrawThisPlot ensures before
    ''' calling it.
    ''' </summary>
    Sub Draw_MagnetizationVectors(ByVal Length As Double)

        Dim i As Integer
        Dim ScaleFactor As Single
        Dim MeshElement As CBMeshElement
        Dim MinDist As Double
        Dim MaxMag As Double
        Dim DistanceCtoO As Double
        Dim Mag_Sum As Double
        Dim STCenter As PointF
        Dim EndCenter As PointF
        Dim IMagVector As CBLine

        ' The list is rebuilt on each call; the Nothing at index 0 lets arrow numbers start at 1,
        ' matching the indices DrawThisPlot stores.
        mMagVectorLines = New ArrayList
        mMagVectorLines.Add(Nothing)     'So indexing of the magnetization vectors starts at 1

        ' First pass: find the distance from the origin to the nearest magnetized element centre,
        ' capped below, and the largest Mag_Sum.
        MinDist = Double.MaxValue   'define the maximum
        MaxMag = Double.MinValue

        For i = 1 To mMeshElements.Count - 1
            MeshElement = CType(mMeshElements(i), CBMeshElement)
            If MeshElement.MagX <> 0 OrElse MeshElement.MagY <> 0 Then
                ' Squared distance of the element centre from the origin; the square root is taken
                ' in the comparison below, where the 0 ^ 0.5 term is zero.
                DistanceCtoO = MeshElement.ElementCenter.X * MeshElement.ElementCenter.X + MeshElement.ElementCenter.Y * MeshElement.ElementCenter.Y

                Mag_Sum = MeshElement.Mag_Sum

                If MinDist > System.Math.Abs(DistanceCtoO ^ 0.5 - 0 ^ 0.5) Then
                    MinDist = System.Math.Abs(DistanceCtoO ^ 0.5 - 0 ^ 0.5)
                End If
                ' MinDist never exceeds 10: a nearest centre at distance 25 gives 10, one at
                ' distance 4 gives 4.
                If MinDist > 10 Then MinDist = 10
                ' MaxMag is the largest Mag_Sum over magnetized elements; with no magnetized
                ' element both extremes stay at their start values, but the second pass then adds
                ' no arrow.
                If MaxMag < Mag_Sum Then MaxMag = Mag_Sum

            End If
        Next
        'Compute the ScaleFactor f to be multiplied  with the numerical B and will be substituted to plot 1

        ScaleFactor = CSng(MinDist / MaxMag)

        'Plot each mag vector element between the centroid and ScaleFactor1 * B[i] for every i
        For i = 1 To mMeshElements.Count - 1
            MeshElement = CType(mMeshElements(i), CBMeshElement)
            If MeshElement.MagX <> 0 OrElse MeshElement.MagY <> 0 Then
                STCenter = New PointF(MeshElement.ElementCenter.X, MeshElement.ElementCenter.Y)
                ' With ScaleFactor = MinDist / MaxMag, each component is multiplied by ScaleFactor
                ' · 10 · Length. For example MinDist 10, MaxMag 2 and Length 100 give a multiplier
                ' of 5000, so MagX 0.002 moves the tip 10 units in X.
                EndCenter = New PointF(MeshElement.ElementCenter.X + CSng((ScaleFactor * MeshElement.MagX) * 1000 / 100 * Length), MeshElement.ElementCenter.Y + CSng((ScaleFactor * MeshElement.MagY) * 1000 / 100 * Length))

                IMagVector = New CBLine(STCenter, EndCenter)
                IMagVector.Type = "MagVector"
                mMagVectorLines.Add(IMagVector)
                IMagVector = Nothing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates NLines equally spaced potential levels strictly inside the nodal V_Re range and
    ''' traces each through DefineFluxLines, appending segments to a fresh mFluxLines.
    ''' </summary>
    Sub Draw_FluxLines(ByVal NLines As Integer)

        Dim Dist As Double
        Dim NFluxLines As Integer
        Dim i As Integer
        ' Dividing by NLines + 1 keeps the first and last levels off the extreme values. With a
        ' range -0.01..0.01 and NLines 3, Dist is 0.005 and the levels are -0.005, 0 and 0.005.
        NFluxLines = NLines + 1  'to avoid flux and boundary lines
        ' The range comes from mValueMin / mValueMax at the FluxLines index, which AddMeshNode
        ' fills with every node's V_Re, not from the user-editable legend limits.
        Dist = (mValueMax(LegendTypes.FluxLines) - mValueMin(LegendTypes.FluxLines)) / NFluxLines
        mFluxLines = New ArrayList
        mFluxLines.Add(Nothing)     'So indexing of fluxlines matches with fluxlance index
        Dim VpAll(NLines) As Double
        For i = 1 To NLines
            ' VpAll keeps the levels only locally; each level is traced through the whole mesh
            ' before the next one starts.
            VpAll(i) = mValueMin(LegendTypes.FluxLines) + Dist * i
            DefineFluxLines(VpAll(i))
        Next

    End Sub

    ''' <summary>
    ''' For one potential value, walks every mesh element whose nodal potentials bracket it, finds
    ''' where the level crosses the element's edges by linear interpolation and joins those crossing
    ''' points into line segments appended to mFluxLines.
    ''' </summary>
    Private Sub DefineFluxLines(ByVal VPOfLine As Double)
        'Construct a new line for a give value of the Vector Potential

        Dim i As Integer
        Dim y As Integer
        Dim ELinesCrosse As Boolean
        Dim Qelement As CBMeshElement
        Dim MNOfEl As List(Of Integer)  'Mesh nodes of the element
        Dim MaxV As Double
        Dim MinV As Double
        Dim PointAll() As Double
        Dim XallQP() As Double
        Dim YallQP() As Double
        Dim pointer As Integer
        Dim POnLine As CBPoint
        Dim Xpartial As Double
        Dim Ypartial As Double
        Dim Gamma As Double
        Dim Delta As Double
        Dim IPOnLine As Integer
        Dim PointCoord() As System.Drawing.PointF
        Dim NextIndex As Integer
        Dim CenterPoint As PointF
        Dim Angle() As Double
        Dim FluxLineSegment As CBLine

        For i = 1 To mMeshElements.Count - 1
            Qelement = CType(mMeshElements(i), CBMeshElement)
            MNOfEl = Qelement.MeshNodes
            ' Node data is copied into 1-based arrays sized Count + 1; index 0 is unused.
            ReDim XallQP(MNOfEl.Count), PointAll(MNOfEl.Count), YallQP(MNOfEl.Count)
            ' Local extremes of the nodal potentials, starting inverted so the first node replaces
            ' them.
            MaxV = -30000
            MinV = 30000
            For y = 0 To MNOfEl.Count - 1
                pointer = MNOfEl(y)
                POnLine = CType(mMeshNodes(pointer), CBPoint)
                PointAll(y + 1) = POnLine.V_Re
                XallQP(y + 1) = POnLine.X
                YallQP(y + 1) = POnLine.Y
                If MaxV < PointAll(y + 1) Then MaxV = PointAll(y + 1)
                If MinV > PointAll(y + 1) Then MinV = PointAll(y + 1)
            Next

            'Identify if the Fluxline crosses es the element
            ELinesCrosse = False
            ' Elements whose nodal potentials do not bracket the level are skipped; a level equal
            ' to a node value still counts as crossing.
            If VPOfLine >= MinV And VPOfLine <= MaxV Then ELinesCrosse = True

            'Add the points that build the line
            IPOnLine = 0
            If ELinesCrosse Then
                y = 1
                PointCoord = Nothing
                ' Visits each edge from node y to the next node, the last edge closing back to
                ' node 1, so edges follow the element's node order.
                Do While y <= MNOfEl.Count            ' Go through all nodes of the element 
                    NextIndex = y + 1
                    ' Wraps the index: for a 4-node element, y = 4 pairs with node 1.
                    If NextIndex > MNOfEl.Count Then NextIndex = NextIndex - MNOfEl.Count
                    ' Edges with equal end potentials are skipped, which avoids a division by
                    ' zero; such an edge produces no crossing point even if it lies on the level.
                    If PointAll(NextIndex) <> PointAll(y) Then
                        ' Delta is the fraction along the edge where the level is reached and
                        ' Gamma its complement; rounding to 12 digits lets a level at a node give
                        ' exactly 0 or 1. For end values 0.2 and 0.6 and level 0.3, Delta = 0.25
                        ' and the point is 0.75 · P1 + 0.25 · P2.
                        Delta = Math.Round((VPOfLine - PointAll(y)) / (PointAll(NextIndex) - PointAll(y)), 12)
                        Gamma = Math.Round(1 - Delta, 12)
                        ' Only crossings within the edge, ends included, are kept; a level equal
                        ' to a node value is found on both edges meeting at that node, so the same
                        ' point is stored twice.
                        If Gamma >= 0 And Gamma <= 1 And Delta >= 0 And Delta <= 1 Then
                            IPOnLine = IPOnLine + 1
                            ' The point array grows by one per crossing, keeping the 1-based
                            ' layout.
                            ReDim Preserve PointCoord(IPOnLine)
                            Xpartial = CType(Gamma * XallQP(y) + Delta * XallQP(NextIndex), Single)
                            Ypartial = CType(Gamma * YallQP(y) + Delta * YallQP(NextIndex), Single)
                            'define oAKPoint
                            PointCoord(IPOnLine) = New Drawing.PointF(Xpartial, Ypartial)
                            CenterPoint = New PointF
                        End If
                    End If
                    y = y + 1
                Loop

                ' A segment needs at least two crossing points; a single touch at a corner draws
                ' nothing.
                If IPOnLine >= 2 Then
                    ReDim Angle(IPOnLine)
                    ' Crossing points are ordered by the value CBFunction.AnglePoints returns for
                    ' the element's first node and each point.
                    Dim p As System.Drawing.PointF = New System.Drawing.PointF(XallQP(1), YallQP(1))
                    For y = 1 To IPOnLine
                        Angle(y) = CBFunction.AnglePoints(p, PointCoord(y))
                    Next
                    ' Array.Sort reorders PointCoord with the Angle values as keys, so both arrays
                    ' stay paired.
                    Array.Sort(Angle, PointCoord)

                    'Draw all the connecting lines
                    For y = 1 To PointCoord.Length - 2
                        FluxLineSegment = New CBLine(PointCoord(y), PointCoord(y + 1))
                        FluxLineSegment.Type = "FluxLine"
                        If VPOfLine < 0 Then FluxLineSegment.Color = Color.Black Else FluxLineSegment.Color = Color.Black
                        mFluxLines.Add(FluxLineSegment)
                        FluxLineSegment = Nothing
                    Next
                End If
            End If
            XallQP = Nothing
            YallQP = Nothing
            PointAll = Nothing
            MNOfEl = Nothing
            Qelement = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Appends a geometry point and widens the coordinate bounding box; it does not look for an
    ''' existing point with the same coordinates.
    ''' </summary>
    Function AddGeoPoint(ByVal XCoord As Double, ByVal YCoord As Double) As Integer
        'this function adds a point to the global arraylist of all the points
        Dim Item As New CBPoint(XCoord, YCoord)
        Dim oPNum As Integer

        oPNum = -1
        If oPNum = -1 Then
            mGeoPoints.Add(Item)
            FindBoundingBox(XCoord, YCoord) 'creates the bounding box
        End If

    End Function

    ''' <summary>
    ''' Resolves both endpoints by exact coordinate match and adds a line only if no line already
    ''' joins the two point indices, in either direction. An endpoint not found gives index -1,
    ''' which is stored as is.
    ''' </summary>
    Function AddGeoLine(ByVal XCoord1 As Double, ByVal YCoord1 As Double, ByVal XCoord2 As Double, ByVal YCoord2 As Double) As Integer
        Dim GeoLine As CBLine
        Dim oPNum1 As Integer
        Dim oPNum2 As Integer
        Dim oLNum As Integer
        oPNum1 = FindGeoPointNumber(XCoord1, YCoord1)
        oPNum2 = FindGeoPointNumber(XCoord2, YCoord2)
        ' Because FindGeoLineNumber ignores direction, a line from B to A is treated as a
        ' duplicate of one from A to B.
        oLNum = FindGeoLineNumber(oPNum1, oPNum2)
        If oLNum = -1 Then
            GeoLine = New CBLine(oPNum1, oPNum2)
            mGeoObjects.Add(GeoLine)
        End If
    End Function

    ''' <summary>
    ''' Adds a line between two point indices without any duplicate or range check.
    ''' </summary>
    Function AddGeoLine(ByVal startpoint As Integer, ByVal Endpoint As Integer) As Integer
        Dim GeoLine As CBLine
        Dim oLNum As Integer
        oLNum = -1
        If oLNum = -1 Then   'if the current Geoline start and endpoint has not been used, add to collection
            GeoLine = New CBLine(startpoint, Endpoint)
            mGeoObjects.Add(GeoLine)
        End If
    End Function

    ''' <summary>
    ''' Linear search from index 1 for a point with exactly equal coordinates; floating-point values
    ''' that differ in the last digit do not match. Returns -1 when nothing matches.
    ''' </summary>
    Function FindGeoPointNumber(ByVal XCoord As Double, ByVal YCoord As Double) As Integer
        Dim vPoint As CBPoint
        Dim i As Integer
        Dim quit As Boolean
        FindGeoPointNumber = -1
        quit = True
        i = 1
        For i = 1 To mGeoPoints.Count - 1
            If TypeOf mGeoPoints(i) Is CBPoint Then
                vPoint = CType(mGeoPoints(i), CBPoint)
                ' The first match wins; IndexOf returns the position of that same object, which is
                ' i unless the same object also sits at a lower index.
                If vPoint.X = XCoord And vPoint.Y = YCoord Then
                    FindGeoPointNumber = mGeoPoints.IndexOf(vPoint)
                    Exit For
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Finds a geometry line joining two point indices regardless of direction; returns -1 if none
    ''' and skips entries that are not lines or are Nothing.
    ''' </summary>
    Function FindGeoLineNumber(ByVal startpoint As Integer, ByVal Endpoint As Integer) As Integer
        Dim i As Integer
        Dim vLine As CBLine
        Dim q As Boolean
        FindGeoLineNumber = -1
        i = 1
        q = True
        For i = 1 To mGeoObjects.Count - 1
            If TypeOf mGeoObjects(i) Is CBLine Then
                vLine = CType(mGeoObjects(i), CBLine)
                If Not vLine Is Nothing Then
                    ' VB gives And higher precedence than Or, so this reads (start = s And end =
                    ' e) Or (start = e And end = s).
                    If vLine.StartPoint = startpoint And vLine.EndPoint = Endpoint Or vLine.StartPoint = Endpoint And vLine.EndPoint = startpoint Then
                        FindGeoLineNumber = mGeoObjects.IndexOf(vLine)
                        Exit For
                    End If
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Builds a mesh node with its solution values and appends it; besides widening the coordinate
    ''' box, its real vector potential widens the FluxLines value range, which later spaces the flux
    ''' lines and scales the potential plot.
    ''' </summary>
    Function AddMeshNode(ByVal ElPointer As Integer, ByVal Rad As Double, ByVal Angle As Double, ByVal BoundCond As Integer, ByVal PerNode As Integer, ByVal SVPointer As Integer, ByVal XCoord As Double, ByVal YCoord As Double, ByVal VRe As Double, ByVal VIm As Double) As Integer
        Dim Item As New CBPoint(XCoord, YCoord)

        Item.ElPointer = ElPointer
        Item.Rad = Rad
        Item.Angle = Angle
        Item.BoundCond = BoundCond
        Item.PerNode = PerNode
        Item.SVPointer = SVPointer
        Item.V_Re = VRe
        Item.V_Im = VIm
        Item.Type = "MeshNode"

        mMeshNodes.Add(Item)
        FindBoundingBox(XCoord, YCoord) 'adapts the bounding box if the actual point is out of the bounding box
        ' Every node's V_Re passes through here, so the FluxLines range holds the extremes over
        ' all nodes once loading finishes.
        ValuesBoundingBox(VRe, LegendTypes.FluxLines)
        Item = Nothing
    End Function

    ''' <summary>
    ''' Same exact-coordinate search as FindGeoPointNumber, over mesh nodes; -1 when no node
    ''' matches.
    ''' </summary>
    Function FindMeshNodeNumber(ByVal XCoord As Double, ByVal YCoord As Double) As Integer
        Dim vNode As CBPoint
        Dim i As Integer
        Dim quit As Boolean
        FindMeshNodeNumber = -1
        quit = True
        i = 1
        For i = 1 To mMeshNodes.Count - 1
            If TypeOf mMeshNodes(i) Is CBPoint Then
                vNode = CType(mMeshNodes(i), CBPoint)
                If vNode.X = XCoord And vNode.Y = YCoord Then
                    FindMeshNodeNumber = mMeshNodes.IndexOf(vNode)
                    Exit For
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Records on a mesh node that it belongs to an element. The node is taken out, updated and
    ''' stored back at the same index, and an empty slot gets a new CBPoint without coordinates.
    ''' MeshNode must already be a valid list index, since the Item setter does not append.
    ''' </summary>
    Sub AddMeshElementToMeshNode(ByVal MeshNode As Integer, ByVal MeshElementNumber As Integer)
        Dim NodeTmp As CBPoint

        If mMeshNodes.Item(MeshNode) Is Nothing = False Then
            NodeTmp = CType(mMeshNodes.Item(MeshNode), CBPoint)
            mMeshNodes.Item(MeshNode) = Nothing
        Else
            NodeTmp = New CBPoint
        End If
        NodeTmp.AddMeshElement(MeshElementNumber)
        mMeshNodes.Item(MeshNode) = NodeTmp
        NodeTmp = Nothing
    End Sub

    ''' <summary>
    ''' Stores a node chain at position Index, padding the list with Nothing up to it; negative
    ''' endpoint numbers are stored without their sign. It returns Index unchanged, and with Index 0
    ''' or the default -1 nothing is stored.
    ''' </summary>
    Function AddNodeChain(ByVal startpoint As Integer, ByVal Endpoint As Integer, Optional ByVal Index As Integer = -1) As Integer
        Dim GeoLine As CBLine
        Dim NodeChainNum As Integer

        NodeChainNum = -1
        If NodeChainNum = -1 Or True Then   'if the current Geoline start and endpoint has not been used, add to collection
            ' Math.Abs removes a sign the input may carry on node numbers, so StartPoint and
            ' EndPoint always hold plain node indices.
            GeoLine = New CBLine(Math.Abs(startpoint), Math.Abs(Endpoint))  'new object to avoid Colors and lines
            GeoLine.Type = "NodeChain"
            'Add the geoline to the winding collection
            While mNodeChains.Count <= Index
                mNodeChains.Add(Nothing)
            End While
            ' Position 0 is left as padding; only positive indices receive a chain.
            If Index > 0 Then
                mNodeChains(Index) = GeoLine

            End If
        End If

        Return Index
    End Function

    ''' <summary>
    ''' Direction-independent search over node chains, skipping Nothing gaps; returns -1 if no chain
    ''' joins the two nodes.
    ''' </summary>
    Function FindNodeChainNumber(ByVal startpoint As Integer, ByVal Endpoint As Integer) As Integer
        Dim i As Integer
        Dim vLine As CBLine
        Dim q As Boolean
        FindNodeChainNumber = -1
        i = 1
        q = True
        For i = 1 To mNodeChains.Count - 1
            If TypeOf mNodeChains(i) Is CBLine Then
                vLine = CType(mNodeChains(i), CBLine)
                If Not vLine Is Nothing Then
                    If vLine.StartPoint = startpoint And vLine.EndPoint = Endpoint Or vLine.StartPoint = Endpoint And vLine.EndPoint = startpoint Then
                        FindNodeChainNumber = mNodeChains.IndexOf(vLine)
                        Exit For
                    End If
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Appends a mesh element with its material data; its node list is filled afterwards by
    ''' AddMeshPointToMeshElement.
    ''' </summary>
    Function AddMeshElement(ByVal NodePointerIn As Integer, ByVal ElType As Integer, ByVal GeoAreaIn As Integer, ByVal RelucXIn As Double, ByVal RelucyIn As Double, ByVal MagXIn As Double, ByVal MagYIn As Double) As Integer
        Dim Element As CBMeshElement
        Element = New CBMeshElement

        Element.NodePointer = NodePointerIn
        Element.ElementType = ElType
        Element.GeoAreaNum = GeoAreaIn
        Element.RelucX = RelucXIn
        Element.RelucY = RelucyIn
        Element.MagX = MagXIn
        Element.MagY = MagYIn

        mMeshElements.Add(Element)
        'WE REALLY ARE INTERESTED VALUES ONLY 
        ValuesBoundingBox(Math.Round(1 / RelucXIn, 4), LegendTypes.Permeability)
        Element = Nothing
    End Function

    ''' <summary>
    ''' Appends a node index to an element's node list. The order of these calls sets the element's
    ''' polygon order, which the flux-line tracing, area formula, point-in-element test and field
    ''' formulas all follow.
    ''' </summary>
    Sub AddMeshPointToMeshElement(ByVal MeshElementNumber As Integer, ByVal MeshPointIndex As Integer)
        Dim ElementTmp As CBMeshElement
        If mMeshElements.Item(MeshElementNumber) Is Nothing = False Then
            ElementTmp = CType(mMeshElements.Item(MeshElementNumber), CBMeshElement)
            mMeshElements.Item(MeshElementNumber) = Nothing
        Else
            ElementTmp = New CBMeshElement
        End If
        ' The element's AddMeshNode takes the node index; the element is then stored back at the
        ' same position.
        ElementTmp.AddMeshNode(MeshPointIndex)
        mMeshElements.Item(MeshElementNumber) = ElementTmp
        ElementTmp = Nothing
    End Sub

    ''' <summary>
    ''' Appends a geo area with its material, conductor and velocity data; its Length is the depth
    ''' that divides potential gradients in the field routines, and CurD_Re becomes element current
    ''' density in AddMeshElementToGeoArea.
    ''' </summary>
    Function AddGeoArea(ByVal NodeChainPointer As Integer, ByVal ElementPointer As Integer, ByVal FemagColor As Integer, ByVal MatNumber As Integer, ByVal ConType As Integer, ByVal VelSys As Integer, ByVal Subregion As Integer, ByVal Vel1 As Double, ByVal Vel2 As Double, ByVal Conductivity As Double, ByVal Length As Double, ByVal Curd_Re As Double, ByVal Curd_Im As Double) As Integer
        Dim GeoArea As CBGeoArea
        GeoArea = New CBGeoArea

        GeoArea.NodeChainPointer = NodeChainPointer
        GeoArea.MeshElementPointer = ElementPointer
        GeoArea.FEMAGColor = FemagColor
        GeoArea.MaterialNum = MatNumber
        GeoArea.CondType = ConType
        GeoArea.VelSys = VelSys
        GeoArea.Subregion = Subregion
        GeoArea.Vel_1 = Vel1
        GeoArea.Vel_2 = Vel2
        GeoArea.Conductivity = Conductivity
        GeoArea.Length = Length
        GeoArea.CurD_Re = Curd_Re
        GeoArea.CurD_Im = Curd_Im
        mGeoAreas.Add(GeoArea)

        GeoArea = Nothing
    End Function

    ''' <summary>
    ''' Adds a node chain to an area and marks the chain with that area on one of its two sides. The
    ''' sign of NodeChainIndex is kept in the area's list but removed when indexing mNodeChains.
    ''' </summary>
    Sub AddNodeChainToGeoArea(ByVal GeoAreaNumber As Integer, ByVal NodeChainIndex As Integer)
        Dim GeoAreaTmp As CBGeoArea
        If mGeoAreas.Item(GeoAreaNumber) Is Nothing = False Then
            GeoAreaTmp = CType(mGeoAreas.Item(GeoAreaNumber), CBGeoArea)
            mGeoAreas.Item(GeoAreaNumber) = Nothing
        Else
            GeoAreaTmp = New CBGeoArea
        End If
        ' Same take-out, update and store-back pattern as the other AddXToY methods; GeoAreaNumber
        ' must be an existing list index.
        GeoAreaTmp.AddNodeChain(NodeChainIndex)
        mGeoAreas.Item(GeoAreaNumber) = GeoAreaTmp
        GeoAreaTmp = Nothing
        'Now add the geoarea number into the nodechain
        If Not mNodeChains(System.Math.Abs(NodeChainIndex)) Is Nothing Then
            ' GeoArea1 is taken if it is -1 or already this area, otherwise GeoArea2 under the
            ' same rule; a chain already holding two other areas is left unchanged.
            If CType(mNodeChains(System.Math.Abs(NodeChainIndex)), CBLine).GeoArea1 = -1 Or _
               CType(mNodeChains(System.Math.Abs(NodeChainIndex)), CBLine).GeoArea1 = GeoAreaNumber Then
                CType(mNodeChains(System.Math.Abs(NodeChainIndex)), CBLine).GeoArea1 = GeoAreaNumber
            ElseIf CType(mNodeChains(System.Math.Abs(NodeChainIndex)), CBLine).GeoArea2 = -1 Or _
               CType(mNodeChains(System.Math.Abs(NodeChainIndex)), CBLine).GeoArea2 = GeoAreaNumber Then
                CType(mNodeChains(System.Math.Abs(NodeChainIndex)), CBLine).GeoArea2 = GeoAreaNumber
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds an element to an area and copies the area's real current density onto the element. The
    ''' area should have been created by AddGeoArea first so that CurD_Re is set, and the element
    ''' must already exist in mMeshElements.
    ''' </summary>
    Sub AddMeshElementToGeoArea(ByVal AreaNumber As Integer, ByVal MeshElementIndex As Integer)
        Dim GeoAreaTmp As CBGeoArea
        Dim CurDensity As Double

        If mGeoAreas.Item(AreaNumber) Is Nothing = False Then
            GeoAreaTmp = CType(mGeoAreas.Item(AreaNumber), CBGeoArea)
            mGeoAreas.Item(AreaNumber) = Nothing
        Else
            GeoAreaTmp = New CBGeoArea
        End If
        GeoAreaTmp.AddMeshElement(MeshElementIndex)

        ' Scaled by -1 / 1,000,000: CurD_Re 5,000,000 gives -5.
        CurDensity = -1 * GeoAreaTmp.CurD_Re / 1000000
        CType(mMeshElements(MeshElementIndex), CBMeshElement).CurrentDensity = CurDensity
        ' Feeds the scaled density into the I_Souren range used by the sources plot legend.
        ValuesBoundingBox(CurDensity, LegendTypes.I_Souren)

        mGeoAreas.Item(AreaNumber) = GeoAreaTmp
        GeoAreaTmp = Nothing
    End Sub

    ''' <summary>
    ''' Appends a subregion record; geo areas are attached afterwards by AddGeoAreaToSubRegion.
    ''' </summary>
    Function AddSubregion(ByVal GeoareaPointer As Integer, ByVal FemagType As Integer, ByVal FemagColor As Integer, ByVal Name As String, ByVal Cur_Dir As Integer, ByVal WB_Key As Integer, ByVal Nturns As Integer, ByVal SVPointer As Integer, ByVal Array As Double, ByVal GCur_Re As Double, ByVal GCur_Im As Double, ByVal Volt_Re As Double, ByVal Volt_Im As Double) As Integer
        Dim Subregion As CBSubregion
        Subregion = New CBSubregion

        Subregion.GeoAreaPointer = GeoareaPointer
        Subregion.FemagType = FemagType
        Subregion.FemagColor = FemagColor
        Subregion.Name = Name
        Subregion.Cur_Dir = Cur_Dir
        Subregion.WindingKey = WB_Key
        Subregion.Nturns = Nturns
        Subregion.SVPointer = SVPointer
        Subregion.Array = Array
        Subregion.GCur_Re = GCur_Re
        Subregion.GCur_Im = GCur_Im
        Subregion.Voltage_Re = Volt_Re
        Subregion.Voltage_Im = Volt_Im


        mSubregions.Add(Subregion)
        Subregion = Nothing
    End Function

    ''' <summary>
    ''' Same take-out, update and store-back pattern as the other AddXToY methods; SubRegion must be
    ''' an existing list index.
    ''' </summary>
    Sub AddGeoAreaToSubRegion(ByVal SubRegion As Integer, ByVal GeoAreaIndex As Integer)
        Dim SubregionTMP As CBSubregion
        If mSubregions.Item(SubRegion) Is Nothing = False Then
            SubregionTMP = CType(mSubregions.Item(SubRegion), CBSubregion)
            mSubregions.Item(SubRegion) = Nothing
        Else
            SubregionTMP = New CBSubregion
        End If
        SubregionTMP.AddGeoArea(GeoAreaIndex)
        mSubregions.Item(SubRegion) = SubregionTMP
        SubregionTMP = Nothing
    End Sub

    ''' <summary>
    ''' Appends a winding record; its subregions follow through AddSubRegionToWinding.
    ''' </summary>
    Function AddWinding(ByVal SubregionPointer As Integer, ByVal FemagColor As Integer, ByVal Name As String, ByVal NTurns As Integer, ByVal SubRegion As Integer, ByVal key As Integer, ByVal UnitRes As Double, ByVal GCur_Re As Double, ByVal GCur_Im As Double, ByVal Volt_Re As Double, ByVal Volt_Im As Double, ByVal IMPDZ_Re As Double, ByVal IMPDZ_Im As Double) As Integer
        Dim Winding As CBWinding
        Winding = New CBWinding

        Winding.SubregionPointer = SubregionPointer
        Winding.FemagColor = FemagColor
        Winding.Name = Name
        Winding.Nturns = NTurns
        Winding.Subregion = SubRegion
        Winding.Key = key
        Winding.UnitRes = UnitRes
        Winding.GCur_Re = GCur_Re
        Winding.GCur_Im = GCur_Im
        Winding.Voltage_Re = Volt_Re
        Winding.Voltage_Im = Volt_Im
        Winding.Impdz_Re = IMPDZ_Re
        Winding.Impdz_Im = IMPDZ_Im

        mWindings.Add(Winding)
        Winding = Nothing
    End Function

    ''' <summary>
    ''' Attaches a subregion index to a winding, creating an empty winding if the slot holds
    ''' Nothing.
    ''' </summary>
    Sub AddSubRegionToWinding(ByVal Winding As Integer, ByVal SubregionIndex As Integer)
        Dim WindingTmp As CBWinding
        If mWindings.Item(Winding) Is Nothing = False Then
            WindingTmp = CType(mWindings.Item(Winding), CBWinding)
            mWindings.Item(Winding) = Nothing
        Else
            WindingTmp = New CBWinding
        End If
        WindingTmp.AddSubregion(SubregionIndex)
        mWindings.Item(Winding) = WindingTmp
        WindingTmp = Nothing
    End Sub

    ''' <summary>
    ''' Grow-only: each call can only widen the box, and nothing in this class shrinks it back.
    ''' </summary>
    Private Sub FindBoundingBox(ByVal XIn As Double, ByVal YIn As Double)
        'To find a bounding box around the drawing, im order to select the scale of the drawing
        If mMaxX < XIn Then mMaxX = XIn
        If mMinX > XIn Then mMinX = XIn
        If mMaxY < YIn Then mMaxY = YIn
        If mMinY > YIn Then mMinY = YIn
    End Sub

    ''' <summary>
    ''' Widens the running range for one value index and, while the user has not fixed that legend,
    ''' copies the range into the legend so the colour scale tracks the data. For example, values
    ''' 0.3 then 1.2 on a fresh index leave min 0.3 and max 1.2.
    ''' </summary>
    Private Sub ValuesBoundingBox(ByVal ValueIn As Double, ByVal ValueIndex As Integer)
        If mValueMax(ValueIndex) < ValueIn Then mValueMax(ValueIndex) = ValueIn
        If mValueMin(ValueIndex) > ValueIn Then mValueMin(ValueIndex) = ValueIn

        If ValueIndex <> LegendTypes.Bfield Or True = True Then
            ' A legend flagged as user-set keeps its limits, though the raw range above is still
            ' widened.
            If mLegendUser(ValueIndex) = False Then
                mLegendMax(ValueIndex) = mValueMax(ValueIndex)
                mLegendMin(ValueIndex) = mValueMin(ValueIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the local coordinates of a global point inside one element by Newton iteration on the
    ''' element's shape-function mapping, starting at local (0, 0). Each step sums the mapped point
    ''' minus the target and the Jacobian terms, then solves the 2×2 system by Cramer's rule and
    ''' moves the local point.
    ''' </summary>
    Private Sub CooTransferGlobalToLocal(ByVal elNum As Integer, ByVal XG As Double, ByVal YG As Double, ByRef XL As Double, ByRef YL As Double)
        'Transforming global coordinates (XG,YG) into local ones(XL,YL)
        'starts from the first node of the element with coordinates (Xintial, Yinitial)=(0,0)  and continue
        'local node coordinates point elements (Xpoint, Ypoint) still global; point local transferred (Xpoint,Ypoint)
        Dim Xinitial As Double = 0
        Dim Yinitial As Double = 0
        Dim a11 As Double, a12 As Double, a21 As Double, a22 As Double
        Dim XGJ As Double, YGJ As Double
        Dim det As Double
        Dim XLJ As Double, YLJ As Double
        Dim DeltaL As Double = 1
        Dim j As Integer
        Dim N As Integer = 0
        Dim nodenum As Integer
        Dim NodeOfEl As List(Of Integer)
        Dim Nnods As Integer
        Dim xpoint() As Double
        Dim Ypoint() As Double
        Dim ShapeDerivXi As Double
        Dim ShapeDerivEta As Double
        Dim ShapeValue As Double

        ' Node coordinates are copied into 1-based arrays in the element's node order, the order
        ' in which the shape functions are numbered.
        NodeOfEl = CType(mMeshElements(elNum), CBMeshElement).MeshNodes
        Nnods = NodeOfEl.Count
        ReDim Ypoint(Nnods), xpoint(Nnods)
        For j = 1 To Nnods
            nodenum = NodeOfEl(j - 1)
            xpoint(j) = CType(mMeshNodes(nodenum), CBPoint).X
            Ypoint(j) = CType(mMeshNodes(nodenum), CBPoint).Y
        Next

        ' Stops when the last step moved less than 0.01 in |ΔX| + |ΔY|, after 10 steps, or when
        ' the Jacobian is singular.
        While (DeltaL >= 0.01) And N < 10
            XGJ = -XG
            YGJ = -YG
            a11 = 0
            a12 = 0
            a21 = 0
            a22 = 0
            For j = 1 To Nnods
                ' Only 3- and 4-node elements have shape functions here; for any other count the
                ' values and derivatives stay 0, the determinant is 0 and the result is (0, 0).
                If Nnods = 3 Then
                    ' The last argument selects what CBFunction.Triangle and Square return: as
                    ' used here, 1 for the value that weights node positions and 2 and 3 for the
                    ' derivatives along the two local axes.
                    ShapeValue = CBFunction.Triangle(j, Xinitial, Yinitial, 1)
                    ShapeDerivXi = CBFunction.Triangle(j, Xinitial, Yinitial, 2)
                    ShapeDerivEta = CBFunction.Triangle(j, Xinitial, Yinitial, 3)
                ElseIf Nnods = 4 Then
                    ShapeValue = CBFunction.Square(j, Xinitial, Yinitial, 1)
                    ShapeDerivXi = CBFunction.Square(j, Xinitial, Yinitial, 2)
                    ShapeDerivEta = CBFunction.Square(j, Xinitial, Yinitial, 3)
                End If
                ' XGJ and YGJ start at minus the target, so after the loop they are the residual
                ' between the mapped point and (XG, YG); a11..a22 are the Jacobian terms ∂x/∂ξ,
                ' ∂x/∂η, ∂y/∂ξ, ∂y/∂η.
                XGJ = XGJ + xpoint(j) * ShapeValue
                YGJ = YGJ + Ypoint(j) * ShapeValue
                a11 = a11 + xpoint(j) * ShapeDerivXi
                a12 = a12 + xpoint(j) * ShapeDerivEta
                a21 = a21 + Ypoint(j) * ShapeDerivXi
                a22 = a22 + Ypoint(j) * ShapeDerivEta
            Next
            N = N + 1
            det = a11 * a22 - a12 * a21
            ' A near-zero determinant ends the iteration and returns the current estimate instead
            ' of dividing.
            If Not Math.Abs(det) > 0.0000000000000000001 Then Exit While
            'Solving the system
            XLJ = -(XGJ * a22 - YGJ * a12) / det
            YLJ = -(YGJ * a11 - XGJ * a21) / det
            Xinitial = Xinitial + XLJ
            Yinitial = Yinitial + YLJ
            DeltaL = Math.Abs(XLJ) + Math.Abs(YLJ)
        End While
        ' Results are rounded to 6 decimals before InductanceinPoint2 evaluates the shape
        ' functions at them.
        XL = Math.Round(Xinitial, 6)
        YL = Math.Round(Yinitial, 6)
    End Sub

    ''' <summary>
    ''' Runs once per load: for each element it evaluates the field at every node, computes the
    ''' element area, the potential and field at the centre, the demagnetization and polarization
    ''' values, and widens the value ranges that drive the legends. ElementCenter and the field
    ''' values set here are read by the vector drawing, the arc sampling and GetData.
    ''' </summary>
    Sub Calculate_Inductances()
        'This subroutine calculates Bx and By for every mesh element
        'Use the formula described in Volume 12, page 258
        Dim i As Integer, k As Integer, m As Integer
        Dim sum As Double
        Dim Brad As Double
        Dim Bphi As Double
        Dim cx As Single
        Dim cy As Single
        Dim point1 As Integer
        Dim point2 As Integer
        Dim NodeOfEl As List(Of Integer)
        Dim x As Double
        Dim y As Double
        Dim Bx As Double
        Dim By As Double

        If mBFieldCalcDone = False Then
            For i = 1 To mMeshElements.Count - 1
                NodeOfEl = CType(mMeshElements(i), CBMeshElement).MeshNodes
                ' Each node gets one Bx / By entry per element it belongs to, with BofEl recording
                ' which element gave it, so a node shared by four elements ends up with four
                ' values.
                For k = 0 To NodeOfEl.Count - 1
                    point1 = NodeOfEl(k)
                    x = CType(mMeshNodes(point1), CBPoint).X
                    y = CType(mMeshNodes(point1), CBPoint).Y

                    ' InductanceinPoint2 leaves Bx and By unchanged for a mapping with
                    ' non-positive determinant, in which case the values from the previous node
                    ' are the ones appended.
                    InductanceinPoint2(i, x, y, Bx, By)

                    CType(mMeshNodes(point1), CBPoint).Bx.Add(Bx)
                    CType(mMeshNodes(point1), CBPoint).By.Add(By)
                    CType(mMeshNodes(point1), CBPoint).BofEl.Add(i)
                Next
                ' Now it will set the mesh area of the element
                sum = 0
                ' Shoelace formula over the node polygon, the last node joined to the first; the
                ' absolute value makes the area independent of node rotation. A unit square (0,0),
                ' (1,0), (1,1), (0,1) sums to 2 and gives area 1.
                For k = 0 To NodeOfEl.Count - 1
                    point1 = NodeOfEl(k)
                    x = CType(mMeshNodes(point1), CBPoint).X
                    y = CType(mMeshNodes(point1), CBPoint).Y
                    point2 = k + 1
                    If k = NodeOfEl.Count - 1 Then point2 = 0   'will connect the last one with the first
                    m = NodeOfEl(point2)
                    Dim x1 As Double = CType(mMeshNodes(m), CBPoint).X
                    Dim y1 As Double = CType(mMeshNodes(m), CBPoint).Y
                    sum = sum + x * y1 - x1 * y
                Next
                CType(mMeshElements(i), CBMeshElement).ElementSurfaceArea = Math.Abs(sum / 2)

                'It will identify the magnetic properties for the mesh element
                CType(mMeshElements(i), CBMeshElement).VP = InductanceinElement(i, Brad, Bphi, cx, cy)
                CType(mMeshElements(i), CBMeshElement).ElementCenter = New PointF(cx, cy)
                CType(mMeshElements(i), CBMeshElement).Br = Brad
                CType(mMeshElements(i), CBMeshElement).Bt = Bphi
                ' These two element methods are called only after Br, Bt and the centre have been
                ' stored on the element.
                CType(mMeshElements(i), CBMeshElement).Demagnetization()
                CType(mMeshElements(i), CBMeshElement).MagneticPolarization()

                ValuesBoundingBox(CType(mMeshElements(i), CBMeshElement).B_ABS, LegendTypes.Bfield)
                ' Value indices 3 and 4 receive the radial and tangential field ranges.
                ValuesBoundingBox(Brad, 3)
                ValuesBoundingBox(Bphi, 4)
                ValuesBoundingBox(CType(mMeshElements(i), CBMeshElement).Hc, LegendTypes.H)

                'INTEREST IN MANISFES  MAGNITZATION ONLY 

                If CType(mMeshElements(i), CBMeshElement).Mag_Sum <> 0 Then
                    ValuesBoundingBox(CType(mMeshElements(i), CBMeshElement).Mag_Sum, LegendTypes.Br)
                End If

                ValuesBoundingBox(CType(mMeshElements(i), CBMeshElement).J_ABS, LegendTypes.J)

            Next

            ' The flag stays set until ASCIIFileDone is assigned False.
            mBFieldCalcDone = True
        End If
    End Sub

    ''' <summary>
    ''' Finds the element containing a point by computing a winding number of the point around each
    ''' element's node polygon, from Startindex to the end. The scan does not stop at a hit, so when
    ''' several elements qualify, such as for a point on a shared edge, the highest index is
    ''' returned; -1 means none.
    ''' </summary>
    Function MeshElementSelect(ByVal Xselected As Double, ByVal YSelected As Double, Optional ByVal Startindex As Integer = 1) As Integer
        'Identify the mesh element  where the mouse cursor has been clicked
        Dim dblWinding As Double
        Dim i As Integer
        Dim k As Integer
        Dim j As Integer
        Dim elNum As Integer = -1
        Dim y As Integer

        For i = Startindex To mMeshElements.Count - 1
            dblWinding = 0
            Dim NodeOfEl As List(Of Integer) = CType(mMeshElements(i), CBMeshElement).MeshNodes
            y = NodeOfEl.Count
            ' Holds the polygon with the first node repeated at the end, so edge k runs from YX(k)
            ' to YX(k + 1) for k = 0 .. Count - 1.
            Dim YX(y) As CPoint
            For k = 0 To y
                If k = NodeOfEl.Count Then j = NodeOfEl(0) Else j = NodeOfEl(k)
                Dim x As Double = CType(mMeshNodes(j), CBPoint).X
                Dim D1 As Double = CType(mMeshNodes(j), CBPoint).Y
                YX(k) = New CPoint(x, D1)
            Next

            ' Upward edges crossing the horizontal through the point add 1 when isLeft is
            ' positive, and downward edges subtract 1 when it is negative; the ≤ / > split counts
            ' a vertex lying on that horizontal once.
            For k = 0 To y - 1
                If YX(k).Y <= YSelected Then
                    If YX(k + 1).Y > YSelected Then
                        If MathNew.isLeft(YX(k).X, YX(k).Y, YX(k + 1).X, YX(k + 1).Y, Xselected, YSelected) > 0 Then dblWinding = dblWinding + 1
                    End If
                ElseIf YX(k + 1).Y <= YSelected Then
                    If MathNew.isLeft(YX(k).X, YX(k).Y, YX(k + 1).X, YX(k + 1).Y, Xselected, YSelected) < 0 Then dblWinding = dblWinding - 1
                End If
            Next
            NodeOfEl = Nothing
            YX = Nothing
            ' Only a positive count selects the element; zero or a negative count does not.
            If dblWinding > 0 Then elNum = i
        Next
        MeshElementSelect = elNum
    End Function

    ''' <summary>
    ''' Same winding test restricted to the listed element numbers, returning the element number
    ''' itself; the last qualifying element in list order wins.
    ''' </summary>
    Function MeshElementSelect(ByVal Xselected As Double, ByVal YSelected As Double, ByVal SearchmeshElements As List(Of Integer)) As Integer
        'Identify the mesh element  where the mouse cursor has been clicked
        Dim dblWinding As Double
        Dim i As Integer
        Dim k As Integer
        Dim j As Integer
        Dim elNum As Integer = -1
        Dim y As Integer

        For i = 0 To SearchmeshElements.Count - 1
            dblWinding = 0

            Dim InElement As Integer = SearchmeshElements(i)
            Dim NodeOfEl As List(Of Integer) = CType(mMeshElements(InElement), CBMeshElement).MeshNodes
            y = NodeOfEl.Count
            Dim YX(y) As CPoint
            For k = 0 To y
                If k = NodeOfEl.Count Then j = NodeOfEl(0) Else j = NodeOfEl(k)
                Dim x As Double = CType(mMeshNodes(j), CBPoint).X
                Dim D1 As Double = CType(mMeshNodes(j), CBPoint).Y
                YX(k) = New CPoint(x, D1)
            Next

            For k = 0 To y - 1
                If YX(k).Y <= YSelected Then
                    If YX(k + 1).Y > YSelected Then
                        If MathNew.isLeft(YX(k).X, YX(k).Y, YX(k + 1).X, YX(k + 1).Y, Xselected, YSelected) > 0 Then dblWinding = dblWinding + 1
                    End If
                ElseIf YX(k + 1).Y <= YSelected Then
                    If MathNew.isLeft(YX(k).X, YX(k).Y, YX(k + 1).X, YX(k + 1).Y, Xselected, YSelected) < 0 Then dblWinding = dblWinding - 1
                End If
            Next
            NodeOfEl = Nothing
            YX = Nothing
            If dblWinding > 0 Then elNum = InElement
        Next
        MeshElementSelect = elNum

    End Function
    ''' <summary>
    ''' Like the other MousePick and MeshElement getters below, any number ≤ 0, including the -1
    ''' from MeshElementSelect, returns 0 instead of reading the list, so a click outside the mesh
    ''' shows zeros.
    ''' </summary>
    Function MousePickMeshElementBField(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then
            Return CType(mMeshElements(MeshElement), CBMeshElement).B_ABS
        Else
            Return 0
        End If
    End Function

    Function MousePickMeshElementBField_X(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then
            Return CType(mMeshElements(MeshElement), CBMeshElement).Bx
        Else
            Return 0
        End If
    End Function

    Function MousePickMeshElementBField_Y(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then
            Return CType(mMeshElements(MeshElement), CBMeshElement).By
        Else
            Return 0
        End If
    End Function

    Function MousePickMeshElementBField_R(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then
            Return CType(mMeshElements(MeshElement), CBMeshElement).Br
        Else
            Return 0
        End If
    End Function
    Function MousePickMeshElementBField_T(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then
            Return CType(mMeshElements(MeshElement), CBMeshElement).Bt
        Else
            Return 0
        End If
    End Function

    Function MousePickMeshElementJField(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then Return CType(mMeshElements(MeshElement), CBMeshElement).J_ABS
        Return 0
    End Function

    Function MousePickMeshElementHc(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then Return CType(mMeshElements(MeshElement), CBMeshElement).Hc
        Return 0
    End Function

    ''' <summary>
    ''' Permeability is shown as 1 / RelucX, the same quantity used for the permeability colours and
    ''' range.
    ''' </summary>
    Function MousePickMeshElementMuer(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then Return 1 / CType(mMeshElements(MeshElement), CBMeshElement).RelucX
        Return 0
    End Function

    Function MousePickMeshElementMr(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then Return CType(mMeshElements(MeshElement), CBMeshElement).Mag_Sum
        Return 0
    End Function

    Function MousePickMeshElementMr_X(ByVal MeshElement As Integer) As Double
        ' Magnetization components are rounded to 5 decimals and then multiplied by 1000:
        ' 0.0012345 becomes 0.00123, shown as 1.23.
        If MeshElement > 0 Then Return Math.Round(CType(mMeshElements(MeshElement), CBMeshElement).MagX, 5) * 1000
        Return 0
    End Function
    Function MousePickMeshElementMr_Y(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then Return Math.Round(CType(mMeshElements(MeshElement), CBMeshElement).MagY, 5) * 1000
        Return 0
    End Function

    Function MousePickMeshElementMr_R(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then Return Math.Round(CType(mMeshElements(MeshElement), CBMeshElement).MagR, 5) * 1000
        Return 0
    End Function

    Function MousePickMeshElementMr_T(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then Return Math.Round(CType(mMeshElements(MeshElement), CBMeshElement).MagT, 5) * 1000
        Return 0
    End Function

    Function MousePickMeshElementPout(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then Return CType(mMeshElements(MeshElement), CBMeshElement).Pout
        Return 0
    End Function

    ''' <summary>
    ''' These getters without the MousePick prefix return the same stored values as their MousePick
    ''' counterparts.
    ''' </summary>
    Function MeshElementBField_R(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then Return CType(mMeshElements(MeshElement), CBMeshElement).Br
        Return 0
    End Function

    Function MeshElementBField_T(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then Return CType(mMeshElements(MeshElement), CBMeshElement).Bt
        Return 0
    End Function
    Function MeshElementCurrentDensity(ByVal MeshElement As Integer) As Double
        If MeshElement > 0 Then Return CType(mMeshElements(MeshElement), CBMeshElement).CurrentDensity
        Return 0
    End Function
    ''' <summary>
    ''' Fits the nodal potentials of one element with a plane and returns its value at the node
    ''' average, also giving the radial and tangential field there. A triangle is fitted directly; a
    ''' quadrilateral is split into triangles (1, 2, 3) and (3, 4, 1) whose slopes and constants are
    ''' averaged. Slopes are divided by the area's Length, and the field is rotated by the angle
    ''' CBFunction.CartToPolar returns for the centre.
    ''' </summary>
    Private Function InductanceinElement(ByVal elNum As Integer, ByRef Brad As Double, ByRef Bphi As Double, ByRef Cx As Single, ByRef Cy As Single) As Double
        'this routine will find the elements between the nodes by the accepted element
        Dim A As Double     'coefficients of the potential A + B*x + C*y in the element
        Dim B As Double
        Dim C As Double
        Dim D As Double     'derivative used for the field components
        Dim Dx As Double    'derivative used for the field components
        Dim E As Double
        Dim F As Double
        Dim CosE As Double
        Dim SinE As Double
        Dim GeoAreaIndex As Integer
        Dim nodenum As Integer
        Dim depth As Double
        Dim NodeOfEl As List(Of Integer) = CType(mMeshElements(elNum), CBMeshElement).MeshNodes
        Dim Nn2 As Integer = NodeOfEl.Count
        Dim xt As Double
        Dim Yt As Double
        Dim x As Double()
        Dim Y As Double()
        Dim Val As Double()
        ' 1-based arrays of node coordinates and real potentials in node order; index 0 is unused.
        ReDim Y(Nn2), x(Nn2), Val(Nn2)
        For Ic = 1 To Nn2
            nodenum = NodeOfEl(Ic - 1)
            x(Ic) = CType(mMeshNodes(nodenum), CBPoint).X
            Y(Ic) = CType(mMeshNodes(nodenum), CBPoint).Y
            Val(Ic) = CType(mMeshNodes(nodenum), CBPoint).V_Re
        Next
        ' Element depth comes from its geo area; the sign of GeoAreaNum is dropped for indexing.
        GeoAreaIndex = Math.Abs(CType(mMeshElements(elNum), CBMeshElement).GeoAreaNum)
        depth = CType(mGeoAreas(GeoAreaIndex), CBGeoArea).Length
        D = 0 : Dx = 0 : SinE = 0 : CosE = 1 : xt = 0 : Yt = 0
        'finds the center of the element 
        For Ic = 1 To Nn2
            xt = xt + x(Ic)
            Yt = Yt + Y(Ic)
        Next
        ' The centre is the plain average of the node coordinates, which for a quadrilateral is
        ' not in general its area centroid.
        xt = xt / Nn2 : Yt = Yt / Nn2
        ' CosE and SinE are cos(E) and sin(E) of the value returned in E. They form the rotation
        ' applied to the field below.
        CBFunction.CartToPolar(xt, Yt, F, E)
        CosE = Math.Cos(E)
        SinE = Math.Sin(E)
        If Nn2 = 3 Then
            'triangular element
            Dim y21 As Double = MathNew.CDouble(Y(3) - Y(1))
            Dim y3 As Double = MathNew.CDouble(Y(2) - Y(1))
            Dim x23 As Double = MathNew.CDouble(x(1) - x(3))
            Dim x3 As Double = MathNew.CDouble(x(2) - x(1))
            Dim F1 As Double = MathNew.CDouble(Val(2) - Val(1))
            Dim F2 As Double = MathNew.CDouble(Val(3) - Val(1))
            ' dEL is Length times twice the signed triangle area, so the slopes below are the
            ' potential gradient divided by Length.
            Dim dEL As Double = MathNew.CDouble(depth * (y21 * x3 + y3 * x23))
            ' C is ∂V/∂y and B is ∂V/∂x, both over Length. For nodes (0,0), (1,0), (0,1) with
            ' potentials 0, 0.002, 0 and Length 1, dEL = 1, B = 0.002 and C = 0, so D = 0 and Dx =
            ' -0.002.
            C = MathNew.CDouble((x23 * F1 + x3 * F2) / dEL)
            B = -1 * MathNew.CDouble((-y21 * F1 + y3 * F2) / dEL)
            ' A makes the plane pass through node 1 with the scaled slopes.
            A = Val(1) - C * Y(1) - B * x(1)
            D = MathNew.CDouble(C)
            Dx = MathNew.CDouble(B * -1)
        Else
            '\ QUADRATIC ELEMENTS(I=2); cuadrilateral (K=4)
            '* LOCAL NODES (1,2,3,4) FROM THE NODE (1) TO THE NEXT COUNTERCLOCKWISE
            '* VALUES AT THE NODE 1,2,3,4
            'The first part is calcculating based on the Bx=-dA/dy
            '  By= dA/dx

            Dim F43 As Double = 0
            ' First triangle uses nodes 1, 2, 3 with node 1 as reference, exactly as in the
            ' triangular case.
            Dim y21 As Double = MathNew.CDouble(Y(3) - Y(1))
            Dim y3 As Double = MathNew.CDouble(Y(2) - Y(1))
            Dim x23 As Double = MathNew.CDouble(x(1) - x(3))
            Dim x3 As Double = MathNew.CDouble(x(2) - x(1))
            Dim F1 As Double = MathNew.CDouble(Val(2) - Val(1))
            Dim F2 As Double = MathNew.CDouble(Val(3) - Val(1))
            Dim dEL As Double = MathNew.CDouble(depth * (y21 * x3 + y3 * x23))
            Dim Dy1 As Double = MathNew.CDouble((x23 * F1 + x3 * F2) / dEL)
            Dim dx1 As Double = -1 * MathNew.CDouble((-y21 * F1 + y3 * F2) / dEL)
            Dim c1 As Double = Val(1) - Dy1 * Y(1) - dx1 * x(1)

            'This calculation will use the constant at the node 3
            Dim y41 As Double = MathNew.CDouble(Y(1) - Y(3))
            ' Second triangle runs 3 → 4 → 1 and uses node 3 as its reference.
            Dim y43 As Double = MathNew.CDouble(Y(4) - Y(3))
            Dim x14 As Double = MathNew.CDouble(x(3) - x(1))
            Dim x43 As Double = MathNew.CDouble(x(4) - x(3))
            F2 = MathNew.CDouble(Val(4) - Val(3))
            F43 = MathNew.CDouble(Val(1) - Val(3))
            ' Again Length times twice the signed area, here of triangle (3, 4, 1).
            dEL = MathNew.CDouble(depth * (y41 * x43 + y43 * x14))
            Dim Dy4 As Double = MathNew.CDouble((x14 * F2 + x43 * F43) / dEL)
            Dim dx4 As Double = -1 * MathNew.CDouble((y43 * F43 - y41 * F2) / dEL)
            Dim c4 As Double = Val(3) - Dy4 * Y(3) - dx4 * x(3)

            'Getting the mean value since that value will be consistent with the element adjancent to this one
            D = MathNew.CDouble((Dy4 + Dy1) / 2)
            ' D and Dx, like A, B and C, are the means of the two triangles' values.
            Dx = MathNew.CDouble(-1 * (dx4 + dx1) / 2)
            A = (c1 + c4) / 2
            'The B value from the derivative is the mean since that B will be consistent with the elemnt adjancent to the effective one
            B = (dx1 + dx4) / 2
            C = (Dy1 + Dy4) / 2
        End If
        ' A degenerate element gives 0 / 0; NaN components are replaced by 0 together with their
        ' coefficient.
        If Double.IsNaN(D) Then
            D = 0
            C = 0
        End If
        If Double.IsNaN(Dx) Then
            Dx = 0
            B = 0
        End If
        ' Rotation of (D, Dx) by the angle E, scaled by 1000; in the triangle example above with E
        ' = 0, Brad = 0 and Bphi = -2.
        Brad = MathNew.CDouble(D * CosE + Dx * SinE) * 1000                 'converting to Teslas
        Bphi = MathNew.CDouble(-D * SinE + Dx * CosE) * 1000                   'converting to teslas
        Cx = CType(xt, Single)
        Cy = CType(Yt, Single)
        'keep the Coeeficients of the element to enhance the drawing of Vp
        CType(mMeshElements(elNum), CBMeshElement).VpCoef = New Double(2) {}
        ' The plane coefficients are stored on the element as A, B, C for later evaluation of the
        ' potential.
        CType(mMeshElements(elNum), CBMeshElement).VpCoef(0) = A
        CType(mMeshElements(elNum), CBMeshElement).VpCoef(1) = B
        CType(mMeshElements(elNum), CBMeshElement).VpCoef(2) = C
        ' Value of the fitted plane at the node average, stored by Calculate_Inductances as the
        ' element's VP.
        Return A + B * xt + C * Yt
    End Function

    ''' <summary>
    ''' Samples the field on a circle of the given radius. It first collects every element with
    ''' nodes both inside or on and outside the circle, the angular range of their centres and their
    ''' shortest squared edge; then it places Npoints evenly spaced samples across that angular
    ''' range, locates each sample's element and stores its field turned by
    ''' MathNew.CartesiantoPolar. The StartAngle and EndAngle passed in are replaced by values from
    ''' that range.
    ''' </summary>
    Sub BfieldAtArc(ByVal Radius As Double, ByVal StartAngle As Double, ByVal EndAngle As Double, ByRef Angles As Double(), ByRef Br As Double(), ByRef Bt As Double(), Optional ByVal Npoints As Integer = 0)
        'To compute the magnetic field on a circle defined by radius, startangle, endangle
        'from startangle to EndAngle ( positive counterclockwise)
        Dim MStep As Double
        Dim i As Integer
        Dim j As Integer
        Dim MeshElement As Integer

        Dim CPointList As New List(Of Integer)
        Dim CoordList As List(Of CPoint) = New List(Of CPoint)
        Dim NodesOfMesh As List(Of Integer)
        Dim maxdistPasses As Boolean
        Dim minDistPasses As Boolean
        Dim minsidedistance As Double = Double.MaxValue
        Dim minAngle As Double = Double.MaxValue
        Dim maxAngle As Double = Double.MinValue
        Dim nodeJ As CBPoint
        Dim offset As Double
        Dim en As CBMeshElement
        For i = 1 To mMeshElements.Count - 1
            maxdistPasses = False
            minDistPasses = False
            en = CType(mMeshElements(i), CBMeshElement)
            NodesOfMesh = en.MeshNodes
            For j = 0 To NodesOfMesh.Count - 1
                Dim nodenum As Integer = NodesOfMesh(j)
                nodeJ = CType(mMeshNodes(nodenum), CBPoint)
                offset = nodeJ.X * nodeJ.X + nodeJ.Y * nodeJ.Y
                ' Squared distances are compared, so no square root is needed.
                If offset > (Radius * Radius) Then
                    maxdistPasses = True 'One node outside the Radius
                End If
                If offset <= (Radius * Radius) Then
                    minDistPasses = True
                End If
            Next
            'Check that for this mesh it will be inside the circle 
            If maxdistPasses = True Then

                ' Only elements with at least one node strictly outside and one inside or on the
                ' circle become candidates.
                If minDistPasses = True Then
                    CPointList.Add(i)
                    Dim cp As CPoint
                    ' The candidate's centre goes through MathNew.CartesiantoPolar about the
                    ' origin, and MathNew.angleD of the result gives the angle used for the range.
                    cp = MathNew.CartesiantoPolar(0, 0, New CPoint(en.ElementCenter.X, en.ElementCenter.Y))
                    CoordList.Add(cp)

                    Dim locangle As Double = MathNew.angleD(0, 0, cp.X, cp.Y)
                    ' Brings the angle into 0..360 before updating the range.
                    While locangle < 0
                        locangle = locangle + 360
                    End While
                    While locangle > 360
                        locangle = locangle - 360
                    End While

                    If minAngle > locangle Then
                        minAngle = locangle
                    End If
                    If maxAngle < locangle Then
                        maxAngle = locangle
                    End If
                    'findmindistance of a line
                    For j = 0 To NodesOfMesh.Count - 1
                        Dim FirstIndex As Integer = j
                        Dim nextIndex As Integer = j + 1
                        If j = NodesOfMesh.Count - 1 Then nextIndex = 0
                        Dim startnum As Integer = NodesOfMesh(FirstIndex)
                        Dim endnum As Integer = NodesOfMesh(nextIndex)

                        Dim startNode As CBPoint = CType(mMeshNodes(startnum), CBPoint)
                        Dim endNode As CBPoint = CType(mMeshNodes(endnum), CBPoint)
                        ' Squared edge length; only whether the smallest is zero is used below.
                        Dim sdist As Double = (startNode.X - endNode.X) ^ 2 + (startNode.Y - endNode.Y) ^ 2
                        If sdist < minsidedistance Then
                            minsidedistance = sdist
                        End If
                    Next

                End If
            End If
        Next

        'Assign  the step
        If Npoints = 0 Then
            ' Npoints 0, or a zero-length edge among candidates, gives the default 450 samples;
            ' any other request is replaced by the number of candidate elements.
            Npoints = 450 'default
        ElseIf minsidedistance = 0 Then
            Npoints = 450
        Else
            Npoints = CPointList.Count

        End If

        ' MStep spreads Npoints samples so the first lands on minAngle and the last on maxAngle.
        ' For centres between 1° and 89° and 40 samples, MStep ≈ 2.2564, StartAngle ≈ -0.1282 and
        ' Angles(1) = StartAngle + MStep / 2 ≈ 1.
        MStep = (maxAngle - minAngle) / (Npoints - 1)
        StartAngle = Math.Round(minAngle - MStep / 2, 5)
        EndAngle = Math.Round(maxAngle + MStep / 2, 5)

        Dim x As Double()
        Dim Y As Double()

        'Now start drawing lines and draw the angle
        ReDim x(Npoints), Y(Npoints), Angles(Npoints), Br(Npoints), Bt(Npoints)
        Dim PolarPoint As CPoint

        ' Output arrays are 1-based with index 0 unused; a sample that lies in no element keeps
        ' field 0.
        For i = 1 To Npoints
            Angles(i) = StartAngle + MStep * (i - 1) + MStep / 2
            x(i) = Radius * CSng(Math.Cos(Angles(i) / 180 * Math.PI))
            Y(i) = Radius * CSng(Math.Sin(Angles(i) / 180 * Math.PI))
            ' The candidate list is searched first, and the whole mesh from element 1 only when no
            ' candidate contains the sample.
            MeshElement = MeshElementSelect(x(i), Y(i), CPointList)  'Find the mesh element
            If MeshElement = -1 Then
                MeshElement = MeshElementSelect(x(i), Y(i), 1)
            End If
            If MeshElement <> -1 Then
                Dim xL As Double
                Dim YL As Double
                InductanceinPoint2(MeshElement, x(i), Y(i), xL, YL)
                ' The field from InductanceinPoint2 at the sample goes through
                ' MathNew.CartesiantoPolar with the sample coordinates; the X and Y of the result
                ' are stored as Br and Bt.
                PolarPoint = MathNew.CartesiantoPolar(CType(x(i), Single), CType(Y(i), Single), New CPoint(xL, YL))
                Br(i) = PolarPoint.X
                Bt(i) = PolarPoint.Y
            End If
        Next

    End Sub

    ''' <summary>
    ''' Computes the field at a point by fitting the nodal potentials exactly: V = a + bx + cy for a
    ''' triangle, plus a dxy term for a 4-node element, solving the node equations with
    ''' MathNew.Gaussian_Elimination_Method_Iteration. Bx is ∂V/∂y and By is -∂V/∂x, each divided by
    ''' the area Length and multiplied by 1000.
    ''' </summary>
    Private Sub InductanceinPoint1(ByVal elNum As Integer, ByVal XG As Double, ByVal YG As Double, ByRef Bx As Double, ByRef By As Double)
        'Transforming global coordinates (XG,YG) into local ones (XL,YL)
        'starts from the first node of the element with coordinates (Xintial, Yinitial)=(0,0)  and continue
        'local node coordinates point elements (Xpoint, Ypoint) still global; point local transferred (Xpoint,Ypoint)
        Dim depth As Double
        Dim j As Integer
        Dim Nn2 As Integer
        Dim nodenum As Integer
        Dim GeoAreaIndex As Integer
        Dim x As Double() = Nothing
        Dim Y As Double() = Nothing
        Dim Vp As Double = 0
        Dim Val As Double()
        Dim NodeOfEl As List(Of Integer)
        Dim VE As Double = 0           'Value of the Potential in every node
        Dim VE2 As Double = 0
        Dim VE3 As Double = 0

        NodeOfEl = CType(mMeshElements(elNum), CBMeshElement).MeshNodes
        Nn2 = NodeOfEl.Count
        ReDim Y(Nn2), x(Nn2), Val(Nn2)
        'This part should be done until all the diagonal elements are nonzero
        For j = 1 To Nn2
            nodenum = NodeOfEl(j - 1)
            x(j) = CType(mMeshNodes(nodenum), CBPoint).X
            Y(j) = CType(mMeshNodes(nodenum), CBPoint).Y
            Val(j) = CType(mMeshNodes(nodenum), CBPoint).V_Re
        Next

        GeoAreaIndex = Math.Abs(CType(mMeshElements(elNum), CBMeshElement).GeoAreaNum)
        depth = CType(mGeoAreas(GeoAreaIndex), CBGeoArea).Length

        'we need to use at least two equations to do independent calculation of the constant and
        If Nn2 = 4 Then
            ' Rows are 1-based: row j holds 1, x, y and x·y for node j, so v_local(1..4) become
            ' the bilinear coefficients.
            Dim B_Local(4, 4) As Double
            Dim v_local(4) As Double
            For j = 1 To Nn2
                B_Local(j, 1) = 1
                B_Local(j, 2) = x(j)
                B_Local(j, 3) = Y(j)
                B_Local(j, 4) = x(j) * Y(j)
            Next
            Dim ipermen As Integer = 0
            ' Solves B_Local · v_local = Val, with the nodal potentials as right-hand side.
            MathNew.Gaussian_Elimination_Method_Iteration(B_Local, Val, v_local, ipermen)

            Vp = v_local(1) + v_local(2) * XG + v_local(3) * YG + v_local(4) * XG * YG
            'Find the derivatives 
            Bx = (v_local(3) + v_local(4) * XG) / depth * 1000
            By = -1 * (v_local(2) + v_local(4) * YG) / depth * 1000
        Else
            'triangular elements
            Dim B_Local(3, 3) As Double
            Dim v_local(3) As Double
            For j = 1 To Nn2
                B_Local(j, 1) = 1
                B_Local(j, 2) = x(j)
                B_Local(j, 3) = Y(j)
            Next
            Dim ipermen As Integer = 0
            MathNew.Gaussian_Elimination_Method_Iteration(B_Local, Val, v_local, ipermen)
            VE = Val(1) - v_local(1) - v_local(2) * XG - v_local(3) * YG
            VE2 = Val(2) - v_local(1) - v_local(2) * XG - v_local(3) * YG
            VE3 = Val(3) - v_local(1) - v_local(2) * XG - v_local(3) * YG
            ' A linear triangle has a constant gradient, so the triangle field does not depend on
            ' (XG, YG).
            Bx = v_local(3) / depth * 1000
            By = -1 * v_local(2) / depth * 1000
        End If

        ' A singular node system can give NaN, which is reported as zero field.
        If Double.IsNaN(Bx) Then Bx = 0
        If Double.IsNaN(By) Then By = 0
    End Sub
    ''' <summary>
    ''' Computes the field at a global point through the element's shape functions: maps the point
    ''' to local coordinates, forms the Jacobian there, turns the local potential gradient into
    ''' ∂V/∂x and ∂V/∂y with its inverse, and returns Bx = ∂V/∂y and By = -∂V/∂x, each divided by
    ''' the area Length and multiplied by 1000.
    ''' </summary>
    Private Sub InductanceinPoint2(ByVal elNum As Integer, ByVal XG As Double, ByVal YG As Double, ByRef Bx As Double, ByRef By As Double)
        'Transforming global coordinates (XG,YG) into local ones (XL,YL)
        'starts from the first node of the element with coordinates (Xintial, Yinitial)=(0,0)  and continue
        'local node coordinates point elements (Xpoint, Ypoint) still global; point local transferred (Xpoint,Ypoint)
        Dim D0 As Double
        Dim B(2, 2) As Double
        Dim j As Integer
        Dim k As Integer
        Dim nodenum As Integer
        Dim DepthLocal As Integer
        Dim depth As Double
        Dim X1 As Double = 0
        Dim Y1 As Double = 0
        Dim SumE As Double = 0
        Dim NodeOfEl As List(Of Integer)
        Dim Nn2 As Integer
        Dim x As Double()
        Dim Y As Double()
        Dim Val As Double()
        Dim ShapeDerivXi As Double()
        Dim XL As Double = 0
        Dim YL As Double = 0
        Dim ShapeDerivEta As Double()
        Dim dphix As Double = 0
        Dim dphiy As Double = 0
        Dim dphiz As Double = 0
        Dim ShapeValue As Double()

        NodeOfEl = CType(mMeshElements(elNum), CBMeshElement).MeshNodes
        Nn2 = NodeOfEl.Count
        ReDim x(Nn2), Y(Nn2), ShapeValue(Nn2), ShapeDerivXi(Nn2), ShapeDerivEta(Nn2), Val(Nn2)
        ' The local coordinates from the Newton iteration fix where the shape functions and their
        ' derivatives are evaluated.
        CooTransferGlobalToLocal(elNum, XG, YG, XL, YL)

        If Nn2 = 3 Then
            DepthLocal = 10
        End If

        ' Nodes are read in the element's node order, which must match the numbering the shape
        ' functions expect.
        For j = 1 To Nn2
            nodenum = NodeOfEl(j - 1)
            x(j) = CType(mMeshNodes(nodenum), CBPoint).X
            Y(j) = CType(mMeshNodes(nodenum), CBPoint).Y
            Val(j) = CType(mMeshNodes(nodenum), CBPoint).V_Re

            If Nn2 = 3 Then
                ShapeValue(j) = CBFunction.Triangle(j, XL, YL, 1)
                ShapeDerivXi(j) = CBFunction.Triangle(j, XL, YL, 2)
                ShapeDerivEta(j) = CBFunction.Triangle(j, XL, YL, 3)
            ElseIf Nn2 = 4 Then
                ShapeValue(j) = CBFunction.Square(j, XL, YL, 1)
                ShapeDerivXi(j) = CBFunction.Square(j, XL, YL, 2)
                ShapeDerivEta(j) = CBFunction.Square(j, XL, YL, 3)
            End If
        Next
        ' B holds ∂x/∂ξ, ∂y/∂ξ in row 1 and ∂x/∂η, ∂y/∂η in row 2, so the local gradient equals B
        ' times the global one.
        For j = 1 To Nn2
            B(1, 1) = B(1, 1) + (x(j) * ShapeDerivXi(j))
            B(2, 1) = B(2, 1) + (x(j) * ShapeDerivEta(j))
            B(1, 2) = B(1, 2) + (Y(j) * ShapeDerivXi(j))
            B(2, 2) = B(2, 2) + (Y(j) * ShapeDerivEta(j))
            SumE = SumE + (x(j) * ShapeValue(j))
        Next

        ' dphix and dphiy are ∂V/∂ξ and ∂V/∂η at the local point.
        For j = 1 To Nn2
            dphix = dphix + (Val(j) * ShapeDerivXi(j)) : dphiy = dphiy + (Val(j) * ShapeDerivEta(j)) : dphiz = dphiz + (Val(j) * ShapeValue(j))
        Next
        D0 = (B(1, 1) * B(2, 2)) - (B(1, 2) * B(2, 1))
        ' A zero or negative determinant returns at once, leaving Bx and By as the caller passed
        ' them.
        If D0 <= 0 Then Exit Sub
        Dim c(2, 2) As Double
        ' c is the inverse of B, so X1 = ∂V/∂x and Y1 = ∂V/∂y; when B is the identity, X1 and Y1
        ' equal dphix and dphiy.
        c(1, 1) = B(2, 2) / D0 : c(1, 2) = -B(1, 2) / D0 : c(2, 1) = -B(2, 1) / D0 : c(2, 2) = B(1, 1) / D0
        X1 = (dphix * c(1, 1)) + (dphiy * c(1, 2))
        Y1 = (dphix * c(2, 1)) + (dphiy * c(2, 2))
        'tentative fix
        k = Math.Abs(CType(mMeshElements(elNum), CBMeshElement).GeoAreaNum)
        ' The absolute value of the element's geo area number indexes mGeoAreas. A Length of zero
        ' makes Bx and By infinite or NaN, and only NaN is replaced by zero below.
        depth = CType(mGeoAreas(k), CBGeoArea).Length
        ' Bx = ∂V/∂y and By = -∂V/∂x, the same sign convention as InductanceinElement.
        Bx = (Y1 / depth) * 1000
        By = (-1 * X1 / depth) * 1000
        If Double.IsNaN(Bx) Then Bx = 0
        If Double.IsNaN(By) Then By = 0
    End Sub

    ''' <summary>
    ''' The collection properties that follow hand out and replace the lists themselves; changes
    ''' made through them bypass the bounding-box and value-range updates done by the Add methods.
    ''' </summary>
    Property GeoPoints() As ArrayList
        'Gives access to the index var containing geometry data from the Datastructure of FEMAG
        Get
            GeoPoints = mGeoPoints
        End Get
        Set(ByVal value As ArrayList)
            mGeoPoints = value
        End Set
    End Property

    Property GeoObjects() As ArrayList
        'Gives access to the index var containing geometry data from the Datastructure of FEMAG
        Get
            GeoObjects = mGeoObjects
        End Get
        Set(ByVal value As ArrayList)
            mGeoObjects = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the node list leaves mBFieldCalcDone as it is, so the field is not recomputed for
    ''' the new nodes until ASCIIFileDone is set False.
    ''' </summary>
    Property MeshNodes() As ArrayList
        'Gives access to the index var containing mesh data from the Datastructure of FEMAG
        Get
            MeshNodes = mMeshNodes
        End Get
        Set(ByVal value As ArrayList)
            mMeshNodes = value
        End Set
    End Property

    Property NodeChains() As ArrayList
        'Gives access to the index var containing mesh data from the Datastructure of FEMAG
        Get
            NodeChains = mNodeChains
        End Get
        Set(ByVal value As ArrayList)
            mNodeChains = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the element list likewise leaves the field flag set; set ASCIIFileDone to False to
    ''' force Calculate_Inductances to run on the new elements.
    ''' </summary>
    Property MeshElements() As ArrayList
        'Gives access to the index var containing mesh data from the Datastructure of FEMAG
        Get
            MeshElements = mMeshElements
        End Get
        Set(ByVal value As ArrayList)
            mMeshElements = value
        End Set
    End Property

    Property SubRegions() As ArrayList
        'Gives access to the index var containing mesh data from the Datastructure of FEMAG
        Get
            SubRegions = mSubregions
        End Get
        Set(ByVal value As ArrayList)
            mSubregions = value
        End Set
    End Property

    Property Windings() As ArrayList
        'Gives access to the index var containing mesh data from the Datastructure of FEMAG
        Get
            Windings = mWindings
        End Get
        Set(ByVal value As ArrayList)
            mWindings = value
        End Set
    End Property

    Property Variables() As CBVariables
        'Gives access to the index var containing definitions used in femag
        Get
            Variables = mVariables
        End Get
        Set(ByVal value As CBVariables)
            mVariables = value
        End Set
    End Property

    Property Parameters() As CBParameters
        'Gives access to the index var containing the parameters exported by femag
        Get
            Parameters = mParameters
        End Get
        Set(ByVal value As CBParameters)
            mParameters = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the number discards the traced lines and replaces the flux-line plot entry. The old
    ''' entry's visibility is remembered, the entry removed, and DrawThisPlot rebuilds it with the
    ''' new count, toggling it on only when it was shown; the new entry goes to the end of
    ''' mDrawObjects.
    ''' </summary>
    Property FluxLinesNumber() As Integer
        Get
            Return mFluxLinesNumber
        End Get
        Set(ByVal value As Integer)
            mFluxLinesNumber = value
            ' Clearing the lines makes DrawThisPlot retrace them with mFluxLinesNumber.
            mFluxLines = Nothing
            'Redraw the plot
            Dim i As Integer
            Dim FoundIndex As Integer
            FoundIndex = -1
            Dim ShowPlot As Boolean
            Dim TypeOfPlot As PlotTypes

            For i = 0 To mDrawObjects.Count - 1
                TypeOfPlot = CType(mDrawObjects(i), CBPlotSettings).TypeOfPlot
                If TypeOfPlot = PlotTypes.Flux_Lines Then
                    FoundIndex = i : Exit For
                End If
            Next
            ShowPlot = False
            ' Without an existing flux-line entry ShowPlot stays False, so a new entry is still
            ' created but not toggled.
            If Not FoundIndex = -1 Then
                ShowPlot = CType(mDrawObjects(FoundIndex), IBPlot).ShowPlot
                mDrawObjects.RemoveAt(FoundIndex)
            End If
            DrawThisPlot(PlotTypes.Flux_Lines, ShowPlot)
        End Set
    End Property

    ''' <summary>
    ''' Setting the length discards the arrows and rebuilds only the first Sources or Remanence plot
    ''' found, keeping its visibility; a later matching entry is left with its old settings.
    ''' </summary>
    Property MagVectorLength() As Double
        Get
            Return mMagVectorLength
        End Get
        Set(ByVal value As Double)
            mMagVectorLength = value
            mMagVectorLines = Nothing

            'Redraw the plot
            Dim i As Integer
            Dim FoundIndex As Integer
            FoundIndex = -1

            Dim ShowPlot As Boolean
            Dim TypeOfPlot As PlotTypes = Nothing

            ' When neither plot exists, TypeOfPlot ends as the type of the last entry scanned,
            ' which matches neither test below, so nothing is redrawn.
            For i = 0 To mDrawObjects.Count - 1
                TypeOfPlot = CType(mDrawObjects(i), CBPlotSettings).TypeOfPlot
                If TypeOfPlot = PlotTypes.Sources Or TypeOfPlot = PlotTypes.Remanence Then
                    FoundIndex = i : Exit For
                End If
            Next

            ShowPlot = False
            If Not FoundIndex = -1 Then     'Will only go into this only if has found it before that is different from Flux lines plot
                ShowPlot = CType(mDrawObjects(FoundIndex), IBPlot).ShowPlot
                mDrawObjects.RemoveAt(FoundIndex)
            End If
            ' The type remembered from the scan decides which plot is rebuilt.
            If TypeOfPlot = PlotTypes.Sources Then
                DrawThisPlot(PlotTypes.Sources, ShowPlot)
            ElseIf TypeOfPlot = PlotTypes.Remanence Then
                DrawThisPlot(PlotTypes.Remanence, ShowPlot)
            End If
        End Set
    End Property

    Property Filename() As String
        Get
            Filename = mFileName
        End Get
        Set(ByVal value As String)
            mFileName = value
        End Set
    End Property
    ''' <summary>
    ''' Marks whether a full data file has been read; GetData returns text only while this is True.
    ''' </summary>
    Property ASCIIFileDone() As Boolean
        Get
            Return mASCIIFileDone
        End Get
        Set(ByVal value As Boolean)
            mASCIIFileDone = value
            If value = False Then
                'If data done to read to ASCII file, then calculation of BField should not take place
                mBFieldCalcDone = False
            End If
        End Set
    End Property
    ''' <summary>
    ''' Loading flag for callers; this class only stores it.
    ''' </summary>
    Property Loading() As Boolean
        Get
            Return mLoading
        End Get
        Set(ByVal value As Boolean)
            mLoading = value
        End Set
    End Property

    Property GeoAreas() As ArrayList
        'Gives access to the index var containing mesh data from the Datastructure of FEMAG
        Get
            Return mGeoAreas
        End Get
        Set(ByVal value As ArrayList)
            mGeoAreas = value
        End Set
    End Property

    ''' <summary>
    ''' The four bound properties return the grow-only box built by FindBoundingBox from geometry
    ''' points and mesh nodes.
    ''' </summary>
    ReadOnly Property MinX() As Double Implements IBDrawObject.MinX
        'Gives access to the Minimum X value of the coordinates in the global dat structure used by FEMAG
        Get
            Return mMinX
        End Get
    End Property

    ReadOnly Property MaxX() As Double Implements IBDrawObject.MaxX
        'Gives access to the maximum X values  of the coordinates in the global dat structure used by FEMAG
        Get
            Return mMaxX
        End Get
    End Property

    ReadOnly Property MinY() As Double Implements IBDrawObject.MinY
        'Gives access to the Minimum Y value of the coordinates in the global dat structure used by FEMAG
        Get
            Return mMinY
        End Get
    End Property

    ReadOnly Property MaxY() As Double Implements IBDrawObject.MaxY
        'Gives access to the maximum Y values  of the coordinates in the global dat structure used by FEMAG
        Get
            Return mMaxY
        End Get
    End Property

    ''' <summary>
    ''' Extremes accumulated by ValuesBoundingBox, independent of the user-editable legend limits.
    ''' </summary>
    ReadOnly Property ValueMin(ByVal ValueIndex As Integer) As Double
        'purpose  Gives access to the minimum magnitudes of the plot
        Get
            ValueMin = mValueMin(ValueIndex)
        End Get
    End Property

    ReadOnly Property ValueMax(ByVal ValueIndex As Integer) As Double Implements IBDrawObject.ValueMax
        'purpose  Gives access to the maximum magnitudes of the plot
        Get
            ValueMax = mValueMax(ValueIndex)
        End Get
    End Property

    ''' <summary>
    ''' Setting LegendMin or LegendMax does not set LegendUser; a caller that wants the limits kept
    ''' during later loading has to set that flag as well.
    ''' </summary>
    Property LegendMin(ByVal ValueIndex As Integer) As Double Implements IBDrawObject.LegendMin
        Get
            Return mLegendMin(ValueIndex)
        End Get
        Set(ByVal Value As Double)
            mLegendMin(ValueIndex) = Value
        End Set
    End Property
    Property LegendMax(ByVal ValueIndex As Integer) As Double Implements IBDrawObject.LegendMax
        Get
            Return mLegendMax(ValueIndex)
        End Get
        Set(ByVal Value As Double)
            mLegendMax(ValueIndex) = Value
        End Set
    End Property
    ''' <summary>
    ''' True stops ValuesBoundingBox from overwriting the legend limits; ResetLegend sets it back to
    ''' False.
    ''' </summary>
    Property LegendUser(ByVal ValueIndex As Integer) As Boolean
        Get
            Return mLegendUser(ValueIndex)
        End Get
        Set(ByVal value As Boolean)
            mLegendUser(ValueIndex) = value
        End Set

    End Property
    Property LegendNsplits(ByVal ValueIndex As Integer) As Integer Implements IBDrawObject.LegendNsplits
        Get
            Return mLegendNsplits(ValueIndex)
        End Get
        Set(ByVal value As Integer)
            mLegendNsplits(ValueIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' Midpoint of the bounding box: X from -50 to 150 gives a centre X of 50.
    ''' </summary>
    ReadOnly Property Center() As Drawing.PointF Implements IBDrawObject.Center
        'Purpose  Gives access to a special part of the whole global draw object index  ( X,Y)
        Get
            If CenterFixed = True Then
                Return New PointF(0, 0)
            End If
            Return New PointF((MinX + MaxX) / 2, (MinY + MaxY) / 2)
        End Get
    End Property

    ''' <summary>
    ''' Returns the largest distance from Center to the box edge along either axis, or the largest
    ''' absolute coordinate when the centre is fixed. For X -50..150 and Y -20..60 the centre is
    ''' (50, 20), giving 100 in X and 40 in Y, so 100; with CenterFixed it is 150.
    ''' </summary>
    ReadOnly Property Diameter() As Single Implements IBDrawObject.Diameter
        'purpose return the maximum diameter in x or y direction of the whole draw object
        Get

            Dim DiameterX As Single
            Dim DiameterY As Single
            ' Computed on every call but returned only in the fixed-centre case.
            Dim MaxDiameter As Double = Math.Max(Math.Abs(MaxX), Math.Max(Math.Abs(MinX), Math.Max(Math.Abs(MinY), Math.Abs(MaxY))))  'to return always a positive number

            If CenterFixed = True Then
                Return Math.Abs(MaxDiameter)
            End If

            If Math.Abs(MaxX - Center.X) > Math.Abs(Center.X - MinX) Then DiameterX = Math.Abs(MaxX - Center.X) Else DiameterX = Math.Abs(Center.X - MinX)
            If Math.Abs(MaxY - Center.Y) > Math.Abs(Center.Y - MinY) Then DiameterY = Math.Abs(MaxY - Center.Y) Else DiameterY = Math.Abs(Center.Y - MinY)

            If DiameterX > DiameterY Then
                Return DiameterX
            Else
                Return DiameterY
            End If
        End Get
    End Property

    ''' <summary>
    ''' Exposes the live list, so a caller changing it changes what this class toggles, rebuilds and
    ''' saves.
    ''' </summary>
    ReadOnly Property DrawObjects() As ArrayList Implements IBDrawObject.DrawObjects
        'Purpose Gives access to the whole global draw object index with EVERYTHING
        Get
            Return mDrawObjects
        End Get
    End Property

    ''' <summary>
    ''' Each slot holds the PlotTypes value at its own index once DrawThisPlot has run for that
    ''' type, and 0 otherwise.
    ''' </summary>
    ReadOnly Property Plot() As PlotTypes() Implements IBDrawObject.Plot
        'Gives access to the global plot array to know what kind of plot has been chosen by the user
        Get
            Plot = mPlotTypes
        End Get
    End Property

    ''' <summary>
    ''' Ensures a CBPlotSettings exists for PlotType, building it on first request, then records the
    ''' type in mPlotTypes and, when ButtonClick is True, toggles its visibility. A new entry holds
    ''' parallel lists of object indices and the type string of each, which ObjectToDraw later uses
    ''' to fetch and colour the object. Plots that colour elements by field values run
    ''' Calculate_Inductances first.
    ''' </summary>
    Sub DrawThisPlot(ByVal PlotType As PlotTypes, ByVal ButtonClick As Boolean)
        Dim NewPlot As Boolean
        Dim i As Integer, Index As Integer
        Dim TypeOfPlot As PlotTypes
        Dim PlotSettingsTmp As CBPlotSettings
        Dim Plotobjects As ArrayList
        Dim PlotObjectTypes As ArrayList
        Dim NodeChainline As CBLine
        Dim StartPointO As Integer
        Dim EndpointO As Integer

        ' Reuses the first entry whose TypeOfPlot matches; Index then points at it.
        NewPlot = True
        For i = 0 To mDrawObjects.Count - 1
            TypeOfPlot = CType(mDrawObjects(i), CBPlotSettings).TypeOfPlot
            If TypeOfPlot = PlotType Then
                NewPlot = False
                Index = i
                Exit For
            End If
        Next

        If NewPlot = True Then
            PlotSettingsTmp = New CBPlotSettings
            Plotobjects = New ArrayList
            PlotObjectTypes = New ArrayList

            ' A PlotType without a Case here still gets an empty settings entry added.
            Select Case PlotType
                Case PlotTypes.Geo_Points
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Smooth
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Points
                    ' Object indices start at 1, the same convention as the list scans elsewhere.
                    For i = 1 To mGeoPoints.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mGeoPoints(i), IBObjectType).Type)
                    Next
                    PlotSettingsTmp.ShowLegend = False

                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    ' ValueIndex 0 makes ObjectToDraw colour mesh elements grey; non-zero values
                    ' pick the legend range and the element value for ThermalColors.
                    PlotSettingsTmp.ValueIndex = 0
                    PlotSettingsTmp.priority = 1
                Case PlotTypes.Nodes
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Smooth
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Points
                    For i = 1 To mMeshNodes.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mMeshNodes(i), IBObjectType).Type)
                    Next
                    PlotSettingsTmp.ShowLegend = False
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = 0
                    PlotSettingsTmp.priority = 1
                Case PlotTypes.Geo_Lines
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Smooth
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Lines
                    For i = 1 To mGeoObjects.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mGeoObjects(i), IBObjectType).Type)
                    Next
                    PlotSettingsTmp.ShowLegend = False
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = 0
                    PlotSettingsTmp.priority = 2

                Case PlotTypes.NodeChains
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Smooth
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Lines
                    For i = 1 To mNodeChains.Count - 1
                        ' Each chain contributes three entries: its own index typed NodeChain and
                        ' its two end node numbers typed Meshnode, so the nodes are drawn with the
                        ' chain. Nothing gaps are skipped.
                        NodeChainline = CType(mNodeChains(i), CBLine)
                        If Not NodeChainline Is Nothing Then
                            Plotobjects.Add(i)
                            PlotObjectTypes.Add(NodeChainline.Type)
                            StartPointO = NodeChainline.StartPoint
                            Plotobjects.Add(StartPointO)
                            PlotObjectTypes.Add("Meshnode")
                            EndpointO = NodeChainline.EndPoint
                            Plotobjects.Add(EndpointO)
                            PlotObjectTypes.Add("Meshnode")
                        End If
                    Next
                    PlotSettingsTmp.ShowLegend = False
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = 0
                    PlotSettingsTmp.priority = 3

                Case PlotTypes.Mesh
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Flat
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Lines
                    For i = 1 To mMeshElements.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mMeshElements(i), IBObjectType).Type)
                    Next
                    PlotSettingsTmp.ShowLegend = False
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = 0
                    PlotSettingsTmp.priority = 4

                Case PlotTypes.Geo_Areas
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Flat
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Fill
                    For i = 1 To mGeoAreas.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mGeoAreas(i), IBObjectType).Type)
                    Next
                    PlotSettingsTmp.ShowLegend = False
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = 0
                    PlotSettingsTmp.priority = 499

                Case PlotTypes.Material
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Flat
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Fill
                    For i = 1 To mSubregions.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mSubregions(i), IBObjectType).Type)
                    Next
                    PlotSettingsTmp.ShowLegend = False
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = 0
                    PlotSettingsTmp.priority = 500


                Case PlotTypes.Vector_Potential
                    ' Field plots compute the element values first, because ObjectToDraw colours
                    ' elements from VP, B_ABS and the other derived values.
                    Calculate_Inductances()
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Smooth
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Fill
                    'Build meshetnodes index with the mesh element and the number of the element or nodechain , and check for the values including min and max
                    For i = 1 To mMeshElements.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mMeshElements(i), IBObjectType).Type)
                    Next
                    PlotSettingsTmp.ShowLegend = True
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    ' The potential plot shares the FluxLines value index, so its colours use the
                    ' range AddMeshNode fills from V_Re.
                    PlotSettingsTmp.ValueIndex = LegendTypes.FluxLines
                    PlotSettingsTmp.priority = 400
                Case PlotTypes.Bfield_ABS
                    Calculate_Inductances()
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Flat
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Fill
                    'Build meshetnodes index with the mesh element and the number of the element or nodechain , and check for the values including min and max
                    For i = 1 To mMeshElements.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mMeshElements(i), IBObjectType).Type)
                    Next
                    ' Node chain indices follow the element indices in the same list; the parallel
                    ' type strings keep them apart.
                    For i = 1 To mNodeChains.Count - 1
                        Dim nodelink As CBLine = CType(mNodeChains(i), CBLine)
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(nodelink.Type)
                    Next
                    PlotSettingsTmp.ShowLegend = True
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = LegendTypes.Bfield
                    PlotSettingsTmp.priority = 400

                Case PlotTypes.Demagnetization
                    Calculate_Inductances()
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Flat
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Fill
                    'Build meshetnodes index with the mesh element and the number of the element or nodechain , and check for the values including min and max
                    For i = 1 To mMeshElements.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mMeshElements(i), IBObjectType).Type)
                    Next
                    For i = 1 To mNodeChains.Count - 1
                        Dim nodelink As CBLine = CType(mNodeChains(i), CBLine)
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(nodelink.Type)
                    Next
                    PlotSettingsTmp.ShowLegend = True
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = LegendTypes.H
                    PlotSettingsTmp.priority = 400

                Case PlotTypes.Permeability
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Flat
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Fill
                    'Build meshetnodes index with the mesh element and the number of the element or nodechain , and check for the values including min and max
                    For i = 1 To mMeshElements.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mMeshElements(i), IBObjectType).Type)
                    Next
                    For i = 1 To mNodeChains.Count - 1
                        Dim nodelink As CBLine = CType(mNodeChains(i), CBLine)
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(nodelink.Type)
                    Next
                    PlotSettingsTmp.ShowLegend = True
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = LegendTypes.Permeability
                    PlotSettingsTmp.priority = 400

                Case PlotTypes.Losses
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Flat
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Fill
                    'Build meshetnodes index with the mesh element and the number of the element or nodechain , and check for the values including min and max
                    For i = 1 To mMeshElements.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mMeshElements(i), IBObjectType).Type)
                    Next
                    For i = 1 To mNodeChains.Count - 1
                        Dim nodelink As CBLine = CType(mNodeChains(i), CBLine)
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(nodelink.Type)
                    Next
                    PlotSettingsTmp.ShowLegend = True
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = LegendTypes.P
                    PlotSettingsTmp.priority = 400

                Case PlotTypes.Flux_Lines
                    ' Flux lines are traced once and reused until FluxLinesNumber is set again.
                    If mFluxLines Is Nothing Then Draw_FluxLines(mFluxLinesNumber)
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Smooth
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Lines

                    'build fluxindex only with flux lines
                    For i = 1 To mFluxLines.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mFluxLines(i), IBObjectType).Type)
                    Next
                    PlotSettingsTmp.ShowLegend = False
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = 0
                    PlotSettingsTmp.priority = 200
                Case PlotTypes.Sources
                    'Purpose This Sub creates a new plot object every time a new plotbutot has been clicked.
                    'this makes that the same plot wont be drawn twice if activated twise
                    'The latest created and inserted plot object will be drawn last and on top op all other plots

                    Calculate_Inductances()
                    ' The arrows read ElementCenter, which Calculate_Inductances sets on the line
                    ' before.
                    If mMagVectorLines Is Nothing Then Draw_MagnetizationVectors(mMagVectorLength)
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Flat
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Fill
                    'Build meshetnodes index with the mesh element and the number of the element or nodechain , and check for the values including min and max
                    For i = 1 To mMeshElements.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mMeshElements(i), IBObjectType).Type)
                    Next
                    For i = 1 To mNodeChains.Count - 1
                        Dim nodelink As CBLine = CType(mNodeChains(i), CBLine)
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(nodelink.Type)
                    Next
                    'build MagVector index only with hold the magnetization vectors 
                    For i = 1 To mMagVectorLines.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mMagVectorLines(i), IBObjectType).Type)
                    Next
                    PlotSettingsTmp.ShowLegend = True
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = LegendTypes.I_Souren
                    PlotSettingsTmp.priority = 400
                Case PlotTypes.Remanence
                    Calculate_Inductances()
                    If mMagVectorLines Is Nothing Then Draw_MagnetizationVectors(mMagVectorLength)
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Flat
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Fill
                    'Build meshetnodes index with the mesh element and the number of the element or nodechain , and check for the values including min and max
                    For i = 1 To mMeshElements.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mMeshElements(i), IBObjectType).Type)
                    Next
                    For i = 1 To mNodeChains.Count - 1
                        Dim nodelink As CBLine = CType(mNodeChains(i), CBLine)
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(nodelink.Type)
                    Next
                    'build MagVector index only with hold the magnetization vectors 
                    For i = 1 To mMagVectorLines.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mMagVectorLines(i), IBObjectType).Type)
                    Next
                    PlotSettingsTmp.ShowLegend = True
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = LegendTypes.Br
                    PlotSettingsTmp.priority = 400
                Case PlotTypes.MagPolarization
                    Calculate_Inductances()
                    PlotSettingsTmp.TypeOfPlot = PlotType
                    PlotSettingsTmp.ShadeOptions = Shading.Flat
                    PlotSettingsTmp.PolygonFillType = PolygonFill.Fill
                    'Build meshetnodes index with the mesh element and the number of the element or nodechain , and check for the values including min and max
                    For i = 1 To mMeshElements.Count - 1
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(CType(mMeshElements(i), IBObjectType).Type)
                    Next
                    For i = 1 To mNodeChains.Count - 1
                        Dim nodelink As CBLine = CType(mNodeChains(i), CBLine)
                        Plotobjects.Add(i)
                        PlotObjectTypes.Add(nodelink.Type)
                    Next
                    PlotSettingsTmp.ShowLegend = True
                    PlotSettingsTmp.PlotObjectIndex = Plotobjects
                    PlotSettingsTmp.PlotObjectType = PlotObjectTypes
                    PlotSettingsTmp.ValueIndex = LegendTypes.J
                    PlotSettingsTmp.priority = 400

            End Select
            ' The new entry is appended and Index points at it, so the toggle below acts on it.
            mDrawObjects.Add(PlotSettingsTmp)
            Index = mDrawObjects.Count - 1
        End If

        ' mDrawObjects is created in New, so this test passes unless the list was replaced
        ' elsewhere.
        If mDrawObjects Is Nothing = False Then
            ' Stores the type at its own value as index, so PlotTypes values above 16 do not fit
            ' the array.
            mPlotTypes(PlotType) = PlotType                         'to know what has been clicked
            If ButtonClick = True Then
                ' Each button click flips visibility; calls with ButtonClick False leave it as is,
                ' which the property setters use to rebuild a plot without changing whether it
                ' shows.
                CType(mDrawObjects(Index), IBPlot).ShowPlot = Not CType(mDrawObjects(Index), IBPlot).ShowPlot
            End If
            'For the class Cbplot to know if the object element is active to be drawn or not
        End If
    End Sub

    ''' <summary>
    ''' Returns the items to paint for one entry of a plot's parallel index and type lists, with
    ''' colours set on those shared objects. Type strings are compared in upper case, so FluxLine
    ''' set in DefineFluxLines matches Fluxline here. Areas and subregions expand into their mesh
    ''' elements, areas also into their node chains; an unknown type gives an empty list.
    ''' </summary>
    Private ReadOnly Property ObjectToDraw(ByVal ObjectIndex As Integer, ByVal ObjectType As String, ByVal Plotindex As Integer) As ArrayList Implements IBDrawObject.ObjectToDraw
        'Purpose The object Boxplots shared the same interface with other objects that has basic the same information  as another classes
        'This function for a given type and ObjectIndex will assign the corresponding draw object with its own graphical information for easy accessing
        Get
            Dim Draw As New ArrayList
            Dim i As Integer

            Dim pPoint As CBPoint
            Dim DrawItem As IBObjectType
            Dim Geoobject As CBGeoArea
            Dim loopj As Integer, AreaIndex As Integer
            Dim SubregionAreas As ArrayList
            Dim k As Integer
            Dim SubregionArea As CBGeoArea
            'IGlobalobject will passed to the object where you can have access to the Global, class where all the plot and the  main data are
            Dim localplot As IBPlot = CType(mDrawObjects(Plotindex), IBPlot)

            ' Plotindex selects the settings entry whose ValueIndex and ShadeOptions decide the
            ' mesh element colours.
            Select Case UCase(ObjectType)
                Case UCase("GeoPoint")
                    DrawItem = CType(mGeoPoints(ObjectIndex), IBObjectType)
                    DrawItem.Color = Color.Black
                    Draw.Add(DrawItem)
                Case UCase("GeoLine")
                    DrawItem = CType(mGeoObjects(ObjectIndex), IBObjectType)
                    DrawItem.Color = Color.Black
                    Draw.Add(DrawItem)

                Case UCase("NodeChain")
                    DrawItem = CType(mNodeChains(ObjectIndex), IBObjectType)
                    DrawItem.Color = Color.Black
                    Dim i1 As Integer
                    ' Colours the chain's points with the chain colour as well.
                    For i1 = 0 To DrawItem.Points.Count - 1
                        Dim localpoint As CBPoint = CType(DrawItem.Points.Item(i1), CBPoint)
                        localpoint.Color = DrawItem.Color
                    Next
                    Draw.Add(DrawItem)

                Case UCase("Meshnode")
                    DrawItem = CType(mMeshNodes(ObjectIndex), IBObjectType)
                    DrawItem.Color = Color.Black
                    Draw.Add(DrawItem)

                ' Flux-line segments keep the colour DefineFluxLines gave them.
                Case UCase("Fluxline")
                    DrawItem = CType(mFluxLines(ObjectIndex), IBObjectType)
                    DrawItem.Color = CType(mFluxLines(ObjectIndex), CBLine).Color
                    Draw.Add(DrawItem)
                Case UCase("MagVector")
                    DrawItem = CType(mMagVectorLines(ObjectIndex), IBObjectType)
                    DrawItem.Color = Color.Black
                    Draw.Add(DrawItem)

                Case UCase("MeshElement")
                    DrawItem = CType(mMeshElements(ObjectIndex), IBObjectType)
                    ' The plot's ValueIndex selects which element value feeds ThermalColors and
                    ' which legend range scales it; ValueIndex 0 gives flat grey. Permeability
                    ' uses 1 / RelucX, matching the range filled in AddMeshElement.
                    If localplot.ValueIndex = 0 Then
                        DrawItem.Color = Color.Gray
                    ElseIf localplot.ValueIndex = LegendTypes.FluxLines Then
                        DrawItem.Color = ThermalColors(CType(mMeshElements(ObjectIndex), CBMeshElement).VP, localplot.ValueIndex)
                    ElseIf localplot.ValueIndex = LegendTypes.Bfield Then
                        DrawItem.Color = ThermalColors(CType(mMeshElements(ObjectIndex), CBMeshElement).B_ABS, localplot.ValueIndex)
                    ElseIf localplot.ValueIndex = LegendTypes.H Then
                        DrawItem.Color = ThermalColors(CType(mMeshElements(ObjectIndex), CBMeshElement).Hc, localplot.ValueIndex)
                    ElseIf localplot.ValueIndex = LegendTypes.P Then
                        DrawItem.Color = ThermalColors(CType(mMeshElements(ObjectIndex), CBMeshElement).Pout, localplot.ValueIndex)
                    ElseIf localplot.ValueIndex = LegendTypes.Permeability Then
                        DrawItem.Color = ThermalColors(1 / CType(mMeshElements(ObjectIndex), CBMeshElement).RelucX, localplot.ValueIndex)
                    ElseIf localplot.ValueIndex = LegendTypes.I_Souren Then
                        DrawItem.Color = ThermalColors(CType(mMeshElements(ObjectIndex), CBMeshElement).CurrentDensity, localplot.ValueIndex)
                    ElseIf localplot.ValueIndex = LegendTypes.Br Then
                        DrawItem.Color = ThermalColors(CType(mMeshElements(ObjectIndex), CBMeshElement).Mag_Sum, localplot.ValueIndex)
                    ElseIf localplot.ValueIndex = LegendTypes.J Then
                        DrawItem.Color = ThermalColors(CType(mMeshElements(ObjectIndex), CBMeshElement).J_ABS, localplot.ValueIndex)
                    End If
                    ' With smooth shading each node gets its own colour, from V_Re for the
                    ' potential plot, and for value indices other than the two listed the node
                    ' colours are left as they were; with flat shading every node takes the
                    ' element colour, so the polygon fills uniformly.
                    For i = 0 To DrawItem.Points.Count - 1
                        pPoint = CType(DrawItem.Points.Item(i), CBPoint)
                        If localplot.ShadeOptions = Shading.Smooth Then
                            Select Case localplot.ValueIndex
                                Case LegendTypes.FluxLines
                                    pPoint.Color = ThermalColors(pPoint.V_Re, localplot.ValueIndex)
                                Case LegendTypes.Bfield
                                    pPoint.Color = ThermalColors(pPoint(ObjectIndex), localplot.ValueIndex)
                            End Select
                        Else
                            pPoint.Color = DrawItem.Color
                        End If
                    Next
                    Draw.Add(DrawItem)
                Case UCase("GeoArea")
                    ' An area draws its mesh elements in the area colour and its node chains in
                    ' black; the chain sign is dropped for indexing.
                    Geoobject = CType(mGeoAreas(ObjectIndex), CBGeoArea)
                    For k = 0 To Geoobject.MeshElements.Count - 1
                        DrawItem = CType(mMeshElements(CInt(Geoobject.MeshElements(k))), IBObjectType)
                        DrawItem.Color = Geoobject.Color
                        Draw.Add(DrawItem)
                    Next
                    For k = 0 To Geoobject.NodeChains.Count - 1
                        DrawItem = CType(mNodeChains(Math.Abs(CInt(Geoobject.NodeChains(k)))), IBObjectType)
                        DrawItem.Color = Color.Black      'change as a behaviour the color of the nodechain
                        Draw.Add(DrawItem)
                    Next
                    Geoobject = Nothing
                Case UCase("Subregion")
                    ' A subregion draws the elements of each of its areas in the subregion colour;
                    ' its node chains are not added.
                    SubregionAreas = New ArrayList(CType(mSubregions(ObjectIndex), CBSubregion).GeoAreas)
                    For loopj = 0 To SubregionAreas.Count - 1
                        AreaIndex = CType(SubregionAreas(loopj), Integer)
                        SubregionArea = CType(mGeoAreas(AreaIndex), CBGeoArea)
                        For k = 0 To SubregionArea.MeshElements.Count - 1
                            DrawItem = CType(mMeshElements(CInt(SubregionArea.MeshElements(k))), IBObjectType)
                            DrawItem.Color = CType(mSubregions(ObjectIndex), CBSubregion).Color
                            Draw.Add(DrawItem)
                        Next
                    Next
                    SubregionAreas = Nothing
            End Select

            localplot = Nothing
            DrawItem = Nothing

            ' Items are returned by reference, so the colours set here stay on the model objects
            ' after the call.
            Return Draw       'return container of points to draw
        End Get
    End Property

    ''' <summary>
    ''' Maps a value onto a blue, cyan, green, yellow, red scale across the legend range of the
    ''' value index, one quarter of the range per step. Values outside the range take the end
    ''' colours.
    ''' </summary>
    Function ThermalColors(ByVal v As Double, ByVal valueindex As Integer) As System.Drawing.Color
        'Purpose  to define colors based on the the value of field magnitude
        Dim Rangei As Double                  'The range of all the potentials
        Dim MaxValue As Double               'Maximum potential
        Dim MinValue As Double               'Minimum potential
        Dim red As Double
        Dim green As Double
        Dim blue As Double

        ' Uses the legend limits, not the raw data range, so user-set limits change the colouring.
        MaxValue = mLegendMax(valueindex)   'ValueMax
        MinValue = mLegendMin(valueindex)   'ValueMin

        red = 1          'thermal color based on RGB colors
        green = 1
        blue = 1
        Rangei = MaxValue - MinValue        'Gives the real range betwwwn max and min

        ' Clamps only when the range is non-zero; a zero range is handled by the first two
        ' branches.
        If Not Rangei = 0 Then
            If v < MinValue Then v = MinValue
            If v > MaxValue Then v = MaxValue
        End If

        ' With min = max, a value equal to the limit is red and one below is blue; one above falls
        ' to the last branch, where the division by zero gives green -∞, clamped to 0, so it is
        ' red too.
        If Rangei = 0 AndAlso v = MaxValue Then
            green = 0
            red = 1
            blue = 0
        ElseIf Rangei = 0 AndAlso v < MaxValue Then
            green = 0
            red = 0
            blue = 1
        ElseIf v < MinValue + 0.25 * Rangei Then                'Between min and the 25% of the Range
            ' First quarter: blue with green rising from 0 to 1. For limits 0..2 and v 0.25, green
            ' is 0.5, giving RGB (0, 128, 255) after CInt's round-half-to-even.
            red = 0
            green = CSng(4 * (v - MinValue) / Rangei)
        ElseIf v < MinValue + 0.5 * Rangei Then                 ' Between 25% and 50% of the Range
            ' Second quarter: green stays 1 while blue falls from 1 to 0.
            red = 0
            blue = CSng(1 + 4 * (MinValue + 0.25 * Rangei - v) / Rangei)
        ElseIf v < MinValue + 0.75 * Rangei Then                ' Between 50% and 75% of the Range
            ' Third quarter: red rises from 0 to 1 over full green.
            red = CSng(4 * (v - MinValue - 0.5 * Rangei) / Rangei)
            blue = 0
        Else                                                        'z Between 75% and the max value of the range
            ' Last quarter: red stays 1 while green falls from 1 to 0.
            green = CSng(1 + 4 * (MinValue + 0.75 * Rangei - v) / Rangei)
            blue = 0
        End If

        ' Clamping keeps each channel in 0..1 so FromArgb gets 0..255.
        If red > 1 Then red = 1
        If red < 0 Then red = 0
        If blue > 1 Then blue = 1
        If blue < 0 Then blue = 0
        If green > 1 Then green = 1
        If green < 0 Then green = 0

        ' A NaN value fails every comparison and reaches the last branch, where green becomes NaN
        ' and is reset here, leaving red.
        If Double.IsNaN(green) Then green = 0
        If Double.IsNaN(red) Then red = 0
        If Double.IsNaN(blue) Then blue = 0

        Return System.Drawing.Color.FromArgb(CInt(red * 255), CInt(green * 255), CInt(blue * 255))
    End Function

    ''' <summary>
    ''' Builds a tab-separated report of all mesh nodes and elements, returning an empty string
    ''' until ASCIIFileDone is True. It runs Calculate_Inductances first so element centres, areas
    ''' and fields are present.
    ''' </summary>
    Function GetData() As String
        Dim iPlotIndex As Integer
        Dim PlotType As PlotTypes
        Dim LosseS As Boolean          'TRUE IF THIS EXITS
        Dim i As Integer
        Dim NodeOfMesh As List(Of Integer)
        Dim iNode As CBPoint
        Dim arraystr As String 'for ease in the ASCii save will keep an array with the nodes
        Dim SubregionIndex As Integer
        Dim SubregionName As String
        Dim sb As New StringBuilder
        Dim etmp As CBMeshElement

        LosseS = False
        ' A Losses plot entry in mDrawObjects adds the loss column, whether or not that plot is
        ' currently shown.
        For iPlotIndex = 0 To mDrawObjects.Count - 1
            PlotType = CType(mDrawObjects(iPlotIndex), CBPlotSettings).TypeOfPlot
            If PlotType = PlotTypes.Losses Then
                LosseS = True      'THe plot is shows
                Exit For
            End If
        Next

        'Add the data to the stringbuilder only if the file has been already done
        If ASCIIFileDone Then


            ' Does nothing after the first run unless ASCIIFileDone was set False in between.
            Calculate_Inductances()     'Calculate the inductances for each node in the model

            sb.AppendLine("NODES PROPERTIES")
            sb.AppendLine("Nr." & Chr(9) & "X [mm]" & Chr(9) & "Y [mm]" & Chr(9) & "Rad [mm]" & Chr(9) & "Angle [rad]" & Chr(9) & "Vre [V/m]")

            ' Node rows are numbered from 1, matching the node indices listed per element below.
            For i = 1 To MeshNodes.Count - 1
                iNode = CType(MeshNodes(i), CBPoint)
                sb.AppendLine(i & Chr(9) & iNode.X.ToString & Chr(9) & iNode.Y.ToString & Chr(9) & _
                              iNode.Rad.ToString & Chr(9) & iNode.Angle.ToString & Chr(9) & iNode.V_Re.ToString)
            Next
            ' Add ASCIIData type 
            sb.AppendLine("")
            sb.AppendLine("")
            sb.AppendLine("MESH PROPERTIES")
            sb.Append("Nr." & Chr(9) & "Material" & Chr(9) & "Area[mm2]" & Chr(9) & "CenterR[mm]" & Chr(9) & "CenterAngle[°mech]" & Chr(9) & "Br[T]" & Chr(9) & "Bt[T]" & Chr(9) & "Bs[T]")
            ' RelevantValue is written into the header as is, including Double.MinValue if it was
            ' never assigned.
            If LosseS Then
                sb.Append(Chr(9) & String.Format("Pdens[W/kg] on {0} rpm", RelevantValue))
            End If


            ' The header ends with an explicit carriage return and line feed because it is built
            ' with Append.
            sb.Append(Chr(9) & "Nodes" & Chr(9) & Chr(13) & Chr(10))
            Dim Nmesh As Integer = MeshElements.Count
            For i = 1 To Nmesh - 1
                etmp = CType(MeshElements(i), CBMeshElement)
                ' The element's area gives its subregion; subregion 0 is written as Air, any other
                ' as the trimmed subregion name.
                Dim GeoAreaIndex As Integer = Math.Abs(etmp.GeoAreaNum)
                SubregionIndex = CType(GeoAreas(GeoAreaIndex), CBGeoArea).Subregion
                SubregionName = ""
                If SubregionIndex <> 0 Then
                    SubregionName = CType(SubRegions(SubregionIndex), CBSubregion).Name.Trim
                Else
                    SubregionName = "Air"
                End If
                NodeOfMesh = etmp.MeshNodes
                Dim stmp As New StringBuilder 'element line data
                'What is the center radius 
                Dim elCRad As Single = CType((etmp.ElementCenter.X ^ 2 + etmp.ElementCenter.Y ^ 2) ^ 0.5, Single)
                ' Centre radius and angle come from ElementCenter, with MathNew.angleD supplying
                ' the angle.
                Dim elangle As Double = MathNew.angleD(0, 0, etmp.ElementCenter.X, etmp.ElementCenter.Y)
                stmp.Append(i.ToString & Chr(9) & SubregionName & Chr(9) & CStr(etmp.ElementSurfaceArea) & Chr(9) & CStr(elCRad) & Chr(9) & CStr(elangle) & Chr(9) & CStr(etmp.Br) & Chr(9) & CStr(etmp.Bt) & Chr(9) & CStr(etmp.B_ABS))
                If LosseS Then
                    stmp.Append(Chr(9) & CStr(etmp.Pout))
                End If
                ' Node numbers are listed in the element's node order, space-separated in
                ' parentheses, e.g. (12 13 27 ).
                arraystr = "("
                For j = 0 To NodeOfMesh.Count - 1
                    arraystr += CStr(NodeOfMesh(j)) & " "
                Next
                arraystr += ")"
                sb.AppendLine(stmp.ToString & Chr(9) & arraystr & Chr(9))
                stmp = Nothing
            Next
            Return sb.ToString
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Samples the field over the angular span covered by elements crossing the circle, then
    ''' repeats that span around the full circle, flipping the sign of alternate copies when
    ''' NmPeriod is odd. Consecutive samples are averaged to mid-angles, and the series is closed at
    ''' 360 degrees and shifted to start at 0.
    ''' </summary>
    Public Sub CalculateBFieldononArc(ByVal cx As Double, ByVal cy As Double, ByVal radius As Double, ByRef angles As Double(), ByRef Br As Double(), ByRef Bt As Double())
        Dim NAngleMesh As Double
        Dim i As Integer
        Dim j As Integer

        Calculate_Inductances()     'Calculate the inductances for each node in the model
        'wHAT IS THE THETA VALUE

        Dim ThetaValue As Double() = Nothing
        Dim BrValue As Double() = Nothing
        Dim BtValue As Double() = Nothing

        ' The 10 requested here is replaced inside BfieldAtArc by the count of crossing elements,
        ' or by 450 when a zero-length edge was found.
        BfieldAtArc(radius, 0, 360, ThetaValue, BrValue, BtValue, 10)
        Dim ThetaPoints As List(Of Double)
        Dim BrPoints As List(Of Double)
        Dim BtPoints As List(Of Double)
        ' Span width plus one sample step, from the 1-based samples: samples at 1°, 3°, …, 89°
        ' give 89 - 1 + 3 - 1 = 90.
        Dim NAngle As Double = ThetaValue(ThetaValue.Length - 1) - ThetaValue(1) + ThetaValue(2) - ThetaValue(1)
        ' Number of copies of the span that fill 360°, rounded by CInt: a 90° span gives 4.
        Dim NodesCircum As Integer = CInt(360 / NAngle)
        Dim IsOdd As Boolean = False
        ' NmPeriod decides the sign of alternate copies: odd values negate copies 2, 4, …, even
        ' ones keep every copy unchanged.
        If NmPeriod Mod 2 = 1 Then
            IsOdd = True
        End If

        ' Copies are placed 360 / NodesCircum apart, exactly 90° in the example, even if the
        ' measured span was slightly different.
        Dim angleStep As Double = 360 / NodesCircum

        ThetaPoints = New List(Of Double)
        BrPoints = New List(Of Double)
        BtPoints = New List(Of Double)
        ' Copy i shifts every sample angle by angleStep · (i - 1); all angles are rounded to 4
        ' places.
        For i = 1 To NodesCircum
            For j = 1 To ThetaValue.Length - 1
                ThetaPoints.Add(Math.Round(ThetaValue(j) + angleStep * (i - 1), 4))
                ' Odd-numbered copies, the first included, always keep the sampled signs.
                If i Mod 2 = 1 Then
                    BrPoints.Add(BrValue(j))
                    BtPoints.Add(BtValue(j))
                Else
                    If IsOdd Then
                        BrPoints.Add(-1 * BrValue(j))
                        BtPoints.Add(-1 * BtValue(j))
                    Else
                        BrPoints.Add(BrValue(j))
                        BtPoints.Add(BtValue(j))
                    End If
                End If
            Next
        Next
        ' Result arrays run from 0 to Count: index 0 and the last entry close the curve, and
        ' entries 1..Count - 1 are midpoints.
        ReDim angles(ThetaPoints.Count)
        ReDim Bt(ThetaPoints.Count)
        ReDim Br(ThetaPoints.Count)

        ' Each output is the average of two neighbouring samples; samples at 1° and 3° give a
        ' first midpoint of 2°.
        For i = 1 To ThetaPoints.Count - 1

            angles(i) = Math.Round((ThetaPoints.Item(i - 1) + ThetaPoints.Item(i)) / 2, 4)
            Bt(i) = (BtPoints.Item(i - 1) + BtPoints.Item(i)) / 2
            Br(i) = (BrPoints.Item(i - 1) + BrPoints.Item(i)) / 2
        Next
        ' Entry 0 is extrapolated one spacing before entry 1.
        angles(0) = Math.Round(angles(1) - (angles(2) - angles(1)), 4)
        ' Its field averages the first and last samples, joining the end of the circle to its
        ' start.
        Bt(0) = (BtPoints.Item(0) + BtPoints.Item(ThetaPoints.Count - 1)) / 2
        Br(0) = (BrPoints.Item(0) + BrPoints.Item(ThetaPoints.Count - 1)) / 2

        ' The final entry repeats entry 0 one full turn later, so the curve is closed.
        angles(ThetaPoints.Count) = Math.Round(angles(0) + 360, 4)
        Bt(ThetaPoints.Count) = Bt(0)
        Br(ThetaPoints.Count) = Br(0)

        ' All angles are shifted so that entry 0 is 0 and the last entry is 360.
        NAngleMesh = angles(0)
        For i = 0 To ThetaPoints.Count
            angles(i) = Math.Round(angles(i) - NAngleMesh, 4)
        Next
    End Sub
    ''' <summary>
    ''' When True, Center and Diameter are taken about the origin.
    ''' </summary>
    Property CenterFixed() As Boolean Implements IBDrawObject.CenterFixed
        Get
            Return mCenterFixed
        End Get
        Set(ByVal value As Boolean)
            mCenterFixed = value
        End Set
    End Property

    ''' <summary>
    ''' Stored and exposed through IBDrawObject; no calculation in this class reads it.
    ''' </summary>
    Property RotationAngle() As Double Implements IBDrawObject.RotationAngle
        Get
            Return mRotationAngle
        End Get
        Set(ByVal value As Double)
            mRotationAngle = value
        End Set
    End Property

    Public MotionType As enumMotionType = enumMotionType.Polar
    ''' <summary>
    ''' Read only by CalculateBFieldononArc to decide whether alternate copies of the sampled span
    ''' are negated; the default 2 keeps every copy unchanged.
    ''' </summary>
    Public NmPeriod As Double = 2
    ''' <summary>
    ''' Double.MinValue marks that no value has been assigned; GetData writes this value into the
    ''' losses column header.
    ''' </summary>
    Public RelevantValue As Double = Double.MinValue    'Minimum value indicate that the value is not assigned to a value
    ''' <summary>
    ''' Text exposed through IBDrawObject; New also resets it to an empty string.
    ''' </summary>
    Property InfoText() As String Implements IBDrawObject.InfoText
        Get
            Return mInfoText
        End Get
        Set(ByVal value As String)
            mInfoText = value
        End Set
    End Property

    Private mInfoText As String = ""
End Class
