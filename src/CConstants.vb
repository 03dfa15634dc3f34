''' <summary>
''' Shared label strings for axis and unit text; AngleElectrical and AngleMechanical are built from
''' AngleString, so it must stay declared above them.
''' </summary>
Public Class CConstants
    Public Shared AngleString As String = "α"
    Public Shared ThetaString As String = "θ"
    Public Shared MicroString As String = "µ"
    Public Shared OmegaString As String = "Ω"
    Public Shared AngleElectrical As String = AngleString & " [°el]"
    Public Shared AngleMechanical As String = AngleString & " [°mech]"
    Public Shared Movement As String = "x [mm]"
    Public Shared DoubleQuote As String = Chr(34)
End Class
