' Builds binary images of a CBA7Data object and a CBI7Data object, and can save them beside a
' given path with .a7 and .i7 extensions. WriteFemagFiles first calls GetBinaryFiles. That method
' gives the shared tmparraylist buffer a fresh list and runs one builder per file, and each
' builder emits its records through Element and the typed Write helpers. Every record is framed by
' its payload byte count, written as a 4-byte integer both before and after the payload, so each
' literal or computed marker must match the bytes between its two copies. Both data properties
' must be set before WriteFemagFiles runs, and the finished arrays stay readable through a7file
' and i7file. Option Strict Off lets the field values be passed to the typed helpers through
' implicit conversions.
Option Strict Off
Option Explicit On



''' <summary>
''' Holds the state for one export: the two input objects, the target name, the last error text, the
''' last built byte arrays and the scratch buffer used while building.
''' </summary>
Friend Class CBBinaryWritter

    ''' <summary>
    ''' Output buffer that Element appends to. GetBinaryFiles creates a new list before each builder
    ''' runs, and the file writers set it to Nothing afterwards, so Element only works during
    ''' GetBinaryFiles.
    ''' </summary>
    Private tmparraylist As List(Of Byte)

    ''' <summary>
    ''' Cleared at the start of each WriteFemagFiles call. A build failure replaces it and a save
    ''' failure appends to it; the exception's own text is not kept.
    ''' </summary>
    Dim mErrorMessage As String = ""
    ''' <summary>
    ''' Target path stored by WriteFemagFiles; the writers change only its extension.
    ''' </summary>
    Dim mfilename As String = ""

    ''' <summary>
    ''' Input models read by the builders. WriteFemagFiles sets both to Nothing after a successful
    ''' save, so they must be assigned again before another export.
    ''' </summary>
    Dim mFemagI7Data As CBI7Data
    Dim mFemagA7Data As CBA7Data

    ''' <summary>
    ''' Byte images from the last GetBinaryFiles run, exposed through i7file and a7file.
    ''' </summary>
    Dim mi7file() As Byte
    Dim ma7file() As Byte

    ''' <summary>
    ''' Returns True when the images were built and, for a non-empty filename, both files were
    ''' written. With an empty filename it only builds the arrays and keeps the input objects. On
    ''' failure it returns False and leaves the reason in ErrorMessage.
    ''' </summary>
    Public Function WriteFemagFiles(ByVal filename As String) As Boolean

        mfilename = filename
        mErrorMessage = ""
        ' Any exception while building, such as a Nothing input object or an out-of-range array
        ' read, ends the export before any file is touched.
        Try

            GetBinaryFiles()

        Catch ex As Exception

            mErrorMessage = "Error By Exporting file " & vbNewLine
            Return False

        End Try

        ' An empty name means an in-memory export only; the caller then reads the result from
        ' a7file and i7file.
        If filename <> "" Then

            ' The A7 file is written first. If that fails, no I7 file is attempted; if the I7
            ' write then fails, the A7 file already saved stays on disk.
            Try

                WriteA7ToFile()

            Catch ex As Exception
                mErrorMessage = mErrorMessage & "Error By Saving A7 file" & vbNewLine
                Return False
            End Try

            Try
                WriteI7ToFile()
            Catch ex As Exception
                mErrorMessage = mErrorMessage & "Error By Saving I7 file"
                Return False
            End Try

            ' The inputs are released only after both saves succeed, so after a failed save the
            ' same objects can be used for a retry.
            mFemagI7Data = Nothing
            mFemagA7Data = Nothing

        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds both images in sequence. ma7file is assigned before the I7 builder runs, so a failure
    ''' in the I7 part leaves ma7file replaced while mi7file keeps its previous contents.
    ''' </summary>
    Private Sub GetBinaryFiles()

        ' A fresh list for each file keeps the two images from sharing bytes.
        tmparraylist = New List(Of Byte)

        Writing_Data_From_a7File()

        ' ReDim to Count - 1 gives an array of exactly Count bytes; for example, Count 336 yields
        ' indices 0 to 335.
        ReDim Me.ma7file(Me.tmparraylist.Count - 1)
        tmparraylist.CopyTo(ma7file, 0)

        tmparraylist = New List(Of Byte)

        Writing_Data_From_i7File()

        ReDim Me.mi7file(Me.tmparraylist.Count - 1)
        tmparraylist.CopyTo(mi7file, 0)

    End Sub

    ''' <summary>
    ''' Saves the A7 image. Passing False for append makes WriteAllBytes replace any existing file
    ''' of that name.
    ''' </summary>
    Private Sub WriteA7ToFile()

        ' Only the extension is replaced, so a name without one still gets its own .a7 file.
        Dim newfilename As String = System.IO.Path.ChangeExtension(Me.mfilename, ".a7")

        My.Computer.FileSystem.WriteAllBytes(newfilename, Me.ma7file, False)

        ' Dropping the build buffer does not affect ma7file, which stays available through a7file.
        tmparraylist = Nothing

    End Sub

    ''' <summary>
    ''' Works like WriteA7ToFile for the I7 image. Both names come from the same mfilename, so the
    ''' pair shares one base path.
    ''' </summary>
    Private Sub WriteI7ToFile()

        Dim newfilename As String = System.IO.Path.ChangeExtension(Me.mfilename, ".i7")

        My.Computer.FileSystem.WriteAllBytes(newfilename, Me.mi7file, False)

        tmparraylist = Nothing

    End Sub

    ''' <summary>
    ''' Emits the A7 image as thirteen framed records in a fixed order. Each marker equals its
    ''' payload size. With Num_pic = 0 the image is 336 bytes: 13 records times 8 marker bytes, plus
    ''' 232 payload bytes. Each picture adds 4 bytes.
    ''' </summary>
    Private Sub Writing_Data_From_a7File()

        ' Version record: a 4-byte payload framed by a 4 on each side.
        Element(WriteInteger(4))
        Element(WriteInteger(Me.mFemagA7Data.Version))
        Element(WriteInteger(4))

        Element(WriteInteger(40))
        ' The title is cut or space-padded to exactly 40 bytes so it matches its markers.
        Element(Writestring(mFemagA7Data.Title, 40))
        Element(WriteInteger(40))

        Element(WriteInteger(16))
        ' The loop starts at 1, so only indices 1 to 4 are written.
        For i As Integer = 1 To 4
            Element(WriteSingle(mFemagA7Data.Display(i)))
        Next
        Element(WriteInteger(16))

        ' 24 is four singles (16) plus tab_ang (4) plus tab_scal in a 4-byte boolean slot (4).
        Element(WriteInteger(24))
        For i As Integer = 1 To 4
            Element(WriteSingle(mFemagA7Data.Table(i)))
        Next
        Element(WriteSingle(mFemagA7Data.tab_ang))
        Element(WriteBoolean(mFemagA7Data.tab_scal))
        Element(WriteInteger(24))

        ' 20 is three integers plus two singles, at 4 bytes each.
        Element(WriteInteger(20))
        Element(WriteInteger(mFemagA7Data.co_sys))
        Element(WriteInteger(mFemagA7Data.loc_inp))
        Element(WriteInteger(mFemagA7Data.loc_term))
        Element(WriteSingle(mFemagA7Data.d_fact))
        Element(WriteSingle(mFemagA7Data.dst_max))
        Element(WriteInteger(20))

        ' Num_pic gets its own record ahead of the picture list, so a reader learns the next
        ' record's length first; the same value drives the loop below.
        Element(WriteInteger(4))
        Element(WriteInteger(mFemagA7Data.Num_pic))
        Element(WriteInteger(4))

        ' The payload is Num_pic integers plus bckgcol. For example, Num_pic = 3 gives 3*4 + 4 =
        ' 16 bytes framed by 16 on each side, and Num_pic = 0 still writes bckgcol with markers of
        ' 4.
        Element(WriteInteger((mFemagA7Data.Num_pic * 4) + 4))
        For i As Integer = 1 To mFemagA7Data.Num_pic
            Element(WriteInteger(mFemagA7Data.ipict(i)))
        Next
        Element(WriteInteger(mFemagA7Data.bckgcol))
        Element(WriteInteger((mFemagA7Data.Num_pic * 4) + 4))

        ' 16 is elomega (single) plus ndf plus NEQNS_VP plus vel_flag as a padded boolean.
        Element(WriteInteger(16))
        Element(WriteSingle(mFemagA7Data.elomega))
        Element(WriteInteger(mFemagA7Data.ndf))
        Element(WriteInteger(mFemagA7Data.NEQNS_VP))
        Element(WriteBoolean(mFemagA7Data.vel_flag))
        Element(WriteInteger(16))

        ' Eight integers make a 32-byte payload.
        Element(WriteInteger(32))
        Element(WriteInteger(mFemagA7Data.ARM_KEY))
        Element(WriteInteger(mFemagA7Data.WDGS_CON))
        Element(WriteInteger(mFemagA7Data.IH))
        Element(WriteInteger(mFemagA7Data.NUT_TYPE_E))
        Element(WriteInteger(mFemagA7Data.FC_RE_ELKEY))
        Element(WriteInteger(mFemagA7Data.INT_FREQUENCY))
        Element(WriteInteger(mFemagA7Data.POLPAAR_ZAHL))
        Element(WriteInteger(mFemagA7Data.NO_POLES_SIM))
        Element(WriteInteger(32))

        ' Two records of four values each follow. Every value passes through WriteSingle, so each
        ' is stored as a 4-byte single and each payload is 16 bytes.
        Element(WriteInteger(16))
        Element(WriteSingle(mFemagA7Data.TOT_TIME))
        Element(WriteSingle(mFemagA7Data.DELTA_T))
        Element(WriteSingle(mFemagA7Data.ARM_LENGTH))
        Element(WriteSingle(mFemagA7Data.SPEED))
        Element(WriteInteger(16))

        Element(WriteInteger(16))
        Element(WriteSingle(mFemagA7Data.ANZ_PAR_ZWEIGE))
        Element(WriteSingle(mFemagA7Data.COMMUTATION_ANGLE))
        Element(WriteSingle(mFemagA7Data.BRUSH_ANGLE))
        Element(WriteSingle(mFemagA7Data.STRANG_VOLTAGE))
        Element(WriteInteger(16))

        ' Eight booleans at 4 bytes each give 32.
        Element(WriteInteger(32))
        Element(WriteBoolean(mFemagA7Data.nlcfl))
        Element(WriteBoolean(mFemagA7Data.sys_centred))
        Element(WriteBoolean(mFemagA7Data.SEL_OBSERVER))
        Element(WriteBoolean(mFemagA7Data.log_res4))
        Element(WriteBoolean(mFemagA7Data.log_res5))
        Element(WriteBoolean(mFemagA7Data.log_res6))
        Element(WriteBoolean(mFemagA7Data.log_res7))
        Element(WriteBoolean(mFemagA7Data.log_res8))
        Element(WriteInteger(32))

        ' The final A7 record holds two padded booleans, 8 bytes.
        Element(WriteInteger(8))
        Element(WriteBoolean(mFemagA7Data.ndchn_ok))
        Element(WriteBoolean(mFemagA7Data.mesh_ok))
        Element(WriteInteger(8))

    End Sub

    ''' <summary>
    ''' Emits the I7 image. It writes a header of 69 integers, then one framed record per table
    ''' whose marker is the per-entry size times the entry count. After that come a 48-byte record
    ''' of twelve free-list counts and the twelve free lists. Every loop reads indices 1 through its
    ''' count, so index 0 of each source is never written.
    ''' </summary>
    Private Sub Writing_Data_From_i7File()

        ' 276 is 69 integers times 4. Adding or removing a header field means changing both copies
        ' of this marker.
        Element(WriteInteger(276))
        Element(WriteInteger(mFemagI7Data.NGeoPointsTotal))
        Element(WriteInteger(mFemagI7Data.PNT_PTR))
        ' NGeoPoints also sets the loop count and marker of the point record below, so header and
        ' body must agree.
        Element(WriteInteger(mFemagI7Data.NGeoPoints))
        Element(WriteInteger(mFemagI7Data.NUM_LIN))
        Element(WriteInteger(mFemagI7Data.LIN_PTR))
        Element(WriteInteger(mFemagI7Data.NGeoObjects))
        Element(WriteInteger(mFemagI7Data.NUM_NOD))
        Element(WriteInteger(mFemagI7Data.NOD_PTR))
        Element(WriteInteger(mFemagI7Data.NMeshNodes))
        Element(WriteInteger(mFemagI7Data.NUM_NDEL))
        Element(WriteInteger(mFemagI7Data.NDEL_PTR))
        Element(WriteInteger(mFemagI7Data.NMeshNodeToMeshElements))
        Element(WriteInteger(mFemagI7Data.NUM_NDCH))
        Element(WriteInteger(mFemagI7Data.NDCH_PTR))
        Element(WriteInteger(mFemagI7Data.NNodeChains))
        Element(WriteInteger(mFemagI7Data.NUM_ELE))
        Element(WriteInteger(mFemagI7Data.ELE_PTR))
        Element(WriteInteger(mFemagI7Data.NMeshElements))
        Element(WriteInteger(mFemagI7Data.NUM_ELND))
        Element(WriteInteger(mFemagI7Data.ELND_PTR))
        Element(WriteInteger(mFemagI7Data.NMeshElementsToMeshNodes))
        Element(WriteInteger(mFemagI7Data.NUM_SPEL))
        Element(WriteInteger(mFemagI7Data.SPEL_PTR))
        Element(WriteInteger(mFemagI7Data.NGeoAreas))
        Element(WriteInteger(mFemagI7Data.NUM_SE_EL))
        Element(WriteInteger(mFemagI7Data.SE_EL_PTR))
        Element(WriteInteger(mFemagI7Data.NGeoAreasToMeshElements))
        Element(WriteInteger(mFemagI7Data.NUM_SPEL_NDCH))
        Element(WriteInteger(mFemagI7Data.SPEL_NDCH_PTR))
        Element(WriteInteger(mFemagI7Data.NGeoAreasToNodeChains))
        Element(WriteInteger(mFemagI7Data.NUM_SR))
        Element(WriteInteger(mFemagI7Data.SR_PTR))
        Element(WriteInteger(mFemagI7Data.NSubregions))
        Element(WriteInteger(mFemagI7Data.NUM_SR_SE))
        Element(WriteInteger(mFemagI7Data.SR_SE_PTR))
        Element(WriteInteger(mFemagI7Data.NSubregionsToGeoAreas))
        Element(WriteInteger(mFemagI7Data.NUM_WB))
        Element(WriteInteger(mFemagI7Data.WB_PTR))
        Element(WriteInteger(mFemagI7Data.NWB))
        Element(WriteInteger(mFemagI7Data.NUM_WB_SR))
        Element(WriteInteger(mFemagI7Data.WB_SR_PTR))
        Element(WriteInteger(mFemagI7Data.NWBToSubregions))
        Element(WriteInteger(mFemagI7Data.NUM_OB))
        Element(WriteInteger(mFemagI7Data.OB_PTR))
        Element(WriteInteger(mFemagI7Data.NOB))
        Element(WriteInteger(mFemagI7Data.NUM_OB_SR))
        Element(WriteInteger(mFemagI7Data.OB_SR_PTR))
        Element(WriteInteger(mFemagI7Data.NOBToSubregions))
        Element(WriteInteger(mFemagI7Data.NUM_DV))
        Element(WriteInteger(mFemagI7Data.DV_PTR))
        Element(WriteInteger(mFemagI7Data.NDV))
        Element(WriteInteger(mFemagI7Data.NUM_DV_OB))
        Element(WriteInteger(mFemagI7Data.DV_OB_PTR))
        Element(WriteInteger(mFemagI7Data.NDVToOB))
        Element(WriteInteger(mFemagI7Data.NUM_MC))
        Element(WriteInteger(mFemagI7Data.MC_PTR))
        Element(WriteInteger(mFemagI7Data.NMC))
        Element(WriteInteger(mFemagI7Data.NUM_CF))
        Element(WriteInteger(mFemagI7Data.CF_PTR))
        Element(WriteInteger(mFemagI7Data.NCF))
        Element(WriteInteger(mFemagI7Data.NUM_CF_MC))
        Element(WriteInteger(mFemagI7Data.CF_MC_PTR))
        Element(WriteInteger(mFemagI7Data.NCF_MC))
        Element(WriteInteger(mFemagI7Data.NUM_WN))
        Element(WriteInteger(mFemagI7Data.WN_PTR))
        Element(WriteInteger(mFemagI7Data.NWN))
        Element(WriteInteger(mFemagI7Data.NUM_WN_SW))
        Element(WriteInteger(mFemagI7Data.WN_SW_PTR))
        Element(WriteInteger(mFemagI7Data.NWNToSW))
        Element(WriteInteger(276))

        ' 12 bytes per point: a boolean slot plus X and Y singles. For example, 100 points give
        ' markers of 1200.
        Element(WriteInteger(12 * mFemagI7Data.NGeoPoints))
        For i As Integer = 1 To mFemagI7Data.NGeoPoints
            Element(WriteBoolean(mFemagI7Data.POINT_OK(i)))
            Element(WriteSingle(mFemagI7Data.POINT_X(i)))
            Element(WriteSingle(mFemagI7Data.POINT_Y(i)))
        Next
        Element(WriteInteger(12 * mFemagI7Data.NGeoPoints))

        ' 8 bytes per line: a boolean slot (4) plus start and end as Int16 (2 each).
        Element(WriteInteger(8 * mFemagI7Data.NGeoObjects))
        For i As Integer = 1 To mFemagI7Data.NGeoObjects
            Element(WriteBoolean(mFemagI7Data.LINE_OK(i)))
            Element(WriteInt16(mFemagI7Data.LINE_Start(i)))
            Element(WriteInt16(mFemagI7Data.LINE_End(i)))
        Next
        Element(WriteInteger(8 * mFemagI7Data.NGeoObjects))

        ' 42 is boolean 4, element pointer 4, radius and angle 8, boundary code as Int16 2, two
        ' integers 8 and four singles 16. The single Int16 is why the size is not a multiple of 4.
        Element(WriteInteger(42 * mFemagI7Data.NMeshNodes))
        For i As Integer = 1 To mFemagI7Data.NMeshNodes
            Element(WriteBoolean(mFemagI7Data.NODE_ISA_ND_VALID(i)))
            Element(WriteInteger(mFemagI7Data.Node_ElPointer(i)))
            Element(WriteSingle(mFemagI7Data.Node_Rad(i)))
            Element(WriteSingle(mFemagI7Data.Node_Angle(i)))
            Element(WriteInt16(mFemagI7Data.Node_BondCond(i)))
            Element(WriteInteger(mFemagI7Data.Node_PerNode(i)))
            Element(WriteInteger(mFemagI7Data.Node_SVPointer(i)))
            Element(WriteSingle(mFemagI7Data.Node_X(i)))
            Element(WriteSingle(mFemagI7Data.Node_Y(i)))
            Element(WriteSingle(mFemagI7Data.Node_VRe(i)))
            Element(WriteSingle(mFemagI7Data.Node_VIm(i)))
        Next
        Element(WriteInteger(42 * mFemagI7Data.NMeshNodes))

        ' Two integers per entry, 8 bytes.
        Element(WriteInteger(8 * mFemagI7Data.NMeshNodeToMeshElements))
        For i As Integer = 1 To mFemagI7Data.NMeshNodeToMeshElements
            Element(WriteInteger(mFemagI7Data.NOD_Meshelement(i)))
            Element(WriteInteger(mFemagI7Data.NOD_NextLocalNode(i)))
        Next
        Element(WriteInteger(8 * mFemagI7Data.NMeshNodeToMeshElements))

        ' 16 is a boolean slot plus three integers.
        Element(WriteInteger(16 * mFemagI7Data.NNodeChains))
        For i As Integer = 1 To mFemagI7Data.NNodeChains
            Element(WriteBoolean(mFemagI7Data.NDCHN_ISA_NC_VALID(i)))
            Element(WriteInteger(mFemagI7Data.NDCHN_Start(i)))
            Element(WriteInteger(mFemagI7Data.NDCHN_End(i)))
            Element(WriteInteger(mFemagI7Data.NDCHN_ISA_NDCHN_REC_NC_NOD_MID(i)))
        Next

        Element(WriteInteger(16 * mFemagI7Data.NNodeChains))

        ' 28 is boolean 4, integer 4, two Int16 fields 4 and four singles 16.
        Element(WriteInteger(28 * mFemagI7Data.NMeshElements))
        For i As Integer = 1 To mFemagI7Data.NMeshElements
            Element(WriteBoolean(mFemagI7Data.ELEM_ISA_EL_VALID(i)))
            Element(WriteInteger(mFemagI7Data.ELEM_NextNodeLocal(i)))
            Element(WriteInt16(mFemagI7Data.ELEM_ElementType(i)))
            Element(WriteInt16(mFemagI7Data.ELEM_AreaNum(i)))
            Element(WriteSingle(mFemagI7Data.ELEM_RelucX(i)))
            Element(WriteSingle(mFemagI7Data.ELEM_RelucY(i)))
            Element(WriteSingle(mFemagI7Data.ELEM_MagX(i)))
            Element(WriteSingle(mFemagI7Data.ELEM_MagY(i)))
        Next
        Element(WriteInteger(28 * mFemagI7Data.NMeshElements))

        ' Two integers per entry, 8 bytes.
        Element(WriteInteger(8 * mFemagI7Data.NMeshElementsToMeshNodes))
        For i As Integer = 1 To mFemagI7Data.NMeshElementsToMeshNodes
            Element(WriteInteger(mFemagI7Data.ELE_MeshNode(i)))
            Element(WriteInteger(mFemagI7Data.ELE_NextPointer(i)))
        Next
        Element(WriteInteger(8 * mFemagI7Data.NMeshElementsToMeshNodes))

        ' 46 is boolean 4, two integers 8, five Int16 fields 10 and six singles 24.
        Element(WriteInteger(46 * mFemagI7Data.NGeoAreas))
        For i As Integer = 1 To mFemagI7Data.NGeoAreas
            Element(WriteBoolean(mFemagI7Data.SUPEL_ISA_SE_VALID(i)))
            Element(WriteInteger(mFemagI7Data.SUPEL_NextNodeChainPointer(i)))
            Element(WriteInteger(mFemagI7Data.SUPEL_NextElementPointer(i)))
            Element(WriteInt16(mFemagI7Data.SUPEL_FemagColor(i)))
            Element(WriteInt16(mFemagI7Data.SUPEL_MaterialNum(i)))
            Element(WriteInt16(mFemagI7Data.SUPEL_ConType(i)))
            Element(WriteInt16(mFemagI7Data.SUPEL_VelSys(i)))
            Element(WriteInt16(mFemagI7Data.SUPEL_Subregion(i)))
            Element(WriteSingle(mFemagI7Data.SUPEL_Vel1(i)))
            Element(WriteSingle(mFemagI7Data.SUPEL_Vel2(i)))
            Element(WriteSingle(mFemagI7Data.SUPEL_Cond(i)))
            Element(WriteSingle(mFemagI7Data.SUPEL_Length(i)))
            Element(WriteSingle(mFemagI7Data.SUPEL_Curd_re(i)))
            Element(WriteSingle(mFemagI7Data.SUPEL_Curd_im(i)))
        Next
        Element(WriteInteger(46 * mFemagI7Data.NGeoAreas))

        ' Readers depend on this body order: the node-chain link table comes before the element
        ' link table.
        Element(WriteInteger(8 * mFemagI7Data.NGeoAreasToNodeChains))
        For i As Integer = 1 To mFemagI7Data.NGeoAreasToNodeChains
            Element(WriteInteger(mFemagI7Data.SE_NodeChain(i)))
            Element(WriteInteger(mFemagI7Data.SE_NodeChainNextPointer(i)))
        Next
        Element(WriteInteger(8 * mFemagI7Data.NGeoAreasToNodeChains))

        Element(WriteInteger(8 * mFemagI7Data.NGeoAreasToMeshElements))
        For i As Integer = 1 To mFemagI7Data.NGeoAreasToMeshElements
            Element(WriteInteger(mFemagI7Data.SE_MeshElement(i)))
            Element(WriteInteger(mFemagI7Data.SE_MeshElementNextPointer(i)))
        Next
        Element(WriteInteger(8 * mFemagI7Data.NGeoAreasToMeshElements))

        ' 42 is boolean 4, three Int16 fields 6, a 4-byte name, four Int16 fields 8 and five
        ' singles 20.
        Element(WriteInteger(42 * mFemagI7Data.NSubregions))
        For i As Integer = 1 To mFemagI7Data.NSubregions
            Element(WriteBoolean(mFemagI7Data.SR_ISA_SR_VALID(i)))
            Element(WriteInt16(mFemagI7Data.SR_NextPointer(i)))
            Element(WriteInt16(mFemagI7Data.SR_FemagType(i)))
            Element(WriteInt16(mFemagI7Data.SR_FemagColor(i)))
            ' Names are cut or space-padded to 4 bytes, which keeps the 42-byte entry size.
            Element(Writestring(mFemagI7Data.SR_Name(i), 4))
            Element(WriteInt16(mFemagI7Data.SR_Cur_Dir(i)))
            Element(WriteInt16(mFemagI7Data.SR_WB_Key(i)))
            Element(WriteInt16(mFemagI7Data.SR_Nturns(i)))
            Element(WriteInt16(mFemagI7Data.SR_SvPointer(i)))
            Element(WriteSingle(mFemagI7Data.SR_Array(i)))
            Element(WriteSingle(mFemagI7Data.SR_GCur_re(i)))
            Element(WriteSingle(mFemagI7Data.SR_GCur_im(i)))
            Element(WriteSingle(mFemagI7Data.SR_Volt_re(i)))
            Element(WriteSingle(mFemagI7Data.SR_Volt_im(i)))
        Next
        Element(WriteInteger(42 * mFemagI7Data.NSubregions))

        ' Two Int16 fields per link, 4 bytes.
        Element(WriteInteger(4 * mFemagI7Data.NSubregionsToGeoAreas))
        For i As Integer = 1 To mFemagI7Data.NSubregionsToGeoAreas
            Element(WriteInt16(mFemagI7Data.SR_GeoArea(i)))
            Element(WriteInt16(mFemagI7Data.SR_GeoAreaNextPointer(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.NSubregionsToGeoAreas))

        ' 46 is boolean 4, two Int16 fields 4, a 4-byte name, three Int16 fields 6 and seven
        ' singles 28.
        Element(WriteInteger(46 * mFemagI7Data.NWB))
        For i As Integer = 1 To mFemagI7Data.NWB
            Element(WriteBoolean(mFemagI7Data.WB_ISA_WB_VALID(i)))
            Element(WriteInt16(mFemagI7Data.WB_NextPointer(i)))
            Element(WriteInt16(mFemagI7Data.WB_FemagColor(i)))
            Element(Writestring(mFemagI7Data.WB_Name(i), 4))
            Element(WriteInt16(mFemagI7Data.WB_Nturns(i)))
            Element(WriteInt16(mFemagI7Data.WB_Subregion(i)))
            Element(WriteInt16(mFemagI7Data.WB_WB_Key(i)))
            Element(WriteSingle(mFemagI7Data.WB_UnitRes(i)))
            Element(WriteSingle(mFemagI7Data.WB_GCur_re(i)))
            Element(WriteSingle(mFemagI7Data.WB_GCur_im(i)))
            Element(WriteSingle(mFemagI7Data.WB_Volt_re(i)))
            Element(WriteSingle(mFemagI7Data.WB_Volt_im(i)))
            Element(WriteSingle(mFemagI7Data.WB_IMPZ_re(i)))
            Element(WriteSingle(mFemagI7Data.WB_IMPZ_im(i)))
        Next
        Element(WriteInteger(46 * mFemagI7Data.NWB))

        ' Two Int16 fields per link, 4 bytes.
        Element(WriteInteger(4 * mFemagI7Data.NWBToSubregions))
        For i As Integer = 1 To mFemagI7Data.NWBToSubregions
            Element(WriteInt16(mFemagI7Data.WB_SR_SubRegion(i)))
            Element(WriteInt16(mFemagI7Data.WB_SR_NextPointer(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.NWBToSubregions))

        ' 110 is boolean 4, three Int16 fields 6, a 20-byte name and an 80-byte file name.
        Element(WriteInteger(110 * mFemagI7Data.NOB))
        For i As Integer = 1 To mFemagI7Data.NOB
            Element(WriteBoolean(mFemagI7Data.OB_ISA_OB_VALID(i)))
            Element(WriteInt16(mFemagI7Data.OB_ISA_OB_SR_PNTR(i)))
            Element(WriteInt16(mFemagI7Data.OB_ISA_OB_REC_OB_COL(i)))
            Element(WriteInt16(mFemagI7Data.OB_ISA_OB_REC_OB_DV_KEY(i)))
            Element(Writestring(mFemagI7Data.OB_ISA_OB_REC_OB_NAME(i), 20))
            Element(Writestring(mFemagI7Data.OB_ISA_OB_REC_OB_FILNAME(i), 80))
        Next
        Element(WriteInteger(110 * mFemagI7Data.NOB))

        ' Two Int16 fields per link, 4 bytes.
        Element(WriteInteger(4 * mFemagI7Data.NOBToSubregions))
        For i As Integer = 1 To mFemagI7Data.NOBToSubregions
            Element(WriteInt16(mFemagI7Data.OB_SR_ISA_SR_KEY(i)))
            Element(WriteInt16(mFemagI7Data.OB_SR_ISA_NXT_SR_PNTR(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.NOBToSubregions))

        ' 88 is boolean 4, integer 4 and an 80-byte file name.
        Element(WriteInteger(88 * mFemagI7Data.NDV))
        For i As Integer = 1 To mFemagI7Data.NDV
            Element(WriteBoolean(mFemagI7Data.DV_ISA_DV_VALID(i)))
            Element(WriteInteger(mFemagI7Data.DV_ISA_DV_OB_PNTR(i)))
            Element(Writestring(mFemagI7Data.DV_ISA_DV_REC_DV_FILNAME(i), 80))
        Next
        Element(WriteInteger(88 * mFemagI7Data.NDV))

        ' Two Int16 fields per link, 4 bytes.
        Element(WriteInteger(4 * mFemagI7Data.NDVToOB))
        For i As Integer = 1 To mFemagI7Data.NDVToOB
            Element(WriteInt16(mFemagI7Data.DV_OB_ISA_OB_KEY(i)))
            Element(WriteInt16(mFemagI7Data.DV_OB_ISA_NXT_OB_PNTR(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.NDVToOB))

        ' 164 is boolean 4 plus string fields of 80, 40 and 40 bytes.
        Element(WriteInteger(164 * mFemagI7Data.NMC))
        For i As Integer = 1 To mFemagI7Data.NMC
            Element(WriteBoolean(mFemagI7Data.MC_ISA_MC_VALID(i)))
            Element(Writestring(mFemagI7Data.MC_ISA_MC_REC_MC_DIRNAM(i), 80))
            Element(Writestring(mFemagI7Data.MC_ISA_MC_REC_MC_NAME(i), 40))
            Element(Writestring(mFemagI7Data.MC_ISA_MC_REC_MC_TITLE(i), 40))
        Next
        Element(WriteInteger(164 * mFemagI7Data.NMC))

        ' 10 is boolean 4, Int16 2 and a 4-byte name.
        Element(WriteInteger(10 * mFemagI7Data.NCF))
        For i As Integer = 1 To mFemagI7Data.NCF
            Element(WriteBoolean(mFemagI7Data.CF_ISA_CF_VALID(i)))
            Element(WriteInt16(mFemagI7Data.CF_ISA_CF_MC_PNTR(i)))
            Element(Writestring(mFemagI7Data.CF_ISA_CF_REC_CF_NAME(i), 4))
        Next
        Element(WriteInteger(10 * mFemagI7Data.NCF))

        Element(WriteInteger(4 * mFemagI7Data.NCF_MC))
        For i As Integer = 1 To mFemagI7Data.NCF_MC
            Element(WriteInt16(mFemagI7Data.CF_MC_ISA_MC_KEY(i)))
            Element(WriteInt16(mFemagI7Data.CF_MC_ISA_NXT_MC_PNTR(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.NCF_MC))

        ' 48 is twelve integers: the counts of the twelve free lists that follow, in the same
        ' order.
        Element(WriteInteger(48))
        Element(WriteInteger(mFemagI7Data.point_free_ptr__))
        Element(WriteInteger(mFemagI7Data.line_free_ptr__))
        Element(WriteInteger(mFemagI7Data.nod_free_ptr__))
        Element(WriteInteger(mFemagI7Data.nod_ele_free_ptr__))
        Element(WriteInteger(mFemagI7Data.ele_free_ptr__))
        Element(WriteInteger(mFemagI7Data.ele_nod_free_ptr__))
        Element(WriteInteger(mFemagI7Data.ndchn_free_ptr__))
        Element(WriteInteger(mFemagI7Data.supel_free_ptr__))
        Element(WriteInteger(mFemagI7Data.se_ndchn_free_ptr__))
        Element(WriteInteger(mFemagI7Data.se_el_free_ptr__))
        Element(WriteInteger(mFemagI7Data.sr_se_free_ptr__))
        Element(WriteInteger(mFemagI7Data.ob_sr_free_ptr__))
        Element(WriteInteger(48))

        ' Each free list holds count integers. For example, point_free_ptr__ = 5 writes a 20-byte
        ' payload framed by 20 on each side, and a count of 0 writes only two zero markers.
        Element(WriteInteger(4 * mFemagI7Data.point_free_ptr__))
        For i As Integer = 1 To mFemagI7Data.point_free_ptr__
            Element(WriteInteger(mFemagI7Data.point_free__(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.point_free_ptr__))

        Element(WriteInteger(4 * mFemagI7Data.line_free_ptr__))
        For i As Integer = 1 To mFemagI7Data.line_free_ptr__
            Element(WriteInteger(mFemagI7Data.line_free_(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.line_free_ptr__))

        Element(WriteInteger(4 * mFemagI7Data.nod_free_ptr__))
        For i As Integer = 1 To mFemagI7Data.nod_free_ptr__
            Element(WriteInteger(mFemagI7Data.nod_free_(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.nod_free_ptr__))

        Element(WriteInteger(4 * mFemagI7Data.nod_ele_free_ptr__))
        For i As Integer = 1 To mFemagI7Data.nod_ele_free_ptr__
            Element(WriteInteger(mFemagI7Data.nod_ele_free_(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.nod_ele_free_ptr__))

        Element(WriteInteger(4 * mFemagI7Data.ele_free_ptr__))
        For i As Integer = 1 To mFemagI7Data.ele_free_ptr__
            Element(WriteInteger(mFemagI7Data.ele_free_(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.ele_free_ptr__))

        Element(WriteInteger(4 * mFemagI7Data.ele_nod_free_ptr__))
        For i As Integer = 1 To mFemagI7Data.ele_nod_free_ptr__
            Element(WriteInteger(mFemagI7Data.ele_nod_free_(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.ele_nod_free_ptr__))

        Element(WriteInteger(4 * mFemagI7Data.ndchn_free_ptr__))
        For i As Integer = 1 To mFemagI7Data.ndchn_free_ptr__
            Element(WriteInteger(mFemagI7Data.ndchn_free_(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.ndchn_free_ptr__))

        Element(WriteInteger(4 * mFemagI7Data.supel_free_ptr__))
        For i As Integer = 1 To mFemagI7Data.supel_free_ptr__
            Element(WriteInteger(mFemagI7Data.supel_free_(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.supel_free_ptr__))

        Element(WriteInteger(4 * mFemagI7Data.se_ndchn_free_ptr__))
        For i As Integer = 1 To mFemagI7Data.se_ndchn_free_ptr__
            Element(WriteInteger(mFemagI7Data.se_ndchn_free_(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.se_ndchn_free_ptr__))

        Element(WriteInteger(4 * mFemagI7Data.se_el_free_ptr__))
        For i As Integer = 1 To mFemagI7Data.se_el_free_ptr__
            Element(WriteInteger(mFemagI7Data.se_el_free_(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.se_el_free_ptr__))

        Element(WriteInteger(4 * mFemagI7Data.sr_se_free_ptr__))
        For i As Integer = 1 To mFemagI7Data.sr_se_free_ptr__
            Element(WriteInteger(mFemagI7Data.sr_se_free_(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.sr_se_free_ptr__))

        Element(WriteInteger(4 * mFemagI7Data.ob_sr_free_ptr__))
        For i As Integer = 1 To mFemagI7Data.ob_sr_free_ptr__
            Element(WriteInteger(mFemagI7Data.ob_sr_free_(i)))
        Next
        Element(WriteInteger(4 * mFemagI7Data.ob_sr_free_ptr__))

    End Sub

    ''' <summary>
    ''' Appends the given bytes to tmparraylist in order. The parameter shares the method's name, so
    ''' inside the body Element means the byte array.
    ''' </summary>
    Private Sub Element(ByVal Element() As Byte)

        For i As Integer = 0 To Element.Length - 1
            tmparraylist.Add(Element(i))
        Next

    End Sub

    ''' <summary>
    ''' Produces exactly lenght bytes. Each character contributes the first of the two bytes
    ''' BitConverter returns for it, which is the low byte on little-endian hosts. Longer text is
    ''' cut and the remainder is filled with spaces (32). For example, "ab" with lenght 4 gives 0x61
    ''' 0x62 0x20 0x20, and an empty string gives four spaces.
    ''' </summary>
    Private Function Writestring(ByVal text1 As String, ByVal lenght As Integer) As Byte()

        Dim i As Integer = 0

        Dim Bytes(lenght - 1) As Byte

        For Each item As Char In text1

            Dim tmp() As Byte = BitConverter.GetBytes(item)
            Bytes(i) = tmp(0)
            i += 1
            ' Stopping at lenght keeps i inside Bytes; without this check, text longer than the
            ' field would index past the end.
            If i >= lenght Then Exit For

        Next

        ' Starts where the copy stopped. When the text filled the field, i equals lenght and the
        ' loop body never runs.
        For a As Integer = i To lenght - 1

            Bytes(a) = 32

        Next

        Return Bytes

    End Function

    ''' <summary>
    ''' Widens BitConverter's one-byte Boolean (1 for True, 0 for False) into a 4-byte slot with
    ''' three zero bytes, so True becomes 01 00 00 00. Every boolean in both files takes 4 bytes
    ''' this way.
    ''' </summary>
    Private Function WriteBoolean(ByVal number As Boolean) As Byte()

        Dim a() As Byte
        Dim Bytes(3) As Byte
        a = BitConverter.GetBytes(number)

        Bytes(0) = a(0)

        Return Bytes

    End Function

    ''' <summary>
    ''' Two bytes in BitConverter's host byte order. These 2-byte fields are why sizes such as 42,
    ''' 46 and 110 are not multiples of 4.
    ''' </summary>
    Private Function WriteInt16(ByVal number As Int16) As Byte()

        Dim Bytes() As Byte = BitConverter.GetBytes(number)

        Return Bytes

    End Function

    ''' <summary>
    ''' Four bytes in host byte order; every record marker in both files goes through this helper.
    ''' </summary>
    Private Function WriteInteger(ByVal number As Integer) As Byte()

        Dim Bytes() As Byte = BitConverter.GetBytes(number)

        Return Bytes

    End Function

    ''' <summary>
    ''' Four-byte IEEE 754 single in host byte order.
    ''' </summary>
    Private Function WriteSingle(ByVal number As Single) As Byte()

        Dim Bytes() As Byte = BitConverter.GetBytes(number)

        Return Bytes

    End Function

    ''' <summary>
    ''' Must be set before WriteFemagFiles; it is cleared after a successful save.
    ''' </summary>
    Public Property FemagI7Data() As CBI7Data
        Get
            Return mFemagI7Data
        End Get
        Set(ByVal Value As CBI7Data)
            mFemagI7Data = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before WriteFemagFiles; it is cleared after a successful save.
    ''' </summary>
    Public Property FemagA7Data() As CBA7Data
        Get
            Return mFemagA7Data
        End Get
        Set(ByVal Value As CBA7Data)
            mFemagA7Data = Value
        End Set
    End Property

    ''' <summary>
    ''' Empty after a fully successful WriteFemagFiles call.
    ''' </summary>
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return mErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Returns the array itself, not a copy, so a caller's changes show in later reads until the
    ''' next build assigns a new array.
    ''' </summary>
    Public ReadOnly Property i7file As Byte()
        Get
            Return mi7file
        End Get
    End Property

    ''' <summary>
    ''' Nothing until a build has completed its A7 part.
    ''' </summary>
    Public ReadOnly Property a7file As Byte()
        Get
            Return ma7file
        End Get
    End Property

End Class
