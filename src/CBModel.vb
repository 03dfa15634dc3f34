''' <summary>
''' Holds the data model that a finite-element field analyser fills and draws: run parameters, plot
''' settings, geometry areas, mesh elements, lines and points. Areas, elements and lines store
''' integer indices rather than objects, and their Points getters resolve those indices against the
''' collections in MainFEMAnalyser.Model (MeshElements, NodeChains, MeshNodes, GeoPoints), so that
''' model must be loaded before any Points getter is read. A CBGeoArea expands into copies of its
''' mesh elements plus black node-chain lines, and each of those expands in turn into its nodes.
''' CBMeshElement stores flux density as radial and tangential parts (Br, Bt) and derives field
''' strength, polarization and a demagnetizing value from them only when its calculation methods are
''' called.
''' </summary>
Class CBParameters
    Public Version As Integer
    Public Title As String
    Public Display(4) As Double 'Scaling factors for Vectors
    Public Table(4) As Double
    Public Tab_ang As Double
    Public Tab_scal As Boolean
    Public Co_SYS As Integer
    Public loc_inp As Integer
    Public loc_term As Integer
    Public d_fact As Double
    Public dst_max As Double
    ''' <summary>
    ''' Declared before ipict on purpose: VB runs field initializers in declaration order, so ipict
    ''' is sized 0 To 19, twenty entries, only because mNum_pic already holds 19 at that point.
    ''' </summary>
    Dim mNum_pic As Integer = 19 'number of plot pictures 
    Public ipict(mNum_pic) As Integer 'FEMAG plot settings              

    Public elomega As Double 'Rotation speed of machine
    Public ndf As Integer
    Public NEQNS_VP As Integer
    Public vel_flag As Boolean
    Public ARM_KEY As Integer
    Public IH As Integer
    Public WDGS_CON As Integer
    Public NUT_TYPE_E As Integer
    Public FC_RE_ELKEY As Integer
    Public INT_FREQUENCY As Integer
    Public POLPAAR_ZAHL As Integer
    Public NO_POLES_SIM As Integer
    Public TOT_TIME As Double
    Public DELTA_T As Double
    Public ARM_LENGTH As Double
    Public SPEED As Double
    Public ANZ_PAR_ZWEIGE As Double
    Public COMMUTATION_ANGLE As Double
    Public BRUSH_ANGLE As Double
    Public STRANG_VOLTAGE As Double
    Public nlcfl As Boolean
    Public sys_centred As Boolean
    Public SEL_OBSERVER As Boolean
    Public log_res4 As Boolean  'true if FC_LOAD was called during execution
    Public log_res5 As Boolean  'true if MESH_CALC was called during execution
    Public log_res6 As Boolean  'true if PHASE_VAR was called during execution
    Public log_res7 As Boolean  'true if VECTOR_STORE was called during execution
    Public log_res8 As Boolean  'true if VECTOR_LOAD was called during execution
    Public ndchn_ok As Boolean  'true if NDCHN_LIST was called during execution
    Public mesh_ok As Boolean   'true if node_mesh was called or model was deserialized
    Public Sub New()
        ' Fills all twenty default plot codes, indices 0 to 19, matching the bound set by
        ' mNum_pic; a larger Num_pic leaves the extra entries at zero.
        ipict(0) = 7 'Polygon background(fill with color)
        ipict(1) = 8 'Continous plot
        ipict(2) = 2 'non dimensional plot
        ipict(3) = 8 'sides of polygon  VSURF
        ipict(4) = 8 'sides of polygon  INDUCE
        ipict(5) = 8 'sides of polygon  J_COND
        ipict(6) = 8 'sides of polygon  J_REMA
        ipict(7) = 8 'sides of polygon  B_FLUX
        ipict(8) = 10 'plot field lines
        ipict(9) = 8 'plot sides of region
        ipict(10) = 8 'continous plot
        ipict(11) = 8 'non-dimensional plot
        ipict(12) = 3 'suppress field line plot
        ipict(13) = 1 'scaling curves and vectors
        ipict(14) = 1 'artificial viscosity
        ipict(15) = 4
        ipict(16) = 8
        ipict(17) = 4
        ipict(18) = 3
        ipict(19) = 5
    End Sub
    ''' <summary>
    ''' Changing the count resizes ipict to Value + 1 entries, so setting 25 gives indices 0 To 25.
    ''' </summary>
    Public Property Num_pic() As Integer
        Get
            Return mNum_pic
        End Get
        Set(ByVal Value As Integer)
            mNum_pic = Value
            ' ReDim without Preserve creates a fresh array, so every entry becomes zero and the
            ' defaults from New are not kept; callers must refill ipict after setting Num_pic.
            ReDim ipict(mNum_pic)
        End Set
    End Property
    ''' <summary>
    ''' Builds plain text with one line for the version number and lines for the title, each line
    ''' ended by vbNewLine.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim Text As String = ""
        Text += "FEMAG Version Number:" & Version & vbNewLine
        Text += "FEMAG Title:" & Title & vbNewLine
        Text += "FEMAG Title:" & Title & vbNewLine
        Return Text
    End Function
End Class
''' <summary>
''' Plain property bag behind the IBPlot interface; it keeps no logic of its own, so every rule
''' about these values lives with the code that reads them.
''' </summary>
Class CBPlotSettings
    Implements IBPlot
    ''' <summary>
    ''' Starts at -1 and keeps that value until a caller assigns a display list.
    ''' </summary>
    Dim mDisplayList As Integer = -1 'Display list when called 
    Dim mPlotObjectIndex As ArrayList 'list of ploting Objects from the FEMCS+ model
    Dim mPlotObjectType As ArrayList 'list of ploting Objects Type
    Dim mPolygonFillType As PolygonFill
    Dim mPlotShading As Shading
    Dim mShowPlot As Boolean = False
    Dim mTypeOfplot As PlotTypes
    Dim mShowLegend As Boolean = False
    Dim mValueIndex As Integer
    Dim mPriority As Integer
