Imports System
Imports System.IO


''' <summary>
''' Reads FEMAG model data into a shared CBGlobal. It parses either a binary pair through
''' CBBinaryReader or fixed-width ASCII rows, and appends each entity through mGlobal's Add methods.
''' It then resolves the files' linked index tables into per-entity member lists. Every entity list
''' is seeded with a Nothing entry before filling, so entity n sits at index n.
''' </summary>
Friend Class CBFEMAGReader

    ''' <summary>
    ''' Rows of the ASCII file being parsed, indexed from 0. All ASCII section routines read it
    ''' through one shared row cursor, and it is set back to Nothing once parsing ends.
    ''' </summary>
    Private mFemagData As ArrayList
    ''' <summary>
    ''' Either the path given to the file constructor or the literal "sFEM" for byte arrays. The
    ''' .a7a path, the binary reader and mGlobal.Filename are all derived from it.
    ''' </summary>
    Private mFileName As String

    ''' <summary>
    ''' Column widths of the fixed-width ASCII fields: 10 characters for most integers, 5 for short
    ''' integers, 15 for reals and 2 for logical flags. Field offsets in the parsers are sums of
    ''' these widths, so the fourth real on a row starts at 45.
    ''' </summary>
    Private Int10 As Integer = 10
    Private Int5 As Integer = 5
    Private Dbl15 As Integer = 15
    Private Bol As Integer = 2

    ''' <summary>
    ''' Applied to the lengths read from the files: geometry points, node radius and coordinates,
    ''' and the display window. A stored 0.0125 becomes 12.5 in the model. Angles, material values
    ''' and electrical values are left as stored.
    ''' </summary>
    Private mScaleFactor As Double = 1000
    ''' <summary>
    ''' Every parser writes into this model and GlobalData hands it out. It is created here, and the
    ''' read routines create a new one only if it has been set to Nothing.
    ''' </summary>
    Private mGlobal As CBGlobal = New CBGlobal

    ''' <summary>
    ''' Receives the binary reader's error text when ReadFemagFiles reports failure.
    ''' </summary>
    Private mErrorMessage As String
    ''' <summary>
    ''' Exists only while readDataBynary runs. The parameterless L01 to L09 routines read from it,
    ''' so calling them at any other time ends in a NullReferenceException.
    ''' </summary>
    Private tmpReader As CBBinaryReader

    ''' <summary>
    ''' Chooses the parser from the file extension, compared in upper case so ".I7A" and ".i7a" both
    ''' match. An .i7a file is parsed first, then its sibling .a7a with the same base name. An .i7
    ''' file goes to the binary reader, and any other extension reads nothing.
    ''' </summary>
    Public Sub New(ByVal Filename As String)
        mFileName = Filename
        If Path.GetExtension(Filename).ToUpper = ".i7a".ToUpper Then
            ' Geometry and mesh come from the .i7a rows. The .a7a pass that follows writes only
            ' mGlobal.Parameters and leaves ASCIIFileDone as this pass set it.
            readDataASCIIi7a()
            readDataASCIIa7a()
        ElseIf Path.GetExtension(Filename).ToUpper = ".i7".ToUpper Then
            ' Without byte arrays the binary reader is built from mFileName and opens the files
            ' itself.
            readDataBynary(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Parses a binary pair held in memory. Both arrays must be non-null to be used; if either is
    ''' Nothing, readDataBynary keeps a reader built from the name "sFEM".
    ''' </summary>
    Public Sub New(ByVal i7File() As Byte, ByVal a7File() As Byte)
        mFileName = "sFEM"
        readDataBynary(i7File, a7File)
        ' These assignments clear only the local ByVal parameters; the caller's arrays keep their
        ' contents.
        i7File = Nothing
        a7File = Nothing
    End Sub

    ''' <summary>
    ''' Copies a binary pair into mGlobal. The reader parses the raw files first, then the section
    ''' routines run in a fixed order. L01_Header_i7 comes first because it stores the counts and
    ''' seeds the lists that L02 to L09 fill. If the reader fails, ASCIIFileDone is False and its
    ''' message is kept in mErrorMessage.
    ''' </summary>
    Public Sub readDataBynary(Optional ByVal i7File() As Byte = Nothing, Optional ByVal a7File() As Byte = Nothing)
        ' The binary path uses no ASCII rows, so any left from an earlier parse are dropped.
        mFemagData = Nothing
        If mGlobal Is Nothing Then
            mGlobal = New CBGlobal
        End If

        ' ASCIIFileDone is reset before parsing, so a failed parse never leaves True behind from
        ' an earlier load.
        mGlobal.Loading = False
        mGlobal.Filename = mFileName
        mGlobal.ASCIIFileDone = False

        ' A reader for the named file is built first and replaced only when both byte arrays are
        ' supplied. The And evaluates both null tests, and one missing array keeps the file-based
        ' reader.
        tmpReader = New CBBinaryReader(mFileName)
        If Not i7File Is Nothing And Not a7File Is Nothing Then
            tmpReader = New CBBinaryReader("")
            tmpReader.i7File = i7File
            tmpReader.a7File = a7File
        End If

        ' ReadFemagFiles decides success, and only then are the i7 sections copied. L04 to L09
        ' walk their link tables with the counts that L01_Header_i7 stored in mGlobal.Variables.
        If tmpReader.ReadFemagFiles() Then
            Me.L01_Header_i7()
            Me.L02_GeoPoints()
            Me.L03_GeoObjects()
            Me.L04_MeshNodes()
            Me.L05_Node_Chains()
            Me.L06_Mesh_Elements()
            Me.L07_GeoAreas()
            Me.L08_Subregions()
            Me.L09_Windings()
            Me.mGlobal.ASCIIFileDone = True
        Else
            mGlobal.ASCIIFileDone = False
            mErrorMessage = tmpReader.ErrorMessage
        End If

        Me.L01_Header_a7()
        i7File = Nothing
        a7File = Nothing
        ' Dropping the reader ends its use. The parameterless section routines need a fresh
        ' readDataBynary before they can run again.
        tmpReader = Nothing
    End Sub

    ''' <summary>
    ''' Copies the run parameters from the reader's a7 block into mGlobal.Parameters one field at a
    ''' time. Only the four display values are multiplied by mScaleFactor. Table entries, angles,
    ''' time, speed and the flags keep their stored units, mirroring what L01_Header_a7a does for
    ''' ASCII rows.
    ''' </summary>
    Private Function L01_Header_a7() As Boolean

        Me.mGlobal.Parameters.Version = Me.tmpReader.FemagA7Data.Version
        Me.mGlobal.Parameters.Title = Me.tmpReader.FemagA7Data.Title
        Dim i As Integer
        ' Display and Table use slots 1 to 4; slot 0 is not written here.
        For i = 1 To 4
            Me.mGlobal.Parameters.Display(i) = Me.tmpReader.FemagA7Data.Display(i) * Me.mScaleFactor
            Me.mGlobal.Parameters.Table(i) = Me.tmpReader.FemagA7Data.Table(i)
        Next i

        Me.mGlobal.Parameters.Tab_ang = Me.tmpReader.FemagA7Data.tab_ang
        Me.mGlobal.Parameters.Tab_scal = Me.tmpReader.FemagA7Data.tab_scal
        Me.mGlobal.Parameters.Co_SYS = Me.tmpReader.FemagA7Data.co_sys
        Me.mGlobal.Parameters.loc_inp = Me.tmpReader.FemagA7Data.loc_inp
        Me.mGlobal.Parameters.loc_term = Me.tmpReader.FemagA7Data.loc_term
        Me.mGlobal.Parameters.d_fact = Me.tmpReader.FemagA7Data.d_fact
        Me.mGlobal.Parameters.dst_max = Me.tmpReader.FemagA7Data.dst_max
        Me.mGlobal.Parameters.Num_pic = Me.tmpReader.FemagA7Data.Num_pic
        ' Picture codes fill ipict(1) to ipict(Num_pic). With Num_pic of 0 the loop body is
        ' skipped and only slot 0 below is written.
        For i = 1 To Me.tmpReader.FemagA7Data.Num_pic
            Me.mGlobal.Parameters.ipict(i) = Me.tmpReader.FemagA7Data.ipict(i)
        Next i
        ' Slot 0 holds the background colour. This matches the ASCII path, where the value after
        ' the last picture lands in ipict(0).
        Me.mGlobal.Parameters.ipict(0) = Me.tmpReader.FemagA7Data.bckgcol
        Me.mGlobal.Parameters.elomega = Me.tmpReader.FemagA7Data.elomega
        Me.mGlobal.Parameters.ndf = Me.tmpReader.FemagA7Data.ndf
        Me.mGlobal.Parameters.NEQNS_VP = Me.tmpReader.FemagA7Data.NEQNS_VP
        Me.mGlobal.Parameters.vel_flag = Me.tmpReader.FemagA7Data.vel_flag

        Me.mGlobal.Parameters.ARM_KEY = Me.tmpReader.FemagA7Data.ARM_KEY
        Me.mGlobal.Parameters.WDGS_CON = Me.tmpReader.FemagA7Data.WDGS_CON
        Me.mGlobal.Parameters.IH = Me.tmpReader.FemagA7Data.IH
        Me.mGlobal.Parameters.NUT_TYPE_E = Me.tmpReader.FemagA7Data.NUT_TYPE_E
        Me.mGlobal.Parameters.FC_RE_ELKEY = Me.tmpReader.FemagA7Data.FC_RE_ELKEY
        Me.mGlobal.Parameters.INT_FREQUENCY = Me.tmpReader.FemagA7Data.INT_FREQUENCY
        Me.mGlobal.Parameters.POLPAAR_ZAHL = Me.tmpReader.FemagA7Data.POLPAAR_ZAHL
        Me.mGlobal.Parameters.NO_POLES_SIM = Me.tmpReader.FemagA7Data.NO_POLES_SIM

        Me.mGlobal.Parameters.TOT_TIME = Me.tmpReader.FemagA7Data.TOT_TIME
        Me.mGlobal.Parameters.DELTA_T = Me.tmpReader.FemagA7Data.DELTA_T
        Me.mGlobal.Parameters.ARM_LENGTH = Me.tmpReader.FemagA7Data.ARM_LENGTH
        Me.mGlobal.Parameters.SPEED = Me.tmpReader.FemagA7Data.SPEED

        Me.mGlobal.Parameters.ANZ_PAR_ZWEIGE = Me.tmpReader.FemagA7Data.ANZ_PAR_ZWEIGE
        Me.mGlobal.Parameters.COMMUTATION_ANGLE = Me.tmpReader.FemagA7Data.COMMUTATION_ANGLE
        Me.mGlobal.Parameters.BRUSH_ANGLE = Me.tmpReader.FemagA7Data.BRUSH_ANGLE
        Me.mGlobal.Parameters.STRANG_VOLTAGE = Me.tmpReader.FemagA7Data.STRANG_VOLTAGE

        Me.mGlobal.Parameters.nlcfl = Me.tmpReader.FemagA7Data.nlcfl
        Me.mGlobal.Parameters.sys_centred = Me.tmpReader.FemagA7Data.sys_centred
        Me.mGlobal.Parameters.SEL_OBSERVER = Me.tmpReader.FemagA7Data.SEL_OBSERVER
        Me.mGlobal.Parameters.log_res4 = Me.tmpReader.FemagA7Data.log_res4
        Me.mGlobal.Parameters.log_res5 = Me.tmpReader.FemagA7Data.log_res5
        Me.mGlobal.Parameters.log_res6 = Me.tmpReader.FemagA7Data.log_res6
        Me.mGlobal.Parameters.log_res7 = Me.tmpReader.FemagA7Data.log_res7
        Me.mGlobal.Parameters.log_res8 = Me.tmpReader.FemagA7Data.log_res8

        Me.mGlobal.Parameters.ndchn_ok = Me.tmpReader.FemagA7Data.ndchn_ok
        Me.mGlobal.Parameters.mesh_ok = Me.tmpReader.FemagA7Data.mesh_ok
    End Function

    ''' <summary>
    ''' Stores every count from the binary header and creates each entity list with capacity
    ''' count+1. A Nothing entry is added first so entity n sits at index n. The ...To... counts
    ''' later size the link tables. The NOB, NDV, NMC, NCF and NWN counts are only stored. No count
    ''' is range checked here, unlike the RowCount check on the ASCII path.
    ''' </summary>
    Private Function L01_Header_i7() As Boolean
        Me.mGlobal.Variables.NGeoPoints = Me.tmpReader.FemagI7Data.NGeoPoints
        Me.mGlobal.GeoPoints = New ArrayList(Me.mGlobal.Variables.NGeoPoints + 1)
        Me.mGlobal.GeoPoints.Add(Nothing)

        Me.mGlobal.Variables.NGeoObjects = Me.tmpReader.FemagI7Data.NGeoObjects
        Me.mGlobal.GeoObjects = New ArrayList(Me.mGlobal.Variables.NGeoObjects + 1)
        Me.mGlobal.GeoObjects.Add(Nothing)

        Me.mGlobal.Variables.NMeshNodes = Me.tmpReader.FemagI7Data.NMeshNodes
        Me.mGlobal.MeshNodes = New ArrayList(Me.mGlobal.Variables.NMeshNodes + 1)
        Me.mGlobal.MeshNodes.Add(Nothing)

        ' Sizes the node-to-element link table built in L04_MeshNodes; no entity list is made for
        ' it.
        Me.mGlobal.Variables.NMeshNodeToMeshElements = Me.tmpReader.FemagI7Data.NMeshNodeToMeshElements

        Me.mGlobal.Variables.NNodeChains = Me.tmpReader.FemagI7Data.NNodeChains
        Me.mGlobal.NodeChains = New ArrayList(Me.mGlobal.Variables.NNodeChains + 1)
        Me.mGlobal.NodeChains.Add(Nothing)

        Me.mGlobal.Variables.NMeshElements = Me.tmpReader.FemagI7Data.NMeshElements
        Me.mGlobal.MeshElements = New ArrayList(Me.mGlobal.Variables.NMeshElements + 1)
        Me.mGlobal.MeshElements.Add(Nothing)

        Me.mGlobal.Variables.NMeshElementsToMeshNodes = Me.tmpReader.FemagI7Data.NMeshElementsToMeshNodes

        Me.mGlobal.Variables.NGeoAreas = Me.tmpReader.FemagI7Data.NGeoAreas
        Me.mGlobal.GeoAreas = New ArrayList(Me.mGlobal.Variables.NGeoAreas + 1)
        Me.mGlobal.GeoAreas.Add(Nothing)

        ' Sizes the two link tables L07_GeoAreas builds, one for mesh elements and one for node
        ' chains.
        Me.mGlobal.Variables.NGeoAreasToMeshElements = Me.tmpReader.FemagI7Data.NGeoAreasToMeshElements
        Me.mGlobal.Variables.NGeoAreasToNodeChains = Me.tmpReader.FemagI7Data.NGeoAreasToNodeChains

        Me.mGlobal.Variables.NSubregions = Me.tmpReader.FemagI7Data.NSubregions
        Me.mGlobal.SubRegions = New ArrayList(Me.mGlobal.Variables.NSubregions + 1)
        Me.mGlobal.SubRegions.Add(Nothing)

        Me.mGlobal.Variables.NSubregionsToGeoAreas = Me.tmpReader.FemagI7Data.NSubregionsToGeoAreas

        Me.mGlobal.Variables.NWB = Me.tmpReader.FemagI7Data.NWB
        Me.mGlobal.Windings = New ArrayList(Me.mGlobal.Variables.NWB + 1)
        Me.mGlobal.Windings.Add(Nothing)


        Me.mGlobal.Variables.NWBToSubregions = Me.tmpReader.FemagI7Data.NWBToSubregions

        ' Stored for later users of mGlobal.Variables; nothing in this reader reads these values.
        Me.mGlobal.Variables.NOB = Me.tmpReader.FemagI7Data.NOB
        Me.mGlobal.Variables.NOBToSubregions = Me.tmpReader.FemagI7Data.NOBToSubregions

        Me.mGlobal.Variables.NDV = Me.tmpReader.FemagI7Data.NDV
        Me.mGlobal.Variables.NDVToOB = Me.tmpReader.FemagI7Data.NDVToOB

        Me.mGlobal.Variables.NMC = Me.tmpReader.FemagI7Data.NMC
        Me.mGlobal.Variables.NCF = Me.tmpReader.FemagI7Data.NCF
        Me.mGlobal.Variables.NCF_MC = Me.tmpReader.FemagI7Data.NCF_MC

        Me.mGlobal.Variables.NWN = Me.tmpReader.FemagI7Data.NWN
        Me.mGlobal.Variables.NWNToSW = Me.tmpReader.FemagI7Data.NWNToSW
    End Function

    ''' <summary>
    ''' Adds points in file order, so reader point i becomes mGlobal.GeoPoints(i) after the
    ''' placeholder. Coordinates are scaled and rounded to 13 decimals, so a product such as
    ''' 12.500000000000002 is stored as 12.5.
    ''' </summary>
    Private Sub L02_GeoPoints()

        Dim i As Integer
        Dim x As Double
        Dim y As Double
        For i = 1 To Me.tmpReader.FemagI7Data.NGeoPoints

            x = Math.Round(Me.tmpReader.FemagI7Data.POINT_X(i) * mScaleFactor, 13)
            y = Math.Round(Me.tmpReader.FemagI7Data.POINT_Y(i) * mScaleFactor, 13)
            Me.mGlobal.AddGeoPoint(x, y)
        Next i

    End Sub

    ''' <summary>
    ''' Adds each line by the indices of its start and end points, in file order, so line i lands at
    ''' GeoObjects(i).
    ''' </summary>
    Private Sub L03_GeoObjects()
        Dim i As Integer
        Dim Point1 As Integer
        Dim Point2 As Integer
        For i = 1 To Me.tmpReader.FemagI7Data.NGeoObjects
            Point1 = Me.tmpReader.FemagI7Data.LINE_Start(i)
            Point2 = Me.tmpReader.FemagI7Data.LINE_End(i)
            Me.mGlobal.AddGeoLine(Point1, Point2)
        Next i

    End Sub

    ''' <summary>
    ''' Loads the mesh nodes, then rebuilds each node's element list from a linked table. Every node
    ''' carries the index of its first link. Each link holds an element number and the index of the
    ''' next link, and 0 ends a chain.
    ''' </summary>
    Private Sub L04_MeshNodes()

        'MESH NODES
        '--------------------------------------------------------------------------------
        Dim z As Integer
        Dim i As Integer
        Dim n As Integer

        Dim AMeshNodeToMeshElement_Data() As Integer
        Dim AMeshNodeToMeshElement_Pointer() As Integer

        ' Head link index per node, 1-based, so slot 0 is unused.
        Dim NODE_VpField() As Integer = New Integer(Me.mGlobal.Variables.NMeshNodes) {}

        'MESH NODES
        n = 1
        Dim ELEM_Pointer As Integer
        Dim Node_Rad As Double
        Dim Node_Angle As Double
        Dim Node_BondCond As Integer
        Dim Node_PerNode As Integer
        Dim Node_SVPointer As Integer
        Dim Node_X As Double
        Dim Node_Y As Double
        Dim Node_VRe As Double
        Dim Node_VIm As Double
        For i = 1 To Me.tmpReader.FemagI7Data.NMeshNodes

            'read first line

            ELEM_Pointer = Me.tmpReader.FemagI7Data.Node_ElPointer(i)
            ' Radius and coordinates are scaled and rounded like geometry points; the angle is
            ' kept as stored.
            Node_Rad = Math.Round(Me.tmpReader.FemagI7Data.Node_Rad(i) * mScaleFactor, 13)
            Node_Angle = Me.tmpReader.FemagI7Data.Node_Angle(i)
            Node_BondCond = Me.tmpReader.FemagI7Data.Node_BondCond(i)
            Node_PerNode = Me.tmpReader.FemagI7Data.Node_PerNode(i)
            Node_SVPointer = Me.tmpReader.FemagI7Data.Node_SVPointer(i)

            'Read second Line

            Node_X = Math.Round(Me.tmpReader.FemagI7Data.Node_X(i) * mScaleFactor, 13)
            Node_Y = Math.Round(Me.tmpReader.FemagI7Data.Node_Y(i) * mScaleFactor, 13)
            Node_VRe = Me.tmpReader.FemagI7Data.Node_VRe(i)
            Node_VIm = Me.tmpReader.FemagI7Data.Node_VIm(i)


            ' The node's first link is kept here because the link table is not filled until after
            ' all nodes are read.
            NODE_VpField(n) = ELEM_Pointer
            Me.mGlobal.AddMeshNode(ELEM_Pointer, Node_Rad, Node_Angle, Node_BondCond, Node_PerNode, Node_SVPointer, Node_X, Node_Y, Node_VRe, Node_VIm)
            n = n + 1

        Next i

        ' NODES TO VERTICES

        AMeshNodeToMeshElement_Data = New Integer(Me.mGlobal.Variables.NMeshNodeToMeshElements) {}
        AMeshNodeToMeshElement_Pointer = New Integer(Me.mGlobal.Variables.NMeshNodeToMeshElements) {}

        n = 1
        Dim NOD_Meshelement As Integer
        Dim NOD_NextLocalNode As Integer
        For i = 1 To Me.tmpReader.FemagI7Data.NMeshNodeToMeshElements
            NOD_Meshelement = Me.tmpReader.FemagI7Data.NOD_Meshelement(i)
            NOD_NextLocalNode = Me.tmpReader.FemagI7Data.NOD_NextLocalNode(i)

            AMeshNodeToMeshElement_Data(n) = NOD_Meshelement
            AMeshNodeToMeshElement_Pointer(n) = NOD_NextLocalNode
            n = n + 1
        Next i

        Dim NewMeshElement As Integer
        Dim NOD_indx As Integer
        Dim Steps As Integer
        ' Walks each node's chain. Example: head 3, Data(3)=17, Pointer(3)=5, Data(5)=22,
        ' Pointer(5)=0 adds elements 17 then 22 to node z and stops. A head of 0 or a negative
        ' value adds nothing.
        For z = 1 To Me.mGlobal.Variables.NMeshNodes

            NOD_indx = NODE_VpField(z)
            Steps = 0
            While NOD_indx > 0
                Steps += 1
                ' CheckLink runs before the arrays are indexed. An index past the table, or a
                ' chain longer than the table's entry count, raises InvalidDataException instead
                ' of an index error or an endless loop.
                CheckLink(NOD_indx, Steps, AMeshNodeToMeshElement_Data)

                NewMeshElement = AMeshNodeToMeshElement_Data(NOD_indx)
                NOD_indx = AMeshNodeToMeshElement_Pointer(NOD_indx)

                Me.mGlobal.AddMeshElementToMeshNode(z, NewMeshElement)
            End While
        Next z
        ' The raw tables are also kept in mGlobal.Variables. Clearing the locals below leaves the
        ' arrays reachable through mGlobal.
        Me.mGlobal.Variables.AMeshNodeToMeshElement_Data = AMeshNodeToMeshElement_Data
        Me.mGlobal.Variables.AMeshNodeToMeshElement_Pointer = AMeshNodeToMeshElement_Pointer
        AMeshNodeToMeshElement_Data = Nothing
        AMeshNodeToMeshElement_Pointer = Nothing
    End Sub

    ''' <summary>
    ''' Adds one chain per entry with its start node, end node and chain number i. Point2 holds the
    ''' start and Point1 the end, and AddNodeChain receives them in that start-then-end order.
    ''' </summary>
    Private Sub L05_Node_Chains()
        'NODE CHAINS
        '--------------------------------------------------------------------------------
        Dim ROWS As Integer
        Dim i As Integer
        Dim Point1 As Integer
        Dim Point2 As Integer
        Dim Number As Integer
        For i = 1 To Me.tmpReader.FemagI7Data.NNodeChains
            Point2 = Me.tmpReader.FemagI7Data.NDCHN_Start(i)
            Point1 = Me.tmpReader.FemagI7Data.NDCHN_End(i)
            ROWS = Me.mGlobal.AddNodeChain(Point2, Point1, i)
            If ROWS <> i Then
                Number = 11
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Loads mesh elements, then resolves each element's vertex list through the element-to-node
    ''' link table. It uses the same head, data and next scheme as the nodes, so element z receives
    ''' its node numbers in chain order.
    ''' </summary>
    Private Sub L06_Mesh_Elements()
        'MESH ELEMENTS
        '--------------------------------------------------------------------------------

        Dim ELEMENT_VpField() As Integer = New Integer(Me.mGlobal.Variables.NMeshElements) {}
        Dim z As Integer
        Dim i As Integer
        Dim k As Integer

        Dim AMeshElementToMeshNode_Data() As Integer
        Dim AMeshElementToMeshNode_Pointer() As Integer

        k = 1
        Dim ElementNodePointer As Integer
        Dim ELEMENT_Type As Integer
        Dim ELEMENT_Area As Integer
        Dim ELEMENT_ReluctX As Double
        Dim ELEMENT_ReluctY As Double
        Dim ELEMENT_MagnetX As Double
        Dim ELEMENT_MagnetY As Double
        For i = 1 To Me.tmpReader.FemagI7Data.NMeshElements

            ElementNodePointer = Me.tmpReader.FemagI7Data.ELEM_NextNodeLocal(i)

            ' k advances with i, so element i's head is stored at slot i.
            ELEMENT_VpField(k) = ElementNodePointer

            ' Type, area number, reluctivity pair and magnetisation pair are passed on unscaled.
            ELEMENT_Type = Me.tmpReader.FemagI7Data.ELEM_ElementType(i)
            ELEMENT_Area = Me.tmpReader.FemagI7Data.ELEM_AreaNum(i)
            ELEMENT_ReluctX = Me.tmpReader.FemagI7Data.ELEM_RelucX(i)
            ELEMENT_ReluctY = Me.tmpReader.FemagI7Data.ELEM_RelucY(i)
            ELEMENT_MagnetX = Me.tmpReader.FemagI7Data.ELEM_MagX(i)
            ELEMENT_MagnetY = Me.tmpReader.FemagI7Data.ELEM_MagY(i)

            Me.mGlobal.AddMeshElement(ElementNodePointer, ELEMENT_Type, ELEMENT_Area, _
            ELEMENT_ReluctX, ELEMENT_ReluctY, ELEMENT_MagnetX, ELEMENT_MagnetY)

            k = k + 1
        Next i


        ' VERTICES TO ELEMENTS
        Dim NewMeshElement As Integer
        Dim ELEM_indx As Integer

        ' Same count+1 sizing as the node table, so link k is at index k and slot 0 is never read.
        AMeshElementToMeshNode_Data = New Integer(Me.mGlobal.Variables.NMeshElementsToMeshNodes) {}
        AMeshElementToMeshNode_Pointer = New Integer(Me.mGlobal.Variables.NMeshElementsToMeshNodes) {}

        k = 1
        Dim ELE_MeshNode As Integer
        Dim ELE_NextPointer As Integer
        For i = 1 To Me.tmpReader.FemagI7Data.NMeshElementsToMeshNodes

            ELE_MeshNode = Me.tmpReader.FemagI7Data.ELE_MeshNode(i)
            ELE_NextPointer = Me.tmpReader.FemagI7Data.ELE_NextPointer(i)

            AMeshElementToMeshNode_Data(k) = ELE_MeshNode
            AMeshElementToMeshNode_Pointer(k) = ELE_NextPointer
            k = k + 1
        Next i

        Dim Steps As Integer
        ' Example: head 4, Data(4)=10, Pointer(4)=9, Data(9)=11, Pointer(9)=12, Data(12)=15,
        ' Pointer(12)=0 gives element z the nodes 10, 11 and 15 in that order.
        For z = 1 To Me.mGlobal.Variables.NMeshElements

            ELEM_indx = ELEMENT_VpField(z)
            Steps = 0

            While ELEM_indx > 0
                Steps += 1
                CheckLink(ELEM_indx, Steps, AMeshElementToMeshNode_Data)
                NewMeshElement = AMeshElementToMeshNode_Data(ELEM_indx)
                ELEM_indx = AMeshElementToMeshNode_Pointer(ELEM_indx)

                ' The value added is a node number read from the element-to-node table, despite
                ' the local's name.
                Me.mGlobal.AddMeshPointToMeshElement(z, NewMeshElement)

            End While
        Next z
        Me.mGlobal.Variables.AMeshElementToMeshNode_Data = AMeshElementToMeshNode_Data
        Me.mGlobal.Variables.AMeshElementToMeshNode_Pointer = AMeshElementToMeshNode_Pointer
        AMeshElementToMeshNode_Data = Nothing
        AMeshElementToMeshNode_Pointer = Nothing
        ELEMENT_VpField = Nothing

    End Sub

    ''' <summary>
    ''' Each geometry area has two chains with separate head arrays and link tables: one over node
    ''' chains and one over mesh elements. All areas are added first with their raw head pointers,
    ''' then both chains are walked and their members attached.
    ''' </summary>
    Private Sub L07_GeoAreas()
        'GEOMETRY / SUPER ELEMENTS
        '--------------------------------------------------------------------------------
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        ' Per-area heads for the two chains, 1-based, with NGeoAreas+1 slots.
        Dim VELnextNodeChain() As Integer = New Integer(Me.mGlobal.Variables.NGeoAreas) {}
        Dim VELnextElement() As Integer = New Integer(Me.mGlobal.Variables.NGeoAreas) {}

        Dim AGeoAreaToNodeChain_Data() As Integer
        Dim AGeoAreaToNodeChain_Pointer() As Integer

        Dim AGeoAreaToMeshElement_Data() As Integer
        Dim AGeoAreaToMeshElement_Pointer() As Integer

        k = 1
        Dim Geo_FemagColor As Integer
        Dim Geo_MaterialNum As Integer
        Dim Geo_ConType As Integer
        Dim Geo_VelSys As Integer
        Dim Geo_Subregion As Integer
        Dim Geo_Vel1 As Double
        Dim Geo_Vel2 As Double
        Dim Geo_Cond As Double
        Dim Geo_Length As Double
        Dim Geo_Curd_re As Double
        Dim Geo_Curd_im As Double
        Dim SUPEL_NextNodeChainPointer As Integer
        Dim SUPEL_NextElementPointer As Integer
        For i = 1 To Me.tmpReader.FemagI7Data.NGeoAreas

            SUPEL_NextNodeChainPointer = Me.tmpReader.FemagI7Data.SUPEL_NextNodeChainPointer(i)
            SUPEL_NextElementPointer = Me.tmpReader.FemagI7Data.SUPEL_NextElementPointer(i)

            VELnextNodeChain(k) = SUPEL_NextNodeChainPointer
            VELnextElement(k) = SUPEL_NextElementPointer

            Geo_FemagColor = Me.tmpReader.FemagI7Data.SUPEL_FemagColor(i)
            Geo_MaterialNum = Me.tmpReader.FemagI7Data.SUPEL_MaterialNum(i)
            Geo_ConType = Me.tmpReader.FemagI7Data.SUPEL_ConType(i)
            Geo_VelSys = Me.tmpReader.FemagI7Data.SUPEL_VelSys(i)
            Geo_Subregion = Me.tmpReader.FemagI7Data.SUPEL_Subregion(i)
            Geo_Vel1 = Me.tmpReader.FemagI7Data.SUPEL_Vel1(i)
            Geo_Vel2 = Me.tmpReader.FemagI7Data.SUPEL_Vel2(i)
            Geo_Cond = Me.tmpReader.FemagI7Data.SUPEL_Cond(i)
            Geo_Length = Me.tmpReader.FemagI7Data.SUPEL_Length(i)
            Geo_Curd_re = Me.tmpReader.FemagI7Data.SUPEL_Curd_re(i)
            Geo_Curd_im = Me.tmpReader.FemagI7Data.SUPEL_Curd_im(i)

            ' AddGeoArea also receives both head pointers. The chain members themselves are
            ' attached by the walks below, once the link tables exist.
            Me.mGlobal.AddGeoArea(SUPEL_NextNodeChainPointer, SUPEL_NextElementPointer, Geo_FemagColor, Geo_MaterialNum, Geo_ConType, _
            Geo_VelSys, Geo_Subregion, Geo_Vel1, Geo_Vel2, Geo_Cond, Geo_Length, _
            Geo_Curd_re, Geo_Curd_im)

            k = k + 1

        Next i

        'GEOAREAS TO NODECHAINS
        AGeoAreaToNodeChain_Data = New Integer(Me.mGlobal.Variables.NGeoAreasToNodeChains) {}
        AGeoAreaToNodeChain_Pointer = New Integer(Me.mGlobal.Variables.NGeoAreasToNodeChains) {}
        k = 1
        Dim SE_NodeChain As Integer
        Dim SE_NodeChainNextPointer As Integer
        ' Node-chain links come first, one data value and one next index per entry.
        For i = 1 To Me.tmpReader.FemagI7Data.NGeoAreasToNodeChains

            SE_NodeChain = Me.tmpReader.FemagI7Data.SE_NodeChain(i)
            SE_NodeChainNextPointer = Me.tmpReader.FemagI7Data.SE_NodeChainNextPointer(i)

            AGeoAreaToNodeChain_Data(k) = SE_NodeChain
            AGeoAreaToNodeChain_Pointer(k) = SE_NodeChainNextPointer
            k = k + 1
        Next i

        Dim l As Integer
        Dim NewNodeChain As Integer
        Dim SUPEL_indx As Integer
        Dim Steps As Integer
        ' Each member found is a node chain number and is attached to area j. The step bound in
        ' CheckLink stops a looping chain.
        For j = 1 To Me.mGlobal.Variables.NGeoAreas

            SUPEL_indx = VELnextNodeChain(j)
            Steps = 0

            While SUPEL_indx > 0
                Steps += 1
                CheckLink(SUPEL_indx, Steps, AGeoAreaToNodeChain_Data)
                l = SUPEL_indx
                NewNodeChain = AGeoAreaToNodeChain_Data(l)
                SUPEL_indx = AGeoAreaToNodeChain_Pointer(l)

                Me.mGlobal.AddNodeChainToGeoArea(j, NewNodeChain)
            End While
        Next j
        Me.mGlobal.Variables.AGeoAreaToNodeChain_Data = AGeoAreaToNodeChain_Data
        Me.mGlobal.Variables.AGeoAreaToNodeChain_Pointer = AGeoAreaToNodeChain_Pointer
        AGeoAreaToNodeChain_Data = Nothing
        AGeoAreaToNodeChain_Pointer = Nothing

        'GEOAREAS TO MESHELEMENTS
        AGeoAreaToMeshElement_Data = New Integer(Me.mGlobal.Variables.NGeoAreasToMeshElements) {}
        AGeoAreaToMeshElement_Pointer = New Integer(Me.mGlobal.Variables.NGeoAreasToMeshElements) {}
        k = 1
        Dim SE_MeshElement As Integer
        Dim SE_MeshElementNextPointer As Integer
        ' Mesh-element links use their own table, so indices here never refer to the node-chain
        ' table above.
        For i = 1 To Me.tmpReader.FemagI7Data.NGeoAreasToMeshElements

            SE_MeshElement = Me.tmpReader.FemagI7Data.SE_MeshElement(i)
            SE_MeshElementNextPointer = Me.tmpReader.FemagI7Data.SE_MeshElementNextPointer(i)

            AGeoAreaToMeshElement_Data(k) = SE_MeshElement
            AGeoAreaToMeshElement_Pointer(k) = SE_MeshElementNextPointer
            k = k + 1
        Next i
        Dim NewMeshElement As Integer
        Dim VelAct As Integer
        ' Same walk over the element chains. Example: VelAct 2, Data(2)=40, Pointer(2)=0 attaches
        ' element 40 to area j and stops.
        For j = 1 To Me.mGlobal.Variables.NGeoAreas

            VelAct = VELnextElement(j)
            Steps = 0

            While VelAct > 0
                Steps += 1
                CheckLink(VelAct, Steps, AGeoAreaToMeshElement_Data)

                l = VelAct
                NewMeshElement = AGeoAreaToMeshElement_Data(l)
                VelAct = AGeoAreaToMeshElement_Pointer(l)

                Me.mGlobal.AddMeshElementToGeoArea(j, NewMeshElement)

            End While
        Next j
        Me.mGlobal.Variables.AGeoAreaToMeshElement_Data = AGeoAreaToMeshElement_Data
        Me.mGlobal.Variables.AGeoAreaToMeshElement_Pointer = AGeoAreaToMeshElement_Pointer
        AGeoAreaToMeshElement_Data = Nothing
        AGeoAreaToMeshElement_Pointer = Nothing
        VELnextElement = Nothing
        VELnextNodeChain = Nothing

    End Sub

    ''' <summary>
    ''' Loads subregions, then attaches to each subregion the geometry areas listed in its chain of
    ''' the subregion-to-area link table. It uses the same bounded walk as the other link tables.
    ''' </summary>
    Private Sub L08_Subregions()
        Dim i As Integer
        Dim k As Integer
        Dim j As Integer

        Dim VELnextSubregiono() As Integer = New Integer(Me.mGlobal.Variables.NSubregions) {}

        Dim ASubregionToGeoArea_Data() As Integer
        Dim ASubregionToGeoArea_Pointer() As Integer

        k = 1
        Dim SR_NextPointer As Integer
        Dim SR_FemagType As Integer
        Dim SR_FemagColor As Integer
        Dim SR_Name As String
        Dim SR_Cur_Dir As Integer
        Dim SR_WB_Key As Integer
        Dim SR_Nturns As Integer
        Dim SR_SvPointer As Integer
        Dim SR_Array As Double
        Dim SR_GCur_re As Double
        Dim SR_GCur_im As Double
        Dim SR_Volt_re As Double
        Dim SR_Volt_im As Double
        For i = 1 To Me.tmpReader.FemagI7Data.NSubregions

            SR_NextPointer = Me.tmpReader.FemagI7Data.SR_NextPointer(i)
            VELnextSubregiono(k) = SR_NextPointer

            SR_FemagType = Me.tmpReader.FemagI7Data.SR_FemagType(i)
            SR_FemagColor = Me.tmpReader.FemagI7Data.SR_FemagColor(i)
            SR_Name = Me.tmpReader.FemagI7Data.SR_Name(i)
            SR_Cur_Dir = Me.tmpReader.FemagI7Data.SR_Cur_Dir(i)
            SR_WB_Key = Me.tmpReader.FemagI7Data.SR_WB_Key(i)
            SR_Nturns = Me.tmpReader.FemagI7Data.SR_Nturns(i)
            SR_SvPointer = Me.tmpReader.FemagI7Data.SR_SvPointer(i)
            SR_Array = Me.tmpReader.FemagI7Data.SR_Array(i)
            SR_GCur_re = Me.tmpReader.FemagI7Data.SR_GCur_re(i)
            SR_GCur_im = Me.tmpReader.FemagI7Data.SR_GCur_im(i)
            SR_Volt_re = Me.tmpReader.FemagI7Data.SR_Volt_re(i)
            SR_Volt_im = Me.tmpReader.FemagI7Data.SR_Volt_im(i)

            ' Name and electrical values are passed on as read; nothing here is scaled.
            Me.mGlobal.AddSubregion(SR_NextPointer, SR_FemagType, SR_FemagColor, SR_Name, SR_Cur_Dir, SR_WB_Key, SR_Nturns, SR_SvPointer, SR_Array, SR_GCur_re, SR_GCur_im, SR_Volt_re, SR_Volt_im)
            k = k + 1
        Next i

        ASubregionToGeoArea_Data = New Integer(Me.mGlobal.Variables.NSubregionsToGeoAreas) {}
        ASubregionToGeoArea_Pointer = New Integer(Me.mGlobal.Variables.NSubregionsToGeoAreas) {}

        k = 1
        Dim SR_GeoArea As Integer
        Dim SR_GeoAreaNextPoniter As Integer
        ' One link per entry: an area number and the index of the next link for the same
        ' subregion.
        For i = 1 To Me.tmpReader.FemagI7Data.NSubregionsToGeoAreas

            SR_GeoArea = Me.tmpReader.FemagI7Data.SR_GeoArea(i)
            SR_GeoAreaNextPoniter = Me.tmpReader.FemagI7Data.SR_GeoAreaNextPointer(i)

            ASubregionToGeoArea_Data(k) = SR_GeoArea
            ASubregionToGeoArea_Pointer(k) = SR_GeoAreaNextPoniter
            k = k + 1
        Next i

        Dim l As Integer
        Dim Svo As Integer
        Dim NewGeoArea As Integer

        ' AssignSubRegionsToGeoAreas following code 
        Dim Steps As Integer
        ' For subregion j, follow its chain and add every area number met, stopping at a 0 next
        ' index.
        For j = 1 To Me.mGlobal.Variables.NSubregions

            Svo = VELnextSubregiono(j)
            Steps = 0
            While Svo > 0
                Steps += 1
                CheckLink(Svo, Steps, ASubregionToGeoArea_Data)

                l = Svo
                NewGeoArea = ASubregionToGeoArea_Data(l)
                Svo = ASubregionToGeoArea_Pointer(l)

                Me.mGlobal.AddGeoAreaToSubRegion(j, NewGeoArea)
            End While
        Next j
        Me.mGlobal.Variables.ASubregionToGeoArea_Data = ASubregionToGeoArea_Data
        Me.mGlobal.Variables.ASubregionToGeoArea_Pointer = ASubregionToGeoArea_Pointer
        ASubregionToGeoArea_Data = Nothing
        ASubregionToGeoArea_Pointer = Nothing
        VELnextSubregiono = Nothing

    End Sub

    ''' <summary>
    ''' Same two-step pattern for windings. Each winding is added with its head pointer, then the
    ''' winding-to-subregion table is walked and the subregion numbers found are attached.
    ''' </summary>
    Private Sub L09_Windings()
        Dim i As Integer
        Dim k As Integer
        Dim j As Integer

        Dim VELnextWinding() As Integer = New Integer(Me.mGlobal.Variables.NWB) {}

        Dim AWindingToSubregion_Data() As Integer
        Dim AWindingToSubregion_Pointer() As Integer

        k = 1
        Dim WB_NextPointer As Integer
        Dim WB_FemagColor As Integer
        Dim WB_Name As String
        Dim WB_Nturns As Integer
        Dim WB_Subregion As Integer
        Dim WB_WB_Key As Integer
        Dim WB_UnitRes As Double
        Dim WB_GCur_re As Double
        Dim WB_GCur_im As Double
        Dim WB_Volt_re As Double
        Dim WB_Volt_im As Double
        Dim WB_IMPZ_re As Double
        Dim WB_IMPZ_im As Double
        For i = 1 To Me.tmpReader.FemagI7Data.NWB

            WB_NextPointer = Me.tmpReader.FemagI7Data.WB_NextPointer(i)
            VELnextWinding(k) = WB_NextPointer

            WB_FemagColor = Me.tmpReader.FemagI7Data.WB_FemagColor(i)
            WB_Name = Me.tmpReader.FemagI7Data.WB_Name(i)
            WB_Nturns = Me.tmpReader.FemagI7Data.WB_Nturns(i)
            WB_Subregion = Me.tmpReader.FemagI7Data.WB_Subregion(i)
            WB_WB_Key = Me.tmpReader.FemagI7Data.WB_WB_Key(i)
            WB_UnitRes = Me.tmpReader.FemagI7Data.WB_UnitRes(i)
            WB_GCur_re = Me.tmpReader.FemagI7Data.WB_GCur_re(i)
            WB_GCur_im = Me.tmpReader.FemagI7Data.WB_GCur_im(i)
            WB_Volt_re = Me.tmpReader.FemagI7Data.WB_Volt_re(i)
            WB_Volt_im = Me.tmpReader.FemagI7Data.WB_Volt_im(i)
            WB_IMPZ_re = Me.tmpReader.FemagI7Data.WB_IMPZ_re(i)
            WB_IMPZ_im = Me.tmpReader.FemagI7Data.WB_IMPZ_im(i)

            Me.mGlobal.AddWinding(WB_NextPointer, WB_FemagColor, WB_Name, WB_Nturns, WB_Subregion, WB_WB_Key, WB_UnitRes, WB_GCur_re, WB_GCur_im, WB_Volt_re, WB_Volt_im, WB_IMPZ_re, WB_IMPZ_im)
            k = k + 1
        Next i

        AWindingToSubregion_Data = New Integer(Me.mGlobal.Variables.NWBToSubregions) {}
        AWindingToSubregion_Pointer = New Integer(Me.mGlobal.Variables.NWBToSubregions) {}

        k = 1
        Dim WB_SR_SubRegion As Integer
        Dim WB_SR_NextPointer As Integer
        ' One link per entry: a subregion number and the index of the next link for the same
        ' winding.
        For i = 1 To Me.tmpReader.FemagI7Data.NWBToSubregions

            WB_SR_SubRegion = Me.tmpReader.FemagI7Data.WB_SR_SubRegion(i)
            WB_SR_NextPointer = Me.tmpReader.FemagI7Data.WB_SR_NextPointer(i)

            AWindingToSubregion_Data(k) = WB_SR_SubRegion
            AWindingToSubregion_Pointer(k) = WB_SR_NextPointer
            k = k + 1
        Next i

        Dim l As Integer
        Dim Svo As Integer
        Dim NewSubregion As Integer
        Dim Steps As Integer

        ' For winding j, follow its chain and attach each subregion number found; a head of 0
        ' attaches none.
        For j = 1 To Me.mGlobal.Variables.NWB

            Svo = VELnextWinding(j)
            Steps = 0

            While Svo > 0
                Steps += 1
                CheckLink(Svo, Steps, AWindingToSubregion_Data)
                l = Svo
                NewSubregion = AWindingToSubregion_Data(l)
                Svo = AWindingToSubregion_Pointer(l)

                Me.mGlobal.AddSubRegionToWinding(j, NewSubregion)
            End While
        Next j

        Me.mGlobal.Variables.AWindingToSubregion_Data = AWindingToSubregion_Data
        Me.mGlobal.Variables.AWindingToSubregion_Pointer = AWindingToSubregion_Pointer
        AWindingToSubregion_Data = Nothing
        AWindingToSubregion_Pointer = Nothing
        VELnextWinding = Nothing

    End Sub

    ''' <summary>
    ''' Parses the .a7a header beside mFileName with the same base name, so dir\motor.i7a leads to
    ''' dir\motor.a7a. Only mGlobal.Parameters changes. A file that cannot be read shows an error
    ''' message and leaves the parameters unchanged.
    ''' </summary>
    Public Sub readDataASCIIa7a()

        Dim Filename As String
        mFemagData = Nothing
        Filename = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(mFileName), System.IO.Path.GetFileNameWithoutExtension(mFileName) & ".a7a")

        If CBASCIIReader.ReadFile(Filename, mFemagData) Then
            Dim i7aIndex As Integer = 0
            ' Header parsing starts at row 0. The index is passed ByRef, but L01_Header_a7a does
            ' not advance it.
            Me.L01_Header_a7a(i7aIndex)
        Else
            MainFEMAnalyser.DisplayText("Error by openning file" & Filename, False, MessageBoxIcon.Error)
        End If

        ' The rows are dropped whether the read succeeded or not.
        mFemagData = Nothing
    End Sub
    ''' <summary>
    ''' Reads a logical field. Only text that trims to "F" gives False; "T", blanks and any other
    ''' text give True, and the test is case-sensitive. So " F" is False, while " T", "  " and " f"
    ''' are True.
    ''' </summary>
    Private Function ValueBoolean(ByVal text As String) As Boolean
        If Trim(text) = "F" Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Maps rows by absolute position. Rows 0 to 5 are fixed, row 6 starts the picture list, and
    ''' the rows after it are placed relative to it through IpictInt. Rows past the last recognised
    ''' one are ignored. A row shorter than a field's end raises ArgumentOutOfRangeException from
    ''' Substring.
    ''' </summary>
    Private Function L01_Header_a7a(ByRef StartIndex As Integer) As Boolean
        Dim i As Integer = StartIndex
        Dim Index As Integer

        ' Offset for the rows after the picture list. It stays 0 until row 5 sets it. The Case
        ' expressions that use it are evaluated again on every pass, so later rows see the updated
        ' value.
        Dim IpictInt As Integer = 0
        Index = 0
        Dim ReadNext As Boolean
        Dim ipict As Integer
        Dim ipictnext As Integer
        Dim row As String
        ' The For variable is also moved inside the picture case, so after the list the loop
        ' resumes on the next section's row.
        For i = StartIndex To mFemagData.Count - 1

            row = CStr(mFemagData.Item(i))

            Select Case i

                Case 0 'First row
                    mGlobal.Parameters.Version = Convert.ToInt32(row.Substring(0, Int10))
                Case 1
                    mGlobal.Parameters.Title = row
                Case 2
                    mGlobal.Parameters.Display(1) = FormatString(row.Substring(0, Dbl15)) * mScaleFactor
                    mGlobal.Parameters.Display(2) = FormatString(row.Substring(15, Dbl15)) * mScaleFactor
                    mGlobal.Parameters.Display(3) = FormatString(row.Substring(30, Dbl15)) * mScaleFactor
                    mGlobal.Parameters.Display(4) = FormatString(row.Substring(45, Dbl15)) * mScaleFactor
                Case 3
                    mGlobal.Parameters.Table(1) = FormatString(row.Substring(0, Dbl15))
                    mGlobal.Parameters.Table(2) = FormatString(row.Substring(15, Dbl15))
                    mGlobal.Parameters.Table(3) = FormatString(row.Substring(30, Dbl15))
                    mGlobal.Parameters.Table(4) = FormatString(row.Substring(45, Dbl15))

                    mGlobal.Parameters.Tab_ang = FormatString(row.Substring(60, Dbl15))
                    mGlobal.Parameters.Tab_scal = ValueBoolean(row.Substring(75, Bol))

                Case 4
                    mGlobal.Parameters.Co_SYS = Convert.ToInt32(row.Substring(0, Int10))
                    mGlobal.Parameters.loc_inp = Convert.ToInt32(row.Substring(10, Int10))
                    mGlobal.Parameters.loc_term = Convert.ToInt32(row.Substring(20, Int10))
                    mGlobal.Parameters.d_fact = FormatString(row.Substring(30, Dbl15))
                    mGlobal.Parameters.dst_max = FormatString(row.Substring(45, Dbl15))
                Case 5
                    mGlobal.Parameters.Num_pic = Convert.ToInt32(row.Substring(0, Int10))
                    ' Picture rows hold Num_pic+1 values at eight per row, so they take
                    ' Num_pic\8+1 rows from row 6. The next section starts at row 7+Num_pic\8,
                    ' which equals 9+IpictInt. Example: Num_pic 10 gives 11 values on rows 6 and
                    ' 7, IpictInt -1, and elomega on row 8.
                    IpictInt = mGlobal.Parameters.Num_pic \ 8 + 1 - 3

                Case 6

                    ' ipict is the 1-based field position in the current row, ipictnext is the row
                    ' being read, and Index is the target slot in Parameters.ipict.
                    ipict = 1
                    ipictnext = i
                    Index = 0
                    ReadNext = True
                    While (ReadNext)


                        row = CStr(mFemagData.Item(ipictnext))

                        Index += 1
                        ' The value after the last picture goes to slot 0 and ends the loop. For
                        ' Num_pic 2, fields 1 and 2 fill slots 1 and 2, and field 3 lands in
                        ' ipict(0).
                        If Index = mGlobal.Parameters.Num_pic + 1 Then
                            Index = 0
                            ReadNext = False
                        End If

                        ' Field ipict starts at column (ipict-1)*10; the eighth field starts at
                        ' 70.
                        mGlobal.Parameters.ipict(Index) = Convert.ToInt32(row.Substring((ipict - 1) * Int10, Int10))
                        ipict = ipict + 1
                        ' A full row moves on to the next one only while values remain, so i
                        ' stays on the last picture row and Next reaches the row after it.
                        If ipict = 9 And ReadNext Then
                            ipictnext = ipictnext + 1
                            ipict = 1
                        End If

                    End While
                    i = ipictnext


                ' One real at column 0, two integers at 15 and 25, and a logical at 35.
                Case (9 + IpictInt)
                    mGlobal.Parameters.elomega = FormatString(row.Substring(0, Dbl15))
                    mGlobal.Parameters.ndf = Convert.ToInt32(row.Substring(15, Int10))
                    mGlobal.Parameters.NEQNS_VP = Convert.ToInt32(row.Substring(25, Int10))
                    mGlobal.Parameters.vel_flag = ValueBoolean(row.Substring(35, Bol))
                ' Eight integers, each 10 wide, filling columns 0 to 79.
                Case (10 + IpictInt)
                    mGlobal.Parameters.ARM_KEY = Convert.ToInt32(row.Substring(0, Int10))
                    mGlobal.Parameters.WDGS_CON = Convert.ToInt32(row.Substring(10, Int10))
                    mGlobal.Parameters.IH = Convert.ToInt32(row.Substring(20, Int10))
                    mGlobal.Parameters.NUT_TYPE_E = Convert.ToInt32(row.Substring(30, Int10))
                    mGlobal.Parameters.FC_RE_ELKEY = Convert.ToInt32(row.Substring(40, Int10))
                    mGlobal.Parameters.INT_FREQUENCY = Convert.ToInt32(row.Substring(50, Int10))
                    mGlobal.Parameters.POLPAAR_ZAHL = Convert.ToInt32(row.Substring(60, Int10))
                    mGlobal.Parameters.NO_POLES_SIM = Convert.ToInt32(row.Substring(70, Int10))
                Case (11 + IpictInt)

                    mGlobal.Parameters.TOT_TIME = FormatString(row.Substring(0, Dbl15))
                    mGlobal.Parameters.DELTA_T = FormatString(row.Substring(15, Dbl15))
                    mGlobal.Parameters.ARM_LENGTH = FormatString(row.Substring(30, Dbl15))
                    ' SPEED takes the rest of the row from column 45 instead of a fixed 15
                    ' characters, so a longer last field is read whole.
                    mGlobal.Parameters.SPEED = FormatString(row.Substring(45, row.Length - 45))
                Case (12 + IpictInt)
                    mGlobal.Parameters.ANZ_PAR_ZWEIGE = FormatString(row.Substring(0, Dbl15))
                    mGlobal.Parameters.COMMUTATION_ANGLE = FormatString(row.Substring(15, Dbl15))
                    mGlobal.Parameters.BRUSH_ANGLE = FormatString(row.Substring(30, Dbl15))
                    ' Same layout as the row above: three fixed reals, then the rest of the row
                    ' from column 45.
                    mGlobal.Parameters.STRANG_VOLTAGE = FormatString(row.Substring(45, row.Length - 45))
                Case (13 + IpictInt)
                    ' Eight logical flags, each 2 characters wide, packed from column 0.
                    mGlobal.Parameters.nlcfl = ValueBoolean(row.Substring(0, Bol))
                    mGlobal.Parameters.sys_centred = ValueBoolean(row.Substring(2, Bol))
                    mGlobal.Parameters.SEL_OBSERVER = ValueBoolean(row.Substring(4, Bol))
                    mGlobal.Parameters.log_res4 = ValueBoolean(row.Substring(6, Bol))
                    mGlobal.Parameters.log_res5 = ValueBoolean(row.Substring(8, Bol))
                    mGlobal.Parameters.log_res6 = ValueBoolean(row.Substring(10, Bol))
                    mGlobal.Parameters.log_res7 = ValueBoolean(row.Substring(12, Bol))
                    mGlobal.Parameters.log_res8 = ValueBoolean(row.Substring(14, Bol))

                Case (14 + IpictInt)

                    ' The last recognised row; it holds two logical flags.
                    mGlobal.Parameters.ndchn_ok = ValueBoolean(row.Substring(0, Bol))
                    mGlobal.Parameters.mesh_ok = ValueBoolean(row.Substring(2, Bol))

            End Select

        Next i
    End Function

    ''' <summary>
    ''' Parses the .i7a file named by mFileName. The section routines share StartIndex by reference:
    ''' each starts on the row where the previous one stopped and leaves it on its first unread row.
    ''' They must therefore run in this order, which is the order of sections in the file.
    ''' </summary>
    Public Sub readDataASCIIi7a()
        Dim StartIndex As Integer

        mFemagData = Nothing

        If mGlobal Is Nothing Then
            mGlobal = New CBGlobal
        End If

        mGlobal.Loading = False
        mGlobal.Filename = mFileName

        ' ReadFile fills mFemagData; every section below reads from it through the shared cursor.
        If CBASCIIReader.ReadFile(mFileName, mFemagData) Then
            StartIndex = 0
            ' The header sets the counts that decide how many rows each later section takes. A
            ' wrong count shifts every section after it.
            L01_Header_i7a(StartIndex)
            L02_GeoPoints(StartIndex)
            L03_GeoObjects(StartIndex)
            L04_MeshNodes(StartIndex)
            L05_Node_Chains(StartIndex)
            L06_Mesh_Elements(StartIndex)
            L07_GeoAreas(StartIndex)
            L08_Subregions(StartIndex)
            L09_Windings(StartIndex)
            ' The rows are released only after the last section is parsed.
            mFemagData = Nothing
            mGlobal.ASCIIFileDone = True
        Else
            ' On failure no section runs and ASCIIFileDone is False.
            MainFEMAnalyser.DisplayText("Error by openning file" & mFileName, False, MessageBoxIcon.Error)
            mGlobal.ASCIIFileDone = False
        End If

    End Sub

    ''' <summary>
    ''' Reads rows 0 to 8 as one stream of 10-character integers, eight per row, and takes every
    ''' third field. That is fields 0, 3 and 6 on row 0, fields 1, 4 and 7 on row 1, and fields 2
    ''' and 5 on row 2. This is why the offsets cycle through 0/30/60, 10/40/70 and 20/50.
    ''' StartIndex leaves at 9, the first point row.
    ''' </summary>
    Private Function L01_Header_i7a(ByRef StartIndex As Integer) As Boolean
        Dim i As Integer = StartIndex
        ' StartIndex is expected to be 0, because the case labels are absolute row numbers.
        For i = StartIndex To 8
            Select Case i

                Case 0 'First row
                    ' RowCount rejects a count below 0 or above the number of rows in the file
                    ' before it sizes a list or a link array.
                    mGlobal.Variables.NGeoPoints = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(0, Int10)))
                    ' Capacity count+1 and the Nothing placeholder at index 0 place entity n at
                    ' index n.
                    mGlobal.GeoPoints = New ArrayList(mGlobal.Variables.NGeoPoints + 1)
                    mGlobal.GeoPoints.Add(Nothing)
                    mGlobal.Variables.NGeoObjects = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(30, Int10)))
                    mGlobal.GeoObjects = New ArrayList(mGlobal.Variables.NGeoObjects + 1)
                    mGlobal.GeoObjects.Add(Nothing)
                    mGlobal.Variables.NMeshNodes = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(60, Int10)))
                    mGlobal.MeshNodes = New ArrayList(mGlobal.Variables.NMeshNodes + 1)
                    mGlobal.MeshNodes.Add(Nothing)
                Case 1
                    mGlobal.Variables.NMeshNodeToMeshElements = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(10, Int10)))
                    mGlobal.Variables.NNodeChains = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(40, Int10)))
                    mGlobal.NodeChains = New ArrayList(mGlobal.Variables.NNodeChains + 1)
                    mGlobal.NodeChains.Add(Nothing)
                    mGlobal.Variables.NMeshElements = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(70, Int10)))
                    mGlobal.MeshElements = New ArrayList(mGlobal.Variables.NMeshElements + 1)
                    mGlobal.MeshElements.Add(Nothing)
                Case 2
                    mGlobal.Variables.NMeshElementsToMeshNodes = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(20, Int10)))
                    mGlobal.Variables.NGeoAreas = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(50, Int10)))
                    mGlobal.GeoAreas = New ArrayList(mGlobal.Variables.NGeoAreas + 1)
                    mGlobal.GeoAreas.Add(Nothing)
                Case 3
                    mGlobal.Variables.NGeoAreasToMeshElements = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(0, Int10)))
                    mGlobal.Variables.NGeoAreasToNodeChains = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(30, Int10)))
                    mGlobal.Variables.NSubregions = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(60, Int10)))
                    mGlobal.SubRegions = New ArrayList(mGlobal.Variables.NSubregions + 1)
                    mGlobal.SubRegions.Add(Nothing)
                Case 4
                    mGlobal.Variables.NSubregionsToGeoAreas = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(10, Int10)))
                    mGlobal.Variables.NWB = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(40, Int10)))
                    mGlobal.Windings = New ArrayList(mGlobal.Variables.NWB + 1)
                    mGlobal.Windings.Add(Nothing)
                    mGlobal.Variables.NWBToSubregions = RowCount(Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(70, Int10)))
                Case 5
                    ' These counts are stored unchecked; this reader sizes no list or array from
                    ' them.
                    mGlobal.Variables.NOB = Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(20, Int10))
                    mGlobal.Variables.NOBToSubregions = Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(50, Int10))
                Case 6
                    mGlobal.Variables.NDV = Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(0, Int10))
                    mGlobal.Variables.NDVToOB = Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(30, Int10))
                    mGlobal.Variables.NMC = Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(60, Int10))
                Case 7

                    mGlobal.Variables.NCF = Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(10, Int10))
                    mGlobal.Variables.NCF_MC = Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(40, Int10))
                    mGlobal.Variables.NWN = Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(70, Int10))
                Case 8

                    mGlobal.Variables.NWNToSW = Convert.ToInt32(CStr(mFemagData.Item(i)).Substring(20, Int10))

            End Select
            ' Updated on every pass, so the caller's cursor ends one past row 8.
            StartIndex = i + 1
        Next i
    End Function

    ''' <summary>
    ''' One row per point, with x in columns 5 to 19 and y in 20 to 34, both scaled and rounded as
    ''' on the binary path. Exactly NGeoPoints rows are read, and the cursor is returned just after
    ''' them.
    ''' </summary>
    Private Sub L02_GeoPoints(ByRef StartIndex As Integer)
        Dim Index As Integer = StartIndex
        Dim row As String
        Dim IndexTotal As Integer = Index + mGlobal.Variables.NGeoPoints
        Dim j As Integer = 1
        Dim x, y As Double
        While Index < IndexTotal
            row = CStr(mFemagData(Index))
            x = Math.Round(FormatString(row.Substring(5, Dbl15)) * mScaleFactor, 13)
            y = Math.Round(FormatString(row.Substring(20, Dbl15)) * mScaleFactor, 13)

            Me.mGlobal.AddGeoPoint(x, y)
            j = j + 1
            Index += 1
        End While
        StartIndex = Index
    End Sub

    ''' <summary>
    ''' One row per line, with the start point in columns 5 to 14 and the end point in everything
    ''' from column 15 to the end of the row. CInt rounds the parsed real to the nearest integer,
    ''' with halves going to the even neighbour.
    ''' </summary>
    Private Sub L03_GeoObjects(ByRef StartIndex As Integer)
        Dim Index As Integer = StartIndex
        Dim IndexTotal As Integer = Index + mGlobal.Variables.NGeoObjects
        Dim row As String
        While Index < IndexTotal
            row = CStr(mFemagData(Index))

            Dim Point1 As Integer = CInt(FormatString(row.Substring(5, Int10)))
            Dim Point2 As Integer = CInt(FormatString(row.Substring(15, row.Length - 15)))

            mGlobal.AddGeoLine(Point1, Point2)
            Index += 1
        End While

        StartIndex = Index
    End Sub

    ''' <summary>
    ''' Each node spans two rows, so the node section covers 2×NMeshNodes rows. The first row holds
    ''' the link head, radius, angle, boundary code, periodic node and pointer. The second holds the
    ''' coordinates and the VRe/VIm pair. The link rows follow, one per link, and are walked exactly
    ''' as in the binary version.
    ''' </summary>
    Private Sub L04_MeshNodes(ByRef StartIndex As Integer)
        Dim Index As Integer = StartIndex
        Dim row As String
        Dim IndexTotal As Integer

        'MESH NODES
        '--------------------------------------------------------------------------------
        Dim NODE_VpField() As Integer = New Integer(Me.mGlobal.Variables.NMeshNodes) {}
        Dim z As Integer

        'MESH NODES
        IndexTotal = Index + (mGlobal.Variables.NMeshNodes * 2)
        Dim j As Integer = 1
        Dim ELEM_Pointer As Integer
        Dim Node_Rad As Double
        Dim Node_Angle As Double
        Dim Node_BondCond As Integer
        Dim Node_PerNode As Integer
        Dim Node_SVPointer As Integer
        Dim Node_X As Double
        Dim Node_Y As Double
        Dim Node_VRe As Double
        Dim Node_VIm As Double
        While Index < IndexTotal


            'read first line
            row = CStr(mFemagData(Index))

            ELEM_Pointer = CInt(FormatString(row.Substring(5, Int10)))
            Node_Rad = FormatString(row.Substring(15, Dbl15)) * mScaleFactor
            Node_Angle = FormatString(row.Substring(30, Dbl15))
            Node_BondCond = CInt(FormatString(row.Substring(45, Int5)))
            Node_PerNode = CInt(FormatString(row.Substring(50, Int10)))
            Node_SVPointer = CInt(FormatString(row.Substring(60, Int10)))
            NODE_VpField(j) = ELEM_Pointer

            ' Moves to the second row of the same node; the cursor advances twice per node.
            Index = Index + 1

            'Read second Line
            row = CStr(mFemagData(Index))

            Node_X = Math.Round(FormatString(row.Substring(0, Dbl15)) * mScaleFactor, 13)
            Node_Y = Math.Round(FormatString(row.Substring(15, Dbl15)) * mScaleFactor, 13)
            Node_VRe = FormatString(row.Substring(30, Dbl15))
            Node_VIm = FormatString(row.Substring(45, Dbl15))

            Me.mGlobal.AddMeshNode(ELEM_Pointer, Node_Rad, Node_Angle, Node_BondCond, Node_PerNode, Node_SVPointer, Node_X, Node_Y, Node_VRe, Node_VIm)

            j += 1
            Index += 1
        End While

        ' NODES TO VERTICES
        IndexTotal = Index + mGlobal.Variables.NMeshNodeToMeshElements
        Dim AMeshNodeToMeshElement_Data() As Integer
        Dim AMeshNodeToMeshElement_Pointer() As Integer
        AMeshNodeToMeshElement_Data = New Integer(Me.mGlobal.Variables.NMeshNodeToMeshElements) {}
        AMeshNodeToMeshElement_Pointer = New Integer(Me.mGlobal.Variables.NMeshNodeToMeshElements) {}

        j = 1
        While Index < IndexTotal

            row = CStr(mFemagData(Index))
            Dim NOD_Meshelement As Integer = CInt(FormatString(row.Substring(0, Int10)))
            Dim NOD_NextLocalNode As Integer = CInt(FormatString(row.Substring(10, Int10)))

            AMeshNodeToMeshElement_Data(j) = NOD_Meshelement
            AMeshNodeToMeshElement_Pointer(j) = NOD_NextLocalNode
            j += 1
            Index += 1
        End While

        Dim NewMeshElement As Integer
        Dim NOD_indx As Integer
        Dim Steps As Integer
        ' Walks each node's chain exactly as in the binary routine, including the CheckLink bound
        ' before each access.
        For z = 1 To Me.mGlobal.Variables.NMeshNodes
            NOD_indx = NODE_VpField(z)
            Steps = 0
            While NOD_indx > 0
                Steps += 1
                CheckLink(NOD_indx, Steps, AMeshNodeToMeshElement_Data)

                NewMeshElement = AMeshNodeToMeshElement_Data(NOD_indx)
                NOD_indx = AMeshNodeToMeshElement_Pointer(NOD_indx)
                Me.mGlobal.AddMeshElementToMeshNode(z, NewMeshElement)
            End While
        Next z
        Me.mGlobal.Variables.AMeshNodeToMeshElement_Data = AMeshNodeToMeshElement_Data
        Me.mGlobal.Variables.AMeshNodeToMeshElement_Pointer = AMeshNodeToMeshElement_Pointer
        AMeshNodeToMeshElement_Data = Nothing
        AMeshNodeToMeshElement_Pointer = Nothing
        StartIndex = Index
    End Sub

    ''' <summary>
    ''' Blank rows are skipped but still count, because ROWS is the row's 1-based position in the
    ''' section. With rows a, blank, b, chain b is numbered 3 and no chain 2 is added.
    ''' </summary>
    Private Sub L05_Node_Chains(ByRef StartIndex As Integer)
        'NODE CHAINS
        '--------------------------------------------------------------------------------
        Dim Index As Integer = StartIndex
        Dim row As String
        Dim IndexTotal As Integer = Index + mGlobal.Variables.NNodeChains
        Dim Point1 As Integer
        Dim Point2 As Integer
        Dim ROWS As Integer
        While Index < IndexTotal

            row = CStr(mFemagData(Index))
            If row <> "" Then

                ROWS = Index - StartIndex + 1
                Point2 = CInt(FormatString(row.Substring(5, Int10)))
                Point1 = CInt(FormatString(row.Substring(15, Int10)))

                Me.mGlobal.AddNodeChain(Point2, Point1, ROWS)

            End If
            Index += 1
        End While
        StartIndex = Index

    End Sub

    ''' <summary>
    ''' One row per element, with fields starting at columns 5, 15, 20, 30, 45, 60 and 75, so each
    ''' row must be at least 90 characters long. The element-to-node link rows follow and are walked
    ''' as in the binary version.
    ''' </summary>
    Private Sub L06_Mesh_Elements(ByRef StartIndex As Integer)
        'MESH ELEMENTS
        '--------------------------------------------------------------------------------
        Dim Index As Integer = StartIndex
        Dim IndexTotal As Integer = Index + Me.mGlobal.Variables.NMeshElements
        Dim row As String
        Dim ELEMENT_VpField() As Integer = New Integer(Me.mGlobal.Variables.NMeshElements) {}
        Dim z As Integer
        Dim j As Integer

        Dim AMeshElementToMeshNode_Data() As Integer
        Dim AMeshElementToMeshNode_Pointer() As Integer

        j = 1
        Dim ElementNodePointer As Integer
        Dim ELEMENT_Type As Integer
        Dim ELEMENT_Area As Integer
        Dim ELEMENT_ReluctX As Double
        Dim ELEMENT_ReluctY As Double
        Dim ELEMENT_MagnetX As Double
        Dim ELEMENT_MagnetY As Double

        While Index < IndexTotal

            row = CStr(mFemagData(Index))

            ElementNodePointer = CInt(FormatString(row.Substring(5, Int10)))
            ELEMENT_VpField(j) = ElementNodePointer

            ELEMENT_Type = CInt(FormatString(row.Substring(15, Int5)))
            ELEMENT_Area = CInt(FormatString(row.Substring(20, Int10)))
            ELEMENT_ReluctX = FormatString(row.Substring(30, Dbl15))
            ELEMENT_ReluctY = FormatString(row.Substring(45, Dbl15))
            ELEMENT_MagnetX = FormatString(row.Substring(60, Dbl15))
            ELEMENT_MagnetY = FormatString(row.Substring(75, Dbl15))

            Me.mGlobal.AddMeshElement(ElementNodePointer, ELEMENT_Type, ELEMENT_Area, _
            ELEMENT_ReluctX, ELEMENT_ReluctY, ELEMENT_MagnetX, ELEMENT_MagnetY)

            j += 1
            Index += 1
        End While

        ' VERTICES TO ELEMENTS
        Dim NewMeshElement As Integer
        Dim ELEM_indx As Integer
        ' The link section starts where the element rows ended and spans NMeshElementsToMeshNodes
        ' rows.
        IndexTotal = Index + mGlobal.Variables.NMeshElementsToMeshNodes
        AMeshElementToMeshNode_Data = New Integer(Me.mGlobal.Variables.NMeshElementsToMeshNodes) {}
        AMeshElementToMeshNode_Pointer = New Integer(Me.mGlobal.Variables.NMeshElementsToMeshNodes) {}

        j = 1
        While Index < IndexTotal

            row = CStr(mFemagData(Index))
            Dim ELE_MeshNode As Integer = CInt(FormatString(row.Substring(0, Int10)))
            Dim ELE_NextPointer As Integer = CInt(FormatString(row.Substring(10, Int10)))

            AMeshElementToMeshNode_Data(j) = ELE_MeshNode
            AMeshElementToMeshNode_Pointer(j) = ELE_NextPointer
            j += 1
            Index += 1
        End While

        Dim Steps As Integer
        For z = 1 To Me.mGlobal.Variables.NMeshElements

            ELEM_indx = ELEMENT_VpField(z)
            Steps = 0

            While ELEM_indx > 0
                Steps += 1
                ' Bounds the walk before Data and Pointer are indexed, as in every chain walk.
                CheckLink(ELEM_indx, Steps, AMeshElementToMeshNode_Data)
                NewMeshElement = AMeshElementToMeshNode_Data(ELEM_indx)
                ELEM_indx = AMeshElementToMeshNode_Pointer(ELEM_indx)

                Me.mGlobal.AddMeshPointToMeshElement(z, NewMeshElement)

            End While
        Next z
        Me.mGlobal.Variables.AMeshElementToMeshNode_Data = AMeshElementToMeshNode_Data
        Me.mGlobal.Variables.AMeshElementToMeshNode_Pointer = AMeshElementToMeshNode_Pointer
        AMeshElementToMeshNode_Data = Nothing
        AMeshElementToMeshNode_Pointer = Nothing
        ELEMENT_VpField = Nothing
        StartIndex = Index

    End Sub

    ''' <summary>
    ''' Each area takes two rows. The first holds both heads, colour, material, ConType, VelSys,
    ''' subregion and the two Vel values, so it must be at least 80 characters long. The second
    ''' holds Cond, Length and the Curd pair. The node-chain link rows follow, then the mesh-element
    ''' link rows, each section sized by its own count.
    ''' </summary>
    Private Sub L07_GeoAreas(ByRef StartIndex As Integer)

        'GEOMETRY / SUPER ELEMENTS
        '--------------------------------------------------------------------------------
        Dim Index As Integer = StartIndex
        ' Two rows per area.
        Dim IndexTotal As Integer = Index + (mGlobal.Variables.NGeoAreas * 2)
        Dim row As String
        Dim j As Integer

        Dim VELnextNodeChain() As Integer = New Integer(Me.mGlobal.Variables.NGeoAreas) {}
        Dim VELnextElement() As Integer = New Integer(Me.mGlobal.Variables.NGeoAreas) {}

        Dim AGeoAreaToNodeChain_Data() As Integer
        Dim AGeoAreaToNodeChain_Pointer() As Integer

        Dim AGeoAreaToMeshElement_Data() As Integer
        Dim AGeoAreaToMeshElement_Pointer() As Integer

        j = 1
        Dim Geo_FemagColor As Integer
        Dim Geo_MaterialNum As Integer
        Dim Geo_ConType As Integer
        Dim Geo_VelSys As Integer
        Dim Geo_Subregion As Integer
        Dim Geo_Vel1 As Double
        Dim Geo_Vel2 As Double
        Dim Geo_Cond As Double
        Dim Geo_Length As Double
        Dim Geo_Curd_re As Double
        Dim Geo_Curd_im As Double
        Dim SUPEL_NextNodeChainPointer As Integer
        Dim SUPEL_NextElementPointer As Integer

        While Index < IndexTotal
            row = CStr(mFemagData(Index))

            SUPEL_NextNodeChainPointer = CInt(FormatString(row.Substring(5, Int10)))
            SUPEL_NextElementPointer = CInt(FormatString(row.Substring(15, Int10)))
            VELnextNodeChain(j) = SUPEL_NextNodeChainPointer
            VELnextElement(j) = SUPEL_NextElementPointer

            Geo_FemagColor = CInt(FormatString(row.Substring(25, Int5)))
            Geo_MaterialNum = CInt(FormatString(row.Substring(30, Int5)))
            Geo_ConType = CInt(FormatString(row.Substring(35, Int5)))
            Geo_VelSys = CInt(FormatString(row.Substring(40, Int5)))
            Geo_Subregion = CInt(FormatString(row.Substring(45, Int5)))
            Geo_Vel1 = FormatString(row.Substring(50, Dbl15))
            Geo_Vel2 = FormatString(row.Substring(65, Dbl15))

            ' Moves to the area's second row, which starts its fields at column 0.
            Index = Index + 1
            row = CStr(mFemagData(Index))

            Geo_Cond = FormatString(row.Substring(0, Dbl15))
            Geo_Length = FormatString(row.Substring(15, Dbl15))
            Geo_Curd_re = FormatString(row.Substring(30, Dbl15))
            Geo_Curd_im = FormatString(row.Substring(45, Dbl15))

            Me.mGlobal.AddGeoArea(SUPEL_NextNodeChainPointer, SUPEL_NextElementPointer, Geo_FemagColor, Geo_MaterialNum, Geo_ConType, _
            Geo_VelSys, Geo_Subregion, Geo_Vel1, Geo_Vel2, Geo_Cond, Geo_Length, _
            Geo_Curd_re, Geo_Curd_im)

            j += 1
            Index += 1
        End While

        'GEOAREAS TO NODECHAINS
        IndexTotal = Index + mGlobal.Variables.NGeoAreasToNodeChains
        AGeoAreaToNodeChain_Data = New Integer(Me.mGlobal.Variables.NGeoAreasToNodeChains) {}
        AGeoAreaToNodeChain_Pointer = New Integer(Me.mGlobal.Variables.NGeoAreasToNodeChains) {}
        j = 1
        While Index < IndexTotal
            row = CStr(mFemagData(Index))
            Dim SE_NodeChain As Integer = CInt(FormatString(row.Substring(0, Int10)))
            Dim SE_NodeChainNextPointer As Integer = CInt(FormatString(row.Substring(10, Int10)))

            AGeoAreaToNodeChain_Data(j) = SE_NodeChain
            AGeoAreaToNodeChain_Pointer(j) = SE_NodeChainNextPointer
            j += 1
            Index += 1
        End While

        Dim l As Integer
        Dim NewNodeChain As Integer
        Dim SUPEL_indx As Integer
        Dim Steps As Integer
        For j = 1 To Me.mGlobal.Variables.NGeoAreas

            SUPEL_indx = VELnextNodeChain(j)
            Steps = 0

            While SUPEL_indx > 0
                Steps += 1
                CheckLink(SUPEL_indx, Steps, AGeoAreaToNodeChain_Data)
                l = SUPEL_indx
                NewNodeChain = AGeoAreaToNodeChain_Data(l)
                SUPEL_indx = AGeoAreaToNodeChain_Pointer(l)

                Me.mGlobal.AddNodeChainToGeoArea(j, NewNodeChain)
            End While
        Next j
        Me.mGlobal.Variables.AGeoAreaToNodeChain_Data = AGeoAreaToNodeChain_Data
        Me.mGlobal.Variables.AGeoAreaToNodeChain_Pointer = AGeoAreaToNodeChain_Pointer
        AGeoAreaToNodeChain_Data = Nothing
        AGeoAreaToNodeChain_Pointer = Nothing

        'GEOAREAS TO MESHELEMENTS
        IndexTotal = Index + mGlobal.Variables.NGeoAreasToMeshElements
        AGeoAreaToMeshElement_Data = New Integer(Me.mGlobal.Variables.NGeoAreasToMeshElements) {}
        AGeoAreaToMeshElement_Pointer = New Integer(Me.mGlobal.Variables.NGeoAreasToMeshElements) {}
        j = 1
        While Index < IndexTotal
            row = CStr(mFemagData(Index))
            Dim SE_MeshElement As Integer = CInt(FormatString(row.Substring(0, Int10)))
            Dim SE_MeshElementNextPointer As Integer = CInt(FormatString(row.Substring(10, Int10)))

            AGeoAreaToMeshElement_Data(j) = SE_MeshElement
            AGeoAreaToMeshElement_Pointer(j) = SE_MeshElementNextPointer
            j += 1
            Index += 1
        End While
        Dim NewMeshElement As Integer
        Dim VelAct As Integer
        For j = 1 To Me.mGlobal.Variables.NGeoAreas

            VelAct = VELnextElement(j)
            Steps = 0

            While VelAct > 0
                Steps += 1
                CheckLink(VelAct, Steps, AGeoAreaToMeshElement_Data)

                l = VelAct
                NewMeshElement = AGeoAreaToMeshElement_Data(l)
                VelAct = AGeoAreaToMeshElement_Pointer(l)

                Me.mGlobal.AddMeshElementToGeoArea(j, NewMeshElement)

            End While
        Next j
        Me.mGlobal.Variables.AGeoAreaToMeshElement_Data = AGeoAreaToMeshElement_Data
        Me.mGlobal.Variables.AGeoAreaToMeshElement_Pointer = AGeoAreaToMeshElement_Pointer
        AGeoAreaToMeshElement_Data = Nothing
        AGeoAreaToMeshElement_Pointer = Nothing
        VELnextElement = Nothing
        VELnextNodeChain = Nothing
        StartIndex = Index
    End Sub

    ''' <summary>
    ''' Each subregion takes four rows: head pointer, type and colour; the name; four integers and
    ''' SR_Array; then the GCur and Volt pairs. The subregion-to-area link rows follow and are
    ''' walked as in the binary version.
    ''' </summary>
    Private Sub L08_Subregions(ByRef StartIndex As Integer)
        Dim Index As Integer = StartIndex
        ' Four rows per subregion.
        Dim IndexTotal As Integer = Index + mGlobal.Variables.NSubregions * 4
        Dim row As String
        Dim j As Integer

        Dim VELnextSubregiono() As Integer = New Integer(Me.mGlobal.Variables.NSubregions) {}

        Dim ASubregionToGeoArea_Data() As Integer
        Dim ASubregionToGeoArea_Pointer() As Integer

        j = 1
        Dim SR_NextPointer As Integer
        Dim SR_FemagType As Integer
        Dim SR_FemagColor As Integer
        Dim SR_Name As String
        Dim SR_Cur_Dir As Integer
        Dim SR_WB_Key As Integer
        Dim SR_Nturns As Integer
        Dim SR_SvPointer As Integer
        Dim SR_Array As Double
        Dim SR_GCur_re As Double
        Dim SR_GCur_im As Double
        Dim SR_Volt_re As Double
        Dim SR_Volt_im As Double
        While Index < IndexTotal

            row = CStr(mFemagData(Index))
            SR_NextPointer = CInt(FormatString(row.Substring(5, Int10)))
            VELnextSubregiono(j) = SR_NextPointer

            SR_FemagType = CInt(FormatString(row.Substring(15, Int10)))
            SR_FemagColor = CInt(FormatString(row.Substring(25, Int10)))
            Index = Index + 1
            row = CStr(mFemagData(Index))
            ' The whole row becomes the name, including any padding it has.
            SR_Name = row
            Index = Index + 1
            row = CStr(mFemagData(Index))
            SR_Cur_Dir = CInt(FormatString(row.Substring(0, Int10)))
            SR_WB_Key = CInt(FormatString(row.Substring(10, Int10)))
            SR_Nturns = CInt(FormatString(row.Substring(20, Int10)))
            SR_SvPointer = CInt(FormatString(row.Substring(30, Int10)))
            SR_Array = FormatString(row.Substring(40, Dbl15))

            Index = Index + 1
            row = CStr(mFemagData(Index))
            SR_GCur_re = FormatString(row.Substring(0, Dbl15))
            SR_GCur_im = FormatString(row.Substring(15, Dbl15))
            SR_Volt_re = FormatString(row.Substring(30, Dbl15))
            SR_Volt_im = FormatString(row.Substring(45, Dbl15))

            Me.mGlobal.AddSubregion(SR_NextPointer, SR_FemagType, SR_FemagColor, SR_Name, SR_Cur_Dir, SR_WB_Key, SR_Nturns, SR_SvPointer, SR_Array, SR_GCur_re, SR_GCur_im, SR_Volt_re, SR_Volt_im)
            j = j + 1
            Index = Index + 1
        End While

        ' The link section begins right after the last subregion's fourth row.
        IndexTotal = Index + mGlobal.Variables.NSubregionsToGeoAreas

        ASubregionToGeoArea_Data = New Integer(Me.mGlobal.Variables.NSubregionsToGeoAreas) {}
        ASubregionToGeoArea_Pointer = New Integer(Me.mGlobal.Variables.NSubregionsToGeoAreas) {}

        j = 1
        While Index < IndexTotal
            row = CStr(mFemagData(Index))
            Dim SR_GeoArea As Integer = CInt(FormatString(row.Substring(0, Int10)))
            Dim SR_GeoAreaNextPoniter As Integer = CInt(FormatString(row.Substring(10, Int10)))

            ASubregionToGeoArea_Data(j) = SR_GeoArea
            ASubregionToGeoArea_Pointer(j) = SR_GeoAreaNextPoniter
            j = j + 1
            Index = Index + 1
        End While

        Dim l As Integer
        Dim Svo As Integer
        Dim NewGeoArea As Integer

        ' AssignSubRegionsToGeoAreas following code 
        Dim Steps As Integer
        ' For each subregion, follow its chain and attach every area number met until a 0 next
        ' index.
        For j = 1 To Me.mGlobal.Variables.NSubregions

            Svo = VELnextSubregiono(j)
            Steps = 0
            While Svo > 0
                Steps += 1
                CheckLink(Svo, Steps, ASubregionToGeoArea_Data)

                l = Svo
                NewGeoArea = ASubregionToGeoArea_Data(l)
                Svo = ASubregionToGeoArea_Pointer(l)

                Me.mGlobal.AddGeoAreaToSubRegion(j, NewGeoArea)
            End While
        Next j
        Me.mGlobal.Variables.ASubregionToGeoArea_Data = ASubregionToGeoArea_Data
        Me.mGlobal.Variables.ASubregionToGeoArea_Pointer = ASubregionToGeoArea_Pointer
        ASubregionToGeoArea_Data = Nothing
        ASubregionToGeoArea_Pointer = Nothing
        VELnextSubregiono = Nothing
        StartIndex = Index
    End Sub

    ''' <summary>
    ''' Windings use the same four-row layout: head pointer and colour; the name; turns, subregion,
    ''' key, UnitRes and the GCur pair; then the Volt and IMPZ pairs. The winding-to-subregion link
    ''' rows come last, and the cursor is left on the row after them.
    ''' </summary>
    Private Sub L09_Windings(ByRef StartIndex As Integer)
        Dim Index As Integer = StartIndex
        ' Four rows per winding.
        Dim IndexTotal As Integer = Index + mGlobal.Variables.NWB * 4
        Dim row As String
        Dim k As Integer
        Dim j As Integer

        Dim VELnextWinding() As Integer = New Integer(Me.mGlobal.Variables.NWB) {}

        Dim AWindingToSubregion_Data() As Integer
        Dim AWindingToSubregion_Pointer() As Integer

        k = 1
        Dim WB_NextPointer As Integer
        Dim WB_FemagColor As Integer
        Dim WB_Name As String
        Dim WB_Nturns As Integer
        Dim WB_Subregion As Integer
        Dim WB_WB_Key As Integer
        Dim WB_UnitRes As Double
        Dim WB_GCur_re As Double
        Dim WB_GCur_im As Double
        Dim WB_Volt_re As Double
        Dim WB_Volt_im As Double
        Dim WB_IMPZ_re As Double
        Dim WB_IMPZ_im As Double
        While Index < IndexTotal

            row = CStr(mFemagData(Index))

            WB_NextPointer = CInt(FormatString(row.Substring(5, Int10)))
            VELnextWinding(k) = WB_NextPointer

            WB_FemagColor = CInt(FormatString(row.Substring(15, Int10)))
            Index = Index + 1
            row = CStr(mFemagData(Index))
            ' The whole row becomes the name, padding included.
            WB_Name = row
            Index = Index + 1

            ' Third row: three integers, then UnitRes and the GCur pair, so the row must be at
            ' least 75 characters long.
            row = CStr(mFemagData(Index))
            WB_Nturns = CInt(FormatString(row.Substring(0, Int10)))
            WB_Subregion = CInt(FormatString(row.Substring(10, Int10)))
            WB_WB_Key = CInt(FormatString(row.Substring(20, Int10)))
            WB_UnitRes = FormatString(row.Substring(30, Dbl15))
            WB_GCur_re = FormatString(row.Substring(45, Dbl15))
            WB_GCur_im = FormatString(row.Substring(60, Dbl15))

            Index = Index + 1

            row = CStr(mFemagData(Index))

            WB_Volt_re = FormatString(row.Substring(0, Dbl15))
            WB_Volt_im = FormatString(row.Substring(15, Dbl15))
            WB_IMPZ_re = FormatString(row.Substring(30, Dbl15))
            WB_IMPZ_im = FormatString(row.Substring(45, Dbl15))

            Me.mGlobal.AddWinding(WB_NextPointer, WB_FemagColor, WB_Name, WB_Nturns, WB_Subregion, WB_WB_Key, WB_UnitRes, WB_GCur_re, WB_GCur_im, WB_Volt_re, WB_Volt_im, WB_IMPZ_re, WB_IMPZ_im)
            k = k + 1
            Index = Index + 1
        End While

        ' The link section starts right after the last winding's fourth row.
        IndexTotal = Index + mGlobal.Variables.NWBToSubregions
        AWindingToSubregion_Data = New Integer(Me.mGlobal.Variables.NWBToSubregions) {}
        AWindingToSubregion_Pointer = New Integer(Me.mGlobal.Variables.NWBToSubregions) {}

        j = 1
        Dim WB_SR_SubRegion As Integer
        Dim WB_SR_NextPointer As Integer
        While Index < IndexTotal
            row = CStr(mFemagData(Index))

            WB_SR_SubRegion = CInt(FormatString(row.Substring(0, Int10)))
            WB_SR_NextPointer = CInt(FormatString(row.Substring(10, Int10)))

            AWindingToSubregion_Data(j) = WB_SR_SubRegion
            AWindingToSubregion_Pointer(j) = WB_SR_NextPointer
            j = j + 1
            Index = Index + 1
        End While

        Dim l As Integer
        Dim Svo As Integer
        Dim NewSubregion As Integer
        Dim Steps As Integer
        ' For each winding, attach every subregion number in its chain, stopping at a 0 next
        ' index.
        For j = 1 To Me.mGlobal.Variables.NWB

            Svo = VELnextWinding(j)
            Steps = 0

            While Svo > 0
                Steps += 1
                CheckLink(Svo, Steps, AWindingToSubregion_Data)
                l = Svo
                NewSubregion = AWindingToSubregion_Data(l)
                Svo = AWindingToSubregion_Pointer(l)

                Me.mGlobal.AddSubRegionToWinding(j, NewSubregion)
            End While
        Next j

        Me.mGlobal.Variables.AWindingToSubregion_Data = AWindingToSubregion_Data
        Me.mGlobal.Variables.AWindingToSubregion_Pointer = AWindingToSubregion_Pointer
        AWindingToSubregion_Data = Nothing
        AWindingToSubregion_Pointer = Nothing
        VELnextWinding = Nothing
        StartIndex = Index
    End Sub

    ''' <summary>
    ''' Parses a real whether the current culture uses a point or a comma as decimal separator. It
    ''' probes the culture by converting "3.8": a result of exactly 3.8 means a point, and any other
    ''' result or an exception means a comma. The probe runs again on every call.
    ''' </summary>
    Public Function FormatString(ByVal text As String) As Double
        Dim DecimalDelimeter As String
        Dim k As Integer
        Dim strdtr As String = "3.8"
        Try
            Dim D1 As Double = Convert.ToDouble(strdtr)
            If D1 / 3.8 = 1 Then
                DecimalDelimeter = "."
            Else
                DecimalDelimeter = ","
            End If
        Catch ex As Exception
            DecimalDelimeter = ","
        End Try

        ' k is 0 when the culture's separator is absent. Then the other separator is swapped in,
        ' so "1.5E-03" becomes "1,5E-03" under a comma culture and yields 0.0015. Whole numbers
        ' such as "   12" go through a Replace that changes nothing.
        k = InStr(text, DecimalDelimeter)
        Try
            If k <> 0 Then
                FormatString = CDbl(text)
            Else
                If DecimalDelimeter = "." Then
                    FormatString = CDbl(Replace(text, ",", "."))
                Else
                    If DecimalDelimeter = "," Then
                        FormatString = CDbl(Replace(text, ".", ","))
                    End If
                End If
            End If
        Catch ex As Exception
            ' Text that does not parse returns -10000000000.0 instead of throwing. An integer
            ' field then fails in CInt, because that value is outside the Integer range and raises
            ' OverflowException.
            FormatString = -10000000000.0
        End Try
    End Function

    ''' <summary>
    ''' Guards every linked-table walk. Data has count+1 slots, so a valid link index runs from 1 to
    ''' count, and a chain can have at most count links; Steps reaching Data.Length means some link
    ''' was revisited. Example: with 4 links the length is 5, so index 5 or a fifth step throws
    ''' InvalidDataException naming the index.
    ''' </summary>
    Private Shared Sub CheckLink(ByVal Indx As Integer, ByVal Steps As Integer, ByVal Data() As Integer)
        If Indx >= Data.Length OrElse Steps >= Data.Length Then
            Throw New InvalidDataException("Invalid link " & Indx.ToString())
        End If
    End Sub

    Private Function RowCount(ByVal Count As Integer) As Integer
        ' A count is accepted only if it lies between 0 and the number of rows in the file, since
        ' each counted item takes at least one row. A bad header therefore fails with
        ' InvalidDataException before any array is sized from it. mFemagData must already be
        ' loaded.
        If Count < 0 OrElse Count > mFemagData.Count Then
            Throw New InvalidDataException("Invalid item count " & Count.ToString())
        End If
        Return Count
    End Function

    ''' <summary>
    ''' Returns the model the constructor filled. ASCIIFileDone is True only after a full i7 or i7a
    ''' parse, so it tells whether the geometry and mesh were read.
    ''' </summary>
    Public ReadOnly Property GlobalData() As CBGlobal
        Get
            Return mGlobal
        End Get
    End Property

End Class
