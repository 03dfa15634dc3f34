''' <summary>
''' Holds the settings of one saved plot view: name, pixel size, legend limits and user flags,
''' activation codes, flux line count, vector length, zoom and translation. The parameterless
''' constructor sets the defaults. The copy constructor first runs it and then overwrites the
''' defaults from a source, giving the new object its own copies of the legend and activation
''' arrays. The properties hand out and accept the stored arrays themselves, so changes made through
''' them are shared with the caller.
''' </summary>
Public Class CBSavedPlot
    Public Sub New()
        ' These values repeat the field initializers below, so a default has to be changed in both
        ' places to change it.
        mName = ""
        mWidth = 800
        mheight = 600
        mLegendMax = Nothing
        mLegendMin = Nothing
        mLegendNsplits = Nothing
        mFluxLinesNumber = 40
        mMagVectorLength = 100
        mPlotActivated = Nothing
        mLegendUser = Nothing
        mZoomFactor = 1
        mZoomFactorOld = 1
        mTransX = 0
        mTransY = 0
    End Sub

    ''' <summary>
    ''' Runs the default constructor first, so a Nothing source yields a default plot and any field
    ''' not taken from the source keeps its default.
    ''' </summary>
    Public Sub New(ByVal source As CBSavedPlot)
        'initialize default constructor
        Me.New()
        If Not source Is Nothing Then
            mName = source.Name
            mWidth = source.Width
            mheight = source.Height
            mZoomFactor = source.ZoomFactor
            mZoomFactorOld = source.ZoomFactorOld
            mTransX = source.TransX
            mTransY = source.TransY
            'legende
            If Not source.LegendMax Is Nothing Then
                ' ReDim takes the upper bound, so Length - 1 gives an array of the same size; for
                ' example, 5 source maxima give indices 0 to 4. An empty source array gives an
                ' empty array, and Array.Copy then copies nothing.
                ReDim mLegendMax(source.LegendMax.Length - 1)
                Array.Copy(source.LegendMax, mLegendMax, source.LegendMax.Length)
            End If
            If Not source.LegendMin Is Nothing Then
                ReDim mLegendMin(source.LegendMin.Length - 1)
                Array.Copy(source.LegendMin, mLegendMin, source.LegendMin.Length)
            End If
            ' The source's private fields are read directly, which Visual Basic allows within the
            ' same class; the result equals reading the FluxLinesNumber and MagVectorLength
            ' properties.
            mFluxLinesNumber = source.mFluxLinesNumber 'number of flux lines
            mMagVectorLength = source.mMagVectorLength 'mag vector length
            ' Each array is copied only when the source has one; otherwise the field stays Nothing
            ' from the default constructor, so the copy never shares an array with its source.
            If Not source.PlotActivated Is Nothing Then
                ReDim mPlotActivated(source.PlotActivated.Length - 1)
                Array.Copy(source.PlotActivated, mPlotActivated, source.PlotActivated.Length)
            End If
            If Not source.LegendUser Is Nothing Then
                ReDim mLegendUser(source.LegendUser.Length - 1)
                Array.Copy(source.LegendUser, mLegendUser, source.LegendUser.Length)
            End If
        End If
    End Sub

    Private mName As String
    Private mWidth As Integer = 800
    Private mheight As Integer = 600
    Private mLegendMax() As Double
    Private mLegendMin() As Double
    Private mLegendNsplits() As Integer
    Private mFluxLinesNumber As Integer = 40
    Private mMagVectorLength As Double = 100
    Private mPlotActivated() As Integer
    Private mLegendUser() As Boolean
    Private mZoomFactor As Integer = 1
    Private mZoomFactorOld As Integer = 1
    Private mTransX As Single = 0
    Private mTransY As Single = 0

    Public Property Width() As Integer
        Get
            Return mWidth
        End Get
        Set(ByVal Value As Integer)
            mWidth = Value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return mheight
        End Get
        Set(ByVal Value As Integer)
            mheight = Value
        End Set
    End Property

    ''' <summary>
    ''' Get returns the stored array itself and Set stores the given one, so editing the elements of
    ''' a returned array changes this plot; the copy constructor is the way to get independent
    ''' arrays.
    ''' </summary>
    Public Property LegendMax() As Double()
        Get
            Return mLegendMax
        End Get
        Set(ByVal Value As Double())
            mLegendMax = Value
        End Set
    End Property

    Public Property LegendMin() As Double()
        Get
            Return mLegendMin
        End Get
        Set(ByVal Value As Double())
            mLegendMin = Value
        End Set
    End Property

    Public Property LegendUser() As Boolean()
        Get
            Return mLegendUser
        End Get
        Set(ByVal Value As Boolean())
            mLegendUser = Value
        End Set
    End Property

    Public Property PlotActivated() As Integer()
        Get
            Return mPlotActivated
        End Get
        Set(ByVal Value As Integer())
            mPlotActivated = Value
        End Set
    End Property

    Public Property FluxLinesNumber() As Integer
        Get
            Return mFluxLinesNumber
        End Get
        Set(ByVal Value As Integer)
            mFluxLinesNumber = Value
        End Set
    End Property

    Public Property MagVectorLength() As Double
        Get
            Return mMagVectorLength
        End Get
        Set(ByVal Value As Double)
            mMagVectorLength = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property ZoomFactor() As Integer
        Get
            Return mZoomFactor
        End Get
        Set(ByVal Value As Integer)
            mZoomFactor = Value
        End Set
    End Property

    Public Property ZoomFactorOld() As Integer
        Get
            Return mZoomFactorOld
        End Get
        Set(ByVal Value As Integer)
            mZoomFactorOld = Value
        End Set
    End Property

    Public Property TransX() As Single
        Get
            Return mTransX
        End Get
        Set(ByVal Value As Single)
            mTransX = Value
        End Set
    End Property

    Public Property TransY() As Single
        Get
            Return mTransY
        End Get
        Set(ByVal Value As Single)
            mTransY = Value
        End Set
    End Property
End Class