#Region " Arraylist Properties "
    Public Property DisplayList() As Integer Implements IBPlot.DisplayList
        Get
            Return mDisplayList
        End Get
        Set(ByVal Value As Integer)
            mDisplayList = Value
        End Set
    End Property
    Public Property PolygonFillType() As PolygonFill Implements IBPlot.PolygonFillType
        Get
            Return mPolygonFillType
        End Get
        Set(ByVal Value As PolygonFill)
            mPolygonFillType = Value
        End Set
    End Property
    Public Property ShadeOptions() As Shading Implements IBPlot.ShadeOptions
        Get
            Return mPlotShading
        End Get
        Set(ByVal Value As Shading)
            mPlotShading = Value
        End Set
    End Property
    Public Property ShowPlot() As Boolean Implements IBPlot.ShowPlot
        Get
            Return mShowPlot
        End Get
        Set(ByVal Value As Boolean)
            mShowPlot = Value
        End Set
    End Property
    Public Property TypeOfPlot() As PlotTypes Implements IBPlot.TypeOfPlot
        Get
            Return mTypeOfplot
        End Get
        Set(ByVal Value As PlotTypes)
            mTypeOfplot = Value
        End Set
    End Property
    Public Property ShowLegend() As Boolean Implements IBPlot.ShowLegend
        Get
            Return mShowLegend
        End Get
        Set(ByVal Value As Boolean)
            mShowLegend = Value
        End Set
    End Property
    Public Property ValueIndex() As Integer Implements IBPlot.ValueIndex
        Get
            Return mValueIndex
        End Get
        Set(ByVal Value As Integer)
            mValueIndex = Value
        End Set
    End Property
    ''' <summary>
    ''' Neither object list has an initializer, so PlotObjectIndex and PlotObjectType return Nothing
    ''' until a caller assigns lists.
    ''' </summary>
    Public Property PlotObjectIndex() As ArrayList Implements IBPlot.PlotObjectIndex
        Get
            Return mPlotObjectIndex
        End Get
        Set(ByVal Value As ArrayList)
            mPlotObjectIndex = Value
        End Set
    End Property
    Public Property PlotObjectType() As ArrayList Implements IBPlot.PlotObjectType
        Get
            Return mPlotObjectType
        End Get
        Set(ByVal Value As ArrayList)
            mPlotObjectType = Value
        End Set
    End Property
    Public Property priority() As Integer Implements IBPlot.priority
        Get
            Return mPriority
        End Get
        Set(ByVal Value As Integer)
            mPriority = Value
        End Set
    End Property


#End Region
End Class
''' <summary>
''' One geometric area of the model: material and conductor data plus index lists of its mesh
''' elements and node chains, which Points turns into drawable objects.
''' </summary>
Class CBGeoArea
    Implements IBObjectType
    Dim mNodeChainPointer As Integer = 0
    Dim mMeshElementPointer As Integer = 0
    Dim mFemagColor As Integer = 0
    Dim mMaterialNum As Integer = 0
    Dim mCondType As Integer = 0
    Dim mVelSys As Integer = 0
    Dim mSubRegion As Integer = 0
    Dim mVel_1 As Double = 0
    Dim mVel_2 As Double = 0
    Dim mCond As Double = 0
    Dim mLength As Double = 0
    Dim mCurD_Re As Double = 0
    Dim mCurD_Im As Double = 0
    ''' <summary>
    ''' Hold integer indices into MainFEMAnalyser.Model.NodeChains and MeshElements, not the objects
    ''' themselves; a node-chain index may carry a sign.
    ''' </summary>
    Dim mNodeChains As New ArrayList
    Dim mMeshElements As New ArrayList

    Public Sub New()
        mColor = System.Drawing.Color.Red
        mSize = 1
        mType = "GeoArea"
    End Sub
    ''' <summary>
    ''' Copies every value, but NodeChains and MeshElements are reference assignments, so the copy
    ''' and the source share the same two ArrayLists and AddNodeChain or AddMeshElement on either
    ''' one changes both.
    ''' </summary>
    Public Sub New(ByVal source As CBGeoArea)
        Me.New()
        Me.NodeChainPointer = source.NodeChainPointer
        Me.MeshElementPointer = source.MeshElementPointer
        Me.FEMAGColor = source.FEMAGColor
        Me.MaterialNum = source.MaterialNum
        Me.CondType = source.CondType
        Me.VelSys = source.VelSys
        Me.Subregion = source.Subregion
        Me.Vel_1 = source.Vel_1
        Me.Vel_2 = source.Vel_2
        Me.Conductivity = source.Conductivity
        Me.Length = source.Length
        Me.CurD_Re = source.CurD_Re
        Me.CurD_Im = source.CurD_Im
        Me.NodeChains = source.NodeChains
        Me.MeshElements = source.MeshElements
        ' Sets mColor only; the Color getter ignores mColor and always maps FEMAGColor, so the
        ' drawn colour of the copy comes from the FEMAGColor copied above.
        Me.Color = source.Color
        Me.Size = source.Size
        Me.Type = source.Type
    End Sub
    ''' <summary>
    ''' Appends without checking, so adding the same index twice draws that chain twice.
    ''' </summary>
    Public Sub AddNodeChain(ByVal NodeChainIndex As Integer)
        mNodeChains.Add(NodeChainIndex)
    End Sub
    Public Sub AddMeshElement(ByVal MeshElementIndex As Integer)
        mMeshElements.Add(MeshElementIndex)
    End Sub
