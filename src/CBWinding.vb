''' <summary>
''' Describes a winding by name, turns, key, resistance, complex current, voltage and impedance
''' parts, and a list of subregion indices, and exposes it through IBObjectType. Every member stores
''' values without checks or derived results, and AddSubregion and the Subregions property both work
''' on the same list. Its color is kept as set, starting red, and Points supplies no drawable
''' points.
''' </summary>
Class CBWinding
    Implements IBObjectType
    Private mSubregionPointer As Integer = 0
    Private mFemagColor As Integer = 0
    Private mName As String = ""
    Private mNTurns As Integer = 0
    ''' <summary>
    ''' A single integer stored apart from mSubregions; no member here keeps the two in step.
    ''' </summary>
    Private mSubregion As Integer = 0
    Private mKey As Integer = 0
    Private mUnitRes As Double = 0
    Private mGCur_Re As Double = 0
    Private mGCur_Im As Double = 0
    Private mVoltage_Re As Double = 0
    Private mVoltage_Im As Double = 0
    ''' <summary>
    ''' The impedance parts, like the current and voltage parts, are kept as separate real and
    ''' imaginary Doubles with no combined complex value.
    ''' </summary>
    Private mImpdz_Re As Double = 0
    Private mImpdz_Im As Double = 0

    ''' <summary>
    ''' Holds subregion indices as boxed integers; AddSubregion appends them in order and allows
    ''' repeats, and the Subregions getter returns this same list, so changes made through it are
    ''' seen here.
    ''' </summary>
    Private mSubregions As New ArrayList
    Private mColor As Color = Color.Red 'default
    Private mSize As Single = 1
    Private mType As String = "Winding"

    Public Sub AddSubregion(ByVal SubregionIndex As Integer)
        mSubregions.Add(SubregionIndex)
    End Sub

    Public Sub New()

    End Sub

    Public Property SubregionPointer() As Integer
        Get
            Return mSubregionPointer
        End Get
        Set(ByVal Value As Integer)
            mSubregionPointer = Value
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

    Public Property Nturns() As Integer
        Get
            Return mNTurns
        End Get
        Set(ByVal Value As Integer)
            mNTurns = Value
        End Set
    End Property

    Public Property Subregion() As Integer
        Get
            Return mSubregion
        End Get
        Set(ByVal Value As Integer)
            mSubregion = Value
        End Set
    End Property

    Public Property Key() As Integer
        Get
            Return mKey
        End Get
        Set(ByVal Value As Integer)
            mKey = Value
        End Set
    End Property

    Public Property UnitRes() As Double
        Get
            Return mUnitRes
        End Get
        Set(ByVal Value As Double)
            mUnitRes = Value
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

    Public Property Impdz_Re() As Double
        Get
            Return mImpdz_Re
        End Get
        Set(ByVal Value As Double)
            mImpdz_Re = Value
        End Set
    End Property

    Public Property Impdz_Im() As Double
        Get
            Return mImpdz_Im
        End Get
        Set(ByVal Value As Double)
            mImpdz_Im = Value
        End Set
    End Property

    ''' <summary>
    ''' Set replaces the list reference; after passing Nothing, a later AddSubregion call fails with
    ''' a null reference.
    ''' </summary>
    Public Property Subregions() As ArrayList
        Get
            Return mSubregions
        End Get
        Set(ByVal Value As ArrayList)
            mSubregions = Value
        End Set
    End Property

    ''' <summary>
    ''' The stored color is returned unchanged, so a Set here is what the getter reports and
    ''' FemagColor has no effect on it.
    ''' </summary>
    Public Property Color() As System.Drawing.Color Implements IBObjectType.Color
        Get
            Return mColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Always returns Nothing, so code that reads Points through IBObjectType must test for Nothing
    ''' before iterating.
    ''' </summary>
    Public ReadOnly Property Points() As System.Collections.ArrayList Implements IBObjectType.Points
        Get
            Return Nothing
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
