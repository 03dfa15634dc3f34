''' <summary>
''' Represents a subregion as a list of geometric-area indices plus winding and electrical values,
''' and exposes it for drawing through IBObjectType. AddGeoArea appends indices into the model's
''' area collection, and Points resolves them later through MainFEMAnalyser.Model.GeoAreas, so the
''' stored indices must stay valid for that collection. Points builds a fresh list of mesh elements,
''' each given its area's color, while Color is derived from FemagColor. Apart from Points, the
''' members only store values.
''' </summary>
Class CBSubregion
    Implements IBObjectType
    Private mGeoAreaPointer As Integer = 0
    Private mFemagType As Integer = 0
    Private mFemagColor As Integer = 0
    Private mName As String = ""
    Private mCur_Dir As Integer = 0
    Private mWindingKey As Integer = 0
    Private mNturns As Integer = 0
    Private mSvPointer As Integer = 0
    Private mArray As Double = 0
    Private mGCur_Re As Double = 0
    Private mGCur_Im As Double = 0
    Private mVoltage_Re As Double = 0
    Private mVoltage_Im As Double = 0
    Private mGeoAreas As New ArrayList
    Private mColor As Color = Color.Yellow
    Private mSize As Single = 1
    Private mType As String = "Subregion"

    Public Property GeoAreaPointer() As Integer
        Get
            Return mGeoAreaPointer
        End Get
        Set(ByVal Value As Integer)
            mGeoAreaPointer = Value
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Appends the index as given, without checks. A repeated index is stored twice, so Points
    ''' returns that area's elements twice, and the range against the model's area collection is not
    ''' checked here.
    ''' </summary>
    Public Sub AddGeoArea(ByVal GeoAreaIndex As Integer)
        mGeoAreas.Add(GeoAreaIndex)
    End Sub

    Public Property FemagType() As Integer
        Get
            Return mFemagType
        End Get
        Set(ByVal Value As Integer)
            mFemagType = Value
        End Set
    End Property

    Public Property FemagColor() As Integer
        Get
            Return mFemagColor
        End Get
        Set(ByVal Value As Integer)
            mFemagColor = Value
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

    Public Property Cur_Dir() As Integer
        Get
            Return mCur_Dir
        End Get
        Set(ByVal Value As Integer)
            mCur_Dir = Value
        End Set
    End Property

    Public Property WindingKey() As Integer
        Get
            Return mWindingKey
        End Get
        Set(ByVal Value As Integer)
            mWindingKey = Value
        End Set
    End Property

    Public Property Nturns() As Integer
        Get
            Return mNturns
        End Get
        Set(ByVal Value As Integer)
            mNturns = Value
        End Set
    End Property

    Public Property SVPointer() As Integer
        Get
            Return mSvPointer
        End Get
        Set(ByVal Value As Integer)
            mSvPointer = Value
        End Set
    End Property

    Public Property Array() As Double
        Get
            Return mArray
        End Get
        Set(ByVal Value As Double)
            mArray = Value
        End Set
    End Property

    Public Property GCur_Re() As Double
        Get
            Return mGCur_Re
        End Get
        Set(ByVal Value As Double)
            mGCur_Re = Value
        End Set
    End Property

    Public Property GCur_Im() As Double
        Get
            Return mGCur_Im
        End Get
        Set(ByVal Value As Double)
            mGCur_Im = Value
        End Set
    End Property

    Public Property Voltage_Re() As Double
        Get
            Return mVoltage_Re
        End Get
        Set(ByVal Value As Double)
            mVoltage_Re = Value
        End Set
    End Property

    Public Property Voltage_Im() As Double
        Get
            Return mVoltage_Im
        End Get
        Set(ByVal Value As Double)
            mVoltage_Im = Value
        End Set
    End Property

    ''' <summary>
    ''' Get returns the live list, so indices added through it by a caller are seen by Points; Set
    ''' replaces the list reference.
    ''' </summary>
    Public Property GeoAreas() As ArrayList
        Get
            Return mGeoAreas
        End Get
        Set(ByVal Value As ArrayList)
            mGeoAreas = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the color derived from FemagColor by CBFunction.FEMAGCOLOR rather than mColor, so
    ''' FemagColor decides what this getter reports.
    ''' </summary>
    Public Property Color() As System.Drawing.Color Implements IBObjectType.Color
        Get
            Return CBFunction.FEMAGCOLOR(mFemagColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new list on every read, so repeated reads return different list objects and each
    ''' read walks all referenced areas again.
    ''' </summary>
    Public ReadOnly Property Points() As System.Collections.ArrayList Implements IBObjectType.Points
        Get
            Dim PointList As New ArrayList
            Dim index As Integer
            Dim i As Integer
            Dim PointsOfGeoArea As ArrayList
            Dim AreaColor As System.Drawing.Color
            Dim MeshElement As CBMeshElement

            'collect all points
            For index = 0 To mGeoAreas.Count - 1
                ' Both lookups below use i as the area index before the inner loop reuses i as the
                ' point index, so they must stay ahead of that loop.
                i = CInt(mGeoAreas(index))

                PointsOfGeoArea = CType(MainFEMAnalyser.Model.GeoAreas(i), CBGeoArea).Points
                AreaColor = CType(MainFEMAnalyser.Model.GeoAreas(i), CBGeoArea).Color
                For i = 0 To PointsOfGeoArea.Count - 1
                    'only CBMeshelement has color
                    If TypeOf PointsOfGeoArea(i) Is CBMeshElement Then
                        ' The color is set on a newly built element, so the object held in the
                        ' area's own point list is not the one recolored here.
                        MeshElement = New CBMeshElement(CType(PointsOfGeoArea(i), CBMeshElement))
                        MeshElement.Color = AreaColor
                        PointList.Add(MeshElement)
                    End If
                Next i
            Next index

            Return PointList

        End Get
    End Property

    Public Property Size() As Single Implements IBObjectType.Size
        Get
            Return mSize
        End Get
        Set(ByVal Value As Single)
            mSize = Value
        End Set
    End Property

    Public Property Type() As String Implements IBObjectType.Type
        Get
            Return mType
        End Get
        Set(ByVal Value As String)
            mType = Value
        End Set
    End Property
End Class
