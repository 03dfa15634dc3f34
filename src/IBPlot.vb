''' <summary>
''' Values are explicit and not in declaration order: Bfield_ABS is 8 and Geo_Areas is 9. Match on
''' value, never on position.
''' </summary>
Friend Enum PlotTypes
    Geo_Points = 1
    Geo_Lines = 2
    Nodes = 3
    NodeChains = 4
    Mesh = 5
    Flux_Lines = 6
    Vector_Potential = 7
    Geo_Areas = 9
    Material = 10
    Bfield_ABS = 8
    Demagnetization = 11
    Losses = 12
    Permeability = 13
    Sources = 14
    Remanence = 15
    MagPolarization = 16

End Enum

''' <summary>
''' Value indices of the legend ranges in CBGlobal, one per field plot.
''' </summary>
Friend Enum LegendTypes
    FluxLines = 1
    Bfield = 2
    H = 5
    P = 6
    Permeability = 7
    I_Souren = 8
    Br = 9
    J = 10
End Enum

''' <summary>
''' Fill is 0, so an unset field of this type means Fill.
''' </summary>
Friend Enum PolygonFill
    Fill = 0
    Lines = 1
    Points = 2

End Enum

Friend Enum Shading
    Smooth = 0
    Flat = 1

End Enum

Friend Interface IBPlot

    ''' <summary>Index of the object to be drawn</summary>
    Property PlotObjectIndex() As ArrayList

    ''' <summary>Type of object to be drawn (defined by drawingobjecs type)</summary>
    Property PlotObjectType() As ArrayList

    Property PolygonFillType() As PolygonFill

    Property DisplayList() As Integer


    Property ShadeOptions() As Shading

    Property ShowPlot() As Boolean


    Property TypeOfPlot() As PlotTypes

    Property ShowLegend() As Boolean

    Property ValueIndex() As Integer

    Property priority() As Integer

End Interface
