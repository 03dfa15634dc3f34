''' <summary>
''' A user control that draws the plots of the model held in MainFEMAnalyser.Model with GDI+,
''' together with an optional origin marker and axis arrows, colour legends and an info-text block.
''' Painting goes through a cached bitmap: OnPaint rebuilds it only when it is Nothing, applying pan
''' and integer zoom as a Graphics transform, and DrawGraphics then draws the plots in priority
''' order through MakeDisplayList and DrawObjects. Scaling, run from OnSizeChanged, sets the shared
''' ratio and offset fields that map model coordinates to unzoomed pixels, with Y flipped. The mouse
''' wheel, the +/- keys and left-drag change zoom and pan; each of these paths discards the bitmap
''' and invalidates, otherwise the old image would keep being shown. Mouse moves are mapped back to
''' model coordinates and reported through MousePositionChanged.
''' </summary>
Friend Class OurViewGDI
    Inherits UserControl
    ''' <summary>
    ''' Cached rendering of the whole view; Nothing means the next OnPaint must redraw everything.
    ''' </summary>
    Private mbackbuffer As Bitmap = Nothing
    Private mbackcolor As Color = BackColor
    ''' <summary>
    ''' Integer zoom, kept at 1 or more. Pen widths and dot radii are divided by it so they keep
    ''' their on-screen size after the transform scales them back up.
    ''' </summary>
    Private mZoomFactor As Integer = 1
    ''' <summary>
    ''' Pan offset in zoomed pixels; OnPaint subtracts it after scaling, so screen = unzoomed pixel
    ''' * zoom - pan.
    ''' </summary>
    Private mTransX As Single = 0.0
    Private mTransY As Single = 0.0
    Private mMouseRealPosX As Single
    Private mMouseRealPosY As Single
    ''' <summary>
    ''' Zoom before the latest wheel step, which OnMouseWheel needs to keep the point under the
    ''' cursor fixed.
    ''' </summary>
    Private mZoomFactorOld As Integer = 1
    ''' <summary>
    ''' Wheel zoom is armed by a click inside the control and disarmed when the mouse leaves.
    ''' </summary>
    Private mstartZooming As Boolean = False
    ''' <summary>
    ''' Model-to-pixel mapping used by every draw routine: pixel = model * ratio + offset. mRatioY
    ''' is the negated ratio, so model Y grows upward on screen.
    ''' </summary>
    Private mRatioX As Single
    Private mRatioY As Single
    Private mOffsetX As Single
    Private mOffsetY As Single
    Private mtext As String = ""
    Private mShowAxis As Boolean = False
    Private mMargin As Single = 10
    ''' <summary>
    ''' Taken from the shared model when the control is created; RefreshControl reads it again.
    ''' </summary>
    Private mDrawingObject As IBDrawObject = MainFEMAnalyser.Model
    ''' <summary>
    ''' Base pen whose width sets every line width and dot size in the view.
    ''' </summary>
    Private mPen As Pen = New Pen(Color.Black, 1)
    Private mBrush As SolidBrush = New SolidBrush(Color.Black)
    ''' <summary>
    ''' Drag state: the mouse position and pan offset captured when the left button went down.
    ''' </summary>
    Dim mPan As Boolean = False
    Dim mPanstart As PointF
    Dim mPanTrans As PointF
    ''' <summary>
    ''' Carries the cursor position in model coordinates, not pixels.
    ''' </summary>
    Public Event MousePositionChanged(ByVal RealX As Double, ByVal RealY As Double)
    ''' <summary>
    ''' When False, DrawText still splits the text but draws nothing.
    ''' </summary>
    Public ShowInfo As Boolean = True


    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        UpdateStyles()
    End Sub
