' Splits one triangle with a scalar value at each node into colored pieces, one per band between
' consecutive contour levels, and adds them to a fill as triangles. For each level inside the
' triangle's value range, the node signs pick a case from a table. One side of the crossing line
' takes this level's color and the other side takes the next level's. Pieces are staged in shared
' scratch arrays for three-, four- and five-point shapes. The next level then replaces the last
' piece given the next level's color with the band between the previous and current crossing
' lines. A triangle with no level inside it is emitted whole in one color.
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms

    Partial Public Class Contouring
        Partial Private Class ContouringCalculator
            ''' <summary>
            ''' Calculates a contour flood from a triangular grid of triangles.
            ''' If the mesh is not triangulated the mesh must be treated as triangles based on the order of nodes hence hexahedrons with 4 nodes can produce 2 triangles.
            ''' This function is referred to as the base contour flood computation. 
            ''' </summary>
            ''' <remarks>
            ''' It utilizes the case table caseTabFlood.
            ''' </remarks>
            ''' <param name="fill">
            ''' The <c>ContourFilld</c> object wherein the computed fill triangles will be stored.
            ''' </param>
            ''' <param name="settings">
            ''' An instance of <c>SYMENIABaseClass.SYMENIAContourSettings</c> containing the contour settings. 
            ''' </param>
            ''' <param name="contourValue">
            ''' An array of Doubles that defines the values of each contour.
            ''' </param>
            ''' <param name="regionNumber">
            ''' The region number assigned to every fill triangle produced.
            ''' </param>
            ''' <param name="pointXY">
            ''' A two-dimensional array of Doubles that represents the XY coordinates for each node in the triangle. The indices for the first dimension start at zero.
            ''' </param>
            ''' <param name="pointValues">
            ''' A one-dimensional array of Doubles that represents the value at each corresponding XY node in the triangle. The indices start at zero.
            ''' </param>
            Public Shared Sub CalculateContourFlood2D_Triangle(
                ByVal fill As ContourFilld,
                ByVal settings As SYMENIABaseClass.SYMENIAContourSettings,
                ByVal contourValue() As Double,
                regionNumber As Integer, regionColor() As Byte,
                ByVal pointXY As Double(,),
                ByVal pointValues() As Double)

                ' v(ip) becomes node ip's value minus the current level, so its sign tells which
                ' side of the level the node lies on and its size drives the edge interpolation.
                Dim v(2) As Double
                Dim avg As Double, max As Double, min As Double
                ' ik, iy and ic hold the sign classes (-1, 0, +1) of nodes 0, 1 and 2 against the
                ' current level; ip only indexes nodes in the subtraction loop.
                Dim ik As Integer, iy As Integer, ip As Integer, ic As Integer

                ' avg is used only to test the FOS threshold and to color a triangle that is
                ' emitted whole, either because no level crosses it or because it lies outside all
                ' levels.
                avg = (pointValues(0) + pointValues(1) + pointValues(2)) / 3.0
                ' If any node value is NaN, Math.Max and Math.Min return NaN and every comparison
                ' in the range checks is False. Such a triangle then adds nothing to the fill.
                max = System.Math.Max(pointValues(0), pointValues(1))
                max = System.Math.Max(max, pointValues(2))
                min = System.Math.Min(pointValues(0), pointValues(1))
                min = System.Math.Min(min, pointValues(2))

                ' Contains number of valid trigons per level and maximum of 3 times for a triangle.
                Dim x1#, y1#, x2#, y2#, px1#, py1#, px2#, py2#, dv#
                ' These counters are local and start at zero on every call, while
                ' _levelTrianglesD, _levelQuadsD and _levelPolysD are shared arrays. Rows left by
                ' earlier calls are simply overwritten, and only rows below the counters are
                ' emitted at the end. x1..y2 hold the current crossing points, px1..py2 the
                ' crossing carried over from the previous level, and dv the interpolation divisor.
                Dim countLevelTriangles As Integer = 0
                Dim countLevelQuads As Integer = 0
                Dim countLevelPolys As Integer = 0
                ' we introduce a point IDs to determine if the points are connected to each other
                Dim startPointOfLow As Integer, endPointOftheLow As Integer

                ' The level loop runs only when the node range overlaps the level range and max is
                ' below 1.0E+35. These checks treat contourValue(0) as the lowest level and the
                ' last entry as the highest, so at least one level must be present. Example:
                ' levels 0, 10, 20 and node values 12, 14, 16 give max 16 ≥ 0 and min 12 ≤ 20. The
                ' loop runs, but no level lies in [12, 16].
                If max >= contourValue(0) AndAlso
                    min <= contourValue(contourValue.Length - 1) AndAlso
                    max < Double.MaxValue AndAlso
                    max < 1.0E+35 Then

                    ' Set as soon as any level falls within [min, max]. If it stays False, the
                    ' triangle is emitted whole after the loop in a single color.
                    Dim mIsLimit As Boolean = False
                    ' Both out-of-range flags come from the color map and are evaluated once per
                    ' triangle. They are used only to replace the color level of the first band
                    ' with min and of the last band with max.
                    Dim mIsOut As Boolean = settings.GetColorMap.ContourOutOfRange(min)

                    Dim mIsOverThreshold As Boolean = settings.GetColorMap.ContourOutOfRange(max)
                    ' Levels are processed first to last, and each handler reads the counters, the
                    ' carried crossing px1..py2 and the tag pair left by the previous level.
                    ' Reordering or skipping levels changes which staged piece is replaced.
                    For ii As Integer = 0 To contourValue.Length - 1
                        Dim contour As Double = contourValue(ii)
                        ' For levels 0, 10, 20 the value used for the far side is 10 at level 0,
                        ' 20 at level 10, and the triangle's own max at level 20.
                        Dim contourHigh As Double = max
                        ' the upper bound of the band is the next contour level
                        If ii < contourValue.Length - 1 Then
                            contourHigh = contourValue(ii + 1)
                        End If

                        If ii < contourValue.Length - 1 AndAlso settings.UseColorBands Then
                        End If

                        ' Both ends are inclusive, so a level exactly equal to a node value still
                        ' counts. With min 5, max 15 and levels 0, 10, 20, only level 10 passes.
                        If (min <= contour) And (contour <= max) Then
                            mIsLimit = True
                            ' substract contour values constant 
                            ' this avoids equality of triangle nodes and contour values
                            For ip = 0 To 2
                                v(ip) = pointValues(ip) - contour
                            Next ip

                            ' Classes are reset per level, so a node lying exactly on the level
                            ' keeps class 0 rather than inheriting the previous level's sign.
                            ik = 0
                            iy = 0
                            ic = 0
                            If v(0) > 0.0 Then
                                ik = 1
                            Else
                                If v(0) < 0.0 Then
                                    ik = -1
                                End If
                            End If
                            If v(1) > 0.0 Then
                                iy = 1
                            Else
                                If v(1) < 0.0 Then
                                    iy = -1
                                End If
                            End If
                            If v(2) > 0.0 Then
                                ic = 1
                            Else
                                If v(2) < 0.0 Then
                                    ic = -1
                                End If
                            End If

                            ' These adjustments run after v has been computed. They change only
                            ' the level value handed to the coloring, not where the crossing lies.
                            If (mIsOut AndAlso (ii = 0)) Then
                                contour = min
                            End If
                            ' On the last level contourHigh already starts as max, so this
                            ' assignment leaves the value the same.
                            If (mIsOverThreshold AndAlso (ii = contourValue.Length - 1)) Then
                                contourHigh = max
                            End If

                            ' The classes -1, 0, +1 become table indices 0, 1, 2. Values 3, 10, 12
                            ' at level 10 give v = -7, 0, 2 and look up entry (0, 1, 2). Only
                            ' cases 1 to 20 and 22 have handlers; any other entry skips the level.
                            Select Case Contouring.caseTabFlood()(ik + 1, iy + 1, ic + 1)
                                ' Stages the whole triangle with this level's color, but only
                                ' while no triangle has been staged yet. Unlike cases 3, 5 and 7,
                                ' staged quads and pentagons are not checked here.
                                Case 1
                                    If countLevelTriangles = 0 Then
                                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(1, 0)
                                        _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(1, 1)
                                        _levelTrianglesD(countLevelTriangles, 2, 0) = pointXY(2, 0)
                                        _levelTrianglesD(countLevelTriangles, 2, 1) = pointXY(2, 1)
                                        ' AddContourFloodColor colors staged entry
                                        ' countLevelTriangles for the level passed last. The 3 is
                                        ' the row after the three vertices, which is where the
                                        ' emit loop at the end reads the color from.
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                        countLevelTriangles += 1
                                    End If
                                ' Appends the whole triangle with the next level's color without
                                ' any guard, so each such level adds one more full triangle.
                                Case 2
                                    ' here we can have the problem that quad contour leads to triangle for terrain
                                    _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                    _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                    _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(1, 0)
                                    _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(1, 1)
                                    _levelTrianglesD(countLevelTriangles, 2, 0) = pointXY(2, 0)
                                    _levelTrianglesD(countLevelTriangles, 2, 1) = pointXY(2, 1)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contourHigh)
                                    countLevelTriangles += 1
                                    ' Both tags become -1, a pair that none of the tag tests in
                                    ' cases 15, 16 and 17 matches.
                                    startPointOfLow = -1
                                    endPointOftheLow = -1


                                ' Whole triangle with this level's color, staged only when nothing
                                ' at all has been staged yet. Cases 5 and 7 follow the same rule.
                                Case 3
                                    If (countLevelTriangles = 0) And (countLevelQuads = 0) And (countLevelPolys = 0) Then
                                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(1, 0)
                                        _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(1, 1)
                                        _levelTrianglesD(countLevelTriangles, 2, 0) = pointXY(2, 0)
                                        _levelTrianglesD(countLevelTriangles, 2, 1) = pointXY(2, 1)
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                        countLevelTriangles += 1
                                    End If
                                ' Stages the whole triangle as a four-point shape with the next
                                ' level's color. Then edge node 0 to node 1 is recorded as the
                                ' carried crossing, so a later level can build its band starting
                                ' from that edge.
                                Case 4
                                    ' here we can have the problem that quad contour leads to triangle for terrain
                                    _levelQuadsD(countLevelQuads, 0, 0) = pointXY(0, 0)
                                    _levelQuadsD(countLevelQuads, 0, 1) = pointXY(0, 1)
                                    _levelQuadsD(countLevelQuads, 1, 0) = pointXY(1, 0)
                                    _levelQuadsD(countLevelQuads, 1, 1) = pointXY(1, 1)
                                    _levelQuadsD(countLevelQuads, 2, 0) = pointXY(2, 0)
                                    _levelQuadsD(countLevelQuads, 2, 1) = pointXY(2, 1)
                                    ' The fourth corner repeats node 2, making the quad a triangle
                                    ' in disguise. Unless a later level rewrites it, the second
                                    ' triangle of its split has zero area.
                                    _levelQuadsD(countLevelQuads, 3, 0) = pointXY(2, 0)
                                    _levelQuadsD(countLevelQuads, 3, 1) = pointXY(2, 1)
                                    AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contourHigh)
                                    countLevelQuads += 1

                                    ' The carried segment is an edge of the triangle rather than
                                    ' an interpolated line. Tags (0, 0) send cases 15, 16 and 17
                                    ' to the branch that rewrites this quad in place.
                                    px1 = pointXY(0, 0)
                                    py1 = pointXY(0, 1)
                                    px2 = pointXY(1, 0)
                                    py2 = pointXY(1, 1)
                                    startPointOfLow = 0
                                    endPointOftheLow = 0
                                ' Same guard and output as case 3: the whole triangle with this
                                ' level's color, only when nothing has been staged yet.
                                Case 5
                                    If (countLevelTriangles = 0) And (countLevelQuads = 0) And (countLevelPolys = 0) Then
                                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(1, 0)
                                        _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(1, 1)
                                        _levelTrianglesD(countLevelTriangles, 2, 0) = pointXY(2, 0)
                                        _levelTrianglesD(countLevelTriangles, 2, 1) = pointXY(2, 1)
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                        countLevelTriangles += 1
                                    End If
                                ' Like case 4, the whole triangle is staged as a quad that repeats
                                ' node 2, colored with the next level. The difference is that edge
                                ' node 1 to node 2 is recorded as the carried crossing.
                                Case 6
                                    ' here we can have the problem that quad contour leads to triangle for terrain
                                    _levelQuadsD(countLevelQuads, 0, 0) = pointXY(0, 0)
                                    _levelQuadsD(countLevelQuads, 0, 1) = pointXY(0, 1)
                                    _levelQuadsD(countLevelQuads, 1, 0) = pointXY(1, 0)
                                    _levelQuadsD(countLevelQuads, 1, 1) = pointXY(1, 1)
                                    _levelQuadsD(countLevelQuads, 2, 0) = pointXY(2, 0)
                                    _levelQuadsD(countLevelQuads, 2, 1) = pointXY(2, 1)
                                    _levelQuadsD(countLevelQuads, 3, 0) = pointXY(2, 0)
                                    _levelQuadsD(countLevelQuads, 3, 1) = pointXY(2, 1)
                                    AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contourHigh)
                                    countLevelQuads += 1
                                    ' Edge node 1 to node 2 becomes the carried segment with tags
                                    ' (0, 0).
                                    px1 = pointXY(1, 0)
                                    py1 = pointXY(1, 1)
                                    px2 = pointXY(2, 0)
                                    py2 = pointXY(2, 1)
                                    startPointOfLow = 0
                                    endPointOftheLow = 0

                                ' Whole triangle with this level's color, again only when no
                                ' triangle, quad or pentagon has been staged.
                                Case 7
                                    If ((countLevelTriangles = 0) And (countLevelQuads = 0) And (countLevelPolys = 0)) Then
                                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(1, 0)
                                        _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(1, 1)
                                        _levelTrianglesD(countLevelTriangles, 2, 0) = pointXY(2, 0)
                                        _levelTrianglesD(countLevelTriangles, 2, 1) = pointXY(2, 1)
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                        countLevelTriangles += 1
                                    End If
                                ' Same degenerate quad as cases 4 and 6 with the next level's
                                ' color. Here edge node 0 to node 2 is recorded as the carried
                                ' crossing.
                                Case 8
                                    ' here we can have the problem that quad contour leads to triangle for terrain
                                    _levelQuadsD(countLevelQuads, 0, 0) = pointXY(0, 0)
                                    _levelQuadsD(countLevelQuads, 0, 1) = pointXY(0, 1)
                                    _levelQuadsD(countLevelQuads, 1, 0) = pointXY(1, 0)
                                    _levelQuadsD(countLevelQuads, 1, 1) = pointXY(1, 1)
                                    _levelQuadsD(countLevelQuads, 2, 0) = pointXY(2, 0)
                                    _levelQuadsD(countLevelQuads, 2, 1) = pointXY(2, 1)
                                    _levelQuadsD(countLevelQuads, 3, 0) = pointXY(2, 0)
                                    _levelQuadsD(countLevelQuads, 3, 1) = pointXY(2, 1)
                                    AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contourHigh)
                                    countLevelQuads += 1
                                    ' Edge node 0 to node 2 becomes the carried segment with tags
                                    ' (0, 0).
                                    px1 = pointXY(0, 0)
                                    py1 = pointXY(0, 1)
                                    px2 = pointXY(2, 0)
                                    py2 = pointXY(2, 1)
                                    startPointOfLow = 0
                                    endPointOftheLow = 0


                                ' The crossing runs from node 0 itself to a point x2 on the edge
                                ' between nodes 1 and 2. The cut leaves two triangles: (node 0,
                                ' node 1, x2) takes this level's color and (node 0, x2, node 2)
                                ' takes the next level's.
                                Case 9
                                    x1 = pointXY(0, 0)
                                    y1 = pointXY(0, 1)
                                    ' x2 is the point where the linearly interpolated value equals
                                    ' the level: (v2·P1 − v1·P2)/(v2 − v1). For v(1) = -2, v(2) =
                                    ' 6 and nodes at x = 0 and x = 8: dv = 8 and x2 = (6·0 +
                                    ' 2·8)/8 = 2, a quarter of the way from node 1.
                                    dv = v(2) - v(1)
                                    x2 = (v(2) * pointXY(1, 0) - v(1) * pointXY(2, 0)) / dv
                                    y2 = (v(2) * pointXY(1, 1) - v(1) * pointXY(2, 1)) / dv
                                    ' With only triangles staged, the last staged triangle is
                                    ' taken as the previous level's far-side piece and replaced by
                                    ' this level's near-side piece.
                                    If (countLevelQuads = 0) And (countLevelPolys = 0) Then
                                        ' The step back is skipped when nothing is staged, so a
                                        ' first crossing writes into slot 0 instead of index -1.
                                        If (countLevelTriangles > 0) Then
                                            countLevelTriangles -= 1
                                        End If
                                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(1, 0)
                                        _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(1, 1)
                                        _levelTrianglesD(countLevelTriangles, 2, 0) = x2
                                        _levelTrianglesD(countLevelTriangles, 2, 1) = y2
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                        countLevelTriangles += 1
                                    Else
                                        ' here we can have the problem that quad contour leads to triangle for terrain
                                        countLevelQuads -= 1
                                        ' With quads or pentagons staged, the last quad is taken
                                        ' back and rewritten as the band from the carried segment
                                        ' (px1, px2) through x2 to node 0, colored with this
                                        ' level.
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = px2
                                        _levelQuadsD(countLevelQuads, 1, 1) = py2
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = pointXY(0, 0)
                                        _levelQuadsD(countLevelQuads, 3, 1) = pointXY(0, 1)
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    End If
                                    ' The far side is always appended as a new triangle with the
                                    ' next level's color. The next level that cuts this triangle
                                    ' treats it as the piece to replace.
                                    _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                    _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                    _levelTrianglesD(countLevelTriangles, 1, 0) = x2
                                    _levelTrianglesD(countLevelTriangles, 1, 1) = y2
                                    _levelTrianglesD(countLevelTriangles, 2, 0) = pointXY(2, 0)
                                    _levelTrianglesD(countLevelTriangles, 2, 1) = pointXY(2, 1)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contourHigh)
                                    countLevelTriangles += 1
                                    ' The new crossing, node 0 to x2, becomes the carried segment.
                                    ' Later bands place px1 and px2 as adjacent corners, so their
                                    ' order decides the winding of those bands.
                                    px1 = x1
                                    py1 = y1
                                    px2 = x2
                                    py2 = y2
                                    ' Tags (&HD, &H17) are what case 15 tests to add its band as a
                                    ' new quad while overwriting this far-side triangle. Cases 11
                                    ' and 15 set the same pair.
                                    startPointOfLow = &HD
                                    endPointOftheLow = &H17

                                ' Same crossing as case 9, node 0 to x2 on edge 1–2, with the
                                ' colors swapped. Here (node 0, x2, node 2) takes this level's
                                ' color and (node 0, node 1, x2) takes the next level's.
                                Case 10
                                    x1 = pointXY(0, 0)
                                    y1 = pointXY(0, 1)
                                    ' Same interpolation between nodes 1 and 2 as in case 9.
                                    dv = v(2) - v(1)
                                    x2 = (v(2) * pointXY(1, 0) - v(1) * pointXY(2, 0)) / dv
                                    y2 = (v(2) * pointXY(1, 1) - v(1) * pointXY(2, 1)) / dv

                                    ' With only triangles staged, the last one is replaced.
                                    ' Otherwise the last quad is rewritten as the band px1, node
                                    ' 0, x2, px2.
                                    If (countLevelQuads = 0) And (countLevelPolys = 0) Then
                                        If (countLevelTriangles > 0) Then
                                            countLevelTriangles -= 1
                                        End If
                                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesD(countLevelTriangles, 1, 0) = x2
                                        _levelTrianglesD(countLevelTriangles, 1, 1) = y2
                                        _levelTrianglesD(countLevelTriangles, 2, 0) = pointXY(2, 0)
                                        _levelTrianglesD(countLevelTriangles, 2, 1) = pointXY(2, 1)
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                        countLevelTriangles += 1

                                    Else
                                        ' here we can have the problem that quad contour leads to triangle for terrain
                                        countLevelQuads -= 1
                                        ' Band corners go carried start, node 0, new crossing end,
                                        ' carried end, keeping the outline in order around the
                                        ' band.
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = pointXY(0, 0)
                                        _levelQuadsD(countLevelQuads, 1, 1) = pointXY(0, 1)
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = px2
                                        _levelQuadsD(countLevelQuads, 3, 1) = py2
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    End If
                                    ' Far-side piece (node 0, node 1, x2) appended with the next
                                    ' level's color.
                                    _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                    _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                    _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(1, 0)
                                    _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(1, 1)
                                    _levelTrianglesD(countLevelTriangles, 2, 0) = x2
                                    _levelTrianglesD(countLevelTriangles, 2, 1) = y2
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contourHigh)
                                    countLevelTriangles += 1
                                    px1 = x1
                                    py1 = y1
                                    px2 = x2
                                    py2 = y2
                                    ' Tags (&HC, &H20) are what case 16 tests to add its band as a
                                    ' new quad. Cases 13 and 16 set the same pair.
                                    startPointOfLow = &HC
                                    endPointOftheLow = &H20

                                ' The crossing runs from node 1 to x2 on the edge between nodes 0
                                ' and 2. (node 0, node 1, x2) takes this level's color and (node
                                ' 1, node 2, x2) takes the next level's.
                                Case 11
                                    x1 = pointXY(1, 0)
                                    y1 = pointXY(1, 1)
                                    ' x2 is interpolated between node 0 and node 2 with the same
                                    ' formula: (v0·P2 − v2·P0)/(v0 − v2).
                                    dv = v(0) - v(2)
                                    x2 = (v(0) * pointXY(2, 0) - v(2) * pointXY(0, 0)) / dv
                                    y2 = (v(0) * pointXY(2, 1) - v(2) * pointXY(0, 1)) / dv
                                    ' With only triangles staged, the last one is replaced by the
                                    ' near side. Otherwise the last quad becomes the band px1,
                                    ' node 1, x2, px2.
                                    If (countLevelQuads = 0) And (countLevelPolys = 0) Then
                                        If (countLevelTriangles > 0) Then
                                            countLevelTriangles -= 1
                                        End If
                                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(1, 0)
                                        _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(1, 1)
                                        _levelTrianglesD(countLevelTriangles, 2, 0) = x2
                                        _levelTrianglesD(countLevelTriangles, 2, 1) = y2
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                        countLevelTriangles += 1
                                    Else
                                        ' here we can have the problem that quad contour leads to triangle for terrain
                                        countLevelQuads -= 1
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = pointXY(1, 0)
                                        _levelQuadsD(countLevelQuads, 1, 1) = pointXY(1, 1)
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = px2
                                        _levelQuadsD(countLevelQuads, 3, 1) = py2
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    End If
                                    ' Far-side triangle (node 1, node 2, x2) appended with the
                                    ' next level's color.
                                    _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(1, 0)
                                    _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(1, 1)
                                    _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(2, 0)
                                    _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(2, 1)
                                    _levelTrianglesD(countLevelTriangles, 2, 0) = x2
                                    _levelTrianglesD(countLevelTriangles, 2, 1) = y2
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contourHigh)
                                    countLevelTriangles += 1
                                    ' Unlike case 9, the carried segment starts at the
                                    ' interpolated point and ends at node 1. It keeps the same tag
                                    ' pair as case 9, so case 15 handles both alike.
                                    px1 = x2
                                    py1 = y2
                                    px2 = x1
                                    py2 = y1
                                    startPointOfLow = &HD
                                    endPointOftheLow = &H17

                                ' Same crossing as case 11, node 1 to x2 on edge 0–2, colored the
                                ' other way. (node 1, node 2, x2) takes this level's color and
                                ' (node 1, x2, node 0) takes the next level's.
                                Case 12
                                    x1 = pointXY(1, 0)
                                    y1 = pointXY(1, 1)
                                    ' Interpolation between node 0 and node 2, as in case 11.
                                    dv = v(0) - v(2)
                                    x2 = (v(0) * pointXY(2, 0) - v(2) * pointXY(0, 0)) / dv
                                    y2 = (v(0) * pointXY(2, 1) - v(2) * pointXY(0, 1)) / dv

                                    ' Either the last triangle is replaced by the near side, or
                                    ' the last quad is rewritten as the band px1, x2, node 1, px2.
                                    If ((countLevelQuads = 0) And (countLevelPolys = 0)) Then
                                        If (countLevelTriangles > 0) Then
                                            countLevelTriangles -= 1
                                        End If
                                        ' Adding a single triangle
                                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(1, 0)
                                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(1, 1)
                                        _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(2, 0)
                                        _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(2, 1)
                                        _levelTrianglesD(countLevelTriangles, 2, 0) = x2
                                        _levelTrianglesD(countLevelTriangles, 2, 1) = y2
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                        countLevelTriangles += 1
                                    Else
                                        ' here we can have the problem that quad contour leads to triangle for terrain
                                        countLevelQuads -= 1
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = x2
                                        _levelQuadsD(countLevelQuads, 1, 1) = y2
                                        _levelQuadsD(countLevelQuads, 2, 0) = pointXY(1, 0)
                                        _levelQuadsD(countLevelQuads, 2, 1) = pointXY(1, 1)
                                        _levelQuadsD(countLevelQuads, 3, 0) = px2
                                        _levelQuadsD(countLevelQuads, 3, 1) = py2
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    End If
                                    ' Far-side triangle (node 1, x2, node 0) appended with the
                                    ' next level's color.
                                    _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(1, 0)
                                    _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(1, 1)
                                    _levelTrianglesD(countLevelTriangles, 1, 0) = x2
                                    _levelTrianglesD(countLevelTriangles, 1, 1) = y2
                                    _levelTrianglesD(countLevelTriangles, 2, 0) = pointXY(0, 0)
                                    _levelTrianglesD(countLevelTriangles, 2, 1) = pointXY(0, 1)

                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contourHigh)
                                    countLevelTriangles += 1
                                    ' The carried segment runs node 1 to x2, the opposite order to
                                    ' case 11.
                                    px1 = x1
                                    py1 = y1
                                    px2 = x2
                                    py2 = y2
                                    ' Tags (&H15, &H1F) are what case 17 tests to add its band as
                                    ' a new quad. Cases 14 and 17 set the same pair.
                                    startPointOfLow = &H15
                                    endPointOftheLow = &H1F

                                ' The crossing runs from node 2 to x2 on the edge between nodes 0
                                ' and 1. (node 0, x2, node 2) takes this level's color and (node
                                ' 1, node 2, x2) takes the next level's.
                                Case 13
                                    x1 = pointXY(2, 0)
                                    y1 = pointXY(2, 1)
                                    ' x2 is interpolated between node 0 and node 1: (v1·P0 −
                                    ' v0·P1)/(v1 − v0).
                                    dv = v(1) - v(0)
                                    x2 = (v(1) * pointXY(0, 0) - v(0) * pointXY(1, 0)) / dv
                                    y2 = (v(1) * pointXY(0, 1) - v(0) * pointXY(1, 1)) / dv
                                    ' Either the last triangle is replaced by the near side, or
                                    ' the last quad becomes the band px1, x2, node 2, px2.
                                    If (countLevelQuads = 0) And (countLevelPolys = 0) Then
                                        If (countLevelTriangles > 0) Then
                                            countLevelTriangles -= 1
                                        End If
                                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesD(countLevelTriangles, 1, 0) = x2
                                        _levelTrianglesD(countLevelTriangles, 1, 1) = y2
                                        _levelTrianglesD(countLevelTriangles, 2, 0) = pointXY(2, 0)
                                        _levelTrianglesD(countLevelTriangles, 2, 1) = pointXY(2, 1)
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                        countLevelTriangles += 1
                                    Else
                                        ' here we can have the problem that quad contour leads to triangle for terrain
                                        countLevelQuads -= 1
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1

                                        _levelQuadsD(countLevelQuads, 1, 0) = x2
                                        _levelQuadsD(countLevelQuads, 1, 1) = y2
                                        _levelQuadsD(countLevelQuads, 2, 0) = pointXY(2, 0)
                                        _levelQuadsD(countLevelQuads, 2, 1) = pointXY(2, 1)
                                        _levelQuadsD(countLevelQuads, 3, 0) = px2
                                        _levelQuadsD(countLevelQuads, 3, 1) = py2
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    End If
                                    ' Far-side triangle (node 1, node 2, x2) appended with the
                                    ' next level's color.
                                    _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(1, 0)
                                    _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(1, 1)
                                    _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(2, 0)
                                    _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(2, 1)
                                    _levelTrianglesD(countLevelTriangles, 2, 0) = x2
                                    _levelTrianglesD(countLevelTriangles, 2, 1) = y2
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contourHigh)
                                    countLevelTriangles += 1
                                    ' The carried segment runs x2 to node 2, with tags (&HC, &H20)
                                    ' as in case 10.
                                    px1 = x2
                                    py1 = y2
                                    px2 = x1
                                    py2 = y1
                                    startPointOfLow = &HC
                                    endPointOftheLow = &H20

                                ' Same crossing as case 13 with the colors swapped. (node 1, node
                                ' 2, x2) takes this level's color and (node 2, node 0, x2) takes
                                ' the next level's.
                                Case 14
                                    x1 = pointXY(2, 0)
                                    y1 = pointXY(2, 1)
                                    dv = v(1) - v(0)
                                    x2 = (v(1) * pointXY(0, 0) - v(0) * pointXY(1, 0)) / dv
                                    y2 = (v(1) * pointXY(0, 1) - v(0) * pointXY(1, 1)) / dv

                                    ' Either the last triangle is replaced, or the last quad
                                    ' becomes the band px1, px2, node 2, x2.
                                    If ((countLevelQuads = 0) And (countLevelPolys = 0)) Then
                                        If (countLevelTriangles > 0) Then
                                            countLevelTriangles -= 1
                                        End If
                                        ' one triangle
                                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(1, 0)
                                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(1, 1)
                                        _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(2, 0)
                                        _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(2, 1)
                                        _levelTrianglesD(countLevelTriangles, 2, 0) = x2
                                        _levelTrianglesD(countLevelTriangles, 2, 1) = y2
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                        countLevelTriangles += 1
                                    Else
                                        ' here we can have the problem that quad contour leads to triangle for terrain
                                        countLevelQuads -= 1
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = px2
                                        _levelQuadsD(countLevelQuads, 1, 1) = py2
                                        _levelQuadsD(countLevelQuads, 2, 0) = pointXY(2, 0)
                                        _levelQuadsD(countLevelQuads, 2, 1) = pointXY(2, 1)
                                        _levelQuadsD(countLevelQuads, 3, 0) = x2
                                        _levelQuadsD(countLevelQuads, 3, 1) = y2
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    End If
                                    ' Far-side triangle (node 2, node 0, x2) appended with the
                                    ' next level's color.
                                    _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(2, 0)
                                    _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(2, 1)
                                    _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(0, 0)
                                    _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(0, 1)

                                    _levelTrianglesD(countLevelTriangles, 2, 0) = x2
                                    _levelTrianglesD(countLevelTriangles, 2, 1) = y2
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contourHigh)
                                    countLevelTriangles += 1
                                    ' The carried segment runs x2 to node 2, with tags (&H15,
                                    ' &H1F) as in case 12.
                                    px1 = x2
                                    py1 = y2
                                    px2 = x1
                                    py2 = y1
                                    startPointOfLow = &H15
                                    endPointOftheLow = &H1F

                                ' Both crossing points are interpolated, x1 on edge 0–2 and x2 on
                                ' edge 1–2, which separates node 2 from nodes 0 and 1. The
                                ' two-node side becomes a quad with this level's color, and the
                                ' node-2 corner becomes a triangle with the next level's.
                                Case 15
                                    ' dv is recomputed for each edge before its point is
                                    ' interpolated. Reusing the first divisor for x2 would put it
                                    ' at the wrong place.
                                    dv = v(0) - v(2)
                                    x1 = (v(0) * pointXY(2, 0) - v(2) * pointXY(0, 0)) / dv
                                    y1 = (v(0) * pointXY(2, 1) - v(2) * pointXY(0, 1)) / dv
                                    dv = v(2) - v(1)
                                    x2 = (v(2) * pointXY(1, 0) - v(1) * pointXY(2, 0)) / dv
                                    y2 = (v(2) * pointXY(1, 1) - v(1) * pointXY(2, 1)) / dv
                                    ' With only triangles staged, the two-node side is staged as a
                                    ' new quad (node 0, node 1, x2, x1).
                                    If (countLevelQuads = 0) And (countLevelPolys = 0) Then
                                        ' An earlier triangle is dropped only when exactly one is
                                        ' staged. With two or more, all of them stay.
                                        If (countLevelTriangles = 1) Then
                                            countLevelTriangles -= 1
                                        End If
                                        _levelQuadsD(countLevelQuads, 0, 0) = pointXY(0, 0)
                                        _levelQuadsD(countLevelQuads, 0, 1) = pointXY(0, 1)
                                        _levelQuadsD(countLevelQuads, 1, 0) = pointXY(1, 0)
                                        _levelQuadsD(countLevelQuads, 1, 1) = pointXY(1, 1)
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = x1
                                        _levelQuadsD(countLevelQuads, 3, 1) = y1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    ElseIf ((startPointOfLow = &HD) And (endPointOftheLow = &H17)) Then
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = px2
                                        _levelQuadsD(countLevelQuads, 1, 1) = py2
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = x1
                                        _levelQuadsD(countLevelQuads, 3, 1) = y1

                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)

                                        ' Stepping back the triangle count lets the corner
                                        ' triangle appended after this branch overwrite the
                                        ' previous level's far-side triangle.
                                        If (countLevelTriangles > 0) Then
                                            countLevelTriangles -= 1
                                        End If
                                        countLevelQuads += 1
                                    ElseIf ((startPointOfLow = &HC) And (endPointOftheLow = &HD)) Then
                                        _levelPolysD(countLevelPolys, 0, 0) = px1
                                        _levelPolysD(countLevelPolys, 0, 1) = py1
                                        _levelPolysD(countLevelPolys, 1, 0) = pointXY(1, 0)
                                        _levelPolysD(countLevelPolys, 1, 1) = pointXY(1, 1)
                                        _levelPolysD(countLevelPolys, 2, 0) = x2
                                        _levelPolysD(countLevelPolys, 2, 1) = y2
                                        _levelPolysD(countLevelPolys, 3, 0) = x1
                                        _levelPolysD(countLevelPolys, 3, 1) = y1
                                        _levelPolysD(countLevelPolys, 4, 0) = px2
                                        _levelPolysD(countLevelPolys, 4, 1) = py2
                                        AddContourFloodColor(settings, regionColor, _levelPolysD, countLevelPolys, 5, contour)
                                        ' Stepping back the quad count removes case 18's far-side
                                        ' quad from the output; a later quad overwrites its row.
                                        countLevelQuads -= 1
                                        countLevelPolys += 1
                                    ElseIf ((startPointOfLow = &H15) And (endPointOftheLow = &H17)) Then
                                        _levelPolysD(countLevelPolys, 0, 0) = px1
                                        _levelPolysD(countLevelPolys, 0, 1) = py1
                                        _levelPolysD(countLevelPolys, 1, 0) = px2
                                        _levelPolysD(countLevelPolys, 1, 1) = py2
                                        _levelPolysD(countLevelPolys, 2, 0) = x2
                                        _levelPolysD(countLevelPolys, 2, 1) = y2
                                        _levelPolysD(countLevelPolys, 3, 0) = x1
                                        _levelPolysD(countLevelPolys, 3, 1) = y1
                                        _levelPolysD(countLevelPolys, 4, 0) = pointXY(0, 0)
                                        _levelPolysD(countLevelPolys, 4, 1) = pointXY(0, 1)

                                        AddContourFloodColor(settings, regionColor, _levelPolysD, countLevelPolys, 5, contour)
                                        countLevelQuads -= 1
                                        countLevelPolys += 1
                                    ElseIf ((startPointOfLow = 0) And (endPointOftheLow = 0)) Then

                                        ' Previous level was case 4, 6 or 8, which recorded an
                                        ' edge as the crossing. The degenerate quad staged there
                                        ' is rewritten in place as the band from that edge to the
                                        ' new crossing. Any other tag pair, such as the -1 pair
                                        ' from case 2, writes no band here; only the corner
                                        ' triangle is added.
                                        countLevelQuads -= 1
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = px2
                                        _levelQuadsD(countLevelQuads, 1, 1) = py2
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = x1
                                        _levelQuadsD(countLevelQuads, 3, 1) = y1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    End If
                                    ' The node-2 corner (node 2, x1, x2) is always appended as a
                                    ' triangle with the next level's color.
                                    _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(2, 0)
                                    _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(2, 1)
                                    _levelTrianglesD(countLevelTriangles, 1, 0) = x1
                                    _levelTrianglesD(countLevelTriangles, 1, 1) = y1
                                    _levelTrianglesD(countLevelTriangles, 2, 0) = x2
                                    _levelTrianglesD(countLevelTriangles, 2, 1) = y2
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contourHigh)
                                    countLevelTriangles += 1
                                    ' x1 to x2 becomes the carried segment, with the same tag pair
                                    ' as case 9 so the next level can attach to it.
                                    px1 = x1
                                    py1 = y1
                                    px2 = x2
                                    py2 = y2
                                    startPointOfLow = &HD
                                    endPointOftheLow = &H17

                                ' x1 on edge 0–1 and x2 on edge 1–2 separate node 1 from the
                                ' others. Quad (node 2, node 0, x1, x2) takes this level's color
                                ' and triangle (node 1, x2, x1) takes the next level's.
                                Case 16
                                    dv = v(1) - v(0)
                                    x1 = (v(1) * pointXY(0, 0) - v(0) * pointXY(1, 0)) / dv
                                    y1 = (v(1) * pointXY(0, 1) - v(0) * pointXY(1, 1)) / dv
                                    dv = v(2) - v(1)
                                    x2 = (v(2) * pointXY(1, 0) - v(1) * pointXY(2, 0)) / dv
                                    y2 = (v(2) * pointXY(1, 1) - v(1) * pointXY(2, 1)) / dv
                                    ' With only triangles staged, a single earlier triangle is
                                    ' dropped and the two-node side is staged as a new quad.
                                    If ((countLevelQuads = 0) And (countLevelPolys = 0)) Then
                                        If (countLevelTriangles = 1) Then
                                            countLevelTriangles -= 1
                                        End If
                                        _levelQuadsD(countLevelQuads, 0, 0) = pointXY(2, 0)
                                        _levelQuadsD(countLevelQuads, 0, 1) = pointXY(2, 1)
                                        _levelQuadsD(countLevelQuads, 1, 0) = pointXY(0, 0)
                                        _levelQuadsD(countLevelQuads, 1, 1) = pointXY(0, 1)
                                        _levelQuadsD(countLevelQuads, 2, 0) = x1
                                        _levelQuadsD(countLevelQuads, 2, 1) = y1
                                        _levelQuadsD(countLevelQuads, 3, 0) = x2
                                        _levelQuadsD(countLevelQuads, 3, 1) = y2
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    ElseIf ((startPointOfLow = &HC) And (endPointOftheLow = &H20)) Then
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = x1
                                        _levelQuadsD(countLevelQuads, 1, 1) = y1
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = px2
                                        _levelQuadsD(countLevelQuads, 3, 1) = py2
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        ' The step back makes the corner triangle appended after
                                        ' this branch overwrite the previous level's far-side
                                        ' triangle.
                                        If (countLevelTriangles > 0) Then
                                            countLevelTriangles -= 1
                                        End If
                                        countLevelQuads += 1
                                    ElseIf ((startPointOfLow = &HC) And (endPointOftheLow = &HD)) Then
                                        _levelPolysD(countLevelPolys, 0, 0) = px1
                                        _levelPolysD(countLevelPolys, 0, 1) = py1
                                        _levelPolysD(countLevelPolys, 1, 0) = x1
                                        _levelPolysD(countLevelPolys, 1, 1) = y1
                                        _levelPolysD(countLevelPolys, 2, 0) = x2
                                        _levelPolysD(countLevelPolys, 2, 1) = y2
                                        _levelPolysD(countLevelPolys, 3, 0) = pointXY(2, 0)
                                        _levelPolysD(countLevelPolys, 3, 1) = pointXY(2, 1)
                                        _levelPolysD(countLevelPolys, 4, 0) = px2
                                        _levelPolysD(countLevelPolys, 4, 1) = py2
                                        AddContourFloodColor(settings, regionColor, _levelPolysD, countLevelPolys, 5, contour)
                                        countLevelQuads -= 1
                                        countLevelPolys += 1
                                    ElseIf ((startPointOfLow = &H1F) And (endPointOftheLow = &H20)) Then
                                        _levelPolysD(countLevelPolys, 0, 0) = px1
                                        _levelPolysD(countLevelPolys, 0, 1) = py1
                                        _levelPolysD(countLevelPolys, 1, 0) = pointXY(0, 0)
                                        _levelPolysD(countLevelPolys, 1, 1) = pointXY(0, 1)
                                        _levelPolysD(countLevelPolys, 2, 0) = x1
                                        _levelPolysD(countLevelPolys, 2, 1) = y1
                                        _levelPolysD(countLevelPolys, 3, 0) = x2
                                        _levelPolysD(countLevelPolys, 3, 1) = y2
                                        _levelPolysD(countLevelPolys, 4, 0) = px2
                                        _levelPolysD(countLevelPolys, 4, 1) = py2
                                        AddContourFloodColor(settings, regionColor, _levelPolysD, countLevelPolys, 5, contour)
                                        countLevelQuads -= 1
                                        countLevelPolys += 1
                                    ElseIf ((startPointOfLow = 0) And (endPointOftheLow = 0)) Then
                                        countLevelQuads -= 1
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = x1
                                        _levelQuadsD(countLevelQuads, 1, 1) = y1
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = px2
                                        _levelQuadsD(countLevelQuads, 3, 1) = py2
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    End If
                                    ' Node 1's corner is appended with the next level's color. x1
                                    ' to x2 is carried with tags (&HC, &H20).
                                    _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(1, 0)
                                    _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(1, 1)
                                    _levelTrianglesD(countLevelTriangles, 1, 0) = x2
                                    _levelTrianglesD(countLevelTriangles, 1, 1) = y2
                                    _levelTrianglesD(countLevelTriangles, 2, 0) = x1
                                    _levelTrianglesD(countLevelTriangles, 2, 1) = y1
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contourHigh)
                                    countLevelTriangles += 1
                                    px1 = x1
                                    py1 = y1
                                    px2 = x2
                                    py2 = y2
                                    startPointOfLow = &HC
                                    endPointOftheLow = &H20

                                ' x1 on edge 0–1 and x2 on edge 0–2 separate node 0. Quad (node 1,
                                ' node 2, x2, x1) takes this level's color and triangle (node 0,
                                ' x1, x2) takes the next level's.
                                Case 17
                                    dv = v(1) - v(0)
                                    x1 = (v(1) * pointXY(0, 0) - v(0) * pointXY(1, 0)) / dv
                                    y1 = (v(1) * pointXY(0, 1) - v(0) * pointXY(1, 1)) / dv
                                    dv = v(0) - v(2)
                                    x2 = (v(0) * pointXY(2, 0) - v(2) * pointXY(0, 0)) / dv
                                    y2 = (v(0) * pointXY(2, 1) - v(2) * pointXY(0, 1)) / dv
                                    ' With only triangles staged, a single earlier triangle is
                                    ' dropped and the quad is staged new.
                                    If ((countLevelQuads = 0) And (countLevelPolys = 0)) Then
                                        If (countLevelTriangles = 1) Then
                                            countLevelTriangles -= 1
                                        End If
                                        _levelQuadsD(countLevelQuads, 0, 0) = pointXY(1, 0)
                                        _levelQuadsD(countLevelQuads, 0, 1) = pointXY(1, 1)
                                        _levelQuadsD(countLevelQuads, 1, 0) = pointXY(2, 0)
                                        _levelQuadsD(countLevelQuads, 1, 1) = pointXY(2, 1)
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = x1
                                        _levelQuadsD(countLevelQuads, 3, 1) = y1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    ElseIf ((startPointOfLow = &H15) And (endPointOftheLow = &H1F)) Then
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = px2
                                        _levelQuadsD(countLevelQuads, 1, 1) = py2
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = x1
                                        _levelQuadsD(countLevelQuads, 3, 1) = y1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)

                                        If (countLevelTriangles > 0) Then
                                            countLevelTriangles -= 1
                                        End If
                                        countLevelQuads += 1
                                    ElseIf ((startPointOfLow = &H1F) And (endPointOftheLow = &H20)) Then
                                        _levelPolysD(countLevelPolys, 0, 0) = px1
                                        _levelPolysD(countLevelPolys, 0, 1) = py1
                                        _levelPolysD(countLevelPolys, 1, 0) = x2
                                        _levelPolysD(countLevelPolys, 1, 1) = y2
                                        _levelPolysD(countLevelPolys, 2, 0) = x1
                                        _levelPolysD(countLevelPolys, 2, 1) = y1
                                        _levelPolysD(countLevelPolys, 3, 0) = pointXY(1, 0)
                                        _levelPolysD(countLevelPolys, 3, 1) = pointXY(1, 1)
                                        _levelPolysD(countLevelPolys, 4, 0) = px2
                                        _levelPolysD(countLevelPolys, 4, 1) = py2
                                        AddContourFloodColor(settings, regionColor, _levelPolysD, countLevelPolys, 5, contour)
                                        countLevelQuads -= 1
                                        countLevelPolys += 1
                                    ElseIf ((startPointOfLow = &H15) And (endPointOftheLow = &H17)) Then
                                        _levelPolysD(countLevelPolys, 0, 0) = px1
                                        _levelPolysD(countLevelPolys, 0, 1) = py1
                                        _levelPolysD(countLevelPolys, 1, 0) = px2
                                        _levelPolysD(countLevelPolys, 1, 1) = py2
                                        _levelPolysD(countLevelPolys, 2, 0) = pointXY(2, 0)
                                        _levelPolysD(countLevelPolys, 2, 1) = pointXY(2, 1)
                                        _levelPolysD(countLevelPolys, 3, 0) = x2
                                        _levelPolysD(countLevelPolys, 3, 1) = y2
                                        _levelPolysD(countLevelPolys, 4, 0) = x1
                                        _levelPolysD(countLevelPolys, 4, 1) = y1
                                        AddContourFloodColor(settings, regionColor, _levelPolysD, countLevelPolys, 5, contour)

                                        countLevelQuads -= 1
                                        countLevelPolys += 1
                                    ElseIf ((startPointOfLow = 0) And (endPointOftheLow = 0)) Then

                                        ' Previous level recorded an edge. The degenerate quad is
                                        ' rewritten in place as the band from that edge.
                                        countLevelQuads -= 1
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = px2
                                        _levelQuadsD(countLevelQuads, 1, 1) = py2
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = x1
                                        _levelQuadsD(countLevelQuads, 3, 1) = y1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    End If
                                    ' Node 0's corner is appended with the next level's color. x1
                                    ' to x2 is carried with tags (&H15, &H1F).
                                    _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                    _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                    _levelTrianglesD(countLevelTriangles, 1, 0) = x1
                                    _levelTrianglesD(countLevelTriangles, 1, 1) = y1
                                    _levelTrianglesD(countLevelTriangles, 2, 0) = x2
                                    _levelTrianglesD(countLevelTriangles, 2, 1) = y2
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contourHigh)
                                    countLevelTriangles += 1
                                    px1 = x1
                                    py1 = y1
                                    px2 = x2
                                    py2 = y2
                                    startPointOfLow = &H15
                                    endPointOftheLow = &H1F

                                ' Same edges as case 17, but node 0's corner (node 0, x1, x2)
                                ' takes this level's color and the two-node side, quad (node 1,
                                ' node 2, x2, x1), takes the next level's. Its far side is a quad,
                                ' so the pentagon branches that follow this case drop a quad
                                ' rather than a triangle.
                                Case 18
                                    dv = v(1) - v(0)
                                    x1 = (v(1) * pointXY(0, 0) - v(0) * pointXY(1, 0)) / dv
                                    y1 = (v(1) * pointXY(0, 1) - v(0) * pointXY(1, 1)) / dv
                                    dv = v(0) - v(2)
                                    x2 = (v(0) * pointXY(2, 0) - v(2) * pointXY(0, 0)) / dv
                                    y2 = (v(0) * pointXY(2, 1) - v(2) * pointXY(0, 1)) / dv
                                    ' With only triangles staged, the last triangle is replaced by
                                    ' the corner. Otherwise the last quad becomes the band px1,
                                    ' x1, x2, px2.
                                    If ((countLevelQuads = 0) And (countLevelPolys = 0)) Then
                                        If (countLevelTriangles > 0) Then
                                            countLevelTriangles -= 1
                                        End If
                                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesD(countLevelTriangles, 1, 0) = x1
                                        _levelTrianglesD(countLevelTriangles, 1, 1) = y1
                                        _levelTrianglesD(countLevelTriangles, 2, 0) = x2
                                        _levelTrianglesD(countLevelTriangles, 2, 1) = y2
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                        countLevelTriangles += 1
                                    Else
                                        ' here we can have the problem that quad contour leads to triangle for terrain
                                        countLevelQuads -= 1
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = x1
                                        _levelQuadsD(countLevelQuads, 1, 1) = y1
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = px2
                                        _levelQuadsD(countLevelQuads, 3, 1) = py2
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    End If
                                    ' The far-side quad is appended rather than a triangle, so the
                                    ' triangle count is left unchanged for this level.
                                    _levelQuadsD(countLevelQuads, 0, 0) = pointXY(1, 0)
                                    _levelQuadsD(countLevelQuads, 0, 1) = pointXY(1, 1)
                                    _levelQuadsD(countLevelQuads, 1, 0) = pointXY(2, 0)
                                    _levelQuadsD(countLevelQuads, 1, 1) = pointXY(2, 1)
                                    _levelQuadsD(countLevelQuads, 2, 0) = x2
                                    _levelQuadsD(countLevelQuads, 2, 1) = y2
                                    _levelQuadsD(countLevelQuads, 3, 0) = x1
                                    _levelQuadsD(countLevelQuads, 3, 1) = y1
                                    AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contourHigh)
                                    countLevelQuads += 1
                                    px1 = x1
                                    py1 = y1
                                    px2 = x2
                                    py2 = y2
                                    ' Tags (&HC, &HD) are tested by the pentagon branches of cases
                                    ' 15 and 16.
                                    startPointOfLow = &HC
                                    endPointOftheLow = &HD

                                ' x1 on edge 0–1 and x2 on edge 1–2. Node 1's corner (node 1, x2,
                                ' x1) takes this level's color and quad (node 2, node 0, x1, x2)
                                ' takes the next level's.
                                Case 19
                                    dv = v(1) - v(0)
                                    x1 = (v(1) * pointXY(0, 0) - v(0) * pointXY(1, 0)) / dv
                                    y1 = (v(1) * pointXY(0, 1) - v(0) * pointXY(1, 1)) / dv
                                    dv = v(2) - v(1)
                                    x2 = (v(2) * pointXY(1, 0) - v(1) * pointXY(2, 0)) / dv
                                    y2 = (v(2) * pointXY(1, 1) - v(1) * pointXY(2, 1)) / dv
                                    ' Either the last triangle is replaced by the corner, or the
                                    ' last quad becomes the band px1, px2, x2, x1.
                                    If ((countLevelQuads = 0) And (countLevelPolys = 0)) Then
                                        If (countLevelTriangles > 0) Then
                                            countLevelTriangles -= 1
                                        End If
                                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(1, 0)
                                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(1, 1)
                                        _levelTrianglesD(countLevelTriangles, 1, 0) = x2
                                        _levelTrianglesD(countLevelTriangles, 1, 1) = y2
                                        _levelTrianglesD(countLevelTriangles, 2, 0) = x1
                                        _levelTrianglesD(countLevelTriangles, 2, 1) = y1
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                        countLevelTriangles += 1
                                    Else
                                        ' here we can have the problem that quad contour leads to triangle for terrain
                                        countLevelQuads -= 1
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = px2
                                        _levelQuadsD(countLevelQuads, 1, 1) = py2
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = x1
                                        _levelQuadsD(countLevelQuads, 3, 1) = y1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    End If
                                    ' Far-side quad appended with the next level's color.
                                    _levelQuadsD(countLevelQuads, 0, 0) = pointXY(2, 0)
                                    _levelQuadsD(countLevelQuads, 0, 1) = pointXY(2, 1)
                                    _levelQuadsD(countLevelQuads, 1, 0) = pointXY(0, 0)
                                    _levelQuadsD(countLevelQuads, 1, 1) = pointXY(0, 1)
                                    _levelQuadsD(countLevelQuads, 2, 0) = x1
                                    _levelQuadsD(countLevelQuads, 2, 1) = y1

                                    _levelQuadsD(countLevelQuads, 3, 0) = x2
                                    _levelQuadsD(countLevelQuads, 3, 1) = y2
                                    AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contourHigh)
                                    countLevelQuads += 1
                                    px1 = x1
                                    py1 = y1
                                    px2 = x2
                                    py2 = y2
                                    ' Tags (&H15, &H17) are tested by the pentagon branches of
                                    ' cases 15 and 17.
                                    startPointOfLow = &H15
                                    endPointOftheLow = &H17

                                ' x1 on edge 0–2 and x2 on edge 1–2. Node 2's corner (node 2, x1,
                                ' x2) takes this level's color and quad (node 0, node 1, x2, x1)
                                ' takes the next level's.
                                Case 20
                                    dv = v(0) - v(2)
                                    x1 = (v(0) * pointXY(2, 0) - v(2) * pointXY(0, 0)) / dv
                                    y1 = (v(0) * pointXY(2, 1) - v(2) * pointXY(0, 1)) / dv
                                    dv = v(2) - v(1)
                                    x2 = (v(2) * pointXY(1, 0) - v(1) * pointXY(2, 0)) / dv
                                    y2 = (v(2) * pointXY(1, 1) - v(1) * pointXY(2, 1)) / dv
                                    ' Either the last triangle is replaced by the corner, or the
                                    ' last quad becomes the band px1, x1, x2, px2.
                                    If ((countLevelQuads = 0) And (countLevelPolys = 0)) Then
                                        If (countLevelTriangles > 0) Then
                                            countLevelTriangles -= 1
                                        End If
                                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(2, 0)
                                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(2, 1)
                                        _levelTrianglesD(countLevelTriangles, 1, 0) = x1
                                        _levelTrianglesD(countLevelTriangles, 1, 1) = y1
                                        _levelTrianglesD(countLevelTriangles, 2, 0) = x2
                                        _levelTrianglesD(countLevelTriangles, 2, 1) = y2
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                        countLevelTriangles += 1
                                    Else
                                        ' here we can have the problem that quad contour leads to triangle for terrain
                                        countLevelQuads -= 1
                                        _levelQuadsD(countLevelQuads, 0, 0) = px1
                                        _levelQuadsD(countLevelQuads, 0, 1) = py1
                                        _levelQuadsD(countLevelQuads, 1, 0) = x1
                                        _levelQuadsD(countLevelQuads, 1, 1) = y1
                                        _levelQuadsD(countLevelQuads, 2, 0) = x2
                                        _levelQuadsD(countLevelQuads, 2, 1) = y2
                                        _levelQuadsD(countLevelQuads, 3, 0) = px2
                                        _levelQuadsD(countLevelQuads, 3, 1) = py2
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contour)
                                        countLevelQuads += 1
                                    End If
                                    ' Far-side quad appended with the next level's color.
                                    _levelQuadsD(countLevelQuads, 0, 0) = pointXY(0, 0)
                                    _levelQuadsD(countLevelQuads, 0, 1) = pointXY(0, 1)
                                    _levelQuadsD(countLevelQuads, 1, 0) = pointXY(1, 0)
                                    _levelQuadsD(countLevelQuads, 1, 1) = pointXY(1, 1)

                                    _levelQuadsD(countLevelQuads, 2, 0) = x2
                                    _levelQuadsD(countLevelQuads, 2, 1) = y2
                                    _levelQuadsD(countLevelQuads, 3, 0) = x1
                                    _levelQuadsD(countLevelQuads, 3, 1) = y1
                                    AddContourFloodColor(settings, regionColor, _levelQuadsD, countLevelQuads, 4, contourHigh)
                                    countLevelQuads += 1
                                    px1 = x1
                                    py1 = y1
                                    px2 = x2
                                    py2 = y2
                                    ' Tags (&H1F, &H20) are tested by the pentagon branches of
                                    ' cases 16 and 17.
                                    startPointOfLow = &H1F
                                    endPointOftheLow = &H20

                                ' Appends the whole triangle with this level's color without any
                                ' guard. The carried segment and tags stay as the previous level
                                ' left them.
                                Case 22
                                    ' self point cloud in xy
                                    _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                                    _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                                    _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(1, 0)
                                    _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(1, 1)
                                    _levelTrianglesD(countLevelTriangles, 2, 0) = pointXY(2, 0)
                                    _levelTrianglesD(countLevelTriangles, 2, 1) = pointXY(2, 1)

                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, contour)
                                    countLevelTriangles += 1

                                ' Unhandled table entries skip to the next level, leaving
                                ' counters, carried segment and tags unchanged.
                                Case Else
                                    Continue For
                            End Select
                        End If
                    Next ii

                    ' No level fell within [min, max], so the triangle lies between two levels.
                    ' Example: values 12, 14, 16 with levels 0, 10, 20 end here as one triangle.
                    If Not mIsLimit Then
                        _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                        _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                        _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(1, 0)
                        _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(1, 1)
                        _levelTrianglesD(countLevelTriangles, 2, 0) = pointXY(2, 0)
                        _levelTrianglesD(countLevelTriangles, 2, 1) = pointXY(2, 1)
                        ' For FOS contours, an average above 1000 bypasses the color map and
                        ' writes 255 directly into all three color components.
                        If settings.IsFOSContour AndAlso avg > 1000.0 Then
                            _levelTrianglesD(countLevelTriangles, 3, 0) = 255.0
                            _levelTrianglesD(countLevelTriangles, 3, 1) = 255.0
                            _levelTrianglesD(countLevelTriangles, 3, 2) = 255.0
                        Else

                            ' The color level is found by taking the color map's index for avg,
                            ' stepping it up by one and converting it back to a level value.
                            AddContourFloodColor(
                                settings, regionColor,
                                _levelTrianglesD, countLevelTriangles, 3,
                                settings.GetColorMap.TheLevelFromIndex(settings.GetColorMap.ContourIndex(avg) + 1))
                        End If

                        countLevelTriangles += 1 ' here counter of contour triangles is increased
                    End If

                ElseIf max < contourValue(0) Then
                    ' The whole triangle is below the lowest level and is staged once, colored by
                    ' its own max unless the FOS rule applies.
                    _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                    _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                    _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(1, 0)
                    _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(1, 1)
                    _levelTrianglesD(countLevelTriangles, 2, 0) = pointXY(2, 0)
                    _levelTrianglesD(countLevelTriangles, 2, 1) = pointXY(2, 1)
                    ' Same FOS override as above: average above 1000 gives 255 in every component.
                    If settings.IsFOSContour AndAlso avg > 1000.0 Then
                        _levelTrianglesD(countLevelTriangles, 3, 0) = 255.0
                        _levelTrianglesD(countLevelTriangles, 3, 1) = 255.0
                        _levelTrianglesD(countLevelTriangles, 3, 2) = 255.0
                    Else
                        ' Coloring with max places the triangle at the level nearest the range.
                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, max)
                    End If

                    countLevelTriangles += 1 ' here counter of contour triangles is increased
                ElseIf min > contourValue(contourValue.Length - 1) Then
                    ' The whole triangle is above the highest level and is colored by its own min.
                    ' This branch is also reached when max is at or above 1.0E+35 but min is above
                    ' the top level. A triangle with such a max whose min is at or below the top
                    ' level matches no branch and adds nothing.
                    _levelTrianglesD(countLevelTriangles, 0, 0) = pointXY(0, 0)
                    _levelTrianglesD(countLevelTriangles, 0, 1) = pointXY(0, 1)
                    _levelTrianglesD(countLevelTriangles, 1, 0) = pointXY(1, 0)
                    _levelTrianglesD(countLevelTriangles, 1, 1) = pointXY(1, 1)
                    _levelTrianglesD(countLevelTriangles, 2, 0) = pointXY(2, 0)
                    _levelTrianglesD(countLevelTriangles, 2, 1) = pointXY(2, 1)
                    If settings.IsFOSContour AndAlso avg > 1000.0 Then
                        _levelTrianglesD(countLevelTriangles, 3, 0) = 255.0
                        _levelTrianglesD(countLevelTriangles, 3, 1) = 255.0
                        _levelTrianglesD(countLevelTriangles, 3, 2) = 255.0
                    Else
                        ' Coloring with min places the triangle at the level nearest the top of
                        ' the range.
                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, countLevelTriangles, 3, min)
                    End If

                    countLevelTriangles += 1 ' here counter of contour triangles is increased
                End If
                ' here all contours of the triangle are ready, and new values can be added to global levels
                For i As Integer = 0 To countLevelTriangles - 1
                    ' we no longer convert color to greyscale
                    Dim rgba As Byte() = {
                            CByte(_levelTrianglesD(i, 3, 0)),
                            CByte(_levelTrianglesD(i, 3, 1)),
                            CByte(_levelTrianglesD(i, 3, 2))}
                    ' Staged triangles become fill triangles directly, and all of them are emitted
                    ' before any quad or pentagon. CByte rounds each stored component and throws
                    ' OverflowException outside 0 to 255, so the color row must hold byte-range
                    ' values.
                    fill.Add(New ContourFillTriangled(regionNumber, rgba,
                        _levelTrianglesD(i, 0, 0), _levelTrianglesD(i, 0, 1),
                        _levelTrianglesD(i, 1, 0), _levelTrianglesD(i, 1, 1),
                        _levelTrianglesD(i, 2, 0), _levelTrianglesD(i, 2, 1)))
                Next i

                ' quads are split into two triangles and added to the contourFill
                For i As Integer = 0 To countLevelQuads - 1
                    ' A quad's color sits in row 4, after its four vertices.
                    Dim rgba As Byte() = {
                            CByte(_levelQuadsD(i, 4, 0)),
                            CByte(_levelQuadsD(i, 4, 1)),
                            CByte(_levelQuadsD(i, 4, 2))}
                    ' Each quad is split along the diagonal from corner 0 to corner 2 into (0, 1,
                    ' 2) and (0, 2, 3). Both halves share the quad's color and region number.
                    fill.Add(New ContourFillTriangled(regionNumber, rgba,
                        _levelQuadsD(i, 0, 0), _levelQuadsD(i, 0, 1),
                        _levelQuadsD(i, 1, 0), _levelQuadsD(i, 1, 1),
                        _levelQuadsD(i, 2, 0), _levelQuadsD(i, 2, 1)))
                    ' For a degenerate quad from cases 4, 6 or 8 that was never rewritten, corner
                    ' 3 equals corner 2, so this half has zero area.
                    fill.Add(New ContourFillTriangled(regionNumber, rgba,
                        _levelQuadsD(i, 0, 0), _levelQuadsD(i, 0, 1),
                        _levelQuadsD(i, 2, 0), _levelQuadsD(i, 2, 1),
                        _levelQuadsD(i, 3, 0), _levelQuadsD(i, 3, 1)))
                Next i

                ' Pentagons keep their color in row 5 and are fanned from corner 0 into three
                ' triangles, which assumes the corners are listed in order around the shape.
                For i As Integer = 0 To countLevelPolys - 1
                    ' All three fan triangles reuse this one color array.
                    Dim rgba As Byte() = {
                        CByte(_levelPolysD(i, 5, 0)),
                        CByte(_levelPolysD(i, 5, 1)),
                        CByte(_levelPolysD(i, 5, 2))}
                    ' The fan triangles are (0, 1, 2), (0, 2, 3) and (0, 3, 4), together covering
                    ' the pentagon.
                    fill.Add(New ContourFillTriangled(regionNumber, rgba,
                        _levelPolysD(i, 0, 0), _levelPolysD(i, 0, 1),
                        _levelPolysD(i, 1, 0), _levelPolysD(i, 1, 1),
                        _levelPolysD(i, 2, 0), _levelPolysD(i, 2, 1)))
                    fill.Add(New ContourFillTriangled(regionNumber, rgba,
                        _levelPolysD(i, 0, 0), _levelPolysD(i, 0, 1),
                        _levelPolysD(i, 2, 0), _levelPolysD(i, 2, 1),
                        _levelPolysD(i, 3, 0), _levelPolysD(i, 3, 1)))
                    fill.Add(New ContourFillTriangled(regionNumber, rgba,
                        _levelPolysD(i, 0, 0), _levelPolysD(i, 0, 1),
                        _levelPolysD(i, 3, 0), _levelPolysD(i, 3, 1),
                        _levelPolysD(i, 4, 0), _levelPolysD(i, 4, 1)))
                Next i
            End Sub

        End Class
    End Class

End Namespace
