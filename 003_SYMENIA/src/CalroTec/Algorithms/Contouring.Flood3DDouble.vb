' Splits one triangle of a scalar field into coloured flood-fill pieces, one per band between
' successive contour levels, and appends them to a fill collection as triangles. For each level
' inside the triangle's value range, the vertex values are compared with that level, their sign
' pattern picks a case from a lookup table, and the case cuts the triangle along the interpolated
' contour line. Pieces are staged in shared triangle, quad and five-vertex buffers whose counters
' carry across levels, so each level replaces the piece the previous level left above it. Quads
' and pentagons are finally fanned into triangles.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIABaseClass

Namespace CalroTec.Algorithms
    Partial Public Class Contouring

        Partial Private Class ContouringCalculator

            ''' <summary>
            ''' Builds the flood pieces for one triangle and adds them to fill. pointXYZ holds
            ''' vertex i's x, y and z in row i, and pointValues holds the scalar value of each of
            ''' the three vertices. contourValue must hold at least one level, because its first and
            ''' last entries are read unconditionally, and the code treats entry 0 as the lowest
            ''' level and the last entry as the highest. The staging buffers are shared fields
            ''' rewritten on every call, so two calls must not run at the same time. Only the first
            ''' counts' worth of rows in each buffer is read back.
            ''' </summary>
            Public Overloads Shared Sub CalculateContourFlood3D_Triangle(fill As ContourFilld, settings As SYMENIAContourSettings, contourValue As Double(), regionNumber As Integer, regionColor As Byte(),
                                                               pointXYZ As Double(,), pointValues As Double())

                ' Holds each vertex value minus the current level, recomputed per level. Its sign
                ' says which side of the level a vertex lies on, and its magnitude drives the edge
                ' interpolation in the split cases.
                Dim zSum As Double()
                Dim i As Integer

                Dim zMin, zMax As Double

                ' Sign of each vertex's difference from the level: 1 above, -1 below, 0 exactly on
                ' it. Shifted by one, the three values index the case table.
                Dim p1EdgeNumber As Integer
                Dim p2EdgeNumber As Integer
                Dim p3EdgeNumber As Integer
                Dim caseNumber As Integer

                ' Mean of the three vertex values. It is read only when no level falls inside the
                ' triangle's range, to pick a single colour for the whole triangle.
                Dim eZ As Double

                ' Three slots, one per vertex, reused for every level of the loop.
                ReDim zSum(0 To 2)

                'Set triangle average
                eZ = (pointValues(0) + pointValues(1) + pointValues(2)) / 3

                ' Range of the vertex values. Math.Max and Math.Min return NaN when any input is
                ' NaN, so a NaN vertex makes every later range comparison false and the triangle
                ' yields no piece at all.
                zMax = System.Math.Max(pointValues(0), pointValues(1))
                zMax = System.Math.Max(zMax, pointValues(2))

                zMin = System.Math.Min(pointValues(0), pointValues(1))
                zMin = System.Math.Min(zMin, pointValues(2))

                ' Scratch points. x1..z1 and x2..z2 are the two ends of the current level's
                ' contour segment, either interpolated edge points or a vertex lying on the level.
                ' x3..z3 and x4..z4 keep the previous level's segment so the next level can build
                ' the band piece between the two segments.
                Dim x1, y1, z1 As Double
                Dim x2, y2, z2 As Double
                Dim x3, y3, z3 As Double
                Dim x4, y4, z4 As Double
                Dim deltaZ As Double

                ' Number of pieces staged so far in each buffer. They persist across all levels of
                ' this call, and a case may decrement one to overwrite the last piece written,
                ' which is how a provisional piece above one level is replaced at the next.
                Dim triNumber As Integer = 0
                Dim quadNumber As Integer = 0
                Dim polyNumber As Integer = 0
                ' Code pair recorded by each split case after it stores its segment in x3..z4.
                ' Cases 15, 16 and 17 compare the pair to choose the vertex order for joining the
                ' stored segment to the new one; 0/0 marks a segment along a triangle edge and
                ' -1/-1 matches none of the tested pairs.
                Dim nextenc As Integer, encEnc As Integer

                ' Enters the per-level split only when the triangle's range overlaps the span from
                ' the lowest to the highest level. With levels 0, 10, 20 and vertex values 12, 14,
                ' 16 it enters; with values 25, 30, 40 it falls to the else branch. A vertex value
                ' of Double.MaxValue also sends the triangle to the else branch.
                If zMax >= contourValue(0) And zMin <= contourValue(contourValue.Length - 1) And zMax < Double.MaxValue Then
                    ' Stays False when the range overlaps the level span yet no level lies in
                    ' [zMin, zMax], so the triangle sits wholly inside one band and is emitted
                    ' once after the loop.
                    Dim oneContourHit As Boolean = False
                    ' Asks the colour map whether the triangle's extremes lie outside its range,
                    ' after narrowing them to Single. The answers only change which value keys the
                    ' colour at the first and last levels, not any geometry.
                    Dim minOutOfRange As Boolean = settings.GetColorMap().ContourOutOfRange(CSng(zMin))
                    Dim maxOutOfRange As Boolean = settings.GetColorMap().ContourOutOfRange(CSng(zMax))
                    ' Levels are walked from index 0 upward. The replacement scheme depends on
                    ' this order: each level's piece above the line is provisional and the next
                    ' higher level overwrites it.
                    For contourLevel As Integer = 0 To contourValue.Length - 1 ' per level
                        Dim precontour As Double = contourValue(contourLevel)
                        ' Colour key for the piece above the current level: the next level up, or
                        ' zMax at the last level where no higher level exists. Together with the
                        ' key precontour for the piece below, every piece is keyed by the level
                        ' that bounds it from above.
                        Dim nextContour As Double = zMax
                        If contourLevel < contourValue.Length - 1 Then nextContour = contourValue(contourLevel + 1)
                        Dim nextColor = 2
                        If contourLevel < contourValue.Length - 1 Then nextColor = settings.UseColorBands

                        ' A level is used only when it lies within the vertex range, endpoints
                        ' included, so a level equal to a vertex value still runs and yields a
                        ' zero sign for that vertex.
                        If zMin <= precontour And precontour <= zMax Then
                            oneContourHit = True
                            'Reduce the grid to the contour level
                            For i = 0 To 2
                                ' Shifts the values so the level sits at zero. Example: values 3,
                                ' 5, 8 at level 5 give -2, 0, 3.
                                zSum(i) = pointValues(i) - precontour
                            Next

                            'get sign of differences
                            p1EdgeNumber = 0
                            p2EdgeNumber = 0
                            p3EdgeNumber = 0
                            ' Exact comparison with zero: only a vertex value equal to the level
                            ' gets sign 0. For the example values 3, 5, 8 at level 5 the signs are
                            ' -1, 0, 1, which become table indices 0, 1, 2.
                            If zSum(0) > 0.0 Then
                                p1EdgeNumber = 1
                            ElseIf zSum(0) < 0.0 Then
                                p1EdgeNumber = -1
                            End If

                            If zSum(1) > 0.0 Then
                                p2EdgeNumber = 1
                            ElseIf zSum(1) < 0.0 Then
                                p2EdgeNumber = -1
                            End If

                            If zSum(2) > 0.0 Then
                                p3EdgeNumber = 1
                            ElseIf zSum(2) < 0.0 Then
                                p3EdgeNumber = -1
                            End If
                            ' Done after the signs, so zSum still uses the true level and only the
                            ' colour key of the lowest level's lower piece becomes zMin. Moving
                            ' this above the subtraction would shift the cut line to zMin.
                            If minOutOfRange AndAlso contourLevel = 0 Then
                                precontour = zMin
                            End If
                            If maxOutOfRange AndAlso contourLevel = contourValue.Length - 1 Then
                                nextContour = zMax
                            End If
                            '*** Get contour case number ***
                            caseNumber = caseTabFlood()(p1EdgeNumber + 1, p2EdgeNumber + 1, p3EdgeNumber + 1)


                            ' Each case number stands for a sign pattern from the table. Cases 1
                            ' to 8 keep the triangle whole, cases 9 to 14 cut through one vertex
                            ' and the opposite edge, cases 15 to 20 cut two edges, case 22 keeps
                            ' it whole, and any other number adds nothing for this level.
                            Select Case caseNumber
                                ' Whole triangle keyed by this level. It is added only while no
                                ' triangle has been staged, so at a later level it adds nothing.
                                Case 1
                                    If triNumber = 0 Then
                                        ' Triangle buffer layout: first index is the piece, second
                                        ' the vertex row 0..2, third the coordinate x, y, z. Row 3
                                        ' of the same piece is where the emit loop later reads its
                                        ' colour bytes.
                                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                        _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                                        _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                                        _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                                        _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                                        _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                                        _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                                        ' Passing 3 as the vertex count matches the emit loop,
                                        ' which reads this piece's colour from row 3. The last
                                        ' argument is the scalar whose colour is applied, here the
                                        ' current level.
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                        triNumber += 1
                                    End If

                                ' Whole triangle keyed by the next level up, added
                                ' unconditionally, so each time this case runs it adds one more
                                ' staged triangle.
                                Case 2
                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                                    _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                                    _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                                    _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                                    _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                                    _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, nextContour)
                                    triNumber += 1
                                    ' The -1 pair matches none of the code pairs tested in cases
                                    ' 15 to 17, so if one of those follows, none of their joining
                                    ' branches runs.
                                    nextenc = -1
                                    encEnc = -1

                                ' Same whole-triangle piece as case 1, but added only when all
                                ' three counters are zero, that is, before any earlier level has
                                ' staged anything.
                                Case 3
                                    If triNumber = 0 And quadNumber = 0 And polyNumber = 0 Then
                                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                        _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                                        _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                                        _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                                        _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                                        _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                                        _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                        triNumber += 1
                                    End If
                                ' Whole triangle keyed by the next level, then the edge from
                                ' vertex 0 to vertex 1 is remembered as the segment a higher level
                                ' joins to.
                                Case 4
                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                                    _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                                    _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                                    _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                                    _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                                    _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, nextContour)
                                    triNumber += 1

                                    ' The remembered segment is a triangle edge rather than an
                                    ' interpolated line, and the pair 0/0 tells cases 15 to 17 to
                                    ' rebuild the last staged quad from it.
                                    x3 = pointXYZ(0, 0)
                                    y3 = pointXYZ(0, 1)
                                    z3 = pointXYZ(0, 2)
                                    x4 = pointXYZ(1, 0)
                                    y4 = pointXYZ(1, 1)
                                    z4 = pointXYZ(1, 2)
                                    nextenc = 0
                                    encEnc = 0

                                ' Whole triangle keyed by this level, added only while nothing has
                                ' been staged yet.
                                Case 5
                                    If triNumber = 0 And quadNumber = 0 And polyNumber = 0 Then
                                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                        _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                                        _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                                        _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                                        _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                                        _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                                        _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                        triNumber += 1
                                    End If

                                ' Whole triangle keyed by the next level, remembering the edge
                                ' from vertex 1 to vertex 2 for the next level.
                                Case 6
                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                                    _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                                    _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                                    _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                                    _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                                    _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, nextContour)
                                    triNumber += 1

                                    ' Edge from vertex 1 to vertex 2, with code pair 0/0, as in
                                    ' case 4.
                                    x3 = pointXYZ(1, 0)
                                    y3 = pointXYZ(1, 1)
                                    z3 = pointXYZ(1, 2)
                                    x4 = pointXYZ(2, 0)
                                    y4 = pointXYZ(2, 1)
                                    z4 = pointXYZ(2, 2)
                                    nextenc = 0
                                    encEnc = 0

                                ' Whole triangle keyed by this level, added only while nothing has
                                ' been staged yet.
                                Case 7
                                    If triNumber = 0 And quadNumber = 0 And polyNumber = 0 Then
                                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                        _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                                        _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                                        _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                                        _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                                        _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                                        _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                        triNumber += 1
                                    End If
                                ' Whole triangle keyed by the next level, remembering the edge
                                ' from vertex 0 to vertex 2 for the next level.
                                Case 8
                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                                    _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                                    _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                                    _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                                    _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                                    _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, nextContour)
                                    triNumber += 1

                                    ' Edge from vertex 0 to vertex 2, with code pair 0/0, as in
                                    ' cases 4 and 6.
                                    x3 = pointXYZ(0, 0)
                                    y3 = pointXYZ(0, 1)
                                    z3 = pointXYZ(0, 2)
                                    x4 = pointXYZ(2, 0)
                                    y4 = pointXYZ(2, 1)
                                    z4 = pointXYZ(2, 2)
                                    nextenc = 0
                                    encEnc = 0

                                ' Contour runs through vertex 0 and crosses the edge from vertex 1
                                ' to vertex 2, giving two triangles. The one holding vertex 1 is
                                ' keyed by this level and the one holding vertex 2 by the next.
                                Case 9
                                    ' Second point is above the level
                                    x1 = pointXYZ(0, 0)
                                    y1 = pointXYZ(0, 1)
                                    z1 = pointXYZ(0, 2)
                                    ' Linear interpolation of the zero crossing on the edge from
                                    ' vertex 1 to vertex 2: point = (d2*P1 - d1*P2)/(d2 - d1),
                                    ' where d is the shifted value. Example: d1 = -1, d2 = 3, x1 =
                                    ' 0, x2 = 4 gives (0 + 4)/4 = 1, a quarter of the way along.
                                    ' The formula is only meaningful when the two ends lie on
                                    ' opposite sides, since deltaZ zero would divide by zero.
                                    deltaZ = zSum(2) - zSum(1)
                                    x2 = (zSum(2) * pointXYZ(1, 0) - zSum(1) * pointXYZ(2, 0)) / deltaZ
                                    y2 = (zSum(2) * pointXYZ(1, 1) - zSum(1) * pointXYZ(2, 1)) / deltaZ
                                    z2 = (zSum(2) * pointXYZ(1, 2) - zSum(1) * pointXYZ(2, 2)) / deltaZ

                                    ' With no quad or pentagon staged, the lower piece is a
                                    ' triangle. Otherwise the previous level left a quad above its
                                    ' line, and that quad is replaced by the band between the old
                                    ' and the new segment.
                                    If quadNumber = 0 And polyNumber = 0 Then
                                        ' Steps back over the triangle the previous level staged
                                        ' above its line, so the lower part of this triangle
                                        ' overwrites it. At the first hitting level the counter is
                                        ' already zero and nothing is dropped.
                                        If triNumber > 0 Then triNumber -= 1

                                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                        _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                                        _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                                        _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                                        _levelTrianglesD(triNumber, 2, 0) = x2
                                        _levelTrianglesD(triNumber, 2, 1) = y2
                                        _levelTrianglesD(triNumber, 2, 2) = z2
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                        triNumber += 1

                                    Else
                                        ' Overwrites the last staged quad in place. The counter is
                                        ' decremented and then restored by the increment after the
                                        ' colour call.
                                        quadNumber -= 1

                                        ' Quad vertices run x3, x4, new edge point, vertex 0 so
                                        ' they go round the band boundary; the emit loop splits
                                        ' quads into the fan (0,1,2) and (0,2,3), which needs that
                                        ' perimeter order.
                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3
                                        _levelQuadsD(quadNumber, 1, 0) = x4
                                        _levelQuadsD(quadNumber, 1, 1) = y4
                                        _levelQuadsD(quadNumber, 1, 2) = z4
                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2

                                        _levelQuadsD(quadNumber, 3, 0) = pointXYZ(0, 0)
                                        _levelQuadsD(quadNumber, 3, 1) = pointXYZ(0, 1)
                                        _levelQuadsD(quadNumber, 3, 2) = pointXYZ(0, 2)
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1
                                    End If

                                    ' Upper piece, keyed by the next level. It is provisional: the
                                    ' next hitting level drops or overwrites it with its own
                                    ' split.
                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesD(triNumber, 1, 0) = x2
                                    _levelTrianglesD(triNumber, 1, 1) = y2
                                    _levelTrianglesD(triNumber, 1, 2) = z2
                                    _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                                    _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                                    _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, nextContour)
                                    triNumber += 1

                                    ' Stores this level's segment, vertex 0 and the edge point,
                                    ' for the next level to join to.
                                    x3 = x1
                                    y3 = y1
                                    z3 = z1

                                    x4 = x2
                                    y4 = y2
                                    z4 = z2
                                    ' Code pair read by cases 15, 16 and 17 at the next hitting
                                    ' level.
                                    nextenc = 13
                                    encEnc = 23

                                ' Same cut as case 9, through vertex 0 and across the edge from
                                ' vertex 1 to vertex 2, but here the vertex 2 side is keyed by
                                ' this level and the vertex 1 side by the next.
                                Case 10
                                    x1 = pointXYZ(0, 0)
                                    y1 = pointXYZ(0, 1)
                                    z1 = pointXYZ(0, 2)
                                    deltaZ = zSum(2) - zSum(1)
                                    x2 = (zSum(2) * pointXYZ(1, 0) - zSum(1) * pointXYZ(2, 0)) / deltaZ
                                    y2 = (zSum(2) * pointXYZ(1, 1) - zSum(1) * pointXYZ(2, 1)) / deltaZ
                                    z2 = (zSum(2) * pointXYZ(1, 2) - zSum(1) * pointXYZ(2, 2)) / deltaZ
                                    ' First-level triangle is vertex 0, edge point, vertex 2;
                                    ' otherwise the last staged quad becomes the band x3, vertex
                                    ' 0, edge point, x4.
                                    If quadNumber = 0 And polyNumber = 0 Then
                                        If triNumber > 0 Then triNumber -= 1
                                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)

                                        _levelTrianglesD(triNumber, 1, 0) = x2
                                        _levelTrianglesD(triNumber, 1, 1) = y2
                                        _levelTrianglesD(triNumber, 1, 2) = z2

                                        _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                                        _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                                        _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                        triNumber += 1

                                    Else

                                        ' The band quad is ordered x3, vertex 0, edge point, x4,
                                        ' which differs from case 9 because the stored segment's
                                        ' ends are matched to the other side.
                                        quadNumber -= 1

                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3

                                        _levelQuadsD(quadNumber, 1, 0) = pointXYZ(0, 0)
                                        _levelQuadsD(quadNumber, 1, 1) = pointXYZ(0, 1)
                                        _levelQuadsD(quadNumber, 1, 2) = pointXYZ(0, 2)

                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2

                                        _levelQuadsD(quadNumber, 3, 0) = x4
                                        _levelQuadsD(quadNumber, 3, 1) = y4
                                        _levelQuadsD(quadNumber, 3, 2) = z4
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1
                                    End If

                                    ' Upper piece holding vertex 1, keyed by the next level and
                                    ' provisional like every upper piece.
                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)

                                    _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                                    _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                                    _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)

                                    _levelTrianglesD(triNumber, 2, 0) = x2
                                    _levelTrianglesD(triNumber, 2, 1) = y2
                                    _levelTrianglesD(triNumber, 2, 2) = z2
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, nextContour)
                                    triNumber += 1

                                    '3rd point is above the level (2 stays below)
                                    x3 = x1
                                    y3 = y1
                                    z3 = z1
                                    x4 = x2
                                    y4 = y2
                                    z4 = z2
                                    ' Code pair 12/32 is later matched by case 16.
                                    nextenc = 12
                                    encEnc = 32

                                ' Contour runs through vertex 1 and crosses the edge from vertex 2
                                ' to vertex 0. The piece holding vertex 0 is keyed by this level,
                                ' the one holding vertex 2 by the next.
                                Case 11
                                    '1st point is above the level
                                    x1 = pointXYZ(1, 0)
                                    y1 = pointXYZ(1, 1)
                                    z1 = pointXYZ(1, 2)
                                    ' Interpolation on the edge from vertex 0 to vertex 2 with the
                                    ' same formula as case 9: (d0*P2 - d2*P0)/(d0 - d2).
                                    deltaZ = zSum(0) - zSum(2)
                                    x2 = (zSum(0) * pointXYZ(2, 0) - zSum(2) * pointXYZ(0, 0)) / deltaZ
                                    y2 = (zSum(0) * pointXYZ(2, 1) - zSum(2) * pointXYZ(0, 1)) / deltaZ
                                    z2 = (zSum(0) * pointXYZ(2, 2) - zSum(2) * pointXYZ(0, 2)) / deltaZ

                                    ' First hit stages triangle vertex 0, vertex 1, edge point;
                                    ' later hits rebuild the last quad as x3, vertex 1, edge
                                    ' point, x4.
                                    If quadNumber = 0 And polyNumber = 0 Then
                                        If triNumber > 0 Then triNumber -= 1

                                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                        _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                                        _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                                        _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                                        _levelTrianglesD(triNumber, 2, 0) = x2
                                        _levelTrianglesD(triNumber, 2, 1) = y2
                                        _levelTrianglesD(triNumber, 2, 2) = z2
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                        triNumber += 1
                                    Else
                                        quadNumber -= 1

                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3

                                        _levelQuadsD(quadNumber, 1, 0) = pointXYZ(1, 0)
                                        _levelQuadsD(quadNumber, 1, 1) = pointXYZ(1, 1)
                                        _levelQuadsD(quadNumber, 1, 2) = pointXYZ(1, 2)

                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2

                                        _levelQuadsD(quadNumber, 3, 0) = x4
                                        _levelQuadsD(quadNumber, 3, 1) = y4
                                        _levelQuadsD(quadNumber, 3, 2) = z4
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1
                                    End If

                                    ' Upper piece is vertex 1, vertex 2, edge point, keyed by the
                                    ' next level.
                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(1, 0)
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(1, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(1, 2)
                                    _levelTrianglesD(triNumber, 1, 0) = pointXYZ(2, 0)
                                    _levelTrianglesD(triNumber, 1, 1) = pointXYZ(2, 1)
                                    _levelTrianglesD(triNumber, 1, 2) = pointXYZ(2, 2)
                                    _levelTrianglesD(triNumber, 2, 0) = x2
                                    _levelTrianglesD(triNumber, 2, 1) = y2
                                    _levelTrianglesD(triNumber, 2, 2) = z2
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, nextContour)
                                    triNumber += 1

                                    ' Stored in the order edge point then vertex, the reverse of
                                    ' case 9, so case 15 can reuse the same quad order for both.
                                    x3 = x2
                                    y3 = y2
                                    z3 = z2
                                    x4 = x1
                                    y4 = y1
                                    z4 = z1
                                    nextenc = 13
                                    encEnc = 23

                                ' Same cut as case 11, through vertex 1 and across the edge from
                                ' vertex 2 to vertex 0, with the two sides keyed the other way
                                ' round: the vertex 2 side by this level, the vertex 0 side by the
                                ' next.
                                Case 12
                                    'Point 1 is above the level, Point 2 is below
                                    x1 = pointXYZ(1, 0)
                                    y1 = pointXYZ(1, 1)
                                    z1 = pointXYZ(1, 2)
                                    deltaZ = zSum(0) - zSum(2)
                                    x2 = (zSum(0) * pointXYZ(2, 0) - zSum(2) * pointXYZ(0, 0)) / deltaZ
                                    y2 = (zSum(0) * pointXYZ(2, 1) - zSum(2) * pointXYZ(0, 1)) / deltaZ
                                    z2 = (zSum(0) * pointXYZ(2, 2) - zSum(2) * pointXYZ(0, 2)) / deltaZ

                                    ' First hit stages triangle vertex 1, vertex 2, edge point;
                                    ' later hits rebuild the last quad as x3, edge point, vertex
                                    ' 1, x4.
                                    If quadNumber = 0 And polyNumber = 0 Then
                                        If triNumber > 0 Then triNumber -= 1

                                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(1, 0)
                                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(1, 1)
                                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(1, 2)
                                        _levelTrianglesD(triNumber, 1, 0) = pointXYZ(2, 0)
                                        _levelTrianglesD(triNumber, 1, 1) = pointXYZ(2, 1)
                                        _levelTrianglesD(triNumber, 1, 2) = pointXYZ(2, 2)
                                        _levelTrianglesD(triNumber, 2, 0) = x2
                                        _levelTrianglesD(triNumber, 2, 1) = y2
                                        _levelTrianglesD(triNumber, 2, 2) = z2
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                        triNumber += 1
                                    Else

                                        quadNumber -= 1

                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3

                                        _levelQuadsD(quadNumber, 1, 0) = x2
                                        _levelQuadsD(quadNumber, 1, 1) = y2
                                        _levelQuadsD(quadNumber, 1, 2) = z2

                                        _levelQuadsD(quadNumber, 2, 0) = pointXYZ(1, 0)
                                        _levelQuadsD(quadNumber, 2, 1) = pointXYZ(1, 1)
                                        _levelQuadsD(quadNumber, 2, 2) = pointXYZ(1, 2)

                                        _levelQuadsD(quadNumber, 3, 0) = x4
                                        _levelQuadsD(quadNumber, 3, 1) = y4
                                        _levelQuadsD(quadNumber, 3, 2) = z4
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1
                                    End If

                                    ' Upper piece is vertex 1, edge point, vertex 0, keyed by the
                                    ' next level.
                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(1, 0)
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(1, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(1, 2)
                                    _levelTrianglesD(triNumber, 1, 0) = x2
                                    _levelTrianglesD(triNumber, 1, 1) = y2
                                    _levelTrianglesD(triNumber, 1, 2) = z2
                                    _levelTrianglesD(triNumber, 2, 0) = pointXYZ(0, 0)
                                    _levelTrianglesD(triNumber, 2, 1) = pointXYZ(0, 1)
                                    _levelTrianglesD(triNumber, 2, 2) = pointXYZ(0, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, nextContour)
                                    triNumber += 1

                                    '3rd point is above the level (1 stays below)
                                    x3 = x1
                                    y3 = y1
                                    z3 = z1
                                    x4 = x2
                                    y4 = y2
                                    z4 = z2
                                    ' Code pair 21/31 is later matched by case 17.
                                    nextenc = 21
                                    encEnc = 31

                                ' Contour runs through vertex 2 and crosses the edge from vertex 0
                                ' to vertex 1. The vertex 0 side is keyed by this level and the
                                ' vertex 1 side by the next.
                                Case 13

                                    x1 = pointXYZ(2, 0)
                                    y1 = pointXYZ(2, 1)
                                    z1 = pointXYZ(2, 2)
                                    ' Interpolation on the edge from vertex 0 to vertex 1: (d1*P0
                                    ' - d0*P1)/(d1 - d0).
                                    deltaZ = zSum(1) - zSum(0)
                                    x2 = (zSum(1) * pointXYZ(0, 0) - zSum(0) * pointXYZ(1, 0)) / deltaZ
                                    y2 = (zSum(1) * pointXYZ(0, 1) - zSum(0) * pointXYZ(1, 1)) / deltaZ
                                    z2 = (zSum(1) * pointXYZ(0, 2) - zSum(0) * pointXYZ(1, 2)) / deltaZ

                                    ' First hit stages triangle vertex 0, edge point, vertex 2;
                                    ' later hits rebuild the last quad as x3, edge point, vertex
                                    ' 2, x4.
                                    If quadNumber = 0 And polyNumber = 0 Then
                                        If triNumber > 0 Then triNumber -= 1

                                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                        _levelTrianglesD(triNumber, 1, 0) = x2
                                        _levelTrianglesD(triNumber, 1, 1) = y2
                                        _levelTrianglesD(triNumber, 1, 2) = z2
                                        _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                                        _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                                        _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                        triNumber += 1
                                    Else
                                        quadNumber -= 1

                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3

                                        _levelQuadsD(quadNumber, 1, 0) = x2
                                        _levelQuadsD(quadNumber, 1, 1) = y2
                                        _levelQuadsD(quadNumber, 1, 2) = z2

                                        _levelQuadsD(quadNumber, 2, 0) = pointXYZ(2, 0)
                                        _levelQuadsD(quadNumber, 2, 1) = pointXYZ(2, 1)
                                        _levelQuadsD(quadNumber, 2, 2) = pointXYZ(2, 2)

                                        _levelQuadsD(quadNumber, 3, 0) = x4
                                        _levelQuadsD(quadNumber, 3, 1) = y4
                                        _levelQuadsD(quadNumber, 3, 2) = z4
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1
                                    End If

                                    ' Upper piece is vertex 1, vertex 2, edge point, keyed by the
                                    ' next level.
                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(1, 0)
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(1, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(1, 2)
                                    _levelTrianglesD(triNumber, 1, 0) = pointXYZ(2, 0)
                                    _levelTrianglesD(triNumber, 1, 1) = pointXYZ(2, 1)
                                    _levelTrianglesD(triNumber, 1, 2) = pointXYZ(2, 2)
                                    _levelTrianglesD(triNumber, 2, 0) = x2
                                    _levelTrianglesD(triNumber, 2, 1) = y2
                                    _levelTrianglesD(triNumber, 2, 2) = z2
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, nextContour)
                                    triNumber += 1

                                    '3rd point is above the level (2 below)
                                    x3 = x2
                                    y3 = y2
                                    z3 = z2
                                    x4 = x1
                                    y4 = y1
                                    z4 = z1
                                    nextenc = 12
                                    encEnc = 32

                                ' Same cut as case 13, through vertex 2 and across the edge from
                                ' vertex 0 to vertex 1, with the vertex 1 side keyed by this level
                                ' and the vertex 0 side by the next.
                                Case 14
                                    ' 3rd pt is above the level, 1&2 points are below
                                    x1 = pointXYZ(2, 0)
                                    y1 = pointXYZ(2, 1)
                                    z1 = pointXYZ(2, 2)
                                    deltaZ = zSum(1) - zSum(0)
                                    x2 = (zSum(1) * pointXYZ(0, 0) - zSum(0) * pointXYZ(1, 0)) / deltaZ
                                    y2 = (zSum(1) * pointXYZ(0, 1) - zSum(0) * pointXYZ(1, 1)) / deltaZ
                                    z2 = (zSum(1) * pointXYZ(0, 2) - zSum(0) * pointXYZ(1, 2)) / deltaZ

                                    If quadNumber = 0 And polyNumber = 0 Then
                                        If triNumber > 0 Then triNumber -= 1

                                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(1, 0)
                                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(1, 1)
                                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(1, 2)
                                        _levelTrianglesD(triNumber, 1, 0) = pointXYZ(2, 0)
                                        _levelTrianglesD(triNumber, 1, 1) = pointXYZ(2, 1)
                                        _levelTrianglesD(triNumber, 1, 2) = pointXYZ(2, 2)
                                        _levelTrianglesD(triNumber, 2, 0) = x2
                                        _levelTrianglesD(triNumber, 2, 1) = y2
                                        _levelTrianglesD(triNumber, 2, 2) = z2
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                        triNumber += 1
                                    Else
                                        quadNumber -= 1

                                        ' Band quad order x3, x4, vertex 2, edge point, differing
                                        ' from case 13 because the stored ends are swapped here.
                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3

                                        _levelQuadsD(quadNumber, 1, 0) = x4
                                        _levelQuadsD(quadNumber, 1, 1) = y4
                                        _levelQuadsD(quadNumber, 1, 2) = z4

                                        _levelQuadsD(quadNumber, 2, 0) = pointXYZ(2, 0)
                                        _levelQuadsD(quadNumber, 2, 1) = pointXYZ(2, 1)
                                        _levelQuadsD(quadNumber, 2, 2) = pointXYZ(2, 2)

                                        _levelQuadsD(quadNumber, 3, 0) = x2
                                        _levelQuadsD(quadNumber, 3, 1) = y2
                                        _levelQuadsD(quadNumber, 3, 2) = z2
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1
                                    End If

                                    ' Upper piece is vertex 2, vertex 0, edge point, keyed by the
                                    ' next level.
                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(2, 0)
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(2, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(2, 2)

                                    _levelTrianglesD(triNumber, 1, 0) = pointXYZ(0, 0)
                                    _levelTrianglesD(triNumber, 1, 1) = pointXYZ(0, 1)
                                    _levelTrianglesD(triNumber, 1, 2) = pointXYZ(0, 2)

                                    _levelTrianglesD(triNumber, 2, 0) = x2
                                    _levelTrianglesD(triNumber, 2, 1) = y2
                                    _levelTrianglesD(triNumber, 2, 2) = z2
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, nextContour)
                                    triNumber += 1

                                    ' 1st point is above the level (2nd stays belos)
                                    x3 = x2
                                    y3 = y2
                                    z3 = z2
                                    x4 = x1
                                    y4 = y1
                                    z4 = z1
                                    ' Code pair 21/31 is later matched by case 17, the same pair
                                    ' case 12 leaves.
                                    nextenc = 21 'REV
                                    encEnc = 31 'REV

                                ' Two edges are cut and vertex 2 is cut off: the quad vertex 0,
                                ' vertex 1, point on 1-2, point on 0-2 is keyed by this level and
                                ' the triangle at vertex 2 by the next. How the lower quad joins
                                ' to the previous level's segment depends on the code pair left
                                ' behind.
                                Case 15

                                    'First point is above the level
                                    deltaZ = zSum(0) - zSum(2)
                                    ' x1 is the crossing on the edge from vertex 0 to vertex 2.
                                    ' Example: d0 = -15, d2 = 5 with x of vertex 0 = 0 and of
                                    ' vertex 2 = 20 gives (-300 - 0)/(-20) = 15.
                                    x1 = (zSum(0) * pointXYZ(2, 0) - zSum(2) * pointXYZ(0, 0)) / deltaZ
                                    y1 = (zSum(0) * pointXYZ(2, 1) - zSum(2) * pointXYZ(0, 1)) / deltaZ
                                    z1 = (zSum(0) * pointXYZ(2, 2) - zSum(2) * pointXYZ(0, 2)) / deltaZ

                                    deltaZ = zSum(2) - zSum(1)
                                    ' x2 is the crossing on the edge from vertex 1 to vertex 2,
                                    ' using the same formula as case 9.
                                    x2 = (zSum(2) * pointXYZ(1, 0) - zSum(1) * pointXYZ(2, 0)) / deltaZ
                                    y2 = (zSum(2) * pointXYZ(1, 1) - zSum(1) * pointXYZ(2, 1)) / deltaZ
                                    z2 = (zSum(2) * pointXYZ(1, 2) - zSum(1) * pointXYZ(2, 2)) / deltaZ

                                    ' At the first hitting level the whole lower part is one quad
                                    ' with the triangle's own vertices.
                                    If quadNumber = 0 And polyNumber = 0 Then
                                        ' Drops a staged triangle only when exactly one is staged,
                                        ' so the quad's upper triangle then lands in slot 0; with
                                        ' two or more staged triangles none is dropped.
                                        If triNumber = 1 Then triNumber -= 1

                                        ' Order vertex 0, vertex 1, x2, x1 walks the quad's
                                        ' perimeter, so the fan split (0,1,2), (0,2,3) covers it
                                        ' without overlap.
                                        _levelQuadsD(quadNumber, 0, 0) = pointXYZ(0, 0)
                                        _levelQuadsD(quadNumber, 0, 1) = pointXYZ(0, 1)
                                        _levelQuadsD(quadNumber, 0, 2) = pointXYZ(0, 2)

                                        _levelQuadsD(quadNumber, 1, 0) = pointXYZ(1, 0)
                                        _levelQuadsD(quadNumber, 1, 1) = pointXYZ(1, 1)
                                        _levelQuadsD(quadNumber, 1, 2) = pointXYZ(1, 2)

                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2

                                        _levelQuadsD(quadNumber, 3, 0) = x1
                                        _levelQuadsD(quadNumber, 3, 1) = y1
                                        _levelQuadsD(quadNumber, 3, 2) = z1

                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1

                                    ElseIf nextenc = 13 And encEnc = 23 Then
                                        ' Pair 13/23 comes from case 9, 11 or an earlier case 15,
                                        ' whose upper piece was a triangle. The band between the
                                        ' stored segment and the new one is a quad, added as a new
                                        ' slot.
                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3

                                        _levelQuadsD(quadNumber, 1, 0) = x4
                                        _levelQuadsD(quadNumber, 1, 1) = y4
                                        _levelQuadsD(quadNumber, 1, 2) = z4

                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2

                                        _levelQuadsD(quadNumber, 3, 0) = x1
                                        _levelQuadsD(quadNumber, 3, 1) = y1
                                        _levelQuadsD(quadNumber, 3, 2) = z1

                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1

                                        ' The previous upper triangle is now covered by the new
                                        ' quad, so the counter steps back and the upper triangle
                                        ' written next overwrites it.
                                        If triNumber > 0 Then triNumber -= 1

                                    ElseIf nextenc = 12 And encEnc = 13 Then
                                        ' Pair 12/13 comes from case 18, whose upper piece was a
                                        ' quad, and the band here has five corners. Example:
                                        ' levels 5 and 15, values 0, 10, 20 at vertices 0, 1, 2:
                                        ' level 5 leaves a segment on edges 0-1 and 0-2, level 15
                                        ' cuts edges 1-2 and 0-2, and the band between them is x3,
                                        ' vertex 1, x2, x1, x4.
                                        _levelPolysD(polyNumber, 0, 0) = x3
                                        _levelPolysD(polyNumber, 0, 1) = y3
                                        _levelPolysD(polyNumber, 0, 2) = z3
                                        _levelPolysD(polyNumber, 1, 0) = pointXYZ(1, 0)
                                        _levelPolysD(polyNumber, 1, 1) = pointXYZ(1, 1)
                                        _levelPolysD(polyNumber, 1, 2) = pointXYZ(1, 2)

                                        _levelPolysD(polyNumber, 2, 0) = x2
                                        _levelPolysD(polyNumber, 2, 1) = y2
                                        _levelPolysD(polyNumber, 2, 2) = z2

                                        _levelPolysD(polyNumber, 3, 0) = x1
                                        _levelPolysD(polyNumber, 3, 1) = y1
                                        _levelPolysD(polyNumber, 3, 2) = z1

                                        _levelPolysD(polyNumber, 4, 0) = x4
                                        _levelPolysD(polyNumber, 4, 1) = y4
                                        _levelPolysD(polyNumber, 4, 2) = z4

                                        AddContourFloodColor(settings, regionColor, _levelPolysD, polyNumber, 5, precontour)
                                        ' Removes case 18's provisional upper quad, which the
                                        ' pentagon now replaces. The quad stays in the buffer but
                                        ' beyond the count, so it is not emitted.
                                        quadNumber -= 1

                                        polyNumber += 1

                                    ElseIf nextenc = 21 And encEnc = 23 Then
                                        ' Pair 21/23 comes from case 19, whose upper quad is
                                        ' replaced here by the pentagon x3, x4, x2, x1, vertex 0.
                                        _levelPolysD(polyNumber, 0, 0) = x3
                                        _levelPolysD(polyNumber, 0, 1) = y3
                                        _levelPolysD(polyNumber, 0, 2) = z3

                                        _levelPolysD(polyNumber, 1, 0) = x4
                                        _levelPolysD(polyNumber, 1, 1) = y4
                                        _levelPolysD(polyNumber, 1, 2) = z4

                                        _levelPolysD(polyNumber, 2, 0) = x2
                                        _levelPolysD(polyNumber, 2, 1) = y2
                                        _levelPolysD(polyNumber, 2, 2) = z2

                                        _levelPolysD(polyNumber, 3, 0) = x1
                                        _levelPolysD(polyNumber, 3, 1) = y1
                                        _levelPolysD(polyNumber, 3, 2) = z1

                                        _levelPolysD(polyNumber, 4, 0) = pointXYZ(0, 0)
                                        _levelPolysD(polyNumber, 4, 1) = pointXYZ(0, 1)
                                        _levelPolysD(polyNumber, 4, 2) = pointXYZ(0, 2)

                                        AddContourFloodColor(settings, regionColor, _levelPolysD, polyNumber, 5, precontour)
                                        quadNumber -= 1
                                        polyNumber += 1

                                    ElseIf nextenc = 0 And encEnc = 0 Then
                                        ' Pair 0/0 means the stored segment is a whole triangle
                                        ' edge; the last staged quad is rebuilt in place as the
                                        ' band.
                                        quadNumber -= 1

                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3

                                        _levelQuadsD(quadNumber, 1, 0) = x4
                                        _levelQuadsD(quadNumber, 1, 1) = y4
                                        _levelQuadsD(quadNumber, 1, 2) = z4

                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2

                                        _levelQuadsD(quadNumber, 3, 0) = x1
                                        _levelQuadsD(quadNumber, 3, 1) = y1
                                        _levelQuadsD(quadNumber, 3, 2) = z1

                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1

                                    End If

                                    ' Upper triangle at vertex 2, keyed by the next level and
                                    ' provisional until a higher level replaces it. If the code
                                    ' pair matched no branch above, this is the only piece this
                                    ' level adds.
                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(2, 0)
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(2, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(2, 2)

                                    _levelTrianglesD(triNumber, 1, 0) = x1
                                    _levelTrianglesD(triNumber, 1, 1) = y1
                                    _levelTrianglesD(triNumber, 1, 2) = z1

                                    _levelTrianglesD(triNumber, 2, 0) = x2
                                    _levelTrianglesD(triNumber, 2, 1) = y2
                                    _levelTrianglesD(triNumber, 2, 2) = z2
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, nextContour)
                                    triNumber += 1

                                    ' Pair 13/23 is the same one case 9 leaves, so another case 15
                                    ' at the next level joins with the same quad order.
                                    x3 = x1
                                    y3 = y1
                                    z3 = z1

                                    x4 = x2
                                    y4 = y2
                                    z4 = z2
                                    nextenc = 13
                                    encEnc = 23

                                ' Two edges are cut and vertex 1 is cut off: the quad vertex 2,
                                ' vertex 0, point on 0-1, point on 1-2 is keyed by this level, the
                                ' triangle at vertex 1 by the next.
                                Case 16
                                    deltaZ = zSum(1) - zSum(0)
                                    x1 = (zSum(1) * pointXYZ(0, 0) - zSum(0) * pointXYZ(1, 0)) / deltaZ
                                    y1 = (zSum(1) * pointXYZ(0, 1) - zSum(0) * pointXYZ(1, 1)) / deltaZ
                                    z1 = (zSum(1) * pointXYZ(0, 2) - zSum(0) * pointXYZ(1, 2)) / deltaZ

                                    deltaZ = zSum(2) - zSum(1)
                                    x2 = (zSum(2) * pointXYZ(1, 0) - zSum(1) * pointXYZ(2, 0)) / deltaZ
                                    y2 = (zSum(2) * pointXYZ(1, 1) - zSum(1) * pointXYZ(2, 1)) / deltaZ
                                    z2 = (zSum(2) * pointXYZ(1, 2) - zSum(1) * pointXYZ(2, 2)) / deltaZ

                                    ' First hit stages the whole lower quad; drops a staged
                                    ' triangle only when exactly one is staged, as in case 15.
                                    If quadNumber = 0 And polyNumber = 0 Then
                                        If triNumber = 1 Then triNumber -= 1

                                        _levelQuadsD(quadNumber, 0, 0) = pointXYZ(2, 0)
                                        _levelQuadsD(quadNumber, 0, 1) = pointXYZ(2, 1)
                                        _levelQuadsD(quadNumber, 0, 2) = pointXYZ(2, 2)

                                        _levelQuadsD(quadNumber, 1, 0) = pointXYZ(0, 0)
                                        _levelQuadsD(quadNumber, 1, 1) = pointXYZ(0, 1)
                                        _levelQuadsD(quadNumber, 1, 2) = pointXYZ(0, 2)

                                        _levelQuadsD(quadNumber, 2, 0) = x1
                                        _levelQuadsD(quadNumber, 2, 1) = y1
                                        _levelQuadsD(quadNumber, 2, 2) = z1

                                        _levelQuadsD(quadNumber, 3, 0) = x2
                                        _levelQuadsD(quadNumber, 3, 1) = y2
                                        _levelQuadsD(quadNumber, 3, 2) = z2

                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1

                                    ElseIf nextenc = 12 And encEnc = 32 Then
                                        ' Pair 12/32 comes from case 10, 13 or an earlier case 16;
                                        ' the band is the quad x3, x1, x2, x4 added as a new slot.
                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3

                                        _levelQuadsD(quadNumber, 1, 0) = x1
                                        _levelQuadsD(quadNumber, 1, 1) = y1
                                        _levelQuadsD(quadNumber, 1, 2) = z1

                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2

                                        _levelQuadsD(quadNumber, 3, 0) = x4
                                        _levelQuadsD(quadNumber, 3, 1) = y4
                                        _levelQuadsD(quadNumber, 3, 2) = z4

                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1
                                        ' The previous provisional upper triangle is superseded,
                                        ' so the upper triangle written next overwrites it.
                                        If triNumber > 0 Then triNumber -= 1

                                    ElseIf nextenc = 12 And encEnc = 13 Then
                                        ' Pair 12/13 comes from case 18; its upper quad gives way
                                        ' to the pentagon x3, x1, x2, vertex 2, x4.
                                        _levelPolysD(polyNumber, 0, 0) = x3
                                        _levelPolysD(polyNumber, 0, 1) = y3
                                        _levelPolysD(polyNumber, 0, 2) = z3

                                        _levelPolysD(polyNumber, 1, 0) = x1
                                        _levelPolysD(polyNumber, 1, 1) = y1
                                        _levelPolysD(polyNumber, 1, 2) = z1

                                        _levelPolysD(polyNumber, 2, 0) = x2
                                        _levelPolysD(polyNumber, 2, 1) = y2
                                        _levelPolysD(polyNumber, 2, 2) = z2

                                        _levelPolysD(polyNumber, 3, 0) = pointXYZ(2, 0)
                                        _levelPolysD(polyNumber, 3, 1) = pointXYZ(2, 1)
                                        _levelPolysD(polyNumber, 3, 2) = pointXYZ(2, 2)

                                        _levelPolysD(polyNumber, 4, 0) = x4
                                        _levelPolysD(polyNumber, 4, 1) = y4
                                        _levelPolysD(polyNumber, 4, 2) = z4

                                        AddContourFloodColor(settings, regionColor, _levelPolysD, polyNumber, 5, precontour)
                                        quadNumber -= 1
                                        polyNumber += 1

                                    ElseIf nextenc = 31 And encEnc = 32 Then
                                        ' Pair 31/32 comes from case 20; its upper quad gives way
                                        ' to the pentagon x3, vertex 0, x1, x2, x4.
                                        _levelPolysD(polyNumber, 0, 0) = x3
                                        _levelPolysD(polyNumber, 0, 1) = y3
                                        _levelPolysD(polyNumber, 0, 2) = z3

                                        _levelPolysD(polyNumber, 1, 0) = pointXYZ(0, 0)
                                        _levelPolysD(polyNumber, 1, 1) = pointXYZ(0, 1)
                                        _levelPolysD(polyNumber, 1, 2) = pointXYZ(0, 2)

                                        _levelPolysD(polyNumber, 2, 0) = x1
                                        _levelPolysD(polyNumber, 2, 1) = y1
                                        _levelPolysD(polyNumber, 2, 2) = z1

                                        _levelPolysD(polyNumber, 3, 0) = x2
                                        _levelPolysD(polyNumber, 3, 1) = y2
                                        _levelPolysD(polyNumber, 3, 2) = z2

                                        _levelPolysD(polyNumber, 4, 0) = x4
                                        _levelPolysD(polyNumber, 4, 1) = y4
                                        _levelPolysD(polyNumber, 4, 2) = z4

                                        AddContourFloodColor(settings, regionColor, _levelPolysD, polyNumber, 5, precontour)
                                        quadNumber -= 1
                                        polyNumber += 1

                                    ElseIf nextenc = 0 And encEnc = 0 Then
                                        ' Pair 0/0: the last staged quad is rebuilt in place from
                                        ' the stored triangle edge and the new segment.
                                        quadNumber -= 1

                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3

                                        _levelQuadsD(quadNumber, 1, 0) = x1
                                        _levelQuadsD(quadNumber, 1, 1) = y1
                                        _levelQuadsD(quadNumber, 1, 2) = z1

                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2

                                        _levelQuadsD(quadNumber, 3, 0) = x4
                                        _levelQuadsD(quadNumber, 3, 1) = y4
                                        _levelQuadsD(quadNumber, 3, 2) = z4

                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1

                                    End If

                                    ' Upper triangle at vertex 1, keyed by the next level.
                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(1, 0)
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(1, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(1, 2)

                                    _levelTrianglesD(triNumber, 1, 0) = x2
                                    _levelTrianglesD(triNumber, 1, 1) = y2
                                    _levelTrianglesD(triNumber, 1, 2) = z2

                                    _levelTrianglesD(triNumber, 2, 0) = x1
                                    _levelTrianglesD(triNumber, 2, 1) = y1
                                    _levelTrianglesD(triNumber, 2, 2) = z1
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, nextContour)
                                    triNumber += 1

                                    x3 = x1
                                    y3 = y1
                                    z3 = z1

                                    x4 = x2
                                    y4 = y2
                                    z4 = z2
                                    ' Stored pair 12/32, the same one case 10 leaves, so either
                                    ' can precede another case 16.
                                    nextenc = 12
                                    encEnc = 32

                                ' Two edges are cut and vertex 0 is cut off: the quad vertex 1,
                                ' vertex 2, point on 0-2, point on 0-1 is keyed by this level, the
                                ' triangle at vertex 0 by the next.
                                Case 17
                                    deltaZ = zSum(1) - zSum(0)
                                    x1 = (zSum(1) * pointXYZ(0, 0) - zSum(0) * pointXYZ(1, 0)) / deltaZ
                                    y1 = (zSum(1) * pointXYZ(0, 1) - zSum(0) * pointXYZ(1, 1)) / deltaZ
                                    z1 = (zSum(1) * pointXYZ(0, 2) - zSum(0) * pointXYZ(1, 2)) / deltaZ

                                    deltaZ = zSum(0) - zSum(2)
                                    x2 = (zSum(0) * pointXYZ(2, 0) - zSum(2) * pointXYZ(0, 0)) / deltaZ
                                    y2 = (zSum(0) * pointXYZ(2, 1) - zSum(2) * pointXYZ(0, 1)) / deltaZ
                                    z2 = (zSum(0) * pointXYZ(2, 2) - zSum(2) * pointXYZ(0, 2)) / deltaZ

                                    ' First hit stages the whole lower quad; drops a staged
                                    ' triangle only when exactly one is staged.
                                    If quadNumber = 0 And polyNumber = 0 Then
                                        If triNumber = 1 Then triNumber -= 1

                                        _levelQuadsD(quadNumber, 0, 0) = pointXYZ(1, 0)
                                        _levelQuadsD(quadNumber, 0, 1) = pointXYZ(1, 1)
                                        _levelQuadsD(quadNumber, 0, 2) = pointXYZ(1, 2)

                                        _levelQuadsD(quadNumber, 1, 0) = pointXYZ(2, 0)
                                        _levelQuadsD(quadNumber, 1, 1) = pointXYZ(2, 1)
                                        _levelQuadsD(quadNumber, 1, 2) = pointXYZ(2, 2)


                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2

                                        _levelQuadsD(quadNumber, 3, 0) = x1
                                        _levelQuadsD(quadNumber, 3, 1) = y1
                                        _levelQuadsD(quadNumber, 3, 2) = z1

                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1

                                    ElseIf nextenc = 21 And encEnc = 31 Then
                                        ' Pair 21/31 comes from case 12, 14 or an earlier case 17;
                                        ' the band quad x3, x4, x2, x1 is added as a new slot and
                                        ' the old upper triangle is then overwritten.
                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3

                                        _levelQuadsD(quadNumber, 1, 0) = x4
                                        _levelQuadsD(quadNumber, 1, 1) = y4
                                        _levelQuadsD(quadNumber, 1, 2) = z4

                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2

                                        _levelQuadsD(quadNumber, 3, 0) = x1
                                        _levelQuadsD(quadNumber, 3, 1) = y1
                                        _levelQuadsD(quadNumber, 3, 2) = z1

                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1
                                        If triNumber > 0 Then triNumber -= 1

                                    ElseIf nextenc = 31 And encEnc = 32 Then
                                        ' Pair 31/32 comes from case 20; its upper quad gives way
                                        ' to the pentagon x3, x2, x1, vertex 1, x4.
                                        _levelPolysD(polyNumber, 0, 0) = x3
                                        _levelPolysD(polyNumber, 0, 1) = y3
                                        _levelPolysD(polyNumber, 0, 2) = z3

                                        _levelPolysD(polyNumber, 1, 0) = x2
                                        _levelPolysD(polyNumber, 1, 1) = y2
                                        _levelPolysD(polyNumber, 1, 2) = z2

                                        _levelPolysD(polyNumber, 2, 0) = x1
                                        _levelPolysD(polyNumber, 2, 1) = y1
                                        _levelPolysD(polyNumber, 2, 2) = z1

                                        _levelPolysD(polyNumber, 3, 0) = pointXYZ(1, 0)
                                        _levelPolysD(polyNumber, 3, 1) = pointXYZ(1, 1)
                                        _levelPolysD(polyNumber, 3, 2) = pointXYZ(1, 2)

                                        _levelPolysD(polyNumber, 4, 0) = x4
                                        _levelPolysD(polyNumber, 4, 1) = y4
                                        _levelPolysD(polyNumber, 4, 2) = z4

                                        AddContourFloodColor(settings, regionColor, _levelPolysD, polyNumber, 5, precontour)
                                        quadNumber -= 1
                                        polyNumber += 1

                                    ElseIf nextenc = 21 And encEnc = 23 Then
                                        ' Pair 21/23 comes from case 19; its upper quad gives way
                                        ' to the pentagon x3, x4, vertex 2, x2, x1.
                                        _levelPolysD(polyNumber, 0, 0) = x3
                                        _levelPolysD(polyNumber, 0, 1) = y3
                                        _levelPolysD(polyNumber, 0, 2) = z3

                                        _levelPolysD(polyNumber, 1, 0) = x4
                                        _levelPolysD(polyNumber, 1, 1) = y4
                                        _levelPolysD(polyNumber, 1, 2) = z4

                                        _levelPolysD(polyNumber, 2, 0) = pointXYZ(2, 0)
                                        _levelPolysD(polyNumber, 2, 1) = pointXYZ(2, 1)
                                        _levelPolysD(polyNumber, 2, 2) = pointXYZ(2, 2)

                                        _levelPolysD(polyNumber, 3, 0) = x2
                                        _levelPolysD(polyNumber, 3, 1) = y2
                                        _levelPolysD(polyNumber, 3, 2) = z2

                                        _levelPolysD(polyNumber, 4, 0) = x1
                                        _levelPolysD(polyNumber, 4, 1) = y1
                                        _levelPolysD(polyNumber, 4, 2) = z1

                                        AddContourFloodColor(settings, regionColor, _levelPolysD, polyNumber, 5, precontour)
                                        quadNumber -= 1
                                        polyNumber += 1

                                    ElseIf nextenc = 0 And encEnc = 0 Then
                                        ' Pair 0/0: the last staged quad is rebuilt in place from
                                        ' the stored edge and the new segment.
                                        quadNumber -= 1

                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3

                                        _levelQuadsD(quadNumber, 1, 0) = x4
                                        _levelQuadsD(quadNumber, 1, 1) = y4
                                        _levelQuadsD(quadNumber, 1, 2) = z4

                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2

                                        _levelQuadsD(quadNumber, 3, 0) = x1
                                        _levelQuadsD(quadNumber, 3, 1) = y1
                                        _levelQuadsD(quadNumber, 3, 2) = z1

                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1

                                    End If

                                    '3rd point is above the level (2 stays below)

                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                    ' Upper triangle at vertex 0, keyed by the next level.
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)

                                    _levelTrianglesD(triNumber, 1, 0) = x1
                                    _levelTrianglesD(triNumber, 1, 1) = y1
                                    _levelTrianglesD(triNumber, 1, 2) = z1

                                    _levelTrianglesD(triNumber, 2, 0) = x2
                                    _levelTrianglesD(triNumber, 2, 1) = y2
                                    _levelTrianglesD(triNumber, 2, 2) = z2
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, nextContour)
                                    triNumber += 1

                                    x3 = x1
                                    y3 = y1
                                    z3 = z1

                                    x4 = x2
                                    y4 = y2
                                    z4 = z2
                                    ' Stored pair 21/31, the same one cases 12 and 14 leave.
                                    nextenc = 21
                                    encEnc = 31

                                ' Two edges are cut and vertex 0 is isolated on the lower side:
                                ' the triangle at vertex 0 is keyed by this level and the quad
                                ' vertex 1, vertex 2, point on 0-2, point on 0-1 by the next.
                                ' Example: level 5 with values 0, 10, 20 gives d = -5, 5, 15, so
                                ' x1 sits halfway from vertex 0 to vertex 1 and x2 a quarter of
                                ' the way from vertex 0 to vertex 2.
                                Case 18
                                    deltaZ = zSum(1) - zSum(0)
                                    x1 = (zSum(1) * pointXYZ(0, 0) - zSum(0) * pointXYZ(1, 0)) / deltaZ
                                    y1 = (zSum(1) * pointXYZ(0, 1) - zSum(0) * pointXYZ(1, 1)) / deltaZ
                                    z1 = (zSum(1) * pointXYZ(0, 2) - zSum(0) * pointXYZ(1, 2)) / deltaZ

                                    deltaZ = zSum(0) - zSum(2)
                                    x2 = (zSum(0) * pointXYZ(2, 0) - zSum(2) * pointXYZ(0, 0)) / deltaZ
                                    y2 = (zSum(0) * pointXYZ(2, 1) - zSum(2) * pointXYZ(0, 1)) / deltaZ
                                    z2 = (zSum(0) * pointXYZ(2, 2) - zSum(2) * pointXYZ(0, 2)) / deltaZ

                                    ' Lower piece is a triangle at the first hit, or else a
                                    ' rebuild of the last staged quad as x3, x1, x2, x4.
                                    If quadNumber = 0 And polyNumber = 0 Then
                                        If triNumber > 0 Then triNumber -= 1

                                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                        _levelTrianglesD(triNumber, 1, 0) = x1
                                        _levelTrianglesD(triNumber, 1, 1) = y1
                                        _levelTrianglesD(triNumber, 1, 2) = z1
                                        _levelTrianglesD(triNumber, 2, 0) = x2
                                        _levelTrianglesD(triNumber, 2, 1) = y2
                                        _levelTrianglesD(triNumber, 2, 2) = z2
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                        triNumber += 1
                                    Else
                                        quadNumber -= 1

                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3
                                        _levelQuadsD(quadNumber, 1, 0) = x1
                                        _levelQuadsD(quadNumber, 1, 1) = y1
                                        _levelQuadsD(quadNumber, 1, 2) = z1
                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2
                                        _levelQuadsD(quadNumber, 3, 0) = x4
                                        _levelQuadsD(quadNumber, 3, 1) = y4
                                        _levelQuadsD(quadNumber, 3, 2) = z4
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1
                                    End If

                                    ' 3rd point is above the level (2 stays below)
                                    ' 1st & 2nd points are below the level
                                    _levelQuadsD(quadNumber, 0, 0) = pointXYZ(1, 0)
                                    ' Upper piece is a quad staged in a new slot; it is
                                    ' provisional, and a following case 15 or 16 removes it by
                                    ' decrementing the quad counter.
                                    _levelQuadsD(quadNumber, 0, 1) = pointXYZ(1, 1)
                                    _levelQuadsD(quadNumber, 0, 2) = pointXYZ(1, 2)
                                    _levelQuadsD(quadNumber, 1, 0) = pointXYZ(2, 0)
                                    _levelQuadsD(quadNumber, 1, 1) = pointXYZ(2, 1)
                                    _levelQuadsD(quadNumber, 1, 2) = pointXYZ(2, 2)
                                    _levelQuadsD(quadNumber, 2, 0) = x2
                                    _levelQuadsD(quadNumber, 2, 1) = y2
                                    _levelQuadsD(quadNumber, 2, 2) = z2
                                    _levelQuadsD(quadNumber, 3, 0) = x1
                                    _levelQuadsD(quadNumber, 3, 1) = y1
                                    _levelQuadsD(quadNumber, 3, 2) = z1
                                    ' Passing 4 matches the emit loop, which reads a quad's colour
                                    ' from row 4.
                                    AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, nextContour)
                                    quadNumber += 1

                                    x3 = x1
                                    y3 = y1
                                    z3 = z1

                                    x4 = x2
                                    y4 = y2
                                    z4 = z2
                                    ' Pair 12/13 tells cases 15 and 16 that the previous upper
                                    ' piece was a quad to be replaced by a pentagon.
                                    nextenc = 12
                                    encEnc = 13

                                ' Two edges are cut and vertex 1 is isolated below: the triangle
                                ' vertex 1, x2, x1 is keyed by this level and the quad vertex 2,
                                ' vertex 0, x1, x2 by the next.
                                Case 19
                                    deltaZ = zSum(1) - zSum(0)
                                    x1 = (zSum(1) * pointXYZ(0, 0) - zSum(0) * pointXYZ(1, 0)) / deltaZ
                                    y1 = (zSum(1) * pointXYZ(0, 1) - zSum(0) * pointXYZ(1, 1)) / deltaZ
                                    z1 = (zSum(1) * pointXYZ(0, 2) - zSum(0) * pointXYZ(1, 2)) / deltaZ

                                    deltaZ = zSum(2) - zSum(1)
                                    x2 = (zSum(2) * pointXYZ(1, 0) - zSum(1) * pointXYZ(2, 0)) / deltaZ
                                    y2 = (zSum(2) * pointXYZ(1, 1) - zSum(1) * pointXYZ(2, 1)) / deltaZ
                                    z2 = (zSum(2) * pointXYZ(1, 2) - zSum(1) * pointXYZ(2, 2)) / deltaZ

                                    If quadNumber = 0 And polyNumber = 0 Then
                                        If triNumber > 0 Then triNumber -= 1

                                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(1, 0)
                                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(1, 1)
                                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(1, 2)
                                        _levelTrianglesD(triNumber, 1, 0) = x2
                                        _levelTrianglesD(triNumber, 1, 1) = y2
                                        _levelTrianglesD(triNumber, 1, 2) = z2
                                        _levelTrianglesD(triNumber, 2, 0) = x1
                                        _levelTrianglesD(triNumber, 2, 1) = y1
                                        _levelTrianglesD(triNumber, 2, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                        triNumber += 1
                                    Else
                                        quadNumber -= 1

                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3
                                        _levelQuadsD(quadNumber, 1, 0) = x4
                                        _levelQuadsD(quadNumber, 1, 1) = y4
                                        _levelQuadsD(quadNumber, 1, 2) = z4
                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2
                                        _levelQuadsD(quadNumber, 3, 0) = x1
                                        _levelQuadsD(quadNumber, 3, 1) = y1
                                        _levelQuadsD(quadNumber, 3, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1
                                    End If

                                    ' 3rd point is below the level (1st & 2nd stay above)
                                    _levelQuadsD(quadNumber, 0, 0) = pointXYZ(2, 0)
                                    ' Upper quad staged in a new slot; a following case 15 or 17
                                    ' turns it into a pentagon through pair 21/23.
                                    _levelQuadsD(quadNumber, 0, 1) = pointXYZ(2, 1)
                                    _levelQuadsD(quadNumber, 0, 2) = pointXYZ(2, 2)
                                    _levelQuadsD(quadNumber, 1, 0) = pointXYZ(0, 0)
                                    _levelQuadsD(quadNumber, 1, 1) = pointXYZ(0, 1)
                                    _levelQuadsD(quadNumber, 1, 2) = pointXYZ(0, 2)
                                    _levelQuadsD(quadNumber, 2, 0) = x1
                                    _levelQuadsD(quadNumber, 2, 1) = y1
                                    _levelQuadsD(quadNumber, 2, 2) = z1
                                    _levelQuadsD(quadNumber, 3, 0) = x2
                                    _levelQuadsD(quadNumber, 3, 1) = y2
                                    _levelQuadsD(quadNumber, 3, 2) = z2
                                    AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, nextContour)
                                    quadNumber += 1

                                    x3 = x1
                                    y3 = y1
                                    z3 = z1

                                    x4 = x2
                                    y4 = y2
                                    z4 = z2
                                    nextenc = 21
                                    encEnc = 23

                                ' Two edges are cut and vertex 2 is isolated below: the triangle
                                ' vertex 2, x1, x2 is keyed by this level and the quad vertex 0,
                                ' vertex 1, x2, x1 by the next.
                                Case 20
                                    deltaZ = zSum(0) - zSum(2)
                                    x1 = (zSum(0) * pointXYZ(2, 0) - zSum(2) * pointXYZ(0, 0)) / deltaZ
                                    y1 = (zSum(0) * pointXYZ(2, 1) - zSum(2) * pointXYZ(0, 1)) / deltaZ
                                    z1 = (zSum(0) * pointXYZ(2, 2) - zSum(2) * pointXYZ(0, 2)) / deltaZ

                                    deltaZ = zSum(2) - zSum(1)
                                    x2 = (zSum(2) * pointXYZ(1, 0) - zSum(1) * pointXYZ(2, 0)) / deltaZ
                                    y2 = (zSum(2) * pointXYZ(1, 1) - zSum(1) * pointXYZ(2, 1)) / deltaZ
                                    z2 = (zSum(2) * pointXYZ(1, 2) - zSum(1) * pointXYZ(2, 2)) / deltaZ

                                    If quadNumber = 0 And polyNumber = 0 Then
                                        If triNumber > 0 Then triNumber -= 1

                                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(2, 0)
                                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(2, 1)
                                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(2, 2)
                                        _levelTrianglesD(triNumber, 1, 0) = x1
                                        _levelTrianglesD(triNumber, 1, 1) = y1
                                        _levelTrianglesD(triNumber, 1, 2) = z1
                                        _levelTrianglesD(triNumber, 2, 0) = x2
                                        _levelTrianglesD(triNumber, 2, 1) = y2
                                        _levelTrianglesD(triNumber, 2, 2) = z2
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                        triNumber += 1
                                    Else
                                        quadNumber -= 1

                                        _levelQuadsD(quadNumber, 0, 0) = x3
                                        _levelQuadsD(quadNumber, 0, 1) = y3
                                        _levelQuadsD(quadNumber, 0, 2) = z3
                                        _levelQuadsD(quadNumber, 1, 0) = x1
                                        _levelQuadsD(quadNumber, 1, 1) = y1
                                        _levelQuadsD(quadNumber, 1, 2) = z1
                                        _levelQuadsD(quadNumber, 2, 0) = x2
                                        _levelQuadsD(quadNumber, 2, 1) = y2
                                        _levelQuadsD(quadNumber, 2, 2) = z2
                                        _levelQuadsD(quadNumber, 3, 0) = x4
                                        _levelQuadsD(quadNumber, 3, 1) = y4
                                        _levelQuadsD(quadNumber, 3, 2) = z4
                                        AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, precontour)
                                        quadNumber += 1
                                    End If

                                    ' Upper quad staged in a new slot; a following case 16 or 17
                                    ' turns it into a pentagon through pair 31/32.
                                    _levelQuadsD(quadNumber, 0, 0) = pointXYZ(0, 0)
                                    _levelQuadsD(quadNumber, 0, 1) = pointXYZ(0, 1)
                                    _levelQuadsD(quadNumber, 0, 2) = pointXYZ(0, 2)
                                    _levelQuadsD(quadNumber, 1, 0) = pointXYZ(1, 0)
                                    _levelQuadsD(quadNumber, 1, 1) = pointXYZ(1, 1)
                                    _levelQuadsD(quadNumber, 1, 2) = pointXYZ(1, 2)
                                    _levelQuadsD(quadNumber, 2, 0) = x2
                                    _levelQuadsD(quadNumber, 2, 1) = y2
                                    _levelQuadsD(quadNumber, 2, 2) = z2
                                    _levelQuadsD(quadNumber, 3, 0) = x1
                                    _levelQuadsD(quadNumber, 3, 1) = y1
                                    _levelQuadsD(quadNumber, 3, 2) = z1
                                    AddContourFloodColor(settings, regionColor, _levelQuadsD, quadNumber, 4, nextContour)
                                    quadNumber += 1

                                    x3 = x1
                                    y3 = y1
                                    z3 = z1

                                    x4 = x2
                                    y4 = y2
                                    z4 = z2

                                    ' Pair 31/32 is matched by cases 16 and 17.
                                    nextenc = 31
                                    encEnc = 32

                                ' Whole triangle keyed by this level, added on every level that
                                ' selects this case without checking the counters.
                                Case 22
                                    _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                                    _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                                    _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                                    _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                                    _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                                    _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, precontour)
                                    triNumber += 1
                                ' Table values not listed here add nothing for this level and
                                ' leave the counters and stored segment as they were.
                                Case Else
                                    'do nothing
                            End Select
                        End If
                    Next
                    ' No level fell inside [zMin, zMax], so the triangle lies within one band and
                    ' is added once whole.
                    If oneContourHit = False Then
                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                        _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                        _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                        _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                        _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                        _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                        _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                        ' The mean value is mapped to a band index by the colour map, and the
                        ' level one index higher is used as the colour key, consistent with keying
                        ' each piece by the level above it. Example: levels 0, 10, 20 and values
                        ' 12, 14, 16 give mean 14, whose index's successor is looked up.
                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, settings.GetColorMap().TheLevelFromIndex((settings.GetColorMap().ContourIndex(CSng(eZ)) + 1)))
                        triNumber += 1
                    End If
                Else
                    ' Entire triangle below the lowest level: one whole piece keyed by its own
                    ' maximum.
                    If zMax < contourValue(0) Then
                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                        _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                        _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                        _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                        _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                        _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                        _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, zMax)
                        triNumber += 1
                    ElseIf zMin > contourValue(contourValue.Length - 1) Then
                        ' Entire triangle above the highest level: one whole piece keyed by its
                        ' own minimum. When neither test holds, as with NaN values or a
                        ' Double.MaxValue vertex not above the top level, nothing is added.
                        _levelTrianglesD(triNumber, 0, 0) = pointXYZ(0, 0)
                        _levelTrianglesD(triNumber, 0, 1) = pointXYZ(0, 1)
                        _levelTrianglesD(triNumber, 0, 2) = pointXYZ(0, 2)
                        _levelTrianglesD(triNumber, 1, 0) = pointXYZ(1, 0)
                        _levelTrianglesD(triNumber, 1, 1) = pointXYZ(1, 1)
                        _levelTrianglesD(triNumber, 1, 2) = pointXYZ(1, 2)
                        _levelTrianglesD(triNumber, 2, 0) = pointXYZ(2, 0)
                        _levelTrianglesD(triNumber, 2, 1) = pointXYZ(2, 1)
                        _levelTrianglesD(triNumber, 2, 2) = pointXYZ(2, 2)
                        AddContourFloodColor(settings, regionColor, _levelTrianglesD, triNumber, 3, zMin)
                        triNumber += 1
                    End If
                End If

                ' Staged triangles are added as they are, with the colour taken from row 3 of
                ' each.
                For i = 0 To triNumber - 1
                    ' CByte rounds each stored colour component to the nearest integer and raises
                    ' OverflowException for values outside 0 to 255.
                    Dim clr = {CByte(_levelTrianglesD(i, 3, 0)), CByte(_levelTrianglesD(i, 3, 1)), CByte(_levelTrianglesD(i, 3, 2))}
                    fill.Add(New ContourFillTriangled(regionNumber, clr, _levelTrianglesD(i, 0, 0), _levelTrianglesD(i, 0, 1), _levelTrianglesD(i, 0, 2),
                                                      _levelTrianglesD(i, 1, 0), _levelTrianglesD(i, 1, 1), _levelTrianglesD(i, 1, 2),
                                                      _levelTrianglesD(i, 2, 0), _levelTrianglesD(i, 2, 1), _levelTrianglesD(i, 2, 2)))
                Next

                ' Each quad becomes two triangles fanned from vertex 0: (0,1,2) and (0,2,3), both
                ' with the colour from row 4.
                For i = 0 To quadNumber - 1
                    Dim clr = {CByte(_levelQuadsD(i, 4, 0)), CByte(_levelQuadsD(i, 4, 1)), CByte(_levelQuadsD(i, 4, 2))}
                    fill.Add(New ContourFillTriangled(regionNumber, clr, _levelQuadsD(i, 0, 0), _levelQuadsD(i, 0, 1), _levelQuadsD(i, 0, 2),
                                                      _levelQuadsD(i, 1, 0), _levelQuadsD(i, 1, 1), _levelQuadsD(i, 1, 2),
                                                      _levelQuadsD(i, 2, 0), _levelQuadsD(i, 2, 1), _levelQuadsD(i, 2, 2)))
                    ' Second half of the quad shares the diagonal from vertex 0 to vertex 2 with
                    ' the first, so the pair covers the quad only when its vertices were stored in
                    ' perimeter order.
                    fill.Add(New ContourFillTriangled(regionNumber, clr, _levelQuadsD(i, 0, 0), _levelQuadsD(i, 0, 1), _levelQuadsD(i, 0, 2),
                                                      _levelQuadsD(i, 2, 0), _levelQuadsD(i, 2, 1), _levelQuadsD(i, 2, 2),
                                                      _levelQuadsD(i, 3, 0), _levelQuadsD(i, 3, 1), _levelQuadsD(i, 3, 2)))
                Next

                ' Each five-vertex piece becomes three triangles fanned from vertex 0, with the
                ' colour from row 5.
                For i = 0 To polyNumber - 1
                    Dim clr = {CByte(_levelPolysD(i, 5, 0)), CByte(_levelPolysD(i, 5, 1)), CByte(_levelPolysD(i, 5, 2))}
                    fill.Add(New ContourFillTriangled(regionNumber, clr, _levelPolysD(i, 0, 0), _levelPolysD(i, 0, 1), _levelPolysD(i, 0, 2),
                                                      _levelPolysD(i, 1, 0), _levelPolysD(i, 1, 1), _levelPolysD(i, 1, 2),
                                                      _levelPolysD(i, 2, 0), _levelPolysD(i, 2, 1), _levelPolysD(i, 2, 2)))
                    fill.Add(New ContourFillTriangled(regionNumber, clr, _levelPolysD(i, 0, 0), _levelPolysD(i, 0, 1), _levelPolysD(i, 0, 2),
                                                      _levelPolysD(i, 2, 0), _levelPolysD(i, 2, 1), _levelPolysD(i, 2, 2),
                                                      _levelPolysD(i, 3, 0), _levelPolysD(i, 3, 1), _levelPolysD(i, 3, 2)))
                    ' Last fan triangle (0,3,4) closes the pentagon; together the three triangles
                    ' share the diagonals 0-2 and 0-3.
                    fill.Add(New ContourFillTriangled(regionNumber, clr, _levelPolysD(i, 0, 0), _levelPolysD(i, 0, 1), _levelPolysD(i, 0, 2),
                                                      _levelPolysD(i, 3, 0), _levelPolysD(i, 3, 1), _levelPolysD(i, 3, 2),
                                                      _levelPolysD(i, 4, 0), _levelPolysD(i, 4, 1), _levelPolysD(i, 4, 2)))
                Next
            End Sub

        End Class

    End Class
End Namespace