#Region " DRAW METHODS "
    Private Sub DrawGraphics(ByRef g As Graphics)
        ' The axis is drawn first so plots paint over it.
        If mShowAxis Then DrawAxis(g)
        If mDrawingObject IsNot Nothing AndAlso mDrawingObject.DrawObjects IsNot Nothing Then
            Dim i As Integer
            ' Builds the draw order: Array.Sort sorts the priority keys ascending and moves
            ' PlotOrder along with them, then only PlotOrder is reversed. Example: priorities
            ' {2,0,1} give PlotOrder {1,2,0}, reversed {0,2,1}, so the highest priority is drawn
            ' first and the lowest is painted last, on top. Equal priorities have no guaranteed
            ' relative order.
            Dim PlotOrder(mDrawingObject.DrawObjects.Count - 1) As Integer
            Dim priority(mDrawingObject.DrawObjects.Count - 1) As Integer
            For i = 0 To priority.Length - 1
                ' DirectCast throws if an entry of DrawObjects is not an IBPlot.
                priority(i) = (DirectCast(mDrawingObject.DrawObjects(i), IBPlot)).priority
                PlotOrder(i) = i
            Next
            Array.Sort(Of Integer, Integer)(priority, PlotOrder)
            Array.Reverse(PlotOrder)
            For i = 0 To PlotOrder.Length - 1
                Dim plot As IBPlot = mDrawingObject.DrawObjects(PlotOrder(i))
                ' Hidden plots are skipped entirely, legend included.
                If plot.ShowPlot Then
                    MakeDisplayList(PlotOrder(i), g)
                    If plot.ShowLegend Then
                        DrawLegend(PlotOrder(i), g)
                    End If
                End If
            Next i
            ' Drawn last so the info text overlays all plots.
            If mDrawingObject.InfoText <> "" Then
                DrawText(mDrawingObject.InfoText, g)
            End If
        End If
    End Sub
    Public Sub RefreshControl()
        ' Re-reads the model and reuses OnSizeChanged to discard the bitmap, rescale to the new
        ' model extents and invalidate.
        mDrawingObject = MainFEMAnalyser.Model
        OnSizeChanged(Nothing)
    End Sub


    ''' <summary>
    ''' Draws every object of one plot. PlotObjectIndex and PlotObjectType are read as parallel
    ''' lists: entry z of each forms one query to ObjectToDraw.
    ''' </summary>
    Public Sub MakeDisplayList(ByVal Plotnumber As Integer, ByRef g As Graphics)
        Dim i, z, DisplayList As Integer
        If mDrawingObject.DrawObjects IsNot Nothing Then
            Dim plot As IBPlot
            Dim PlotObjectIndex, PlotObjectType As ArrayList
            plot = CType(mDrawingObject.DrawObjects(Plotnumber), IBPlot)
            PlotObjectIndex = plot.PlotObjectIndex
            PlotObjectType = plot.PlotObjectType
            For z = 0 To PlotObjectIndex.Count - 1
                Dim DrawingList As ArrayList = mDrawingObject.ObjectToDraw(CInt(PlotObjectIndex(z)), CStr(PlotObjectType(z)), Plotnumber)
                ' The loop runs over a copy, so its contents and count are fixed for the duration
                ' of the loop.
                Dim drawingListCopy As ArrayList = New ArrayList(DrawingList)
                Dim cnt As Integer = drawingListCopy.Count - 1
                For i = 0 To cnt
                    Dim tempdata As IBObjectType = CType(drawingListCopy.Item(i), IBObjectType)
                    Dim draw As Boolean = True
                    ' Mesh elements with a negative GeoAreaNum are not drawn.
                    If TypeOf tempdata Is CBMeshElement Then
                        If DirectCast(tempdata, CBMeshElement).GeoAreaNum < 0 Then
                            draw = False
                        End If
                    End If
                    If draw Then
                        DrawObjects(tempdata, Plotnumber, g)
                    End If
                Next i
            Next z
            ' Anti-aliasing is turned on after the objects are drawn, so it affects only later
            ' drawing on this Graphics, such as this plot's legend and the following plots.
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            plot.DisplayList = DisplayList
        End If
    End Sub
    ''' <summary>
    ''' Draws one object. Points are mapped to unzoomed pixels with the ratio and offset; the
    ''' Graphics transform set in OnPaint applies zoom and pan. The shape is chosen from the plot's
    ''' fill type and the point count.
    ''' </summary>
    Private Sub DrawObjects(ByVal tempdata As IBObjectType, ByVal PlotNumber As Integer, ByRef GraphicsScreen As Graphics)
        ' Example: base width 1 at zoom 4 gives 0.25 units, which the transform scales back to 1
        ' pixel.
        Dim pn As Pen = New Pen(mPen.Color, mPen.Width / ZoomFactor)
        Dim b As Brush
        Dim plot As IBPlot = mDrawingObject.DrawObjects(PlotNumber)

        If GraphicsScreen Is Nothing Then Exit Sub
        If tempdata Is Nothing Then Exit Sub
        'create the color that will be applied to the object
        Dim objcol As Color = tempdata.Color
        b = New SolidBrush(objcol)
        'determine the drawing option that fits the object type
        Dim pointsx As ArrayList = tempdata.Points
        Dim pointsS As New ArrayList
        Dim pointsScolor As New ArrayList
        Dim pointColor As Color
        Dim point As CBPoint
        Dim temp1X As Single, temp1Y As Single
        For i As Integer = 0 To pointsx.Count - 1
            point = DirectCast(tempdata.Points(i), CBPoint)
            ' A nonzero ValueIndex makes each vertex keep its own colour, which the smooth
            ' gradient uses; otherwise every vertex gets the object colour.
            If plot.ValueIndex Then
                pointColor = point.Color
            Else
                pointColor = objcol
            End If
            ' Example: ratio 5, offsets (250, 255): model point (10, 10) maps to (300, 205), since
            ' mRatioY is -5.
            temp1X = point.X * mRatioX + mOffsetX
            temp1Y = point.Y * mRatioY + mOffsetY
            pointsS.Add(New PointF(temp1X, temp1Y))
            pointsScolor.Add(pointColor)
            pointColor = Nothing
            point = Nothing
            temp1X = 0
            temp1Y = 0
        Next i
        If pointsS.Count > 0 Then
            'get shape type
            Dim p(pointsS.Count - 1) As PointF
            pointsS.CopyTo(p)
            Dim Pcolor(pointsScolor.Count - 1) As Color
            pointsScolor.CopyTo(Pcolor)
            ' Lines: one point becomes a dot, two a line (or an arrow for "MagVector"), three or
            ' more a closed outline.
            Select Case plot.PolygonFillType
                Case PolygonFill.Lines
                    pn = New Pen(objcol, mPen.Width / ZoomFactor)
                    Select Case pointsS.Count
                        Case 1 'just one Point: highlight point
                            Dim point1 As PointF = pointsS(0)
                            ' Radius is the pen width plus one, in screen pixels; dividing by the
                            ' zoom keeps the dot size constant on screen.
                            Dim radus As Single = mPen.Width + 1
                            GraphicsScreen.FillEllipse(New SolidBrush(objcol), point1.X - radus / ZoomFactor, point1.Y - radus / ZoomFactor, (2 * radus) / ZoomFactor, (2 * radus) / ZoomFactor)
                            point1 = Nothing
                        Case 2 'two Points: Line
                            If tempdata.Type = "MagVector" Then
                                DrawVector(tempdata.Points, GraphicsScreen)
                            Else
                                GraphicsScreen.DrawLines(pn, p)
                            End If
                        Case Else
                            GraphicsScreen.DrawPolygon(pn, p)
                    End Select
                    pn = Nothing
                Case PolygonFill.Fill
                    pn = New Pen(objcol, mPen.Width / ZoomFactor)
                    Select Case plot.ShadeOptions
                        ' Smooth: a PathGradientBrush blends the vertex colours toward the object
                        ' colour in the centre, and the outline is stroked with a pen built from
                        ' the same brush.
                        Case Shading.Smooth
                            ' Fewer than three points give no area to fill, so only lines are
                            ' drawn.
                            If pointsS.Count > 2 Then
                                Dim LGBrush As New Drawing2D.PathGradientBrush(p) 'with gradiant 
                                LGBrush.SurroundColors = Pcolor
                                LGBrush.CenterColor = objcol
                                pn = New Pen(LGBrush, mPen.Width / ZoomFactor)
                                GraphicsScreen.FillPolygon(LGBrush, p)
                                GraphicsScreen.DrawPolygon(pn, p)
                                pn.Dispose()
                                LGBrush.Dispose()
                            Else 'Draw only lines of polygon ="wireframe"
                                GraphicsScreen.DrawLines(pn, p)
                            End If
                        Case Shading.Flat
                            ' Flat: filled with the object colour, without an outline.
                            If pointsS.Count > 2 Then
                                b = New SolidBrush(objcol)
                                GraphicsScreen.FillPolygon(b, p)
                                b = Nothing
                            Else
                                If tempdata.Type = "MagVector" Then
                                    DrawVector(tempdata.Points, GraphicsScreen)
                                Else
                                    GraphicsScreen.DrawLines(pn, p)
                                End If

                            End If
                    End Select
                Case PolygonFill.Points
                    ' Points: only the first point is drawn, whatever the count.
                    Dim point1 As PointF = pointsS(0)
                    Dim radus As Single = mPen.Width + 1
                    GraphicsScreen.FillEllipse(New SolidBrush(objcol), point1.X - radus / ZoomFactor, point1.Y - radus / ZoomFactor, (2 * radus) / ZoomFactor, (2 * radus) / ZoomFactor)
                    point1 = Nothing
            End Select
            p = Nothing
            Pcolor = Nothing
        End If
        pointsS = Nothing
        b = Nothing
        pointsx = Nothing
        pointsScolor = Nothing
        pn = Nothing
        plot = Nothing
    End Sub
    ''' <summary>
    ''' Draws an arrow from point 0 to point 1 in black, with the head at point 1. The head is built
    ''' in model coordinates: two arms at angleRAD ± 20 degrees, each 30% of the shaft length (a
    ''' shaft of 10 units gives 3-unit arms), and each segment is then mapped to pixels.
    ''' </summary>
    Private Sub DrawVector(ByVal points As ArrayList, ByRef GraphicsScreen As Graphics)
        Dim pn As Pen = New Pen(mPen.Color, mPen.Width / ZoomFactor)
        pn.Color = Color.Black
        pn.Width = mPen.Width / ZoomFactor
        Dim CornerX As Double = CType(points(1), CBPoint).X
        Dim RCornerX As Single
        Dim CornerY As Double = CType(points(1), CBPoint).Y

        Dim RCornerY As Single
        Dim BeginY As Double = CType(points(0), CBPoint).Y
        Dim RBeginY As Single
        Dim BeginX As Double = CType(points(0), CBPoint).X
        Dim RBeginX As Single
        Dim angleRAD As Double = MathNew.angleRAD(CornerX, CornerY, BeginX, BeginY)
        Dim anglePointer As Double = 20 / 180 * Math.PI
        Dim lengthPointer As Double = 0.3 * Math.Pow(Math.Pow((CornerX - BeginX), 2) + Math.Pow((CornerY - BeginY), 2), 0.5)

        Dim PointerEndX As Double = CornerX + lengthPointer * MathNew.Cos(angleRAD + anglePointer)
        Dim PointerEndY As Double = CornerY + lengthPointer * MathNew.Sin(angleRAD + anglePointer)
        Dim PointerBeginX As Double = CornerX + lengthPointer * MathNew.Cos(angleRAD - anglePointer)
        Dim PointerBeginY As Double = CornerY + lengthPointer * MathNew.Sin(angleRAD - anglePointer)
        RBeginX = BeginX * mRatioX + mOffsetX
        RBeginY = BeginY * mRatioY + mOffsetY
        RCornerX = CornerX * mRatioX + mOffsetX
        RCornerY = CornerY * mRatioY + mOffsetY
        GraphicsScreen.DrawLine(pn, RBeginX, RBeginY, RCornerX, RCornerY)

        RBeginX = PointerEndX * mRatioX + mOffsetX
        RBeginY = PointerEndY * mRatioY + mOffsetY
        RCornerX = CornerX * mRatioX + mOffsetX
        RCornerY = CornerY * mRatioY + mOffsetY
        GraphicsScreen.DrawLine(pn, RBeginX, RBeginY, RCornerX, RCornerY)

        RBeginX = PointerBeginX * mRatioX + mOffsetX
        RBeginY = PointerBeginY * mRatioY + mOffsetY
        RCornerX = CornerX * mRatioX + mOffsetX
        RCornerY = CornerY * mRatioY + mOffsetY
        GraphicsScreen.DrawLine(pn, RBeginX, RBeginY, RCornerX, RCornerY)
        pn = Nothing
    End Sub
    ''' <summary>
    ''' Draws a red cross of ±10 units at the model origin and two labelled arrows of fixed length
    ''' near the bottom-left corner. All of it goes through the zoom and pan transform, so the
    ''' corner arrows move with the view too.
    ''' </summary>
    Private Sub DrawAxis(ByRef g As Graphics)
        If mDrawingObject Is Nothing Then Exit Sub
        Dim mfont As Font
        Dim c As Color = Color.Red
        Dim pn As Pen
        mfont = New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Point)
        pn = New Pen(c, (mPen.Width + 2) / ZoomFactor)

        Dim ArrowLength As Single = 40.0
        Dim mtext As String
        Dim TextHeight As Single
        ' Since 0 * ratio + offset is the offset, the cross sits at the pixel position of model
        ' point (0, 0).
        g.DrawLine(pn, CSng(mOffsetX - 10), CSng(0 * mRatioY + mOffsetY), CSng(mOffsetX + 10), CSng(0 * mRatioY + mOffsetY))
        g.DrawLine(pn, CSng(0 * mRatioX + mOffsetX), CSng(mOffsetY - 10), CSng(0 * mRatioX + mOffsetX), CSng(mOffsetY + 10))
        mtext = "x"
        TextHeight = g.MeasureString(mtext, mfont).Height

        pn.EndCap = Drawing2D.LineCap.ArrowAnchor
        ' The arrow is raised by the text height plus 5 above the bottom margin, leaving room for
        ' the "x" label, which is drawn downward from the arrow's height.
        g.DrawLine(pn, CSng(mMargin), CSng(Me.Height - mMargin - TextHeight - 5), CSng(mMargin + ArrowLength), CSng(Me.Height - mMargin - TextHeight - 5))
        ' The label is centred horizontally on the arrow tip.
        g.DrawString(mtext, mfont, New SolidBrush(c), CSng(mMargin + ArrowLength - g.MeasureString(mtext, mfont).Width / 2), CSng(Me.Height - mMargin - TextHeight - 5))

        ' The y arrow starts at the same corner and points up; its label is centred vertically on
        ' the tip.
        g.DrawLine(pn, CSng(mMargin), CSng(Me.Height - mMargin - TextHeight - 5), CSng(mMargin), CSng(Me.Height - mMargin - TextHeight - 5 - ArrowLength))
        g.DrawString("y", mfont, New SolidBrush(c), CSng(mMargin), CSng(Me.Height - mMargin - TextHeight - 5 - ArrowLength - g.MeasureString("y", mfont).Height / 2))
        pn.Dispose()
        mfont.Dispose()
    End Sub

    ''' <summary>
    ''' Splits the info text at CRLF, trims each piece, drops blank pieces and draws the remaining
    ''' lines one under another at x = 3.
    ''' </summary>
    Private Sub DrawText(ByVal InfoText As String, ByRef g As Graphics)
        Dim Textbuffer As String
        Dim TextList As New List(Of String)
        Dim InfoTextLeft As String = InfoText
        Dim n As Integer

        Do While InfoTextLeft <> ""
            Dim ind As Integer = InfoTextLeft.IndexOf(ControlChars.CrLf)
            ' A CRLF at index 0 falls to the Else branch, which keeps the whole remainder as one
            ' trimmed entry.
            If ind > 0 Then
                Dim text1 As String = InfoTextLeft.Substring(0, ind)
                ' Example: "ab" + CRLF + "cd" gives ind = 2, text1 "ab", and text2 taken from
                ' index 4 with length 2, "cd".
                Dim text2 As String = InfoTextLeft.Substring(ind + ControlChars.CrLf.Length, InfoTextLeft.Length - (ind + ControlChars.CrLf.Length))
                If text1.Trim <> "" Then
                    TextList.Add(text1.Trim)
                End If
                InfoTextLeft = text2
            Else
                If InfoTextLeft.Trim() <> "" Then
                    TextList.Add(InfoTextLeft.Trim())
                End If
                InfoTextLeft = ""
            End If
        Loop
        Dim mfont As Font = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point)
        Textbuffer = ""
        If ShowInfo AndAlso TextList.Count > 0 Then
            Dim Links, uh As Single
            uh = -10
            Links = 3
            For n = 0 To TextList.Count - 1
                ' Each line advances y by half its measured height plus 6 before it is drawn; with
                ' a height of 16 the first line lands at -10 + 14 = 4.
                uh = uh + (g.MeasureString(TextList.Item(n), mfont).Height / 2 + 6)
                g.DrawString(TextList.Item(n), mfont, Brushes.Black, Links, uh)
            Next n
        End If
        mfont.Dispose()
    End Sub
    ''' <summary>
    ''' Draws a vertical colour bar at the right edge: 10 gradient bands and 11 value labels
    ''' spanning the model's LegendMin to LegendMax for the plot's ValueIndex. Only a ValueIndex
    ''' above 0 shows a legend.
    ''' </summary>
    Private Sub DrawLegend(ByVal plotIndex As Integer, ByRef g As Graphics)
        Dim mfont As Font
        Dim countLegend As Integer = 10
        ' VB arrays take an upper bound, so these hold countLegend + 1 = 11 values.
        Dim values(countLegend) As Double
        Dim SValues(countLegend) As String
        Dim Tmaxbuffer As Double = 3
        Dim Tminbuffer As Double = 0
        Dim ValueText As String
        mfont = New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Point)
        Dim ShowLegend As Boolean = False
        Dim plot As IBPlot = DirectCast(mDrawingObject.DrawObjects(plotIndex), IBPlot)
        ValueText = ""
        'Read the data, to develop
        If mDrawingObject IsNot Nothing Then
            If plot.ValueIndex > 0 Then
                ShowLegend = True
                Tmaxbuffer = mDrawingObject.LegendMax(plot.ValueIndex)
                Tminbuffer = mDrawingObject.LegendMin(plot.ValueIndex)
            End If
            ' Picks the title for the quantity shown; an unmatched ValueIndex leaves it empty.
            Select Case plot.ValueIndex
                Case LegendTypes.FluxLines
                    ValueText = "V-Potential [Vs/m]"
                Case LegendTypes.Bfield
                    ValueText = "|B| [T]"
                Case LegendTypes.H
                    ValueText = "-H [kA/m]"
                Case LegendTypes.P
                    ValueText = "Pden [W/kg]"
                Case LegendTypes.Permeability
                    ValueText = CConstants.MicroString & "r"
                Case LegendTypes.I_Souren
                    ValueText = "i_den [A/mm^2]"
                Case LegendTypes.Br
                    ValueText = "Mr [mT]"
                Case LegendTypes.J
                    ValueText = "|J| [T]"
            End Select
        End If

        If ShowLegend Then
            Dim HighColor, LowColor As Color
            Dim LegendValue As Double
            Dim mfont2 As Font = New Font(mfont.FontFamily, mfont.Size + 2, FontStyle.Regular, GraphicsUnit.Point)
            Dim TextHeight As Single = (g.MeasureString(ValueText, mfont2)).Height
            Dim TextWidth As Single = (g.MeasureString(ValueText, mfont2)).Width
            'Placing the Legend
            values(0) = Tminbuffer
            ' The ends are set directly and the inner values stepped from the minimum. Example:
            ' min 0, max 2 gives a step of 0.2 and values 0, 0.2, ..., 2.
            values(countLegend) = Tmaxbuffer
            LegendValue = (Tmaxbuffer - Tminbuffer) / (countLegend)
            Dim i As Integer
            For i = 1 To countLegend - 1
                values(i) = values(i - 1) + LegendValue
            Next i
            Dim heightsum, width, x1, x2, ytemp, maxwidth As Single
            Dim maxheight As Single = -10
            maxwidth = -10
            For i = 0 To countLegend
                ' If either bound exceeds 0.1 in magnitude, labels use two decimals; otherwise
                ' scientific format, so small ranges such as 0.001 are not all shown as 0.00.
                If Math.Abs(Tmaxbuffer) > 0.1 Or Math.Abs(Tminbuffer) > 0.1 Then
                    SValues(i) = Format(Math.Round(values(i), 2), "###0.00")
                Else
                    SValues(i) = Format(values(i), "Scientific")
                End If
                If g.MeasureString(SValues(i), mfont).Width > maxwidth Then
                    maxwidth = g.MeasureString(SValues(i), mfont).Width
                End If
                If g.MeasureString(SValues(i), mfont).Height > maxheight Then
                    maxheight = g.MeasureString(SValues(i), mfont).Height
                End If
            Next i
            ' Total label height plus 5-pixel gaps; ytemp starts at the centre of the bottom
            ' label, so the bar is centred vertically and built upward.
            heightsum = (countLegend + 1) * maxheight + countLegend * 5
            ytemp = Me.Height / 2 + heightsum / 2 - maxheight / 2

            width = 30
            ' x1 is the width reserved from the right edge: margin, widest label, gap and bar, but
            ' at least the title width plus 10. The bar's left edge is x2.
            x1 = 10 + maxwidth + 5 + width
            If x1 < TextWidth + 10 Then
                x1 = TextWidth + 10
            End If
            x2 = Me.Width - x1
            ' heightsum is reused here as the height of one band.
            heightsum = maxheight + 5
            Select Case plot.ShadeOptions
                Case Shading.Smooth
                Case Shading.Flat
            End Select
            ' Band i spans values(i-1) at its bottom edge to values(i) at its top edge. The
            ' vertical gradient puts its first colour at the top, so the colours follow the values
            ' up the bar. Each band's lower value is labelled, centred on its bottom edge.
            For i = 1 To countLegend
                HighColor = MainFEMAnalyser.Model.ThermalColors(values(i - 1), plot.ValueIndex)
                LowColor = MainFEMAnalyser.Model.ThermalColors(values(i), plot.ValueIndex)
                Dim rect As New RectangleF(x2, ytemp - heightsum, width, heightsum)
                Dim tankBrush As New Drawing2D.LinearGradientBrush(rect, LowColor, HighColor, Drawing2D.LinearGradientMode.Vertical)
                g.FillRectangle(tankBrush, rect)
                g.DrawString(SValues(i - 1), mfont, New SolidBrush(Color.Black), CSng(x2 + width + 5), CSng(ytemp - (g.MeasureString(SValues(i - 1), mfont).Height / 2)))
                ytemp = ytemp - heightsum
                rect = Nothing
                tankBrush = Nothing
            Next i
            ' After the loop i is countLegend + 1, so SValues(i - 1) is the top value, labelled at
            ' the bar's top edge.
            ytemp = ytemp - (g.MeasureString(SValues(i - 1), mfont).Height / 2)
            g.DrawString(SValues(i - 1), mfont, New SolidBrush(Color.Black), CSng(x2 + width + 5), CSng(ytemp))


            ' The title goes above the top label, aligned with the bar's left edge.
            ytemp = ytemp - 5 - TextHeight
            g.DrawString(ValueText, mfont2, New SolidBrush(Color.Black), CSng(x2), ytemp)

            LowColor = Nothing
            HighColor = Nothing
        End If
    End Sub
