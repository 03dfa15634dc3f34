''' <summary>
''' Selects what a field plot shows: normal output, mesh only, or losses.
''' </summary>
Public Enum enumFieldPlotType
    Normal
    OnlyMesh
    Losses
End Enum

Friend Enum enumMotionType
    Polar
    Linear
End Enum
