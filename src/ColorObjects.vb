' Enumerations naming the colourable display elements and the kinds of drawable object;
' DrawingObjects gives each kind an explicit numeric code starting at 1.
Imports System.Drawing

#Region "Color Enums"

Enum ColorObjects
    BackGround
    GeoPoints
    GeoLines
    Nodes
    Nodechains
    Mesh
    GeoAreaBoundary
    Contuor
    BoundaryCond
    FluxLines
    Selection

End Enum

#End Region

Enum DrawingObjects
    GeoPoint = 1
    MeshNode = 2
    GeoLine = 3
    NodeChain = 4
    FluxLine = 5
    MeshElement = 6
    GeoArea = 7
    Subregion = 8

End Enum
