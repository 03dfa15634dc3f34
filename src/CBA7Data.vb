''' <summary>
''' Holds one set of settings as public fields and fills them with a fixed default configuration.
''' Callers create the object, call TransferPreprocessinga7Data with a file name, and then read the
''' fields directly. Only Title depends on that argument. Num_pic is tied to ipict: assigning the
''' count reallocates the array, so the count must be set before the entries are written.
''' </summary>
Public Class CBA7Data

    Public Version As Integer
    Public Title As String
    ''' <summary>
    ''' Upper bound 4 gives indices 0 to 4. The defaults fill only 1 to 4 and leave index 0 at zero,
    ''' and Table uses the same layout.
    ''' </summary>
    Public Display() As Single = New Single(4) {}
    Public Table() As Single = New Single(4) {}
    Public tab_ang As Single
    Public tab_scal As Boolean
    Public co_sys As Integer
    Public loc_inp As Integer
    Public loc_term As Integer
    Public d_fact As Single
    Public dst_max As Single
    Public Property Num_pic() As Integer
        Get
            Return Me.mNum_pic
        End Get
        Set(ByVal Value As Integer)
            Me.mNum_pic = Value
            ' ReDim without Preserve creates a fresh array with indices 0 to Value and drops
            ' earlier entries, so ipict must be refilled after every assignment. For example, 19
            ' gives 20 slots.
            ReDim Me.ipict(Me.mNum_pic)
        End Set
    End Property
    Private mNum_pic As Integer
    Public ipict() As Integer
    Public bckgcol As Integer
    Public elomega As Single
    Public ndf As Integer
    Public NEQNS_VP As Integer
    Public vel_flag As Boolean
    Public ARM_KEY As Integer
    Public WDGS_CON As Integer
    Public IH As Integer
    Public NUT_TYPE_E As Integer
    Public FC_RE_ELKEY As Integer
    Public INT_FREQUENCY As Integer
    Public POLPAAR_ZAHL As Integer
    Public NO_POLES_SIM As Integer
    Public TOT_TIME As Single
    Public DELTA_T As Single
    Public ARM_LENGTH As Single
    Public SPEED As Single
    Public ANZ_PAR_ZWEIGE As Single
    Public COMMUTATION_ANGLE As Single
    Public BRUSH_ANGLE As Single
    Public STRANG_VOLTAGE As Single
    Public nlcfl As Boolean
    Public sys_centred As Boolean
    Public SEL_OBSERVER As Boolean
    Public log_res4 As Boolean
    Public log_res5 As Boolean
    Public log_res6 As Boolean
    Public log_res7 As Boolean
    Public log_res8 As Boolean
    Public ndchn_ok As Boolean
    Public mesh_ok As Boolean

    ''' <summary>
    ''' Gives every field the same constant on each call, apart from index 0 of the arrays. The file
    ''' name is only copied into Title and is never opened here.
    ''' </summary>
    Public Sub TransferPreprocessinga7Data(ByVal filename As String)
        Me.Version = 760
        Me.Title = filename
        Me.Display(1) = -0.020175!
        Me.Display(2) = 0.024674999!
        Me.Display(3) = -0.024675!
        Me.Display(4) = 0.020174999!
        Me.Table(1) = -1.0!
        Me.Table(2) = 1.0!
        Me.Table(3) = 1.0!
        Me.Table(4) = 1.0!
        Me.tab_ang = 0.0!
        Me.tab_scal = False
        Me.co_sys = 2
        Me.loc_inp = 1
        Me.loc_term = 0
        Me.d_fact = 1.0!
        Me.dst_max = 0.002!
        ' This must run before the ipict assignments below, because the setter reallocates ipict
        ' and would wipe them. It yields indices 0 to 19, of which 1 to 19 are filled.
        Me.Num_pic = 19
        Me.ipict(1) = 8
        Me.ipict(2) = 2
        Me.ipict(3) = 8
        Me.ipict(4) = 8
        Me.ipict(5) = 8
        Me.ipict(6) = 8
        Me.ipict(7) = 8
        Me.ipict(8) = 10
        Me.ipict(9) = 8
        Me.ipict(10) = 8
        Me.ipict(11) = 8
        Me.ipict(12) = 3
        Me.ipict(13) = 1
        Me.ipict(14) = 1
        Me.ipict(15) = 4
        Me.ipict(16) = 8
        Me.ipict(17) = 4
        Me.ipict(18) = 3
        Me.ipict(19) = 5
        Me.bckgcol = 7
        Me.elomega = 0.0!
        Me.ndf = 1
        Me.NEQNS_VP = 0
        Me.vel_flag = False
        Me.ARM_KEY = 0
        Me.WDGS_CON = 0
        Me.IH = 20
        Me.NUT_TYPE_E = 1
        Me.FC_RE_ELKEY = 0
        Me.INT_FREQUENCY = 0
        Me.POLPAAR_ZAHL = 1
        Me.NO_POLES_SIM = 2
        Me.TOT_TIME = 10.0!
        Me.DELTA_T = 1.0!
        Me.ARM_LENGTH = 1.0!
        Me.SPEED = 50.0!
        Me.ANZ_PAR_ZWEIGE = 1.0!
        Me.COMMUTATION_ANGLE = 0.0!
        Me.BRUSH_ANGLE = 0.0!
        Me.STRANG_VOLTAGE = 230.0!
        Me.nlcfl = False
        Me.sys_centred = False
        Me.SEL_OBSERVER = False
        Me.log_res4 = False
        Me.log_res5 = False
        Me.log_res6 = False
        Me.log_res7 = False
        Me.log_res8 = False
        Me.ndchn_ok = True
        Me.mesh_ok = False
    End Sub
End Class
