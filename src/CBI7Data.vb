''' <summary>
''' Holds an in-memory model as groups of parallel public arrays, each group sized by one count
''' property: geometric points, lines, mesh nodes, node chains, mesh elements, geometric areas,
''' subregions, winding groups, object groups, devices, model components and circuit files, plus
''' two-array link tables between them. Every count setter first stores the value and then
''' re-creates its whole group with that value as upper bound, so each array gets count+1 slots and
''' all earlier contents are reset to defaults. Callers must set a group's count before writing into
''' its arrays and must not set it again once data is filled in. The free-slot lists at the end
''' follow the same pattern, each ptr property resizing and clearing its own array. The NUM_ and
''' _PTR integers beside each group are stored as given; nothing in the class ties them to array
''' sizes.
''' </summary>
Friend Class CBI7Data
    Public NUM_WN As Integer
    Public WN_PTR As Integer
    Public NWN As Integer 'number of entries in winding schedule table
    Public NUM_WN_SW As Integer
    Public WN_SW_PTR As Integer
    Public NWNToSW As Integer 'number of entries in winding switches table
    ''' <summary>
    ''' Separate from NGeoPoints: setting this total allocates nothing, so it may differ from the
    ''' point arrays' size.
    ''' </summary>
    Public NGeoPointsTotal As Integer
    Public PNT_PTR As Integer
    ''' <summary>
    ''' Writing this field directly skips the reallocation in the property, leaving POINT_OK,
    ''' POINT_X and POINT_Y sized for the old count.
    ''' </summary>
    Private mNGeoPoints As Integer 'number of geometric points
    ''' <summary>
    ''' Setting 100 gives POINT_OK, POINT_X and POINT_Y indices 0 to 100 (101 slots), all False or
    ''' 0; setting -1 gives empty arrays.
    ''' </summary>
    Public Property NGeoPoints() As Integer
        Get
            NGeoPoints = mNGeoPoints
        End Get
        Set(ByVal Value As Integer)
            mNGeoPoints = Value
            ' Runs after the store because Redim_Point_attributes reads mNGeoPoints for the new
            ' bound.
            Redim_Point_attributes()
        End Set
    End Property
    ''' <summary>
    ''' ReDim without Preserve builds new arrays, so setting NGeoPoints again, even to the same
    ''' value, wipes all coordinates and flags.
    ''' </summary>
    Private Sub Redim_Point_attributes()
        '--- dimension some point attributes
        ReDim Me.POINT_OK(mNGeoPoints)
        ReDim Me.POINT_X(mNGeoPoints)
        ReDim Me.POINT_Y(mNGeoPoints)
    End Sub
    ''' <summary>
    ''' Nothing until NGeoPoints is first set; every element is False right after each resize.
    ''' </summary>
    Public POINT_OK() As Boolean 'deleted (moved) flag for points
    Public POINT_X() As Single 'x-location of geometric points
    Public POINT_Y() As Single 'y-location of points
    Public NUM_LIN As Integer
    Public LIN_PTR As Integer
    Private mNGeoObjects As Integer 'number of geometric objects
    ''' <summary>
    ''' Sizes the three LINE_ arrays together, so an index valid in one of them is valid in all
    ''' three.
    ''' </summary>
    Public Property NGeoObjects() As Integer
        Get
            NGeoObjects = mNGeoObjects
        End Get
        Set(ByVal Value As Integer)
            mNGeoObjects = Value
            Redim_Line_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Discards every stored line endpoint and flag; reload them after any change of NGeoObjects.
    ''' </summary>
    Private Sub Redim_Line_attributes()
        '--- dimension some line attributes
        ReDim Me.LINE_OK(mNGeoObjects)
        ReDim Me.LINE_Start(mNGeoObjects)
        ReDim Me.LINE_End(mNGeoObjects)
    End Sub
    Public LINE_OK() As Boolean 'deleted (moved) flag for lines
    ''' <summary>
    ''' Short, so a stored point index must fit -32768 to 32767 even though the point count is an
    ''' Integer.
    ''' </summary>
    Public LINE_Start() As Short 'starting point index
    Public LINE_End() As Short 'ending point index

    Public NUM_NOD As Integer
    Public NOD_PTR As Integer
    Private mNMeshNodes As Integer 'number of mesh nodes
    ''' <summary>
    ''' Sizes eleven node arrays at once; e.g. a value of 0 still leaves one slot, index 0, in each.
    ''' </summary>
    Public Property NMeshNodes() As Integer
        Get
            NMeshNodes = mNMeshNodes
        End Get
        Set(ByVal Value As Integer)
            mNMeshNodes = Value
            Redim_Node_attributes()
        End Set
    End Property
    ''' <summary>
    ''' All node coordinates, radii, angles and potentials return to 0 and the valid flags to False
    ''' on every call.
    ''' </summary>
    Private Sub Redim_Node_attributes()
        '--- dimension some node attributes
        ReDim Me.NODE_ISA_ND_VALID(mNMeshNodes)
        ReDim Me.Node_ElPointer(mNMeshNodes)
        ReDim Me.Node_Rad(mNMeshNodes)
        ReDim Me.Node_Angle(mNMeshNodes)
        ReDim Me.Node_BondCond(mNMeshNodes)
        ReDim Me.Node_PerNode(mNMeshNodes)
        ReDim Me.Node_SVPointer(mNMeshNodes)
        ReDim Me.Node_X(mNMeshNodes)
        ReDim Me.Node_Y(mNMeshNodes)
        ReDim Me.Node_VRe(mNMeshNodes)
        ReDim Me.Node_VIm(mNMeshNodes)
    End Sub
    Public NODE_ISA_ND_VALID() As Boolean 'deleted (moved) flag for nodes
    Public Node_ElPointer() As Integer
    ''' <summary>
    ''' Sized with the other node arrays, one entry per index from 0 to NMeshNodes.
    ''' </summary>
    Public Node_Rad() As Single
    Public Node_Angle() As Single
    Public Node_BondCond() As Short
    Public Node_PerNode() As Integer
    Public Node_SVPointer() As Integer
    Public Node_X() As Single
    Public Node_Y() As Single
    ''' <summary>
    ''' Reset to 0 with every resize, so a computed solution is lost if NMeshNodes is set
    ''' afterwards.
    ''' </summary>
    Public Node_VRe() As Single 'real potential
    Public Node_VIm() As Single 'imaginary potential
    '--- deleted elements attached to nodes
    Public NUM_NDEL As Integer
    Public NDEL_PTR As Integer
    Private mNMeshNodeToMeshElements As Integer 'number of mesh nodes to mesh elements
    ''' <summary>
    ''' Sizes only NOD_Meshelement and NOD_NextLocalNode; this count is set on its own and need not
    ''' equal NMeshNodes.
    ''' </summary>
    Public Property NMeshNodeToMeshElements() As Integer
        Get
            NMeshNodeToMeshElements = mNMeshNodeToMeshElements
        End Get
        Set(ByVal Value As Integer)
            mNMeshNodeToMeshElements = Value
            Redim_ELNode_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Both link arrays are cleared to 0 on every call.
    ''' </summary>
    Private Sub Redim_ELNode_attributes()
        '--- dimension some ELNode attributes
        ReDim Me.NOD_Meshelement(mNMeshNodeToMeshElements)
        ReDim Me.NOD_NextLocalNode(mNMeshNodeToMeshElements)
    End Sub
    Public NOD_Meshelement() As Integer
    Public NOD_NextLocalNode() As Integer

    Public NUM_NDCH As Integer
    Public NDCH_PTR As Integer
    Private mNNodeChains As Integer 'number of chains
    ''' <summary>
    ''' Sizes the four NDCHN_ arrays together with upper bound equal to the count.
    ''' </summary>
    Public Property NNodeChains() As Integer
        Get
            NNodeChains = mNNodeChains
        End Get
        Set(ByVal Value As Integer)
            mNNodeChains = Value
            Redim_NodeChain_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Rebuilds chain start, end and valid flags from scratch; earlier chain data is not kept.
    ''' </summary>
    Private Sub Redim_NodeChain_attributes()
        '--- dimension some NodeChain attributes
        ReDim Me.NDCHN_ISA_NC_VALID(mNNodeChains)
        ReDim Me.NDCHN_Start(mNNodeChains)
        ReDim Me.NDCHN_End(mNNodeChains)
        ReDim Me.NDCHN_ISA_NDCHN_REC_NC_NOD_MID(mNNodeChains)
    End Sub
    Public NDCHN_ISA_NC_VALID() As Boolean 'deleted (moved) flag for chains
    Public NDCHN_Start() As Integer
    Public NDCHN_End() As Integer
    Public NDCHN_ISA_NDCHN_REC_NC_NOD_MID() As Integer

    Public NUM_ELE As Integer
    Public ELE_PTR As Integer
    Private mNMeshElements As Integer 'number of mesh elements
    ''' <summary>
    ''' Sizes eight element arrays, from the valid flag to the magnetisation pair ELEM_MagX and
    ''' ELEM_MagY.
    ''' </summary>
    Public Property NMeshElements() As Integer
        Get
            NMeshElements = mNMeshElements
        End Get
        Set(ByVal Value As Integer)
            mNMeshElements = Value
            Redim_Element_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Without Preserve every element attribute, including ELEM_AreaNum and reluctivities, returns
    ''' to default.
    ''' </summary>
    Private Sub Redim_Element_attributes()
        '--- dimension some Element attributes
        ReDim Me.ELEM_ISA_EL_VALID(mNMeshElements)
        ReDim Me.ELEM_NextNodeLocal(mNMeshElements)
        ReDim Me.ELEM_ElementType(mNMeshElements)
        ReDim Me.ELEM_AreaNum(mNMeshElements)
        ReDim Me.ELEM_RelucX(mNMeshElements)
        ReDim Me.ELEM_RelucY(mNMeshElements)
        ReDim Me.ELEM_MagX(mNMeshElements)
        ReDim Me.ELEM_MagY(mNMeshElements)
    End Sub
    Public ELEM_ISA_EL_VALID() As Boolean 'deleted (moved) flag for elements
    Public ELEM_NextNodeLocal() As Integer
    Public ELEM_ElementType() As Short
    ''' <summary>
    ''' Short, so area numbers above 32767 cannot be stored here while NGeoAreas is an Integer.
    ''' </summary>
    Public ELEM_AreaNum() As Short
    Public ELEM_RelucX() As Single
    Public ELEM_RelucY() As Single
    Public ELEM_MagX() As Single
    Public ELEM_MagY() As Single

    Public NUM_ELND As Integer
    Public ELND_PTR As Integer
    Private mNMeshElementsToMeshNodes As Integer 'number of MeshElementsToMeshNodes
    ''' <summary>
    ''' Sizes the ELE_MeshNode and ELE_NextPointer pair independently of NMeshElements.
    ''' </summary>
    Public Property NMeshElementsToMeshNodes() As Integer
        Get
            NMeshElementsToMeshNodes = mNMeshElementsToMeshNodes
        End Get
        Set(ByVal Value As Integer)
            mNMeshElementsToMeshNodes = Value
            Redim_NodeEl_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Clears both arrays of the pair; any chain held in ELE_NextPointer is lost.
    ''' </summary>
    Private Sub Redim_NodeEl_attributes()
        '--- dimension some NodeEl attributes
        ReDim Me.ELE_MeshNode(mNMeshElementsToMeshNodes)
        ReDim Me.ELE_NextPointer(mNMeshElementsToMeshNodes)
    End Sub
    Public ELE_MeshNode() As Integer
    Public ELE_NextPointer() As Integer

    Public NUM_SPEL As Integer
    Public SPEL_PTR As Integer
    Private mNGeoAreas As Integer 'number of geometric areas
    ''' <summary>
    ''' Sizes all fourteen SUPEL_ arrays, so every area attribute shares index range 0 to the count.
    ''' </summary>
    Public Property NGeoAreas() As Integer
        Get
            NGeoAreas = mNGeoAreas
        End Get
        Set(ByVal Value As Integer)
            mNGeoAreas = Value
            Redim_SuperEl_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Resets material numbers, velocities, conductivities, lengths and current densities to 0 and
    ''' flags to False.
    ''' </summary>
    Private Sub Redim_SuperEl_attributes()
        '--- dimension some superel attributes
        ReDim Me.SUPEL_ISA_SE_VALID(mNGeoAreas)
        ReDim Me.SUPEL_NextNodeChainPointer(mNGeoAreas)
        ReDim Me.SUPEL_NextElementPointer(mNGeoAreas)
        ReDim Me.SUPEL_FemagColor(mNGeoAreas)
        ReDim Me.SUPEL_MaterialNum(mNGeoAreas)
        ReDim Me.SUPEL_ConType(mNGeoAreas)
        ReDim Me.SUPEL_VelSys(mNGeoAreas)
        ReDim Me.SUPEL_Subregion(mNGeoAreas)
        ReDim Me.SUPEL_Vel1(mNGeoAreas)
        ReDim Me.SUPEL_Vel2(mNGeoAreas)
        ReDim Me.SUPEL_Cond(mNGeoAreas)
        ReDim Me.SUPEL_Length(mNGeoAreas)
        ReDim Me.SUPEL_Curd_re(mNGeoAreas)
        ReDim Me.SUPEL_Curd_im(mNGeoAreas)
    End Sub
    Public SUPEL_ISA_SE_VALID() As Boolean
    Public SUPEL_NextNodeChainPointer() As Integer
    Public SUPEL_NextElementPointer() As Integer
    Public SUPEL_FemagColor() As Short
    Public SUPEL_MaterialNum() As Short
    Public SUPEL_ConType() As Short
    Public SUPEL_VelSys() As Short
    ''' <summary>
    ''' Short, so any subregion index kept here must fit the Short range.
    ''' </summary>
    Public SUPEL_Subregion() As Short
    Public SUPEL_Vel1() As Single
    Public SUPEL_Vel2() As Single
    Public SUPEL_Cond() As Single
    Public SUPEL_Length() As Single
    Public SUPEL_Curd_re() As Single
    Public SUPEL_Curd_im() As Single

    '--- SUPER-ELEMENT to NODE_CHAIN DESCRIPTION
    Public NUM_SPEL_NDCH As Integer
    Public SPEL_NDCH_PTR As Integer
    Private mNGeoAreasToNodeChains As Integer 'number of superel to nodechain
    ''' <summary>
    ''' Sizes SE_NodeChain and SE_NodeChainNextPointer together, independently of NGeoAreas and
    ''' NNodeChains.
    ''' </summary>
    Public Property NGeoAreasToNodeChains() As Integer
        Get
            NGeoAreasToNodeChains = mNGeoAreasToNodeChains
        End Get
        Set(ByVal Value As Integer)
            mNGeoAreasToNodeChains = Value
            Redim_NodeSuper_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Both arrays are cleared to 0, dropping every area-to-chain entry.
    ''' </summary>
    Private Sub Redim_NodeSuper_attributes()
        '--- dimension some nodesuper attributes
        ReDim Me.SE_NodeChain(mNGeoAreasToNodeChains)
        ReDim Me.SE_NodeChainNextPointer(mNGeoAreasToNodeChains)
    End Sub
    Public SE_NodeChain() As Integer
    Public SE_NodeChainNextPointer() As Integer

    '--- SUPER-ELEMENT to MESH ELEMENT DESCRIPTION
    Public NUM_SE_EL As Integer
    Public SE_EL_PTR As Integer
    Private mNGeoAreasToMeshElements As Integer 'number of superel to meshelements
    ''' <summary>
    ''' Sizes SE_MeshElement and SE_MeshElementNextPointer together; this count is set separately
    ''' from NMeshElements.
    ''' </summary>
    Public Property NGeoAreasToMeshElements() As Integer
        Get
            NGeoAreasToMeshElements = mNGeoAreasToMeshElements
        End Get
        Set(ByVal Value As Integer)
            mNGeoAreasToMeshElements = Value
            Redim_ElSuper_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Old area-to-element entries are discarded on each call.
    ''' </summary>
    Private Sub Redim_ElSuper_attributes()
        '--- dimension some elsuper attributes
        ReDim Me.SE_MeshElement(mNGeoAreasToMeshElements)
        ReDim Me.SE_MeshElementNextPointer(mNGeoAreasToMeshElements)
    End Sub
    Public SE_MeshElement() As Integer
    Public SE_MeshElementNextPointer() As Integer

    '--- finite element SUBREGION DESCRIPTION
    Public NUM_SR As Integer
    Public SR_PTR As Integer
    Private mNSubregions As Integer 'number of subregions
    ''' <summary>
    ''' Sizes all fourteen SR_ arrays, including the SR_Name strings.
    ''' </summary>
    Public Property NSubregions() As Integer
        Get
            NSubregions = mNSubregions
        End Get
        Set(ByVal Value As Integer)
            mNSubregions = Value
            Redim_SubRegion_attributes()
        End Set
    End Property

    ''' <summary>
    ''' SR_Name entries become Nothing, not empty text, after every resize, so readers must allow
    ''' for Nothing.
    ''' </summary>
    Private Sub Redim_SubRegion_attributes()
        '--- dimension some subregion attributes
        ReDim Me.SR_ISA_SR_VALID(mNSubregions)
        ReDim Me.SR_NextPointer(mNSubregions)
        ReDim Me.SR_FemagType(mNSubregions)
        ReDim Me.SR_FemagColor(mNSubregions)
        ReDim Me.SR_Name(mNSubregions)
        ReDim Me.SR_Cur_Dir(mNSubregions)
        ReDim Me.SR_WB_Key(mNSubregions)
        ReDim Me.SR_Nturns(mNSubregions)
        ReDim Me.SR_SvPointer(mNSubregions)
        ReDim Me.SR_Array(mNSubregions)
        ReDim Me.SR_GCur_re(mNSubregions)
        ReDim Me.SR_GCur_im(mNSubregions)
        ReDim Me.SR_Volt_re(mNSubregions)
        ReDim Me.SR_Volt_im(mNSubregions)
    End Sub
    Public SR_ISA_SR_VALID() As Boolean
    ''' <summary>
    ''' Short, so an index stored here must fit -32768 to 32767 while NSubregions is an Integer.
    ''' </summary>
    Public SR_NextPointer() As Short
    Public SR_FemagType() As Short
    Public SR_FemagColor() As Short
    Public SR_Name() As String
    Public SR_Cur_Dir() As Short
    Public SR_WB_Key() As Short
    Public SR_Nturns() As Short
    Public SR_SvPointer() As Short
    Public SR_Array() As Single
    Public SR_GCur_re() As Single
    Public SR_GCur_im() As Single
    Public SR_Volt_re() As Single
    Public SR_Volt_im() As Single

    '--- SUBREGION TO GEOMETRIC AREA DESCRIPTION
    Public NUM_SR_SE As Integer
    Public SR_SE_PTR As Integer
    Private mNSubregionsToGeoAreas As Integer 'number of subregions to geo areas
    ''' <summary>
    ''' Sizes SR_GeoArea and SR_GeoAreaNextPointer together with upper bound equal to the count.
    ''' </summary>
    Public Property NSubregionsToGeoAreas() As Integer
        Get
            NSubregionsToGeoAreas = mNSubregionsToGeoAreas
        End Get
        Set(ByVal Value As Integer)
            mNSubregionsToGeoAreas = Value
            Redim_SuperSub_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Clears both link arrays; entries must be written again after any new count.
    ''' </summary>
    Private Sub Redim_SuperSub_attributes()
        '--- dimension some superelsub attributes
        ReDim Me.SR_GeoArea(mNSubregionsToGeoAreas)
        ReDim Me.SR_GeoAreaNextPointer(mNSubregionsToGeoAreas)
    End Sub
    ''' <summary>
    ''' Short, so geometric area indices above 32767 cannot be held in this table.
    ''' </summary>
    Public SR_GeoArea() As Short
    Public SR_GeoAreaNextPointer() As Short

    Public NUM_WB As Integer
    Public WB_PTR As Integer
    Private mNWB As Integer 'number of winding groups
    ''' <summary>
    ''' Sizes all fourteen WB_ arrays, from the valid flag to the impedance pair WB_IMPZ_re and
    ''' WB_IMPZ_im.
    ''' </summary>
    Public Property NWB() As Integer
        Get
            NWB = mNWB
        End Get
        Set(ByVal Value As Integer)
            mNWB = Value
            Redim_Windings_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Resets names to Nothing, turns and keys to 0, and currents, voltages and impedances to 0.
    ''' </summary>
    Private Sub Redim_Windings_attributes()
        '--- dimension some winding attributes
        ReDim Me.WB_ISA_WB_VALID(mNWB)
        ReDim Me.WB_NextPointer(mNWB)
        ReDim Me.WB_FemagColor(mNWB)
        ReDim Me.WB_Name(mNWB)
        ReDim Me.WB_Nturns(mNWB)
        ReDim Me.WB_Subregion(mNWB)
        ReDim Me.WB_WB_Key(mNWB)
        ReDim Me.WB_UnitRes(mNWB)
        ReDim Me.WB_GCur_re(mNWB)
        ReDim Me.WB_GCur_im(mNWB)
        ReDim Me.WB_Volt_re(mNWB)
        ReDim Me.WB_Volt_im(mNWB)
        ReDim Me.WB_IMPZ_re(mNWB)
        ReDim Me.WB_IMPZ_im(mNWB)
    End Sub
    Public WB_ISA_WB_VALID() As Boolean
    Public WB_NextPointer() As Short
    Public WB_FemagColor() As Short
    Public WB_Name() As String
    Public WB_Nturns() As Short 'number of turns per branch or per conductor
    Public WB_Subregion() As Short
    Public WB_WB_Key() As Short
    Public WB_UnitRes() As Single
    Public WB_GCur_re() As Single
    Public WB_GCur_im() As Single
    Public WB_Volt_re() As Single
    Public WB_Volt_im() As Single
    Public WB_IMPZ_re() As Single
    Public WB_IMPZ_im() As Single

    '--- WINDING GROUP TO SUBREGION
    Public NUM_WB_SR As Integer
    Public WB_SR_PTR As Integer
    Private mNWBToSubregions As Integer 'number of winding to subregions
    ''' <summary>
    ''' Sizes WB_SR_SubRegion and WB_SR_NextPointer together, independently of NWB.
    ''' </summary>
    Public Property NWBToSubregions() As Integer
        Get
            NWBToSubregions = mNWBToSubregions
        End Get
        Set(ByVal Value As Integer)
            mNWBToSubregions = Value
            Redim_SubWinding_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Both Short arrays are cleared on every call.
    ''' </summary>
    Private Sub Redim_SubWinding_attributes()
        '--- dimension some windingsub attributes
        ReDim Me.WB_SR_SubRegion(mNWBToSubregions)
        ReDim Me.WB_SR_NextPointer(mNWBToSubregions)
    End Sub
    Public WB_SR_SubRegion() As Short
    Public WB_SR_NextPointer() As Short

    Public NUM_OB As Integer
    Public OB_PTR As Integer
    Private mNOB As Integer 'number of object groups
    ''' <summary>
    ''' Sizes six OB_ arrays; the two String arrays start as Nothing after each resize.
    ''' </summary>
    Public Property NOB() As Integer
        Get
            NOB = mNOB
        End Get
        Set(ByVal Value As Integer)
            mNOB = Value
            Redim_Object_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Clears every object name, file name, colour, key and pointer at once.
    ''' </summary>
    Private Sub Redim_Object_attributes()
        '--- dimension some object attributes
        ReDim Me.OB_ISA_OB_VALID(mNOB)
        ReDim Me.OB_ISA_OB_SR_PNTR(mNOB)
        ReDim Me.OB_ISA_OB_REC_OB_COL(mNOB)
        ReDim Me.OB_ISA_OB_REC_OB_DV_KEY(mNOB)
        ReDim Me.OB_ISA_OB_REC_OB_NAME(mNOB)
        ReDim Me.OB_ISA_OB_REC_OB_FILNAME(mNOB)
    End Sub
    Public OB_ISA_OB_VALID() As Boolean
    Public OB_ISA_OB_SR_PNTR() As Short
    Public OB_ISA_OB_REC_OB_COL() As Short
    Public OB_ISA_OB_REC_OB_DV_KEY() As Short
    Public OB_ISA_OB_REC_OB_NAME() As String
    Public OB_ISA_OB_REC_OB_FILNAME() As String

    '--- object to subregion
    Public NUM_OB_SR As Integer
    Public OB_SR_PTR As Integer
    Private mNOBToSubregions As Integer 'number of objectsub subregions
    ''' <summary>
    ''' Sizes OB_SR_ISA_SR_KEY and OB_SR_ISA_NXT_SR_PNTR together, separately from NOB.
    ''' </summary>
    Public Property NOBToSubregions() As Integer
        Get
            NOBToSubregions = mNOBToSubregions
        End Get
        Set(ByVal Value As Integer)
            mNOBToSubregions = Value
            Redim_SubObject_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Both arrays return to 0, dropping all object-to-subregion entries.
    ''' </summary>
    Private Sub Redim_SubObject_attributes()
        '--- dimension some objectsub attributes
        ReDim Me.OB_SR_ISA_SR_KEY(mNOBToSubregions)
        ReDim Me.OB_SR_ISA_NXT_SR_PNTR(mNOBToSubregions)
    End Sub
    Public OB_SR_ISA_SR_KEY() As Short
    Public OB_SR_ISA_NXT_SR_PNTR() As Short

    Public NUM_DV As Integer
    Public DV_PTR As Integer
    Private mNDV As Integer 'number of devices
    ''' <summary>
    ''' Sizes the three DV_ arrays together with upper bound equal to the count.
    ''' </summary>
    Public Property NDV() As Integer
        Get
            NDV = mNDV
        End Get
        Set(ByVal Value As Integer)
            mNDV = Value
            Redim_Device_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Device file names become Nothing and pointers 0 on every call.
    ''' </summary>
    Private Sub Redim_Device_attributes()
        '--- dimension some device attributes
        ReDim Me.DV_ISA_DV_VALID(mNDV)
        ReDim Me.DV_ISA_DV_OB_PNTR(mNDV)
        ReDim Me.DV_ISA_DV_REC_DV_FILNAME(mNDV)
    End Sub
    Public DV_ISA_DV_VALID() As Boolean
    ''' <summary>
    ''' Integer, unlike the Short keys in DV_OB_ISA_OB_KEY that this group sits beside.
    ''' </summary>
    Public DV_ISA_DV_OB_PNTR() As Integer
    Public DV_ISA_DV_REC_DV_FILNAME() As String

    Public NUM_DV_OB As Integer
    Public DV_OB_PTR As Integer
    Private mNDVToOB As Integer 'number of device objectsub
    ''' <summary>
    ''' Sizes DV_OB_ISA_OB_KEY and DV_OB_ISA_NXT_OB_PNTR together, independently of NDV.
    ''' </summary>
    Public Property NDVToOB() As Integer
        Get
            NDVToOB = mNDVToOB
        End Get
        Set(ByVal Value As Integer)
            mNDVToOB = Value
            Redim_ObjectDevice_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Both Short arrays are cleared on every call.
    ''' </summary>
    Private Sub Redim_ObjectDevice_attributes()
        '--- dimension some ObjectDevice attributes
        ReDim Me.DV_OB_ISA_OB_KEY(mNDVToOB)
        ReDim Me.DV_OB_ISA_NXT_OB_PNTR(mNDVToOB)
    End Sub
    Public DV_OB_ISA_OB_KEY() As Short
    Public DV_OB_ISA_NXT_OB_PNTR() As Short

    Public NUM_MC As Integer
    Public MC_PTR As Integer
    Private mNMC As Integer 'number of model components in the file
    ''' <summary>
    ''' Sizes four MC_ arrays: one Boolean flag and three String fields.
    ''' </summary>
    Public Property NMC() As Integer
        Get
            NMC = mNMC
        End Get
        Set(ByVal Value As Integer)
            mNMC = Value
            Redim_MC_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Directory names, names and titles all reset to Nothing.
    ''' </summary>
    Private Sub Redim_MC_attributes()
        '--- dimension some model component attributes
        ReDim Me.MC_ISA_MC_VALID(mNMC)
        ReDim Me.MC_ISA_MC_REC_MC_DIRNAM(mNMC)
        ReDim Me.MC_ISA_MC_REC_MC_NAME(mNMC)
        ReDim Me.MC_ISA_MC_REC_MC_TITLE(mNMC)
    End Sub
    Public MC_ISA_MC_VALID() As Boolean
    Public MC_ISA_MC_REC_MC_DIRNAM() As String
    Public MC_ISA_MC_REC_MC_NAME() As String
    Public MC_ISA_MC_REC_MC_TITLE() As String

    '--- circuit file description
    Public NUM_CF As Integer
    Public CF_PTR As Integer
    Private mNCF As Integer 'number of circuit files in the file
    ''' <summary>
    ''' Sizes the three CF_ arrays together with upper bound equal to the count.
    ''' </summary>
    Public Property NCF() As Integer
        Get
            NCF = mNCF
        End Get
        Set(ByVal Value As Integer)
            mNCF = Value
            Redim_CF_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Circuit file names become Nothing and pointers 0 on every call.
    ''' </summary>
    Private Sub Redim_CF_attributes()
        '--- dimension some circuit file attributes
        ReDim Me.CF_ISA_CF_VALID(mNCF)
        ReDim Me.CF_ISA_CF_MC_PNTR(mNCF)
        ReDim Me.CF_ISA_CF_REC_CF_NAME(mNCF)
    End Sub
    Public CF_ISA_CF_VALID() As Boolean
    Public CF_ISA_CF_MC_PNTR() As Short
    Public CF_ISA_CF_REC_CF_NAME() As String

    '--- model component to circuit files
    Public NUM_CF_MC As Integer
    Public CF_MC_PTR As Integer
    Private mNCF_MC As Integer 'number of model components to circuit files 
    ''' <summary>
    ''' Sizes CF_MC_ISA_MC_KEY and CF_MC_ISA_NXT_MC_PNTR together, separately from NMC and NCF.
    ''' </summary>
    Public Property NCF_MC() As Integer
        Get
            NCF_MC = mNCF_MC
        End Get
        Set(ByVal Value As Integer)
            mNCF_MC = Value
            Redim_MCCF_attributes()
        End Set
    End Property
    ''' <summary>
    ''' Both Short arrays are cleared, dropping every component-to-circuit-file entry.
    ''' </summary>
    Private Sub Redim_MCCF_attributes()
        '--- dimension some model component circuit file attributes
        ReDim Me.CF_MC_ISA_MC_KEY(mNCF_MC)
        ReDim Me.CF_MC_ISA_NXT_MC_PNTR(mNCF_MC)
    End Sub
    Public CF_MC_ISA_MC_KEY() As Short
    Public CF_MC_ISA_NXT_MC_PNTR() As Short

    ''' <summary>
    ''' Starts at 0, yet point_free__ stays Nothing until point_free_ptr__ is set, because the
    ''' initializer does not run the setter.
    ''' </summary>
    Private Npoint_free_ptr__ As Integer = 0
    Public point_free__() As Integer

    Private Nline_free_ptr__ As Integer = 0
    Public line_free_() As Integer

    Private Nnod_free_ptr__ As Integer = 0
    Public nod_free_() As Integer

    Private Nnod_ele_free_ptr__ As Integer = 0
    Public nod_ele_free_() As Integer

    Private Nele_free_ptr__ As Integer = 0
    Public ele_free_() As Integer

    Private Nele_nod_free_ptr__ As Integer = 0
    Public ele_nod_free_() As Integer

    Private Nndchn_free_ptr__ As Integer = 0
    Public ndchn_free_() As Integer

    Private Nsupel_free_ptr__ As Integer = 0
    Public supel_free_() As Integer

    Private Nse_ndchn_free_ptr__ As Integer = 0
    Public se_ndchn_free_() As Integer

    Private Nse_el_free_ptr__ As Integer = 0
    Public se_el_free_() As Integer

    Private Nsr_se_free_ptr__ As Integer = 0
    Public sr_se_free_() As Integer

    Private Nob_sr_free_ptr__ As Integer = 0
    Public ob_sr_free_() As Integer


    ''' <summary>
    ''' The setter always reallocates and clears point_free__; e.g. setting 5 gives indices 0 to 5,
    ''' all 0, so entries written before are lost.
    ''' </summary>
    Public Property point_free_ptr__() As Integer
        Get
            point_free_ptr__ = Npoint_free_ptr__
        End Get
        Set(ByVal Value As Integer)
            Npoint_free_ptr__ = Value
            ReDim Me.point_free__(Npoint_free_ptr__)
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as point_free_ptr__: each set rebuilds line_free_ with the new value as upper
    ''' bound.
    ''' </summary>
    Public Property line_free_ptr__() As Integer
        Get
            line_free_ptr__ = Nline_free_ptr__
        End Get
        Set(ByVal Value As Integer)
            Nline_free_ptr__ = Value
            ReDim Me.line_free_(Nline_free_ptr__)
        End Set
    End Property

    ''' <summary>
    ''' Each set rebuilds nod_free_ with upper bound equal to the value, zeroing what it held.
    ''' </summary>
    Public Property nod_free_ptr__() As Integer
        Get
            nod_free_ptr__ = Nnod_free_ptr__
        End Get
        Set(ByVal Value As Integer)
            Nnod_free_ptr__ = Value
            ReDim Me.nod_free_(Nnod_free_ptr__)
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds nod_ele_free_ on every set; its size does not follow NMeshNodeToMeshElements.
    ''' </summary>
    Public Property nod_ele_free_ptr__() As Integer
        Get
            nod_ele_free_ptr__ = Nnod_ele_free_ptr__
        End Get
        Set(ByVal Value As Integer)
            Nnod_ele_free_ptr__ = Value
            ReDim Me.nod_ele_free_(Nnod_ele_free_ptr__)
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds ele_free_ with the new upper bound and clears all entries.
    ''' </summary>
    Public Property ele_free_ptr__() As Integer
        Get
            ele_free_ptr__ = Nele_free_ptr__
        End Get
        Set(ByVal Value As Integer)
            Nele_free_ptr__ = Value
            ReDim Me.ele_free_(Nele_free_ptr__)
        End Set
    End Property

    ''' <summary>
    ''' Each set reallocates ele_nod_free_, so it sizes the list rather than moving over kept
    ''' entries.
    ''' </summary>
    Public Property ele_nod_free_ptr__() As Integer
        Get
            ele_nod_free_ptr__ = Nele_nod_free_ptr__
        End Get
        Set(ByVal Value As Integer)
            Nele_nod_free_ptr__ = Value
            ReDim Me.ele_nod_free_(Nele_nod_free_ptr__)
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds ndchn_free_ on every set, discarding earlier entries.
    ''' </summary>
    Public Property ndchn_free_ptr__() As Integer
        Get
            ndchn_free_ptr__ = Nndchn_free_ptr__
        End Get
        Set(ByVal Value As Integer)
            Nndchn_free_ptr__ = Value
            ReDim Me.ndchn_free_(Nndchn_free_ptr__)
        End Set
    End Property

    ''' <summary>
    ''' Each set reallocates supel_free_ with the given upper bound, all entries 0.
    ''' </summary>
    Public Property supel_free_ptr__() As Integer
        Get
            supel_free_ptr__ = Nsupel_free_ptr__
        End Get
        Set(ByVal Value As Integer)
            Nsupel_free_ptr__ = Value
            ReDim Me.supel_free_(Nsupel_free_ptr__)
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds se_ndchn_free_ from scratch on every set.
    ''' </summary>
    Public Property se_ndchn_free_ptr__() As Integer
        Get
            se_ndchn_free_ptr__ = Nse_ndchn_free_ptr__
        End Get
        Set(ByVal Value As Integer)
            Nse_ndchn_free_ptr__ = Value
            ReDim Me.se_ndchn_free_(Nse_ndchn_free_ptr__)
        End Set
    End Property

    ''' <summary>
    ''' Each set reallocates se_el_free_, so set it before filling the list.
    ''' </summary>
    Public Property se_el_free_ptr__() As Integer
        Get
            se_el_free_ptr__ = Nse_el_free_ptr__
        End Get
        Set(ByVal Value As Integer)
            Nse_el_free_ptr__ = Value
            ReDim Me.se_el_free_(Nse_el_free_ptr__)
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds sr_se_free_ with the given upper bound and clears it.
    ''' </summary>
    Public Property sr_se_free_ptr__() As Integer
        Get
            sr_se_free_ptr__ = Nsr_se_free_ptr__
        End Get
        Set(ByVal Value As Integer)
            Nsr_se_free_ptr__ = Value
            ReDim Me.sr_se_free_(Nsr_se_free_ptr__)
        End Set
    End Property

    ''' <summary>
    ''' Last of the free lists; each set reallocates ob_sr_free_ and zeroes every entry.
    ''' </summary>
    Public Property ob_sr_free_ptr__() As Integer
        Get
            ob_sr_free_ptr__ = Nob_sr_free_ptr__
        End Get
        Set(ByVal Value As Integer)
            Nob_sr_free_ptr__ = Value
            ReDim Me.ob_sr_free_(Nob_sr_free_ptr__)
        End Set
    End Property

End Class
