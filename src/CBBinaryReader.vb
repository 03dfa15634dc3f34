' Parses a pair of binary files that share a base path, one ending .i7 and one ending .a7, into a
' CBI7Data and a CBA7Data object. ReadFemagFiles drives the work: it loads the .i7 bytes into the
' shared fileContents buffer and walks them record by record, then loads the .a7 bytes into the
' same buffer and walks those, so the two steps must keep that order. Each record is a 4-byte
' length, the payload, then the 4-byte length again. Small Read helpers decode one field at a
' cursor passed ByRef and move the cursor past it. When no file name is given, byte arrays
' supplied through i7File and a7File are parsed instead, and ErrorMessage reports problems with
' the file paths.
Option Strict On
Imports System.Text

Friend Class CBBinaryReader
    ''' <summary>
    ''' Directory plus file name with the extension removed; ".i7" or ".a7" is appended at read
    ''' time. An empty value switches both reads to the in-memory arrays.
    ''' </summary>
    Private mFileName As String
    ''' <summary>
    ''' Buffer being parsed at the moment; the i7 read fills it first and the a7 read then replaces
    ''' it, so the i7 data must be fully parsed before the a7 read.
    ''' </summary>
    Private fileContents() As Byte
    Private mFemagI7Data As CBI7Data
    Private mFemagA7Data As CBA7Data
    ''' <summary>
    ''' Set only when a named file is missing or cannot be read; each read attempt clears it first.
    ''' </summary>
    Private mErrorMessage As String = ""
    ''' <summary>
    ''' Raw .i7 bytes used only when the constructor received an empty file name.
    ''' </summary>
    Private mi7File() As Byte
    Private ma7File() As Byte

    Public Nodes As PointF()
    ''' <summary>
    ''' Each entry is a list of indexes into Nodes for one mesh; GetMeshCenterPoint reads it.
    ''' </summary>
    Public MeshNodes As List(Of Integer)()
    Public MeshMag() As Boolean
    Public MeshCenter() As PointF
    Public MeshCenterPole() As Integer


    ''' <summary>
    ''' Strips the extension so that "dir\motor.i7", "dir\motor.a7" and "dir\motor" all resolve to
    ''' the same base "dir\motor". A name without a directory part gives an empty directory, and the
    ''' base stays relative to the current directory.
    ''' </summary>
    Public Sub New(ByVal filename As String)
        If filename <> "" Then
            mFileName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filename), System.IO.Path.GetFileNameWithoutExtension(filename))
        Else
            mFileName = ""
        End If

        fileContents = Nothing
        mFemagI7Data = New CBI7Data
        mFemagA7Data = New CBA7Data
        mErrorMessage = ""
        mi7File = Nothing
        ma7File = Nothing

    End Sub

    ''' <summary>
    ''' Returns the plain average of the coordinates of the nodes listed for the mesh at MeshIndex.
    ''' Nodes and MeshNodes must be assigned before the call. Example: nodes (0,0), (2,0) and (2,2)
    ''' give (4/3, 2/3). An empty node list divides 0 by 0 as Single and yields (NaN, NaN) without
    ''' an exception.
    ''' </summary>
    Public Function GetMeshCenterPoint(ByVal MeshIndex As Integer) As PointF
        Dim SumX As Single = 0.0F
        Dim SumY As Single = 0.0F
        Dim i As Integer
        Dim Count As Integer = MeshNodes(MeshIndex).Count
        For i = 0 To Count - 1
            SumX += Nodes(MeshNodes(MeshIndex)(i)).X
            SumY += Nodes(MeshNodes(MeshIndex)(i)).Y
        Next
        SumX /= Count
        SumY /= Count
        Return New PointF(SumX, SumY)
    End Function


    ''' <summary>
    ''' Resets both result objects, so any value set through FemagI7Data or FemagA7Data beforehand
    ''' is discarded. Returns False as soon as either read fails. If only the a7 read fails, the i7
    ''' data parsed so far stays in FemagI7Data. A truncated or malformed buffer makes the parsers
    ''' index past fileContents, and that exception is not caught here.
    ''' </summary>
    Public Function ReadFemagFiles() As Boolean
        mFemagI7Data = New CBI7Data
        mFemagA7Data = New CBA7Data
        fileContents = Nothing
        mErrorMessage = ""

        ' The i7 file must come first: its parse reads fileContents, which the a7 read below
        ' overwrites.
        If ReadBynaryi7File() = True Then
            Reading_Data_From_i7File()
        Else
            Return False
        End If


        If ReadBynarya7File() = True Then
            Reading_Data_From_a7File()
            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Writes one line per mesh node slot with X and Y separated by a tab, and appends to any
    ''' existing file. The loop starts at 1 because the parsers fill every array from index 1 and
    ''' leave index 0 unused. It runs to the array's upper bound, not to NMeshNodes, so unused
    ''' trailing slots are written too. Numbers are formatted with the current culture.
    ''' </summary>
    Public Sub WritetoFile(ByVal filename As String)
        Dim sb As New StringBuilder
        Dim i As Integer
        For i = 1 To mFemagI7Data.Node_X.Length - 1
            sb.AppendLine(mFemagI7Data.Node_X(i) & vbTab & mFemagI7Data.Node_Y(i))
        Next
        My.Computer.FileSystem.WriteAllText(filename, sb.ToString, True)
        sb = Nothing
    End Sub

    ''' <summary>
    ''' Loads the .a7 bytes into fileContents. With an empty base name it uses the a7File array. In
    ''' that case, if no array was supplied, it returns False and leaves ErrorMessage empty, so a
    ''' caller sees a failure with no text.
    ''' </summary>
    Private Function ReadBynarya7File() As Boolean
        mErrorMessage = ""
        If mFileName <> "" Then
            If My.Computer.FileSystem.FileExists(mFileName & ".a7") = True Then
                Try
                    fileContents = My.Computer.FileSystem.ReadAllBytes(mFileName & ".a7")
                    Return True
                Catch ex As Exception
                    mErrorMessage = "Error by reading: " & mFileName & ".a7"
                    Return False
                End Try
            Else
                mErrorMessage = "File don't exist: " & mFileName & ".a7"
                Return False
            End If
        Else
            If ma7File IsNot Nothing Then
                fileContents = ma7File
                Return True
            Else
                Return False
            End If

        End If
    End Function

    ''' <summary>
    ''' Walks the a7 records in fixed order. For each record the first ReadInteger reads the leading
    ''' length and moves the cursor onto the payload. The fields are then read in sequence, and the
    ''' last ReadInteger reads the trailing length. recordstart advances by 4 + length + 4, which is
    ''' the full record size. Example: the Version record holds one 4-byte integer, so it spans 12
    ''' bytes and the Title record starts at offset 12.
    ''' </summary>
    Private Sub Reading_Data_From_a7File()
        Dim recordstart As Integer
        Dim j As Integer
        Dim incstatrtindex As Integer
        Dim startindex As Integer = 0
        recordstart = startindex

        ' Leading length of the first record; the cursor now sits on its payload.
        incstatrtindex = 4 + ReadInteger(startindex) + 4
        mFemagA7Data.Version = ReadInteger(startindex)
        ' Lands on the trailing length only if the fields read above used exactly the payload
        ' bytes. The record step below is taken from this value, so any change to the fields read
        ' must keep their total size equal to the stored length.
        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Jump to the next record from the record's own start rather than from the cursor, so the
        ' step depends only on the stored length.
        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4
        ' Fixed 40-byte text field, trimmed of surrounding white space by Readstring.
        mFemagA7Data.Title = Readstring(startindex, 40)
        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Display and Table are filled at indexes 1 to 4, so their arrays need at least five
        ' slots.
        For j = 1 To 4
            mFemagA7Data.Display(j) = ReadSingle(startindex)
        Next
        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        For j = 1 To 4
            mFemagA7Data.Table(j) = ReadSingle(startindex)
        Next
        mFemagA7Data.tab_ang = ReadSingle(startindex)
        ' Booleans take 4 bytes in the file, but only the first byte decides the value.
        mFemagA7Data.tab_scal = ReadBoolean(startindex)
        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        mFemagA7Data.co_sys = ReadInteger(startindex)
        mFemagA7Data.loc_inp = ReadInteger(startindex)
        mFemagA7Data.loc_term = ReadInteger(startindex)
        mFemagA7Data.d_fact = ReadSingle(startindex)
        mFemagA7Data.dst_max = ReadSingle(startindex)
        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Num_pic sets how many ipict entries the next record holds.
        mFemagA7Data.Num_pic = ReadInteger(startindex)

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Loop bound comes from the previous record. The ipict array must hold Num_pic + 1 slots,
        ' and a count of zero skips straight to bckgcol.
        For j = 1 To mFemagA7Data.Num_pic
            mFemagA7Data.ipict(j) = ReadInteger(startindex)
        Next
        mFemagA7Data.bckgcol = ReadInteger(startindex)
        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        mFemagA7Data.elomega = ReadSingle(startindex)
        mFemagA7Data.ndf = ReadInteger(startindex)
        mFemagA7Data.NEQNS_VP = ReadInteger(startindex)
        mFemagA7Data.vel_flag = ReadBoolean(startindex)
        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        mFemagA7Data.ARM_KEY = ReadInteger(startindex)
        mFemagA7Data.WDGS_CON = ReadInteger(startindex)
        mFemagA7Data.IH = ReadInteger(startindex)
        mFemagA7Data.NUT_TYPE_E = ReadInteger(startindex)
        mFemagA7Data.FC_RE_ELKEY = ReadInteger(startindex)
        mFemagA7Data.INT_FREQUENCY = ReadInteger(startindex)
        mFemagA7Data.POLPAAR_ZAHL = ReadInteger(startindex)
        mFemagA7Data.NO_POLES_SIM = ReadInteger(startindex)
        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        mFemagA7Data.TOT_TIME = ReadSingle(startindex)
        mFemagA7Data.DELTA_T = ReadSingle(startindex)
        mFemagA7Data.ARM_LENGTH = ReadSingle(startindex)
        mFemagA7Data.SPEED = ReadSingle(startindex)
        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        mFemagA7Data.ANZ_PAR_ZWEIGE = ReadSingle(startindex)
        mFemagA7Data.COMMUTATION_ANGLE = ReadSingle(startindex)
        mFemagA7Data.BRUSH_ANGLE = ReadSingle(startindex)
        mFemagA7Data.STRANG_VOLTAGE = ReadSingle(startindex)
        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        mFemagA7Data.nlcfl = ReadBoolean(startindex)
        mFemagA7Data.sys_centred = ReadBoolean(startindex)
        mFemagA7Data.SEL_OBSERVER = ReadBoolean(startindex)
        mFemagA7Data.log_res4 = ReadBoolean(startindex)
        mFemagA7Data.log_res5 = ReadBoolean(startindex)
        mFemagA7Data.log_res6 = ReadBoolean(startindex)
        mFemagA7Data.log_res7 = ReadBoolean(startindex)
        mFemagA7Data.log_res8 = ReadBoolean(startindex)
        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        mFemagA7Data.ndchn_ok = ReadBoolean(startindex)
        mFemagA7Data.mesh_ok = ReadBoolean(startindex)
        ' Last a7 record; this trailing read only moves the cursor, and nothing further is parsed.
        incstatrtindex = 4 + ReadInteger(startindex) + 4

    End Sub

    ''' <summary>
    ''' Same logic as ReadBynarya7File for the .i7 extension and the i7File array.
    ''' </summary>
    Private Function ReadBynaryi7File() As Boolean
        mErrorMessage = ""
        If mFileName <> "" Then
            If My.Computer.FileSystem.FileExists(mFileName & ".i7") = True Then
                Try
                    fileContents = My.Computer.FileSystem.ReadAllBytes(mFileName & ".i7")
                    Return True
                Catch ex As Exception
                    mErrorMessage = "Error by reading: " & mFileName & ".i7"
                    Return False
                End Try
            Else
                mErrorMessage = "File don't exist: " & mFileName & ".i7"
                Return False
            End If
        Else
            If mi7File IsNot Nothing Then
                fileContents = mi7File
                Return True
            Else
                Return False
            End If
        End If


    End Function

    ''' <summary>
    ''' Walks the i7 records in a fixed order. The first record is a header of 69 integers (a
    ''' payload of 276 bytes) with counts that size every later record: points, lines, mesh nodes,
    ''' elements, areas, subregions, the other tables, and the link lists between them. Each later
    ''' record is a loop over one count. Every target array in CBI7Data must have at least count + 1
    ''' slots, because the loops fill indexes 1 through the count. A count of zero reads no entries,
    ''' but the record framing is still stepped over.
    ''' </summary>
    Private Sub Reading_Data_From_i7File()
        Dim recordstart As Integer
        Dim j As Integer
        Dim incstatrtindex As Integer
        Dim startindex As Integer = 0
        recordstart = startindex

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' The order of these reads must match the header layout exactly. Later loops depend on the
        ' count fields, such as NGeoPoints, NGeoObjects and NMeshNodes, while the NUM_ and _PTR
        ' fields are only stored.
        mFemagI7Data.NGeoPointsTotal = ReadInteger(startindex)
        mFemagI7Data.PNT_PTR = ReadInteger(startindex)
        mFemagI7Data.NGeoPoints = ReadInteger(startindex)
        mFemagI7Data.NUM_LIN = ReadInteger(startindex)
        mFemagI7Data.LIN_PTR = ReadInteger(startindex)
        mFemagI7Data.NGeoObjects = ReadInteger(startindex)
        mFemagI7Data.NUM_NOD = ReadInteger(startindex)
        mFemagI7Data.NOD_PTR = ReadInteger(startindex)
        mFemagI7Data.NMeshNodes = ReadInteger(startindex)
        mFemagI7Data.NUM_NDEL = ReadInteger(startindex)
        mFemagI7Data.NDEL_PTR = ReadInteger(startindex)
        mFemagI7Data.NMeshNodeToMeshElements = ReadInteger(startindex)
        mFemagI7Data.NUM_NDCH = ReadInteger(startindex)
        mFemagI7Data.NDCH_PTR = ReadInteger(startindex)
        mFemagI7Data.NNodeChains = ReadInteger(startindex)
        mFemagI7Data.NUM_ELE = ReadInteger(startindex)
        mFemagI7Data.ELE_PTR = ReadInteger(startindex)
        mFemagI7Data.NMeshElements = ReadInteger(startindex)
        mFemagI7Data.NUM_ELND = ReadInteger(startindex)
        mFemagI7Data.ELND_PTR = ReadInteger(startindex)
        mFemagI7Data.NMeshElementsToMeshNodes = ReadInteger(startindex)
        mFemagI7Data.NUM_SPEL = ReadInteger(startindex)
        mFemagI7Data.SPEL_PTR = ReadInteger(startindex)
        mFemagI7Data.NGeoAreas = ReadInteger(startindex)
        mFemagI7Data.NUM_SE_EL = ReadInteger(startindex)
        mFemagI7Data.SE_EL_PTR = ReadInteger(startindex)
        mFemagI7Data.NGeoAreasToMeshElements = ReadInteger(startindex)
        mFemagI7Data.NUM_SPEL_NDCH = ReadInteger(startindex)
        mFemagI7Data.SPEL_NDCH_PTR = ReadInteger(startindex)
        mFemagI7Data.NGeoAreasToNodeChains = ReadInteger(startindex)
        mFemagI7Data.NUM_SR = ReadInteger(startindex)
        mFemagI7Data.SR_PTR = ReadInteger(startindex)
        mFemagI7Data.NSubregions = ReadInteger(startindex)
        mFemagI7Data.NUM_SR_SE = ReadInteger(startindex)
        mFemagI7Data.SR_SE_PTR = ReadInteger(startindex)
        mFemagI7Data.NSubregionsToGeoAreas = ReadInteger(startindex)
        mFemagI7Data.NUM_WB = ReadInteger(startindex)
        mFemagI7Data.WB_PTR = ReadInteger(startindex)
        mFemagI7Data.NWB = ReadInteger(startindex)
        mFemagI7Data.NUM_WB_SR = ReadInteger(startindex)
        mFemagI7Data.WB_SR_PTR = ReadInteger(startindex)
        mFemagI7Data.NWBToSubregions = ReadInteger(startindex)
        mFemagI7Data.NUM_OB = ReadInteger(startindex)
        mFemagI7Data.OB_PTR = ReadInteger(startindex)
        mFemagI7Data.NOB = ReadInteger(startindex)
        mFemagI7Data.NUM_OB_SR = ReadInteger(startindex)
        mFemagI7Data.OB_SR_PTR = ReadInteger(startindex)
        mFemagI7Data.NOBToSubregions = ReadInteger(startindex)
        mFemagI7Data.NUM_DV = ReadInteger(startindex)
        mFemagI7Data.DV_PTR = ReadInteger(startindex)
        mFemagI7Data.NDV = ReadInteger(startindex)
        mFemagI7Data.NUM_DV_OB = ReadInteger(startindex)
        mFemagI7Data.DV_OB_PTR = ReadInteger(startindex)
        mFemagI7Data.NDVToOB = ReadInteger(startindex)
        mFemagI7Data.NUM_MC = ReadInteger(startindex)
        mFemagI7Data.MC_PTR = ReadInteger(startindex)
        mFemagI7Data.NMC = ReadInteger(startindex)
        mFemagI7Data.NUM_CF = ReadInteger(startindex)
        mFemagI7Data.CF_PTR = ReadInteger(startindex)
        mFemagI7Data.NCF = ReadInteger(startindex)
        mFemagI7Data.NUM_CF_MC = ReadInteger(startindex)
        mFemagI7Data.CF_MC_PTR = ReadInteger(startindex)
        mFemagI7Data.NCF_MC = ReadInteger(startindex)
        mFemagI7Data.NUM_WN = ReadInteger(startindex)
        mFemagI7Data.WN_PTR = ReadInteger(startindex)
        mFemagI7Data.NWN = ReadInteger(startindex)
        mFemagI7Data.NUM_WN_SW = ReadInteger(startindex)
        mFemagI7Data.WN_SW_PTR = ReadInteger(startindex)
        mFemagI7Data.NWNToSW = ReadInteger(startindex)

        ' Trailing length of the header record; it decides where the point record begins.
        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4


        ' Each point entry is a 4-byte flag and two Singles, 12 bytes in all. Three points give a
        ' 36-byte payload and a 44-byte record.
        For j = 1 To mFemagI7Data.NGeoPoints
            mFemagI7Data.POINT_OK(j) = ReadBoolean(startindex)
            mFemagI7Data.POINT_X(j) = ReadSingle(startindex)
            mFemagI7Data.POINT_Y(j) = ReadSingle(startindex)
        Next
        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Each line entry is a 4-byte flag and two 2-byte Int16 endpoints, 8 bytes per line. The
        ' loop count is NGeoObjects, not NUM_LIN.
        For j = 1 To mFemagI7Data.NGeoObjects
            mFemagI7Data.LINE_OK(j) = ReadBoolean(startindex)
            mFemagI7Data.LINE_Start(j) = ReadInt16(startindex)
            mFemagI7Data.LINE_End(j) = ReadInt16(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Each node entry takes 42 bytes: eight 4-byte values, the flag, ElPointer, Rad and Angle,
        ' then a 2-byte BondCond, then six more 4-byte values. Node_X and Node_Y are what
        ' WritetoFile exports.
        For j = 1 To mFemagI7Data.NMeshNodes
            mFemagI7Data.NODE_ISA_ND_VALID(j) = ReadBoolean(startindex)
            mFemagI7Data.Node_ElPointer(j) = ReadInteger(startindex)
            mFemagI7Data.Node_Rad(j) = ReadSingle(startindex)
            mFemagI7Data.Node_Angle(j) = ReadSingle(startindex)
            mFemagI7Data.Node_BondCond(j) = ReadInt16(startindex)
            mFemagI7Data.Node_PerNode(j) = ReadInteger(startindex)
            mFemagI7Data.Node_SVPointer(j) = ReadInteger(startindex)
            mFemagI7Data.Node_X(j) = ReadSingle(startindex)
            mFemagI7Data.Node_Y(j) = ReadSingle(startindex)
            mFemagI7Data.Node_VRe(j) = ReadSingle(startindex)
            mFemagI7Data.Node_VIm(j) = ReadSingle(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Pairs of integers linking each node to an element and to the next link for that node.
        For j = 1 To mFemagI7Data.NMeshNodeToMeshElements
            mFemagI7Data.NOD_Meshelement(j) = ReadInteger(startindex)
            mFemagI7Data.NOD_NextLocalNode(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Each node chain entry is a flag followed by three integers, 16 bytes in all.
        For j = 1 To mFemagI7Data.NNodeChains
            mFemagI7Data.NDCHN_ISA_NC_VALID(j) = ReadBoolean(startindex)
            mFemagI7Data.NDCHN_Start(j) = ReadInteger(startindex)
            mFemagI7Data.NDCHN_End(j) = ReadInteger(startindex)
            mFemagI7Data.NDCHN_ISA_NDCHN_REC_NC_NOD_MID(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Each element entry takes 28 bytes: the flag, the next-node integer, two Int16 fields for
        ' type and area, then four Singles.
        For j = 1 To mFemagI7Data.NMeshElements
            mFemagI7Data.ELEM_ISA_EL_VALID(j) = ReadBoolean(startindex)
            mFemagI7Data.ELEM_NextNodeLocal(j) = ReadInteger(startindex)
            mFemagI7Data.ELEM_ElementType(j) = ReadInt16(startindex)
            mFemagI7Data.ELEM_AreaNum(j) = ReadInt16(startindex)
            mFemagI7Data.ELEM_RelucX(j) = ReadSingle(startindex)
            mFemagI7Data.ELEM_RelucY(j) = ReadSingle(startindex)
            mFemagI7Data.ELEM_MagX(j) = ReadSingle(startindex)
            mFemagI7Data.ELEM_MagY(j) = ReadSingle(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Element-to-node link pairs, read the same way as the node-to-element pairs above.
        For j = 1 To mFemagI7Data.NMeshElementsToMeshNodes
            mFemagI7Data.ELE_MeshNode(j) = ReadInteger(startindex)
            mFemagI7Data.ELE_NextPointer(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Each area entry takes 46 bytes: a flag, two integer pointers, five Int16 fields and six
        ' Singles.
        For j = 1 To mFemagI7Data.NGeoAreas
            mFemagI7Data.SUPEL_ISA_SE_VALID(j) = ReadBoolean(startindex)
            mFemagI7Data.SUPEL_NextNodeChainPointer(j) = ReadInteger(startindex)
            mFemagI7Data.SUPEL_NextElementPointer(j) = ReadInteger(startindex)
            mFemagI7Data.SUPEL_FemagColor(j) = ReadInt16(startindex)
            mFemagI7Data.SUPEL_MaterialNum(j) = ReadInt16(startindex)
            mFemagI7Data.SUPEL_ConType(j) = ReadInt16(startindex)
            mFemagI7Data.SUPEL_VelSys(j) = ReadInt16(startindex)
            mFemagI7Data.SUPEL_Subregion(j) = ReadInt16(startindex)
            mFemagI7Data.SUPEL_Vel1(j) = ReadSingle(startindex)
            mFemagI7Data.SUPEL_Vel2(j) = ReadSingle(startindex)
            mFemagI7Data.SUPEL_Cond(j) = ReadSingle(startindex)
            mFemagI7Data.SUPEL_Length(j) = ReadSingle(startindex)
            mFemagI7Data.SUPEL_Curd_re(j) = ReadSingle(startindex)
            mFemagI7Data.SUPEL_Curd_im(j) = ReadSingle(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Area-to-node-chain link pairs; the count is NGeoAreasToNodeChains.
        For j = 1 To mFemagI7Data.NGeoAreasToNodeChains
            mFemagI7Data.SE_NodeChain(j) = ReadInteger(startindex)
            mFemagI7Data.SE_NodeChainNextPointer(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Area-to-element link pairs; the count is NGeoAreasToMeshElements.
        For j = 1 To mFemagI7Data.NGeoAreasToMeshElements
            mFemagI7Data.SE_MeshElement(j) = ReadInteger(startindex)
            mFemagI7Data.SE_MeshElementNextPointer(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Each subregion entry takes 42 bytes, including a 4-byte name. Unlike the link lists
        ' above, its pointer fields are Int16, so a change of width here moves every later field.
        For j = 1 To mFemagI7Data.NSubregions
            mFemagI7Data.SR_ISA_SR_VALID(j) = ReadBoolean(startindex)
            mFemagI7Data.SR_NextPointer(j) = ReadInt16(startindex)
            mFemagI7Data.SR_FemagType(j) = ReadInt16(startindex)
            mFemagI7Data.SR_FemagColor(j) = ReadInt16(startindex)
            mFemagI7Data.SR_Name(j) = Readstring(startindex, 4)
            mFemagI7Data.SR_Cur_Dir(j) = ReadInt16(startindex)
            mFemagI7Data.SR_WB_Key(j) = ReadInt16(startindex)
            mFemagI7Data.SR_Nturns(j) = ReadInt16(startindex)
            mFemagI7Data.SR_SvPointer(j) = ReadInt16(startindex)
            mFemagI7Data.SR_Array(j) = ReadSingle(startindex)
            mFemagI7Data.SR_GCur_re(j) = ReadSingle(startindex)
            mFemagI7Data.SR_GCur_im(j) = ReadSingle(startindex)
            mFemagI7Data.SR_Volt_re(j) = ReadSingle(startindex)
            mFemagI7Data.SR_Volt_im(j) = ReadSingle(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Subregion-to-area links are Int16 pairs of 4 bytes each, half the size of the integer
        ' link pairs.
        For j = 1 To mFemagI7Data.NSubregionsToGeoAreas
            mFemagI7Data.SR_GeoArea(j) = ReadInt16(startindex)
            mFemagI7Data.SR_GeoAreaNextPointer(j) = ReadInt16(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Each winding entry takes 46 bytes: a flag, three Int16 fields, a 4-byte name, three more
        ' Int16 fields and seven Singles.
        For j = 1 To mFemagI7Data.NWB
            mFemagI7Data.WB_ISA_WB_VALID(j) = ReadBoolean(startindex)
            mFemagI7Data.WB_NextPointer(j) = ReadInt16(startindex)
            mFemagI7Data.WB_FemagColor(j) = ReadInt16(startindex)
            mFemagI7Data.WB_Name(j) = Readstring(startindex, 4)
            mFemagI7Data.WB_Nturns(j) = ReadInt16(startindex)
            mFemagI7Data.WB_Subregion(j) = ReadInt16(startindex)
            mFemagI7Data.WB_WB_Key(j) = ReadInt16(startindex)
            mFemagI7Data.WB_UnitRes(j) = ReadSingle(startindex)
            mFemagI7Data.WB_GCur_re(j) = ReadSingle(startindex)
            mFemagI7Data.WB_GCur_im(j) = ReadSingle(startindex)
            mFemagI7Data.WB_Volt_re(j) = ReadSingle(startindex)
            mFemagI7Data.WB_Volt_im(j) = ReadSingle(startindex)
            mFemagI7Data.WB_IMPZ_re(j) = ReadSingle(startindex)
            mFemagI7Data.WB_IMPZ_im(j) = ReadSingle(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Int16 pairs linking windings to subregions.
        For j = 1 To mFemagI7Data.NWBToSubregions
            mFemagI7Data.WB_SR_SubRegion(j) = ReadInt16(startindex)
            mFemagI7Data.WB_SR_NextPointer(j) = ReadInt16(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Each entry takes 110 bytes: a flag, three Int16 fields, then fixed text fields of 20 and
        ' 80 bytes.
        For j = 1 To mFemagI7Data.NOB
            mFemagI7Data.OB_ISA_OB_VALID(j) = ReadBoolean(startindex)
            mFemagI7Data.OB_ISA_OB_SR_PNTR(j) = ReadInt16(startindex)
            mFemagI7Data.OB_ISA_OB_REC_OB_COL(j) = ReadInt16(startindex)
            mFemagI7Data.OB_ISA_OB_REC_OB_DV_KEY(j) = ReadInt16(startindex)
            mFemagI7Data.OB_ISA_OB_REC_OB_NAME(j) = Readstring(startindex, 20)
            mFemagI7Data.OB_ISA_OB_REC_OB_FILNAME(j) = Readstring(startindex, 80)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Int16 pairs linking these entries to subregions.
        For j = 1 To mFemagI7Data.NOBToSubregions
            mFemagI7Data.OB_SR_ISA_SR_KEY(j) = ReadInt16(startindex)
            mFemagI7Data.OB_SR_ISA_NXT_SR_PNTR(j) = ReadInt16(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Each entry takes 88 bytes: a flag, an integer pointer and an 80-byte name field.
        For j = 1 To mFemagI7Data.NDV
            mFemagI7Data.DV_ISA_DV_VALID(j) = ReadBoolean(startindex)
            mFemagI7Data.DV_ISA_DV_OB_PNTR(j) = ReadInteger(startindex)
            mFemagI7Data.DV_ISA_DV_REC_DV_FILNAME(j) = Readstring(startindex, 80)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Int16 pairs linking these entries back to the previous table.
        For j = 1 To mFemagI7Data.NDVToOB
            mFemagI7Data.DV_OB_ISA_OB_KEY(j) = ReadInt16(startindex)
            mFemagI7Data.DV_OB_ISA_NXT_OB_PNTR(j) = ReadInt16(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Each entry takes 164 bytes: a flag and three text fields of 80, 40 and 40 bytes.
        For j = 1 To mFemagI7Data.NMC
            mFemagI7Data.MC_ISA_MC_VALID(j) = ReadBoolean(startindex)
            mFemagI7Data.MC_ISA_MC_REC_MC_DIRNAM(j) = Readstring(startindex, 80)
            mFemagI7Data.MC_ISA_MC_REC_MC_NAME(j) = Readstring(startindex, 40)
            mFemagI7Data.MC_ISA_MC_REC_MC_TITLE(j) = Readstring(startindex, 40)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Each entry takes 10 bytes: a flag, an Int16 pointer and a 4-byte name.
        For j = 1 To mFemagI7Data.NCF
            mFemagI7Data.CF_ISA_CF_VALID(j) = ReadBoolean(startindex)
            mFemagI7Data.CF_ISA_CF_MC_PNTR(j) = ReadInt16(startindex)
            mFemagI7Data.CF_ISA_CF_REC_CF_NAME(j) = Readstring(startindex, 4)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Int16 pairs linking the previous table to the one before it.
        For j = 1 To mFemagI7Data.NCF_MC
            mFemagI7Data.CF_MC_ISA_MC_KEY(j) = ReadInt16(startindex)
            mFemagI7Data.CF_MC_ISA_NXT_MC_PNTR(j) = ReadInt16(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Twelve counts, 48 bytes, each giving the length of one of the twelve list records that
        ' follow, in the same order.
        mFemagI7Data.point_free_ptr__ = ReadInteger(startindex)
        mFemagI7Data.line_free_ptr__ = ReadInteger(startindex)
        mFemagI7Data.nod_free_ptr__ = ReadInteger(startindex)
        mFemagI7Data.nod_ele_free_ptr__ = ReadInteger(startindex)
        mFemagI7Data.ele_free_ptr__ = ReadInteger(startindex)
        mFemagI7Data.ele_nod_free_ptr__ = ReadInteger(startindex)
        mFemagI7Data.ndchn_free_ptr__ = ReadInteger(startindex)
        mFemagI7Data.supel_free_ptr__ = ReadInteger(startindex)
        mFemagI7Data.se_ndchn_free_ptr__ = ReadInteger(startindex)
        mFemagI7Data.se_el_free_ptr__ = ReadInteger(startindex)
        mFemagI7Data.sr_se_free_ptr__ = ReadInteger(startindex)
        mFemagI7Data.ob_sr_free_ptr__ = ReadInteger(startindex)


        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        ' Each following record is a plain list of integers whose length was read just above, and
        ' its target array needs that count + 1 slots.
        For j = 1 To mFemagI7Data.point_free_ptr__
            mFemagI7Data.point_free__(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4
        For j = 1 To mFemagI7Data.line_free_ptr__
            mFemagI7Data.line_free_(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        For j = 1 To mFemagI7Data.nod_free_ptr__
            mFemagI7Data.nod_free_(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        For j = 1 To mFemagI7Data.nod_ele_free_ptr__
            mFemagI7Data.nod_ele_free_(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        For j = 1 To mFemagI7Data.ele_free_ptr__
            mFemagI7Data.ele_free_(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        For j = 1 To mFemagI7Data.ele_nod_free_ptr__
            mFemagI7Data.ele_nod_free_(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        For j = 1 To mFemagI7Data.ndchn_free_ptr__
            mFemagI7Data.ndchn_free_(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        For j = 1 To mFemagI7Data.supel_free_ptr__
            mFemagI7Data.supel_free_(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        For j = 1 To mFemagI7Data.se_ndchn_free_ptr__
            mFemagI7Data.se_ndchn_free_(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        For j = 1 To mFemagI7Data.se_el_free_ptr__
            mFemagI7Data.se_el_free_(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        For j = 1 To mFemagI7Data.sr_se_free_ptr__
            mFemagI7Data.sr_se_free_(j) = ReadInteger(startindex)
        Next

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        recordstart += incstatrtindex
        startindex = recordstart

        incstatrtindex = 4 + ReadInteger(startindex) + 4

        For j = 1 To mFemagI7Data.ob_sr_free_ptr__
            mFemagI7Data.ob_sr_free_(j) = ReadInteger(startindex)
        Next

        ' Final i7 trailer; only the cursor moves, and no more records are read.
        incstatrtindex = 4 + ReadInteger(startindex) + 4

    End Sub


#Region "Reading Values From File"
    ''' <summary>
    ''' Copies lenght bytes from the cursor and turns each byte into one character by pairing it
    ''' with a zero high byte. On a little-endian machine each byte becomes the character with the
    ''' same code (0 to 255), so no text encoding is applied. Leading and trailing white space is
    ''' removed, but the cursor always advances by the full lenght. Example: a 4-byte field holding
    ''' "AB" followed by two spaces returns "AB" and moves the cursor by 4.
    ''' </summary>
    Private Function Readstring(ByRef startindex As Integer, ByVal lenght As Integer) As String
        Dim i As Integer
        Dim indexBuf(lenght - 1) As Byte
        For i = startindex To startindex + lenght - 1
            indexBuf(i - startindex) = fileContents(i)
        Next
        Dim readstr As String = ""
        For i = 0 To lenght - 1
            Dim chBuf(1) As Byte
            chBuf(0) = indexBuf(i)
            chBuf(1) = 0
            Dim character As Char = BitConverter.ToChar(chBuf, 0)
            readstr &= character
        Next

        startindex += lenght

        Return readstr.Trim
    End Function

    ''' <summary>
    ''' Copies 4 bytes, but BitConverter.ToBoolean looks only at the first. So 01 00 00 00 reads
    ''' True, and 00 01 00 00 reads False. The cursor moves by 4.
    ''' </summary>
    Private Function ReadBoolean(ByRef startindex As Integer) As Boolean
        Dim i As Integer
        Dim indexBuf(4) As Byte
        For i = startindex To startindex + 3
            indexBuf(i - startindex) = fileContents(i)
        Next
        Dim ob As Boolean = BitConverter.ToBoolean(indexBuf, 0)
        startindex += 4

        Return ob
    End Function

    ''' <summary>
    ''' Decodes 4 bytes in the machine's byte order, so files written little-endian read correctly
    ''' only on little-endian hosts. The buffer has one spare slot that is never read. Reading past
    ''' the end of fileContents throws IndexOutOfRangeException.
    ''' </summary>
    Private Function ReadInteger(ByRef startindex As Integer) As Integer
        Dim i As Integer
        Dim indexBuf(4) As Byte
        For i = startindex To startindex + 3
            indexBuf(i - startindex) = fileContents(i)
        Next
        Dim ob As Integer = BitConverter.ToInt32(indexBuf, 0)
        startindex += 4

        Return ob
    End Function

    ''' <summary>
    ''' Same pattern as ReadInteger for a 2-byte value; the cursor moves by 2 only, so mixing up
    ''' Int16 and Integer shifts every later field in the record.
    ''' </summary>
    Private Function ReadInt16(ByRef startindex As Integer) As Int16
        Dim i As Integer
        Dim indexBuf(2) As Byte
        For i = startindex To startindex + 1
            indexBuf(i - startindex) = fileContents(i)
        Next
        Dim ob As Int16 = BitConverter.ToInt16(indexBuf, 0)
        startindex += 2

        Return ob
    End Function
    ''' <summary>
    ''' Decodes a 4-byte IEEE single in machine byte order and moves the cursor by 4.
    ''' </summary>
    Private Function ReadSingle(ByRef startindex As Integer) As Single
        Dim i As Integer
        Dim indexBuf(4) As Byte
        For i = startindex To startindex + 3
            indexBuf(i - startindex) = fileContents(i)
        Next
        Dim sgl As Single = BitConverter.ToSingle(indexBuf, 0)
        startindex += 4

        Return sgl
    End Function
#End Region

    ''' <summary>
    ''' Replaced by a fresh object on every ReadFemagFiles call, so a value set here lasts only
    ''' until the next read.
    ''' </summary>
    Public Property FemagI7Data() As CBI7Data
        Get
            Return mFemagI7Data
        End Get
        Set(ByVal value As CBI7Data)
            mFemagI7Data = value
        End Set
    End Property

    Public Property FemagA7Data() As CBA7Data
        Get
            Return mFemagA7Data
        End Get
        Set(ByVal value As CBA7Data)
            mFemagA7Data = value
        End Set
    End Property

    ''' <summary>
    ''' Empty after a successful read, and also after a failed in-memory read where no array was
    ''' supplied.
    ''' </summary>
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return mErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Used only when the reader was built with an empty file name; it must be set before
    ''' ReadFemagFiles.
    ''' </summary>
    Public WriteOnly Property i7File() As Byte()
        Set(ByVal value() As Byte)
            mi7File = value
        End Set
    End Property

    ''' <summary>
    ''' Counterpart of i7File for the .a7 data, with the same empty-name condition.
    ''' </summary>
    Public WriteOnly Property a7File() As Byte()
        Set(ByVal value As Byte())
            ma7File = value
        End Set
    End Property
End Class
