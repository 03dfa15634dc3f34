''' <summary>
''' Holds a 2D point with a separate integer area tag and derives the point's distance from the
''' origin.
''' </summary>
Public Class CPoint
    Private mX As Double
    Private mY As Double
    Private mAssignArea As Integer

    Public Sub New()
        Me.X = 0
        Me.Y = 0
    End Sub

    Public Sub New(ByVal xValue As Double, ByVal yValue As Double)
        Me.X = xValue
        Me.Y = yValue
    End Sub

    Public Property X() As Double
        Get
            Return mX
        End Get
        Set(ByVal value As Double)
            mX = value
        End Set
    End Property

    Public Property Y() As Double
        Get
            Return mY
        End Get
        Set(ByVal value As Double)
            mY = value
        End Set
    End Property

    Public ReadOnly Property R() As Double
        Get
            ' Square root of x² + y²; for example, (3, 4) gives 25^0.5 = 5.
            Return Math.Pow(Math.Pow(mX, 2) + Math.Pow(mY, 2), 0.5)
        End Get
    End Property

    Public Property AssignArea() As Integer
        Get
            ' Neither constructor sets this tag, so it starts at 0.
            Return mAssignArea
        End Get
        Set(ByVal value As Integer)
            mAssignArea = value
        End Set
    End Property

    Overrides Function ToString() As String
        ' The & operator converts with the current culture, so under a comma decimal separator
        ' (1.5, 2) prints as (1,5,2).
        Return "(" & mX & "," & mY & ")"
    End Function

End Class