#Region " GeoArea Properties "
    Public Property NodeChainPointer() As Integer
        Get
            Return mNodeChainPointer
        End Get
        Set(ByVal Value As Integer)
            mNodeChainPointer = Value
        End Set
    End Property
    Public Property MeshElementPointer() As Integer
        Get
            Return mMeshElementPointer
        End Get
        Set(ByVal Value As Integer)
            mMeshElementPointer = Value
        End Set
    End Property
    Public Property FEMAGColor() As Integer
        Get
            Return mFemagColor
        End Get
        Set(ByVal Value As Integer)
            mFemagColor = Value
        End Set
    End Property
    Public Property MaterialNum() As Integer
        Get
            Return mMaterialNum
        End Get
        Set(ByVal Value As Integer)
            mMaterialNum = Value
        End Set
    End Property
    Public Property CondType() As Integer 'Stranged Dritthelixwicklung (60°)
        Get
            Return mCondType
        End Get
        Set(ByVal Value As Integer)
            mCondType = Value
        End Set
    End Property
    Public Property VelSys() As Integer
        Get
            Return mVelSys
        End Get
        Set(ByVal Value As Integer)
            mVelSys = Value
        End Set
    End Property
    Public Property Subregion() As Integer
        Get
            Return mSubRegion
        End Get
        Set(ByVal Value As Integer)
            mSubRegion = Value
        End Set
    End Property
    Public Property Vel_1() As Double
        Get
            Return mVel_1
        End Get
        Set(ByVal Value As Double)
            mVel_1 = Value
        End Set
    End Property
    Public Property Vel_2() As Double
        Get
            Return mVel_2
        End Get
        Set(ByVal Value As Double)
            mVel_2 = Value
        End Set
    End Property
    Public Property Conductivity() As Double
        Get
            Return mCond
        End Get
        Set(ByVal Value As Double)
            mCond = Value
        End Set
    End Property
    Public Property Length() As Double
        Get
            Return mLength
        End Get
        Set(ByVal Value As Double)
            mLength = Value
        End Set
    End Property
    Public Property CurD_Re() As Double
        Get
            Return mCurD_Re
        End Get
        Set(ByVal Value As Double)
            mCurD_Re = Value
        End Set
    End Property
    Public Property CurD_Im() As Double
        Get
            Return mCurD_Im
        End Get
        Set(ByVal Value As Double)
            mCurD_Im = Value
        End Set
    End Property
    Public Property NodeChains() As ArrayList
        Get
            Return mNodeChains
        End Get
        Set(ByVal Value As ArrayList)
            mNodeChains = Value
        End Set
    End Property
    Public Property MeshElements() As ArrayList
        Get
            Return mMeshElements
        End Get
        Set(ByVal Value As ArrayList)
            mMeshElements = Value
        End Set
    End Property
