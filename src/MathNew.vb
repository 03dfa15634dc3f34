''' <summary>
''' Gathers numeric helpers: tolerant comparisons, angle computation and normalization,
''' culture-aware number parsing, rotation between cartesian and radial/tangential components, an
''' orientation test, and a linear solver with refinement. The angle functions treat x coordinates
''' as equal after scaling them by MainFEMAnalyser.Acc and rounding, and the rotation helpers build
''' on angleRAD. The CDouble overloads round through Decimal to 14 places, and SameDoubleArray
''' relies on that rounding. The solver calls itself on its residual and counts passes in a shared
''' ByRef counter.
''' </summary>
Public Module MathNew
    ''' <summary>
    ''' Two Nothing arrays count as equal and one Nothing as unequal. Elements are compared after
    ''' rounding to 14 places, so 0.1 + 0.2 and 0.3 match.
    ''' </summary>
    Public Function SameDoubleArray(ByVal array1() As Double, ByVal array2() As Double) As Boolean

        'both arrays are not defined
        If array1 Is Nothing AndAlso array2 Is Nothing Then
            Return True
        ElseIf Not array1 Is Nothing AndAlso Not array2 Is Nothing Then

            'both arrays have different sizes
            If array1.Length <> array2.Length Then
                Return False
            End If
            For index As Integer = 0 To array1.Length - 1
                If CDouble(array1(index)) <> CDouble(array2(index)) Then
                    Return False
                End If
            Next index

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Uses the larger magnitude as the base: 1000 and 1000.05 differ by 0.05 / 1000.05 ≈ 5e-5 &lt;
    ''' 1e-4, so the result is True. Two zeros return True, but 0 and 1e-20 give a ratio of 1 and
    ''' return False.
    ''' </summary>
    Public Function SameDouble(ByVal x1 As Double, ByVal x2 As Double) As Boolean
        'returns true if the values differ less than 0.01 percent
        Dim value As Double

        value = Math.Abs(x2)
        If Math.Abs(x1) >= Math.Abs(x2) Then
            value = Math.Abs(x1)
        End If

        'nenner wäre null
        If value = 0 Then
            Return True
        End If

        'ist differenz kleiner als 0.01% liefert true
        If (Math.Abs(x1 - x2) / value) < 0.0001 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Adds 2π to negative angles from angleRAD, so the result lies from 0 up to under 2π; for
    ''' example, (0,0) to (1,-1) gives atan -π/4, which is returned as 7π/4.
    ''' </summary>
    Public Function ScaleAngle(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double

        Dim angle As Double

        angle = angleRAD(x1, y1, x2, y2)
        Do While angle > 2 * Math.PI
            angle = angle - 2 * Math.PI
        Loop
        Do While angle < 0
            angle = angle + 2 * Math.PI
        Loop
        Return angle
    End Function

    Public Function angleRAD(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        'angle between -pi/2 and 3pi/2
        Dim winkel As Double

        'same x - value
        If Math.Round(x2 * MainFEMAnalyser.Acc) - Math.Round(x1 * MainFEMAnalyser.Acc) <> 0 Then
            'avoid nenner =0
            winkel = Math.Atan((y2 - y1) / (x2 - x1))
            ' Atan covers only -π/2 to π/2, so adding π for leftward directions gives a range of
            ' -π/2 to 3π/2; for example, (0,0) to (-1,1) gives atan -π/4 and a result of 3π/4.
            If x2 < x1 Then winkel = Math.PI + winkel

        Else
            'same x - values
            If y2 > y1 Then
                ' With x values equal after rounding, straight up gives π/2 and straight down
                ' gives 3π/2; these y tests are exact, and identical points leave 0.
                winkel = Math.PI / 2
            ElseIf y2 < y1 Then
                winkel = Math.PI * 3 / 2
            ElseIf Math.Round(y2 * MainFEMAnalyser.Acc) = Math.Round(y1 * MainFEMAnalyser.Acc) Then
                winkel = 0
            End If
        End If

        If winkel >= Math.PI * 2 Then winkel = winkel - 2 * Math.PI
        Return winkel
    End Function

    Public Function angleD(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        'angle between -180 and +180 degrees
        Dim winkel As Double

        'same x - value
        If Math.Round(x2 * MainFEMAnalyser.Acc) - Math.Round(x1 * MainFEMAnalyser.Acc) <> 0 Then
            'avoid nenner =0
            winkel = Math.Atan((y2 - y1) / (x2 - x1)) / Math.PI * 180
            ' Same quadrant fix in degrees, and the loops below fold the result into -180 to 180.
            ' For example, (0,0) to (-1,-1) gives 45 + 180 = 225, returned as -135, and straight
            ' down, 270, becomes -90.
            If x2 < x1 Then winkel = 180 + winkel

        Else
            'same x - values
            If y2 > y1 Then
                winkel = 90
            ElseIf y2 < y1 Then
                winkel = 270
            ElseIf Math.Round(y2 * MainFEMAnalyser.Acc) = Math.Round(y1 * MainFEMAnalyser.Acc) Then
                winkel = 0
            End If
        End If
        Do While winkel > 180 AndAlso winkel > 0
            winkel = winkel - 360
        Loop
        Do While winkel < -180 AndAlso winkel < 0
            winkel = winkel + 360
        Loop
        Return winkel
    End Function

    Public Function Cos(ByVal angle As Double) As Double
        Return Math.Cos(angle)
    End Function

    Public Function Sin(ByVal angle As Double) As Double
        Return Math.Sin(angle)
    End Function

    Public Function CSingle(ByVal value As Integer) As Single
        ' An integer converts exactly, so the rounding leaves the value unchanged.
        Return Convert.ToSingle(Math.Round(CDec(value)))
    End Function

    Public Function CDouble(ByVal value As Integer) As Double
        Return Convert.ToDouble(Math.Round(CDec(value)))
    End Function

    Public Function CDouble(ByVal valueIn As Single) As Double
        Try
            ' Rounding through Decimal to 14 places trims binary noise. Values outside Decimal's
            ' range, NaN or infinity make CDec throw, and the input is then returned unrounded;
            ' for example, 1e30 comes back as 1e30.
            Return Convert.ToDouble(Math.Round(CDec(valueIn), 14))
        Catch ex As Exception
            Return valueIn
        End Try
    End Function

    Public Function CDouble(ByVal valuein As Double) As Double
        Try
            Return Convert.ToDouble(Math.Round(CDec(valuein), 14))
        Catch ex As Exception
            Return valuein
        End Try
    End Function


    Public Function CDouble(ByVal value As String) As Double
        ' A parse failure in FormatString returns -1.0E+10, which passes the NaN test, so an
        ' unparsable string yields -1.0E+10 rather than 0; the text is parsed twice.
        If Not Double.IsNaN(FormatString(value)) Then
            Return CDouble(FormatString(value))
        End If
        Return 0
    End Function

    Public Function FormatString(ByVal text As String) As Double
        Dim value As Double
        Dim seperator As String
        Dim index As Integer

        'getseperator:
        value = 3.8
        ' Formats 3.8 with the current culture and takes its second character as the decimal
        ' separator.
        seperator = CStr(value).Substring(1, 1)

        index = InStr(text, seperator)
        Try
            ' Text that already holds the separator is parsed as is; otherwise the other symbol is
            ' swapped in. For example, under a comma culture "2.5" becomes "2,5" and parses to
            ' 2.5. A separator other than '.' or ',' falls through and returns 0.
            If index <> 0 Then
                Return CDbl(text)
            Else
                If seperator = "." Then
                    Return CDbl(Replace(text, ",", "."))
                ElseIf seperator = "," Then
                    Return CDbl(Replace(text, ".", ","))
                End If
            End If
        Catch ex As Exception
            ' Any conversion error returns -1.0E+10 instead of throwing.
            Return -1.0E+10
        End Try
    End Function

    Public Function PolartoCartesian(ByVal XCoord As Single, ByVal YCoord As Single, ByVal PolarValues As CPoint) As CPoint
        'polar values(r,u,z) to cartesian values (x,y,z)
        Dim angle As Double = angleRAD(0, 0, XCoord, YCoord)
        ' Rotates by the direction of (XCoord, YCoord) from the origin, turning radial X and
        ' tangential Y components into x and y. For example, at (0, 5) the angle is π/2, and (1,
        ' 0) becomes about (0, 1).
        Dim dblX As Double = PolarValues.X * Math.Cos(angle) - PolarValues.Y * Math.Sin(angle)
        Dim dblY As Double = PolarValues.X * Math.Sin(angle) + PolarValues.Y * Math.Cos(angle)
        Dim CartValues As CPoint = New CPoint(dblX, dblY)
        Return CartValues
    End Function

    Public Function CartesiantoPolar(ByVal XCoord As Single, ByVal YCoord As Single, ByVal CartValues As CPoint) As CPoint
        'cartesian values(x,y,z) to polar values (r,u,z)
        Dim angle As Double = angleRAD(0, 0, XCoord, YCoord)
        ' Inverse rotation of PolartoCartesian: at (0, 5), cartesian (0, 1) gives radial 1 and
        ' tangential 0, up to rounding.
        Dim dblR As Double = CartValues.X * Math.Cos(angle) + CartValues.Y * Math.Sin(angle)
        Dim dblU As Double = CartValues.X * Math.Sin(angle) * -1 + CartValues.Y * Math.Cos(angle)
        Dim PolarValues As CPoint = New CPoint(dblR, dblU)
        Return PolarValues
    End Function

    Public Function isLeft(ByVal P0x As Double, ByVal P0y As Double, ByVal P1x As Double, ByVal P1y As Double, ByVal P2x As Double, ByVal P2y As Double) As Double
        Dim LeftOrRight As Double
        ' Cross product of P0→P1 and P0→P2: positive when P2 lies left of the directed line,
        ' negative when it lies right, and zero when it lies on the line. For example, P0 (0,0),
        ' P1 (1,0) and P2 (0,1) give 1.
        LeftOrRight = ((P1x - P0x) * (P2y - P0y) - (P2x - P0x) * (P1y - P0y))
        Return LeftOrRight
    End Function

    ''' <summary>
    ''' Solves ValueA·x = yin with 1-based indices: element 0 of each dimension is ignored and N is
    ''' ValueA's upper bound, so the caller must size x to at least N. Working copies a and y keep
    ''' the caller's matrix and vector unchanged, and Niter counts refinement passes.
    ''' </summary>
    Public Sub Gaussian_Elimination_Method_Iteration(ByVal ValueA(,) As Double, ByVal yin() As Double, ByRef x() As Double, ByRef Niter As Integer)
        Dim a(ValueA.GetUpperBound(0), ValueA.GetUpperBound(1)) As Double
        Dim iteration As Boolean
        Dim N, i, j, k, l As Integer
        Dim y() As Double
        Dim yinverse() As Double
        Dim xneu() As Double
        Dim Hilfsgröße As Double
        Dim Hilfsgröße1 As Double
        Dim Hilfsgröße2 As Double
        Dim Hilfsgröße3 As Double
        Dim Z As Double


        N = CInt(ValueA.GetUpperBound(0))
        ReDim y(N)

        For i = 1 To N
            y(i) = yin(i)
            For j = 1 To N
                a(i, j) = ValueA(i, j)
            Next j
        Next i
        'Maßnahmen für den fall,daß ein element in der diagonale 0 ist

        For i = 1 To N
            ' A zero pivot is swapped with the first row l whose entries a(l, i) and a(i, l) are
            ' both nonzero, and the y entries are swapped along with the rows; with no such row
            ' the row is left as is.
            If a(i, i) = 0 Then
                j = i
                k = -1

                For l = 1 To N
                    If Not l = j Then
                        If a(l, j) <> 0 AndAlso a(j, l) <> 0 Then
                            k = l
                            Exit For
                        End If
                    End If
                Next l
                If k <> -1 Then
                    Hilfsgröße = 0
                    For l = 1 To N
                        Hilfsgröße = a(k, l)
                        a(k, l) = a(j, l)
                        a(j, l) = Hilfsgröße
                    Next l
                    Hilfsgröße = y(k)
                    y(k) = y(j)
                    y(j) = Hilfsgröße
                End If
            End If
        Next i


        For i = 1 To N - 1
            Hilfsgröße3 = a(i, i)

            For j = 1 To N
                ' Each pivot row is divided by its pivot, so Hilfsgröße3 re-read below is 1. Each
                ' lower row then becomes the pivot row × a(k, i) minus itself, which zeroes column
                ' i and flips that row's sign together with its y entry.
                a(i, j) = a(i, j) / Hilfsgröße3
            Next j
            y(i) = y(i) / Hilfsgröße3
            Hilfsgröße3 = a(i, i)

            For k = i + 1 To N
                Hilfsgröße2 = a(k, i)
                For j = 1 To N
                    a(k, j) = a(i, j) * Hilfsgröße2 - a(k, j) * Hilfsgröße3
                Next j
                y(k) = y(i) * Hilfsgröße2 - y(k) * Hilfsgröße3
            Next k
        Next i
        '---------------------------------------------------------------------------------------
        If (a(N, N)) = 0 Then
            x(N) = 0
        Else
            x(N) = y(N) / a(N, N)

        End If

        For l = N - 1 To 1 Step -1
            Hilfsgröße1 = 0
            For j = l + 1 To N
                Hilfsgröße1 = Hilfsgröße1 + a(l, j) * x(j)
            Next j
            If a(l, l) = 0 Then
                x(l) = 0
            Else
                x(l) = (y(l) - Hilfsgröße1) / a(l, l)
            End If
        Next l

        ReDim yinverse(N)
        iteration = True
        ' The residual yin - ValueA·x uses the original inputs, not the row-swapped copies.
        For j = 1 To N
            Z = 0
            For i = 1 To N
                Z = Z + ValueA(j, i) * x(i)
            Next i
            yinverse(j) = yin(j) - Z

        Next j

        For j = 1 To N
            ' The solution is accepted when each residual is within 0.001 percent of its yin entry
            ' (for example, yin 2 with residual 1e-5 gives 5e-4 percent) or, for yin entries near
            ' zero, below 1e-8 in absolute value.
            If Math.Abs(yin(j)) > 0.00000001 Then
                If Math.Abs(yinverse(j) / yin(j) * 100) > 0.001 Then
                    iteration = False
                End If
                'if y_value of vector is >0 compare it to threshold 1.e10^(-8)
            ElseIf Math.Abs(yinverse(j)) > 0.00000001 Then
                iteration = False
            End If

        Next j

        ' Otherwise the residual is solved as a new right side and its solution is added to x.
        ' Niter is shared ByRef across the recursion, so starting at 0 allows at most four nested
        ' correction solves, and the caller sees the final count.
        If iteration Or Niter > 3 Then
            Exit Sub
        Else
            Niter = Niter + 1
            ReDim xneu(N)

            Call Gaussian_Elimination_Method_Iteration(ValueA, yinverse, xneu, Niter)
            For j = 1 To N
                x(j) = x(j) + xneu(j)
            Next j
        End If
    End Sub

End Module