#End Region
#Region "Overridden Methods"
    ''' <summary>
    ''' Rebuilds the bitmap only when it is Nothing, then copies it to the screen. Translate
    ''' followed by Scale with the default prepend order scales points first and translates second,
    ''' giving screen = pixel * zoom - pan, the same formula as ScreenCoord.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = Nothing
        Dim mymatrix As New System.Drawing.Drawing2D.Matrix
        'If the Forms MDIChild is set to be invisible all controls on the form will
        'be set inVisible but the OnSizeChanged event will not be called when it gets
        'maximized
        If mbackbuffer Is Nothing Then
            ' Sized to the control at creation time; OnSizeChanged discards it so the next paint
            ' builds one with the new size.
            mbackbuffer = New Bitmap(Me.Width, Me.Height)
            If mRatioX = 0 AndAlso mRatioY = 0 AndAlso mOffsetX = 0 AndAlso mOffsetY = 0 Then
            End If
            g = Graphics.FromImage(mbackbuffer)
            mymatrix.Translate(mTransX * -1, mTransY * -1)
            mymatrix.Scale(mZoomFactor, mZoomFactor)
            g.Transform = mymatrix
            g.Clear(Color.White)
            Me.DrawGraphics(g)
            g.Dispose()

        End If
        e.Graphics.DrawImage(mbackbuffer, 0, 0)
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' Also called with Nothing from RefreshControl. It drops the bitmap, recomputes the mapping
    ''' for the new size, and invalidates.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        If mbackbuffer IsNot Nothing Then
            mbackbuffer.Dispose()
            mbackbuffer = Nothing
        End If
        'scaling to model data
        Scaling(Me.Width, Me.Height)
        MyBase.OnSizeChanged(e)
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Fits a square around the model centre, with Diameter added on each side, into the panel
    ''' while keeping the aspect ratio. 160 pixels on the right are left for the legend, plus a
    ''' 10-pixel buffer. Without a model the extents default to ±1000.
    ''' </summary>
    Private Sub Scaling(ByVal PanelWidth As Single, ByVal PanelHeight As Single)

        Dim TopX As Double = 1000
        Dim RealWidth, RealHeight As Double
        Dim TopY As Double = 1000
        Dim BottomX As Double = -1000
        Dim BottomY As Double = -1000
        Dim Ratio As Double
        If mDrawingObject IsNot Nothing Then
            Dim radius As Single
            Dim centerX, centerY As Single
            radius = mDrawingObject.Diameter
            centerX = mDrawingObject.Center.X
            centerY = mDrawingObject.Center.Y
            TopX = mDrawingObject.Center.X + radius
            BottomX = mDrawingObject.Center.X - radius
            TopY = mDrawingObject.Center.Y + radius
            BottomY = mDrawingObject.Center.Y - radius
        End If

        Dim buff As Double = 10
        PanelWidth = PanelWidth - 160 - buff
        PanelHeight = PanelHeight - buff

        RealWidth = CInt(PanelWidth)
        RealHeight = CInt(PanelHeight)

        'Ratio calculation
        Dim ratioX As Double = PanelWidth / Math.Abs(TopX - BottomX)
        Dim ratioY As Double = PanelHeight / Math.Abs(TopY - BottomY)
        ' The smaller ratio is used for both axes, so the model fits in both directions.
        If ratioX >= ratioY Then
            Ratio = ratioY
        Else
            Ratio = ratioX
        End If
        mRatioX = CSng(Ratio)
        mRatioY = CSng(-1 * Ratio)
        'Origin real: 
        mOffsetX = CSng(((0 + PanelWidth) - (TopX - BottomX) * mRatioX) / 2 - (mRatioX * BottomX))
        mOffsetY = CSng(((0 + PanelHeight + buff) + (TopY - BottomY) * mRatioY) / 2 - (mRatioY * TopY))
    End Sub
    ''' <summary>
    ''' Inverse of ScreenCoord: removes pan and zoom, then the ratio and offset. A zoom below 2 is
    ''' written back to the field as 1.
    ''' </summary>
    Private Function RealCoord(ByVal ScreenX As Single, ByVal ScreenY As Single) As CPoint

        Dim rx, ry As Single
        If mZoomFactor < 2 Then mZoomFactor = 1
        Dim xx As Single = CType((ScreenX / mZoomFactor + mTransX / mZoomFactor), Single)
        Dim yy As Single = CType((ScreenY / mZoomFactor + mTransY / mZoomFactor), Single)

        rx = CSng((xx - mOffsetX) / mRatioX)
        ry = CSng((yy - mOffsetY) / mRatioY)

        Return New CPoint(rx, ry)
    End Function
    ''' <summary>
    ''' Maps model coordinates to final screen pixels. With the mapping above, zoom 2 and pan (100,
    ''' 50), model (10, 10) becomes (300, 205), then (500, 360).
    ''' </summary>
    Private Function ScreenCoord(ByVal RealX As Single, ByVal RealY As Single) As CPoint

        Dim ix, iy As Single
        If mZoomFactor < 2 Then mZoomFactor = 1
        Dim xx As Single = RealX * mRatioX + mOffsetX
        Dim yy As Single = RealY * mRatioY + mOffsetY

        ix = CSng(xx * mZoomFactor - mTransX)
        iy = CSng(yy * mZoomFactor - mTransY)
        Return New CPoint(ix, iy)
    End Function

    ''' <summary>
    ''' Acts only after a click has armed zooming. Each 120-unit notch changes the zoom by one
    ''' integer step, and the pan is recomputed so the model point under the cursor stays in place.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        If mstartZooming Then
            mZoomFactorOld = mZoomFactor
            mZoomFactor = CInt(mZoomFactor + e.Delta / 120)
            If mZoomFactor <= 1 Then
                mZoomFactor = 1
            End If
            ' Assigned through the property, which also clears the pan when the zoom is 1 or less.
            ZoomFactor = mZoomFactor
            ' Example: zoom 1 to 2 at e.X = 100 with pan 0 gives (100 - 50 + 0) * 2 = 100, and
            ' (100 + 100) / 2 = 100 keeps the same unzoomed pixel under the cursor.
            TransX = CSng((((e.X / mZoomFactorOld) - (e.X / mZoomFactor)) + (mTransX / mZoomFactorOld)) * mZoomFactor)
            TransY = CSng((((e.Y / mZoomFactorOld) - (e.Y / mZoomFactor)) + (mTransY / mZoomFactorOld)) * mZoomFactor)
            If mZoomFactor = 1 Then
                TransX = 0
                TransY = 0
            End If
            ' Re-reports the cursor's model position under the new zoom and pan.
            OnMouseMove(e)
            MyBase.OnMouseWheel(e)
            If Not mbackbuffer Is Nothing Then
                mbackbuffer.Dispose()
                mbackbuffer = Nothing
            End If
            Me.Invalidate()
        End If
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        ' Leaving disarms wheel zoom and ends any drag.
        mstartZooming = False
        mPan = False
        MyBase.OnMouseLeave(e)
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The left button starts a drag that OnMouseMove turns into a shift of the view.
        If e.Button = MouseButtons.Left Then
            mPanstart = New PointF(e.X, e.Y)
            ' The pan at drag start is stored so OnMouseMove can apply the total drag distance,
            ' not per-move increments.
            mPanTrans = New PointF(mTransX, mTransY)
            mPan = True
            Me.Cursor = Cursors.SizeAll
        End If
        MyBase.OnMouseDown(e)
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        mPan = False
        Me.Cursor = Cursors.Default
        MyBase.OnMouseUp(e)
    End Sub
    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        ' Taking focus lets the wheel and the +/- keys reach this control while the mouse is over
        ' it.
        Me.Focus()
        MyBase.OnMouseEnter(e)
    End Sub
    Protected Overrides Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A click is what arms wheel zoom.
        mstartZooming = True
        MyBase.OnMouseClick(e)
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        If mPan Then
            If mbackbuffer IsNot Nothing Then mbackbuffer.Dispose()
            mbackbuffer = Nothing
            ' Dragging 20 pixels to the right lowers the pan by 20, which moves the content 20
            ' pixels right.
            mTransX = mPanTrans.X + mPanstart.X - e.X
            mTransY = mPanTrans.Y + mPanstart.Y - e.Y
            Me.Invalidate()
        End If
        ' The same inverse mapping as RealCoord, computed inline and without clamping the zoom
        ' field.
        Dim xx As Single = CType((e.X / mZoomFactor + mTransX / mZoomFactor), Single)
        Dim yy As Single = CType((e.Y / mZoomFactor + mTransY / mZoomFactor), Single)
        MouseRealPosX = CSng((xx - mOffsetX) / mRatioX)
        MouseRealPosy = CSng((yy - mOffsetY) / mRatioY)
        RaiseEvent MousePositionChanged(MouseRealPosX, MouseRealPosy)
        MyBase.OnMouseMove(e)


    End Sub
#End Region
#Region "Properties"
    Public Property ShowAxis() As Boolean
        Get
            Return mShowAxis
        End Get
        Set(ByVal Value As Boolean)
            mShowAxis = Value
            ' Changing the axis flag discards the bitmap so the next paint redraws with or without
            ' the axis.
            If mbackbuffer IsNot Nothing Then mbackbuffer.Dispose()
            mbackbuffer = Nothing
            Me.Invalidate()
        End Set
    End Property
    Public Property ZoomFactor() As Integer
        Get
            Return mZoomFactor
        End Get
        Set(ByVal Value As Integer)
            ' Values of 1 or less become 1 and reset the pan. The setter neither discards the
            ' bitmap nor invalidates; callers must do that.
            If Value <= 1 Then
                Value = 1
                mTransX = 0
                mTransY = 0
            End If
            mZoomFactor = Value
        End Set
    End Property
    Public Property ZoomFactorOld() As Integer
        Get
            Return mZoomFactorOld
        End Get
        Set(ByVal Value As Integer)
            mZoomFactorOld = Value
        End Set
    End Property
    Public Property MouseRealPosX() As Single
        Get
            Return mMouseRealPosX
        End Get
        Set(ByVal Value As Single)
            mMouseRealPosX = Value
        End Set
    End Property
    Public Property MouseRealPosy() As Single
        Get
            Return mMouseRealPosY
        End Get
        Set(ByVal Value As Single)
            mMouseRealPosY = Value
        End Set
    End Property
    Public Property TransX() As Single
        Get
            Return mTransX
        End Get
        Set(ByVal Value As Single)
            ' No redraw is triggered here; OnMouseWheel handles it after setting both offsets.
            mTransX = Value
        End Set
    End Property
    Public Property TransY() As Single
        Get
            Return mTransY
        End Get
        Set(ByVal Value As Single)
            mTransY = Value
        End Set
    End Property
#End Region

    Private Sub OurViewGDI_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Converts the last reported model position back to screen pixels, so + and - zoom about
        ' the last cursor position with a synthetic ±120 wheel notch. It works only while wheel
        ' zoom is armed.
        Dim RealmouseOld As CPoint = ScreenCoord(MouseRealPosX, MouseRealPosy)
        If e.KeyChar = "+"c Then
            OnMouseWheel(New MouseEventArgs(MouseButtons.Middle, 1, CInt(RealmouseOld.X), CInt(RealmouseOld.Y), 120))
        ElseIf e.KeyChar = "-"c Then
            OnMouseWheel(New MouseEventArgs(MouseButtons.Middle, 1, CInt(RealmouseOld.X), CInt(RealmouseOld.Y), -120))
        End If
    End Sub

    Private Sub Drawing_Lines(ByVal mGraphic As Graphics)
        Dim plin As New Pen(Color.Black, 1 / ZoomFactor)
        Dim a1, b1, c1, d1 As Single
        If mRatioX = 0 AndAlso mRatioY = 0 AndAlso mOffsetX = 0 AndAlso mOffsetY = 0 Then
        End If

        If mGraphic IsNot Nothing Then
            mGraphic.DrawLine(plin, a1, c1, b1, d1)
        End If
    End Sub

    Private Sub Drawing_Arcs(ByVal mGraphic As Graphics)
        If mRatioX = 0 AndAlso mRatioY = 0 AndAlso mOffsetX = 0 AndAlso mOffsetY = 0 Then
        End If

    End Sub

End Class
