Imports System.Math
Class CBFunction
    ''' <summary>
    ''' Maps FEMAG color indices 1..16 to colors. Any other index falls through without a Return, so
    ''' the function yields the default Color value, Color.Empty.
    ''' </summary>
    Public Shared Function FEMAGCOLOR(ByVal ColorIndex As Integer) As System.Drawing.Color
        Select Case ColorIndex
            Case 1
                Return System.Drawing.Color.Red
            Case 2
                Return System.Drawing.Color.Green
            Case 3
                Return System.Drawing.Color.Yellow
            Case 4
                Return System.Drawing.Color.Blue
            Case 5
                Return System.Drawing.Color.Magenta
            Case 6
                Return System.Drawing.Color.Cyan
            Case 7
                Return System.Drawing.Color.White
            Case 8
                Return System.Drawing.Color.Black
            Case 9
                Return System.Drawing.Color.FromArgb(0, 0, 128)
            Case 10
                Return System.Drawing.Color.FromArgb(128, 0, 0)
            Case 11
                Return System.Drawing.Color.FromArgb(0, 128, 0)
            Case 12
                Return System.Drawing.Color.FromArgb(128, 128, 0)
            Case 13
                Return System.Drawing.Color.FromArgb(50, 50, 205)
            Case 14
                Return System.Drawing.Color.Violet
            Case 15
                Return System.Drawing.Color.FromArgb(166, 202, 240)
            Case 16
                Return System.Drawing.Color.FromArgb(211, 211, 211)
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Returns the direction from point1 to point2 in degrees, within [0, 360); equal points give
    ''' 0.
    ''' </summary>
    Public Shared Function AnglePoints(ByVal point1 As System.Drawing.PointF, ByVal point2 As System.Drawing.PointF) As Double
        Dim X1, X2, Y1, Y2 As Single

        X1 = point1.X
        Y1 = point1.Y
        X2 = point2.X
        Y2 = point2.Y
        AnglePoints = 0

        If X1 = X2 Then 'x1=x2
            If Y2 > Y1 Then
                AnglePoints = 90
            ElseIf Y2 < Y1 Then
                AnglePoints = 270
            Else
                AnglePoints = 0
            End If
        ElseIf Y1 = Y2 Then
            If X2 > X1 Then
                AnglePoints = 0
            ElseIf X2 < X1 Then
                AnglePoints = 180
            End If
        Else
            ' Atan only covers -90..90, so points to the left get 180 added. Example: (0,0) to
            ' (-1,-1) gives 45 + 180 = 225, and (0,0) to (1,-1) gives -45, which is mapped to 315
            ' below.
            AnglePoints = Atan((Y2 - Y1) / (X2 - X1)) / (Math.PI) * 180
            If X2 < X1 Then
                AnglePoints = AnglePoints + 180
            End If
        End If
        If AnglePoints < 0 Then AnglePoints = AnglePoints + 360
    End Function
    '--------------Function to convert Cartesian to Polar coordinates(and vice versa
    Public Shared Sub CartToPolar(ByVal X As Double, ByVal y As Double, ByRef Rad As Double, ByRef angle As Double)
        'Convert from Cartesian to Polar(radius,angle)coordinate system, using
        'current angular system
        'This is Function CART_TO_POLAR in FEMAG
        Dim x2, x4 As Double
        Dim R As Double

        ' The angle is in radians within [0, 2*pi], and the origin gives radius 0 and angle 0. x2
        ' is reused below as an angle in degrees for the cases on the axes.
        x2 = X ^ 2 + y ^ 2
        x4 = x2 ^ 0.5
        R = x4

        'Convert Cartesian to Polar

        x2 = 0

        If X = 0.0 Then
            If y > 0 Then
                x2 = 90
            ElseIf y < 0 Then
                x2 = 270
            Else
                x2 = 0
            End If

            angle = x2 / 180 * Math.PI

        ElseIf y = 0.0 Then

            If X > 0 Then
                x2 = 0
            ElseIf X < 0 Then
                x2 = 180
            End If

            angle = x2 / 180 * Math.PI

        Else

            ' Atan alone cannot tell opposite quadrants apart, so negative X adds pi. Example:
            ' (-1, -1) gives Atan(1) = pi/4, plus pi, which is 5*pi/4.
            angle = Math.Atan(y / X)

            If X > 0 Then
                angle = angle
            Else
                angle = angle + Math.PI
            End If

        End If
        If angle < 0 Then
            angle = angle + 2 * Math.PI
        End If

        If angle > 2 * Math.PI Then
            angle = angle - 2 * Math.PI
        End If

        Rad = R

    End Sub
    ''' <summary>
    ''' Linear triangle shape functions. For any a and b the three values sum to 1. Example: a 0.2
    ''' and b 0.3 give 0.5, 0.2 and 0.3. An i or type outside 1..3 returns 0.
    ''' </summary>
    Public Shared Function Triangle(ByVal i As Integer, ByVal a As Double, ByVal b As Double, ByVal type As Integer) As Double
        'shape function of triangles
        '----------------------------

        'References from the FEMAG help section of Shape Functions:

        'Natural coordinates     L1=1-a-b  l2=a      L3=b

        'shape func of Dreihklnt
        '    i=1;  n(i)=1-a-b  n,a=-1   n,b=-1
        '    i=2;  n(i)=a      n,a= 1   n,b= 0
        '    i=3;  n(i)=b      n,a= 0   n,b= 1


        'if type.eq.1 return the value of the shape function
        'if type.eq.2 return the value of the derivative n,a of the shape function (a=xi,b=eta)
        'if type.eq.3 return the value of the derivative n,b of the shape function (a=xi,b=eta)
        '----------------------------

        Dim ShapeFunc As Double

        If type = 1 Then

            If i = 1 Then
                ShapeFunc = 1 - a - b
            ElseIf i = 2 Then
                ShapeFunc = a
            ElseIf i = 3 Then
                ShapeFunc = b
            End If

        ElseIf type = 2 Then

            If i = 1 Then
                ShapeFunc = -1
            ElseIf i = 2 Then
                ShapeFunc = 1
            ElseIf i = 3 Then
                ShapeFunc = 0
            End If

        ElseIf type = 3 Then

            If i = 1 Then
                ShapeFunc = -1
            ElseIf i = 2 Then
                ShapeFunc = 0
            ElseIf i = 3 Then
                ShapeFunc = 1
            End If

        End If

        Return ShapeFunc

    End Function
    ''' <summary>
    ''' Bilinear shape functions on the square -1..1. Node 1 sits at (1, 1), 2 at (-1, 1), 3 at (-1,
    ''' -1) and 4 at (1, -1), and each function is 1 at its own node. At the center a = b = 0 each
    ''' one is 0.25. An invalid i or type returns 0.
    ''' </summary>
    Public Shared Function Square(ByVal i As Integer, ByVal a As Double, ByVal b As Double, ByVal type As Integer) As Double
        'shape function of squares
        '-------------------------
        'Natural coordinates L1=1-xi-eta  l2=xi  L3=eta

        'shape func of squares Square
        '     i=1;  n(i)=(1+a)*(1+b)/4   n,a=(1+b)/4   n,b=(1+a)/4
        '     i=2;  n(i)=(1-a)*(1+b)/4   n,a=-(1+b)/4   n,b=(1-a)/4
        '     i=3;  n(i)=(1-a)*(1-b)/4   n,a=-(1-b)/4   n,b=-(1-a)/4
        '     i=4;  n(i)=(1+a)*(1-b)/4   n,a=(1-b)/4   n,b=-(1+a)/4

        'if type.eq.1 return the value of the shape function
        'if type.eq.2 return the value of the derivative n,a of the shape function (a=xi,b=eta)
        'if type.eq.3 return the value of the derivative n,b of the shape function (a=xi,b=eta)
        ' --------------------------

        Dim ShapeFunc As Double

        If type = 1 Then

            Select Case i
                Case 1
                    ShapeFunc = 0.25 * (1 + a + b + a * b)
                Case 2
                    ShapeFunc = 0.25 * (1 - a + b - a * b)
                Case 3
                    ShapeFunc = 0.25 * (1 - a - b + a * b)
                Case 4
                    ShapeFunc = 0.25 * (1 + a - b - a * b)
            End Select

        ElseIf type = 2 Then

            ' For any b the four derivatives sum to 0, as do those below for any a.
            Select Case i
                Case 1
                    ShapeFunc = 0.25 * (1 + b)
                Case 2
                    ShapeFunc = 0.25 * (-1 - b)
                Case 3
                    ShapeFunc = 0.25 * (-1 + b)
                Case 4
                    ShapeFunc = 0.25 * (1 - b)
            End Select

        ElseIf type = 3 Then

            Select Case i
                Case 1
                    ShapeFunc = 0.25 * (1 + a)
                Case 2
                    ShapeFunc = 0.25 * (1 - a)
                Case 3
                    ShapeFunc = 0.25 * (-1 + a)
                Case 4
                    ShapeFunc = 0.25 * (-1 - a)
            End Select

        End If

        Return ShapeFunc

    End Function

End Class