#End Region
#Region " IBObjectType "
    Dim mColor As System.Drawing.Color = Drawing.Color.Red
    Public Property Color() As System.Drawing.Color Implements IBObjectType.Color
        Get
            ' Maps the stored FEMAG colour code through CBFunction.FEMAGCOLOR; codes 1 to 16 give
            ' a colour, while 0 (the default) or any other code falls through Case Else and
            ' returns the default Color value, an empty colour.
            Return CBFunction.FEMAGCOLOR(FEMAGColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds a fresh list on every read, mesh elements first and node chains after, so readers
    ''' that rely on order see all elements before any chain.
    ''' </summary>
    Public ReadOnly Property Points() As ArrayList Implements IBObjectType.Points
        Get
            Dim PointList As New ArrayList
            Dim i As Integer
            Dim tempMeshElement As CBMeshElement

            Dim TempMeshListIndex As Integer
            For i = 0 To mMeshElements.Count - 1
                TempMeshListIndex = mMeshElements.Item(i)
                ' Wraps the stored element in a new CBMeshElement so the area colour can be set on
                ' the copy without changing the element held in the model; the copy shares the
                ' source's node list.
                tempMeshElement = New CBMeshElement(MainFEMAnalyser.Model.MeshElements.Item(TempMeshListIndex))
                tempMeshElement.Color = Color
                PointList.Add(tempMeshElement)
                tempMeshElement = Nothing
            Next i

            'Plot NodeChains to indicate that mech transiton
            Dim TempLine As CBLine
            Dim TempNodeChainIndex As Integer
            Dim NodeChainIndex As Integer

            For i = 0 To mNodeChains.Count - 1
                TempNodeChainIndex = mNodeChains.Item(i)
                ' The sign on a stored chain index is dropped here, so entries -5 and 5 both draw
                ' chain 5.
                NodeChainIndex = Math.Abs(TempNodeChainIndex)
                ' Copies the chain's start and end indices; setting Type to NodeChain next makes
                ' the line resolve those indices against MeshNodes rather than GeoPoints.
                TempLine = New CBLine(MainFEMAnalyser.Model.NodeChains.Item(NodeChainIndex))
                TempLine.Type = "NodeChain"
                TempLine.Color = Drawing.Color.Black
                PointList.Add(TempLine)
                TempLine = Nothing
            Next i

            Return PointList
        End Get
    End Property
#End Region
    Dim mSize As Single = 1.0!
    Public Property Size() As Single Implements IBObjectType.Size
        Get
            Return mSize
        End Get
        Set(ByVal Value As Single)
            mSize = Value
        End Set
    End Property
    Dim mType As String = "GeoArea"
    Public Property Type() As String Implements IBObjectType.Type
        Get
            Return mType
        End Get
        Set(ByVal Value As String)
            mType = Value
        End Set
    End Property
End Class
Partial Class CBMeshElement
    Implements IBObjectType
    ''' <summary>
    ''' Field values are stored as radial and tangential parts (mBr, mBt, mHr, mHt, mJr, mJt)
    ''' relative to the element centre; mHr, mHt, mJr, mJt are written only by MagneticPolarization
    ''' and mHc only by the two Demagnetization methods.
    ''' </summary>
    Dim mNodePointer As Integer 'GeoPoint Number
    Dim mElementType As Integer 'Element Type 
    Dim mGeoAreaNum As Integer
    Dim mRelucX As Double 'Reluctance 
    Dim mRelucY As Double 'RelucY
    Dim mMagX As Double
    Dim mMagY As Double 'Remanence of PolyElement
    Dim mBr As Double
    Dim mBt As Double
    Dim mJr As Double
    Dim mJt As Double
    Dim mHr As Double
    Dim mHt As Double
    Dim mVP As Double 'Magnetische Potential im Plot integriert
    Dim mElementSurfaceArea As Double
    Dim mElementCenter As System.Drawing.PointF
    Dim mHc As Double
    Dim mPout As Double
    Dim mCurrDensity As Double
    Dim mMeshNodes As List(Of Integer)
    Public VpCoef() As Double 'indices common to this and continuation
    ''' <summary>
    ''' Only the node list is taken from the source, and by reference, so both elements share one
    ''' List(Of Integer); field values, colour and magnetization are not copied.
    ''' </summary>
    Public Sub New(ByVal source As CBMeshElement)
        MyClass.New()
        mMeshNodes = source.MeshNodes
    End Sub
    ''' <summary>
    ''' Appends to mMeshNodes, which must already hold a list, either from the parameterless
    ''' constructor or from MeshNodes being set.
    ''' </summary>
    Public Sub AddMeshNode(ByVal MeshNodeNumber As Integer)
        mMeshNodes.Add(MeshNodeNumber)
    End Sub
    ''' <summary>
    ''' Must run after Br, Bt, MagX, MagY, RelucX, RelucY and ElementCenter are set, and before
    ''' J_ABS is read, since it is the only code that writes the H and J parts.
    ''' </summary>
    Public Sub MagneticPolarization() 'calculates H,J
        ' The angle of the element centre seen from the origin sets the local radial and
        ' tangential directions used by every rotation below.
        Dim GlAngle As Double = MathNew.angleRAD(0, 0, ElementCenter.X, ElementCenter.Y)
        ' Rotates the radial and tangential flux parts by GlAngle into x and y; with GlAngle = 0
        ' this gives Xb = Br and Yb = Bt.
        Dim Xb As Double = mBr * MathNew.Cos(GlAngle) - mBt * MathNew.Sin(GlAngle)
        Dim Yb As Double = mBr * MathNew.Sin(GlAngle) + mBt * MathNew.Cos(GlAngle)

        Dim Xh As Double
        Dim Yh As Double
        Dim Xj As Double
        Dim Yj As Double
        Const mue0 As Double = 0.0000012566370614359173

        ' Field strength per axis is flux minus magnetization, divided by mue0 and scaled by that
        ' axis's reluctance; with Xb = 1, MagX = 0.5 and RelucX = 1, Xh is about 397887.
        Xh = (Xb - MagX) / mue0 * mRelucX
        Yh = (Yb - MagY) / mue0 * mRelucY
        ' Polarization is flux minus mue0 times H; continuing the example, Xj = 1 - 0.5 = 0.5,
        ' which equals MagX whenever RelucX is 1.
        Xj = Xb - mue0 * Xh
        Yj = Yb - mue0 * Yh
        ' Rotates H and J back by -GlAngle so that they are stored as radial and tangential parts
        ' like Br and Bt.
        mHr = Xh * MathNew.Cos(GlAngle) + Yh * MathNew.Sin(GlAngle)
        mHt = Yh * MathNew.Cos(GlAngle) - Xh * MathNew.Sin(GlAngle)
        mJr = Xj * MathNew.Cos(GlAngle) + Yj * MathNew.Sin(GlAngle)
        mJt = Yj * MathNew.Cos(GlAngle) - Xj * MathNew.Sin(GlAngle)
    End Sub
    ''' <summary>
    ''' Computes mHc from how far the flux along the magnetization direction falls below the
    ''' magnetization magnitude; it needs MagX, MagY, Br, Bt, RelucX and ElementCenter set first.
    ''' </summary>
    Public Sub Demagnetization() 'entmagnetfunktion
        Dim GlAngle As Double = MathNew.angleRAD(0, 0, ElementCenter.X, ElementCenter.Y)
        ' Rotates the x/y magnetization by -GlAngle into the same radial and tangential frame in
        ' which Br and Bt are stored.
        Dim Xm As Double = MagX * MathNew.Cos(GlAngle) + MagY * MathNew.Sin(GlAngle)
        Dim Ym As Double = (-MagX) * MathNew.Sin(GlAngle) + MagY * MathNew.Cos(GlAngle)
        Dim MagB As Double
        Dim Sigma As Double
        Dim BAlongMag As Double
        Dim Filed_corr As Double

        ' A magnitude of zero means an unmagnetized element, which skips the projection and leaves
        ' mHc at zero.
        MagB = Math.Sqrt(Xm * Xm + Ym * Ym)

        If Math.Abs(MagB) > 0 Then
            Sigma = MathNew.angleRAD(0, 0, Xm, Ym)
            BAlongMag = mBr * MathNew.Cos(Sigma) + mBt * MathNew.Sin(Sigma)
            ' Only RelucX enters the scale, and Math.Abs keeps it positive whatever sign the
            ' reluctance has.
            Filed_corr = Math.Abs(795774.7154594767 * mRelucX / 1000.0#)
            mHc = (BAlongMag - MagB) * Filed_corr
            ' A positive difference, where flux along the magnet exceeds its magnetization, counts
            ' as no demagnetization and is clamped to zero. Example: MagB = 1, BAlongMag = 0.8 and
            ' RelucX = 1000 give Filed_corr of about 795774.7 and mHc of about -159154.9.
            If mHc > 0 Then
                mHc = 0
            End If
        Else
            mHc = 0
        End If
        ' Stores the magnitude, so the example above leaves Hc at about 159154.9 and any clamped
        ' case at 0.
        mHc = Math.Abs(mHc)
    End Sub
    ''' <summary>
    ''' Same projection as Demagnetization, but with no clamping: the absolute value is taken of any
    ''' difference, so flux above the magnetization also gives a nonzero result.
    ''' </summary>
    Public Sub Demagnetization1() 'entmagnetfunktion
        Dim GlAngle As Double = MathNew.angleRAD(0, 0, ElementCenter.X, ElementCenter.Y)
        Dim Xm As Double = MagX * MathNew.Cos(GlAngle) + MagY * MathNew.Sin(GlAngle)
        Dim Ym As Double = (-MagX) * MathNew.Sin(GlAngle) + MagY * MathNew.Cos(GlAngle)
        Dim MagB As Double
        Dim Sigma As Double
        Dim BAlongMag As Double
        Dim Filed_corr As Double

        MagB = Math.Sqrt(Xm * Xm + Ym * Ym)

        ' Runs only for a magnetized element whose two reluctances have equal magnitude; an
        ' element whose reluctances differ in size gets mHc = 0.
        If Math.Abs(MagB) > 0 AndAlso Math.Abs(mRelucX) = Math.Abs(mRelucY) Then
            Sigma = MathNew.angleRAD(0, 0, Xm, Ym)
            BAlongMag = mBr * MathNew.Cos(Sigma) + mBt * MathNew.Sin(Sigma)
            Filed_corr = (795774.7154594767 * mRelucX) / 1000.0
            ' The reluctance here keeps its sign, but the outer Math.Abs makes the stored mHc
            ' non-negative in every case.
            mHc = (Math.Abs((BAlongMag - MagB) * Filed_corr))
        Else
            mHc = 0
        End If
    End Sub
#Region " MeshElement Properties "
    Public Property NodePointer() As Integer
        Get
            Return mNodePointer
        End Get
        Set(ByVal Value As Integer)
            mNodePointer = Value
        End Set
    End Property
    Public Property ElementType() As Integer
        Get
            Return mElementType
        End Get
        Set(ByVal Value As Integer)
            mElementType = Value
        End Set
    End Property
    Public Property GeoAreaNum() As Integer
        Get
            Return mGeoAreaNum
        End Get
        Set(ByVal Value As Integer)
            mGeoAreaNum = Value
        End Set
    End Property
    Public Property RelucX() As Double
        'please note positive and negative y and x sub components
        Get
            Return mRelucX
        End Get
        Set(ByVal Value As Double)
            mRelucX = Value
        End Set
    End Property
    Public Property RelucY() As Double
        Get
            Return mRelucY
        End Get
        Set(ByVal Value As Double)
            mRelucY = Value
        End Set
    End Property
#End Region
#Region " MeshElement Calculated Variables "
    ''' <summary>
    ''' Magnitude of the magnetization, rounded to five decimals and then multiplied by 1000; MagX =
    ''' 0.3 and MagY = 0.4 give 0.5 and so 500.
    ''' </summary>
    Public ReadOnly Property Mag_Sum() As Double
        Get
            Return Math.Round((mMagX ^ 2 + mMagY ^ 2) ^ 0.5, 5) * 1000
        End Get
    End Property
    ''' <summary>
    ''' MagR and MagT are the X and Y of what MathNew.CartesiantoPolar returns for the magnetization
    ''' at the element centre; each read calls it again, so both follow any change to MagX, MagY or
    ''' ElementCenter.
    ''' </summary>
    Public ReadOnly Property MagR() As Double
        Get
            Return MathNew.CartesiantoPolar(ElementCenter.X, ElementCenter.Y, New CPoint(mMagX, mMagY)).X
        End Get
    End Property
    Public ReadOnly Property MagT() As Double
        Get
            Return MathNew.CartesiantoPolar(ElementCenter.X, ElementCenter.Y, New CPoint(mMagX, mMagY)).Y
        End Get
    End Property
    Public Property MagX() As Double
        Get
            Return mMagX
        End Get
        Set(ByVal Value As Double)
            mMagX = Value
        End Set
    End Property
    Public Property MagY() As Double
        Get
            Return mMagY
        End Get
        Set(ByVal Value As Double)
            mMagY = Value
        End Set
    End Property

    Public Property CurrentDensity() As Double
        Get
            Return mCurrDensity
        End Get
        Set(ByVal Value As Double)
            mCurrDensity = Value
        End Set
    End Property
    Public Property Br() As Double
        Get
            Return mBr
        End Get
        Set(ByVal Value As Double)
            mBr = Value
        End Set
    End Property
    Public Property Bt() As Double
        Get
            Return mBt
        End Get
        Set(ByVal Value As Double)
            mBt = Value
        End Set
    End Property
    ''' <summary>
    ''' Bx and By are worked out on each read from Br, Bt and ElementCenter through
    ''' MathNew.PolartoCartesian, so they are never stored and need ElementCenter set first.
    ''' </summary>
    Public ReadOnly Property Bx() As Double
        Get
            Return MathNew.PolartoCartesian(ElementCenter.X, ElementCenter.Y, New CPoint(Me.Br, Me.Bt)).X
        End Get
    End Property
    Public ReadOnly Property By() As Double
        Get
            Return MathNew.PolartoCartesian(ElementCenter.X, ElementCenter.Y, New CPoint(Me.Br, Me.Bt)).Y
        End Get
    End Property
    Public Property VP() As Double
        Get
            Return mVP
        End Get
        Set(ByVal Value As Double)
            mVP = Value
        End Set
    End Property
    Public Property ElementSurfaceArea() As Double
        Get
            Return mElementSurfaceArea
        End Get
        Set(ByVal Value As Double)
            mElementSurfaceArea = Value
        End Set
    End Property
    Public Property ElementCenter() As System.Drawing.PointF
        Get
            Return mElementCenter
        End Get
        Set(ByVal Value As System.Drawing.PointF)
            mElementCenter = Value
        End Set
    End Property
    Public ReadOnly Property B_ABS() As Double
        Get
            Return (mBt ^ 2 + mBr ^ 2) ^ 0.5
        End Get
    End Property
    ''' <summary>
    ''' Reads the parts written by MagneticPolarization, so before that method runs it reflects
    ''' whatever mJr and mJt held.
    ''' </summary>
    Public ReadOnly Property J_ABS() As Double
        Get
            Return (mJt ^ 2 + mJr ^ 2) ^ 0.5
        End Get
    End Property
    ''' <summary>
    ''' Read-only; its value changes only when Demagnetization or Demagnetization1 is called.
    ''' </summary>
    Public ReadOnly Property Hc() As Double
        Get
            Return mHc
        End Get
    End Property
    Public Property Pout() As Double
        Get
            Return mPout
        End Get
        Set(ByVal Value As Double)
            mPout = Value
        End Set
    End Property
#End Region
    Public Property MeshNodes() As List(Of Integer)
        Get
            Return mMeshNodes
        End Get
        Set(ByVal Value As List(Of Integer))
            mMeshNodes = Value
        End Set
    End Property
#Region " IBObjectType "
    Dim mColor As System.Drawing.Color
    Public Property Color() As System.Drawing.Color Implements IBObjectType.Color
        Get
            Return mColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Resolves each stored node number against MainFEMAnalyser.Model.MeshNodes in list order, so
    ''' the drawn outline follows the order in which nodes were added.
    ''' </summary>
    Public ReadOnly Property Points() As ArrayList Implements IBObjectType.Points
        Get
            Dim PointList As New ArrayList
            Dim i As Integer
            Dim MeshElementNode As Integer

            For i = 0 To mMeshNodes.Count - 1
                MeshElementNode = mMeshNodes.Item(i)
                PointList.Add(MainFEMAnalyser.Model.MeshNodes.Item(MeshElementNode))

            Next i
            Return PointList
        End Get
    End Property
    Dim mSize As Single
    Public Property Size() As Single Implements IBObjectType.Size
        Get
            Return mSize
        End Get
        Set(ByVal Value As Single)
            mSize = Value
        End Set
    End Property
    Dim mType As String
    Public Property Type() As String Implements IBObjectType.Type
        Get
            Return mType
        End Get
        Set(ByVal Value As String)
            mType = Value
        End Set
    End Property
#End Region

End Class
''' <summary>
''' A two-ended line whose Type chooses how the ends are read: as indices into GeoPoints or
''' MeshNodes, or as two stored CBPoint objects for field lines and vectors.
''' </summary>
Class CBLine
    Implements IBObjectType
    Dim mStartPoint As Integer = 0 'first geo point start for
    Dim mEndPoint As Integer = 0 'last geo point of line
    Dim mStartPointF As CBPoint 'Startpoint for fieldline
    Dim mEndPointF As CBPoint 'Startpoint for fieldline
    Dim mGeoArea1 As Integer = -1 'when selecting this is the area that the line belongs
    Dim mGeoArea2 As Integer = -1 'With this line when double clicking
    Dim mVector As Boolean = False 'when true line is for the direction fields
    ''' <summary>
    ''' The constructor writes Type as Geoline while the field initializer writes GeoLine; Points
    ''' compares with UCase, so both spellings select the same branch.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mType = "Geoline"
        mSize = 1.0
        mGeoArea1 = -1
        mGeoArea2 = -1
        mVector = False
    End Sub
    Public Sub New(ByVal StartPointIn As Integer, ByVal EndPointIn As Integer)
        Me.New()
        StartPoint = StartPointIn
        EndPoint = EndPointIn
    End Sub
    ''' <summary>
    ''' Copies the end indices and the two area indices only; Type goes back to Geoline, and colour
    ''' and the CBPoint ends are not taken, so a caller must reset Type when the source was a node
    ''' chain.
    ''' </summary>
    Public Sub New(ByVal source As CBLine)
        Me.New()
        StartPoint = source.StartPoint
        EndPoint = source.EndPoint
        GeoArea1 = source.GeoArea1
        GeoArea2 = source.GeoArea2
    End Sub
    ''' <summary>
    ''' Stores the ends as new CBPoint objects, but Type stays Geoline, so Points returns them only
    ''' after the caller sets Type to FluxLine or MagVector.
    ''' </summary>
    Public Sub New(ByVal StartPointIn As PointF, ByVal EndPointIn As PointF)
        Me.New()
        mStartPointF = New CBPoint(StartPointIn.X, StartPointIn.Y)
        mEndPointF = New CBPoint(EndPointIn.X, EndPointIn.Y)
        mColor = Drawing.Color.Black
    End Sub
#Region "Properties"
    Public Property StartPoint() As Integer
        Get
            Return mStartPoint
        End Get
        Set(ByVal Value As Integer)
            mStartPoint = Value
        End Set
    End Property
    Public Property EndPoint() As Integer
        Get
            Return mEndPoint
        End Get
        Set(ByVal Value As Integer)
            mEndPoint = Value
        End Set
    End Property
#End Region
#Region " IBObjectType "
    Dim mColor As System.Drawing.Color = Drawing.Color.Black
    Public Property Color() As System.Drawing.Color Implements IBObjectType.Color
        Get
            Return mColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns exactly two points for a known Type and an empty list for any other Type, so callers
    ''' should expect a count of zero.
    ''' </summary>
    Public ReadOnly Property Points() As ArrayList Implements IBObjectType.Points
        Get
            'Linerization of the line
            Dim PointList As New ArrayList
            ' Upper-casing both sides makes the Type match ignore case, so NodeChain, NODECHAIN
            ' and nodechain all resolve against MeshNodes.
            If UCase(Type) = UCase("Geoline") Then
                PointList.Add(MainFEMAnalyser.Model.GeoPoints.Item(mStartPoint))
                PointList.Add(MainFEMAnalyser.Model.GeoPoints.Item(mEndPoint))
            ElseIf UCase(Type) = UCase("NodeChain") Then
                PointList.Add(MainFEMAnalyser.Model.MeshNodes.Item(mStartPoint))
                PointList.Add(MainFEMAnalyser.Model.MeshNodes.Item(mEndPoint))
            ElseIf UCase(Type) = UCase("FluxLine") Then
                PointList.Add(mStartPointF)
                PointList.Add(mEndPointF)
            ElseIf UCase(Type) = UCase("MagVector") Then
                PointList.Add(mStartPointF)
                PointList.Add(mEndPointF)
            End If

            Return PointList
        End Get
    End Property
    Dim mSize As Single = 1.0
    Public Property Size() As Single Implements IBObjectType.Size
        Get
            Return mSize
        End Get
        Set(ByVal Value As Single)
            mSize = Value
        End Set
    End Property
    Dim mType As String = "GeoLine"
    Public Property Type() As String Implements IBObjectType.Type
        Get
            Return mType
        End Get
        Set(ByVal Value As String)
            mType = Value
        End Set
    End Property
#End Region
#Region "Properties"
    ''' <summary>
    ''' Both area indices hold -1 until set, which marks a line not yet linked to an area.
    ''' </summary>
    Public Property GeoArea1() As Integer
        Get
            Return mGeoArea1
        End Get
        Set(ByVal Value As Integer)
            mGeoArea1 = Value
        End Set
    End Property
    Public Property GeoArea2() As Integer
        Get
            Return mGeoArea2
        End Get
        Set(ByVal Value As Integer)
            mGeoArea2 = Value
        End Set
    End Property
#End Region
End Class
''' <summary>
''' Serves both as a geometry point drawn by itself and as a field point that gathers flux values
''' from the mesh elements that touch it, which B_ABS then averages.
''' </summary>
Class CBPoint
    Implements IBObjectType

    Dim mElPointer As Integer = 0 'pointer to el or NODCHL
    Dim mRad As Double = 0 'radial coordiantie 
    Dim mAngle As Double = 0 'angular coordinate as stored
    Dim mBoundCond As Integer = 0 'Boundara condition -1.1669681 for periodic
    Dim mPerNode As Integer = 0 'pointer to remaining periodic node when p
    Dim mSVPointer As Integer = 0 'general variable
    Dim mXCoord As Double = 0 'X    !cartesian coordinates
    Dim mYCoord As Double = 0 'Y
    Dim mV_Re As Double = 0 'v    !for conduction elements
    Dim mV_Im As Double = 0 'v
    ''' <summary>
    ''' Both start at NegativeInfinity instead of zero and are not touched by any of the members
    ''' shown here.
    ''' </summary>
    Dim mB_x As Double = Double.NegativeInfinity 'for air points f. field plots
    Dim mB_y As Double = Double.NegativeInfinity

    ''' <summary>
    ''' Points get size 3 by default, larger than the size 1 used for lines and areas, and a black
    ''' colour.
    ''' </summary>
    Public Sub New()
        mSize = 3.0
        mColor = Drawing.Color.Black
        mType = "GeoPoint"
    End Sub
    Public Sub New(ByVal xIn As Double, ByVal yIn As Double)
        Me.New()
        X = xIn
        Y = yIn
    End Sub
#Region "Properties"
    Public Property ElPointer() As Integer
        Get
            Return mElPointer
        End Get
        Set(ByVal Value As Integer)
            mElPointer = Value
        End Set
    End Property
    Public Property Rad() As Double
        Get
            Return mRad
        End Get
        Set(ByVal Value As Double)
            mRad = Value
        End Set
    End Property
    Public Property Angle() As Double
        Get
            Return mAngle
        End Get
        Set(ByVal Value As Double)
            mAngle = Value
        End Set
    End Property
    Public Property BoundCond() As Integer
        Get
            Return mBoundCond
        End Get
        Set(ByVal Value As Integer)
            mBoundCond = Value
        End Set
    End Property
    Public Property PerNode() As Integer
        Get
            Return mPerNode
        End Get
        Set(ByVal Value As Integer)
            mPerNode = Value
        End Set
    End Property
    Public Property SVPointer() As Integer
        Get
            Return mSVPointer
        End Get
        Set(ByVal Value As Integer)
            mSVPointer = Value
        End Set
    End Property
    Public Property X() As Double
        Get
            Return mXCoord
        End Get
        Set(ByVal Value As Double)
            mXCoord = Value
        End Set
    End Property
    Public Property Y() As Double
        Get
            Return mYCoord
        End Get
        Set(ByVal Value As Double)
            mYCoord = Value
        End Set
    End Property
    Public Property V_Re() As Double 'v    !for conduction elements
        Get
            Return mV_Re
        End Get
        Set(ByVal Value As Double)
            mV_Re = Value
        End Set
    End Property
    Public Property V_Im() As Double 'v    !for conduction elements
        Get
            Return mV_Im
        End Get
        Set(ByVal Value As Double)
            mV_Im = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Holds the indices of the mesh elements this point belongs to; ResetMeshAssigning replaces
    ''' the list rather than clearing it, so a list handed out earlier through MeshElements keeps
    ''' its old entries.
    ''' </summary>
    Dim mMeshEl As New ArrayList 'Element indices which this field point belongs 
    Public Sub ResetMeshAssigning()
        mMeshEl = New ArrayList
    End Sub
    ''' <summary>
    ''' Creates the list again when it is Nothing, which can happen after MeshElements is set to
    ''' Nothing.
    ''' </summary>
    Public Sub AddMeshElement(ByVal ElementNumber As Integer)
        If mMeshEl Is Nothing Then
            mMeshEl = New ArrayList
        End If
        mMeshEl.Add(ElementNumber)
    End Sub
    ''' <summary>
    ''' Parallel lists: entry i of mBx and mBy are the x and y flux for entry i of mBofEl, and B_ABS
    ''' takes its count from BofEl, so mBx and mBy need at least as many entries.
    ''' </summary>
    Dim mBx As New ArrayList
    Dim mBy As New ArrayList
    Dim mBofEl As New ArrayList
#Region "Properties"
    Public Property Bx() As ArrayList
        Get
            Return mBx
        End Get
        Set(ByVal Value As ArrayList)
            mBx = Value
        End Set
    End Property
    Public Property By() As ArrayList
        Get
            Return mBy
        End Get
        Set(ByVal Value As ArrayList)
            mBy = Value
        End Set
    End Property
    Public Property BofEl() As ArrayList
        Get
            Return mBofEl
        End Get
        Set(ByVal Value As ArrayList)
            mBofEl = Value
        End Set
    End Property
    ''' <summary>
    ''' Averages the stored x and y flux values over all BofEl.Count entries and returns the length
    ''' of the averaged vector; Bx = {0.3, 0.5} and By = {0.4, 0.0} average to 0.4 and 0.2 and give
    ''' about 0.447.
    ''' </summary>
    Default Public ReadOnly Property B_ABS(ByVal element As Integer) As Double
        Get
            Dim A_Br, A_Bt, B_sq As Double
            Dim i As Integer

            A_Br = 0
            A_Bt = 0
            B_sq = 0

            For i = 0 To BofEl.Count - 1
                A_Br = A_Br + CDbl(mBx.Item(i))
                A_Bt = A_Bt + CDbl(mBy.Item(i))
            Next i

            ' With an empty BofEl both sums are 0 and 0 / 0 gives NaN for a Double, which the
            ' check below turns into 0.
            A_Br = A_Br / (BofEl.Count)
            A_Bt = A_Bt / (BofEl.Count)
            B_sq = (A_Br ^ 2 + A_Bt ^ 2) ^ 0.5

            ' Any NaN, whether from an empty list or from NaN in the stored values, is reported as
            ' a field of 0.
            If Double.IsNaN(B_sq) Then
                B_sq = 0
            End If

            Return B_sq ' ,field  !output
        End Get
    End Property
#End Region
    Public Property MeshElements() As ArrayList
        Get
            Return mMeshEl
        End Get
        Set(ByVal Value As ArrayList)
            mMeshEl = Value
        End Set
    End Property
#Region " IBObjectType "
    ''' <summary>
    ''' A point draws itself, so its list always holds exactly one entry, the point itself.
    ''' </summary>
    Public ReadOnly Property Points() As ArrayList Implements IBObjectType.Points
        Get
            Dim PointList As New ArrayList
            PointList.Add(Me)
            Return PointList
        End Get
    End Property
    Dim mType As String = "GeoPoint"
    Public Property Type() As String Implements IBObjectType.Type
        Get
            Return mType
        End Get
        Set(ByVal Value As String)
            mType = Value
        End Set
    End Property
    Dim mSize As Single
    Public Property Size() As Single Implements IBObjectType.Size
        Get
            Return mSize
        End Get
        Set(ByVal Value As Single)
            mSize = Value
        End Set
    End Property
    Dim mColor As System.Drawing.Color
    Public Property Color() As System.Drawing.Color Implements IBObjectType.Color
        Get
            Return mColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor = Value
        End Set
    End Property

#End Region
End Class
