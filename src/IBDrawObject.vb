Imports System.Drawing

''' <summary>
''' Contract for anything the display can draw: its extents, size and centre, plus legend ranges
''' kept per value index.
''' </summary>
Friend Interface IBDrawObject


    ''' <summary>Lowest possible x-coordinate for drawn object</summary>
    ReadOnly Property MinX() As Double

    ''' <summary>Highest possible x-coordinate for drawn object</summary>
    ReadOnly Property MaxX() As Double

    ''' <summary>Lowest possible y-coordinate for drawn object</summary>
    ReadOnly Property MinY() As Double

    ''' <summary>Highest possible y-coordinate for drawn object</summary>
    ReadOnly Property MaxY() As Double

    ''' <summary>Diameter of object</summary>
    ReadOnly Property Diameter() As Single

    ''' <summary>Center of object</summary>
    ReadOnly Property Center() As PointF

    ''' <summary>List with objects to be drawn</summary>
    ReadOnly Property DrawObjects() As ArrayList

    ''' <summary>Objects of one plot entry, with their colours set</summary>
    ReadOnly Property ObjectToDraw(ByVal ObjectIndex As Integer, ByVal ObjectType As String, ByVal Plotindex As Integer) As ArrayList

    ''' <summary>
    ''' Indexed by value index, like LegendMin, LegendMax and LegendNsplits.
    ''' </summary>
    ReadOnly Property ValueMax(ByVal valueindex As Integer) As Double

    ReadOnly Property Plot() As PlotTypes()

    ''' <summary>Calculated range for plot (also used for the legend)</summary>
    Property LegendMin(ByVal valueindex As Integer) As Double

    ''' <summary>Calculated range for plot (also used for the legend)</summary>
    Property LegendMax(ByVal valueindex As Integer) As Double

    ''' <summary>Number of splits for the legend</summary>
    Property LegendNsplits(ByVal valueindex As Integer) As Integer

    ''' <summary>Is center fixed, or moving with rotation</summary>
    Property CenterFixed() As Boolean

    Property RotationAngle() As Double

    Property InfoText() As String


End Interface
