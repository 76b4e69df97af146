' Cuts one mesh triangle into flat-colored pieces, one per band between consecutive contour
' levels, and adds them to a fill list as triangles. For each level inside the triangle's value
' range, the signs of the vertex values minus that level select a case from the contouring case
' table. The case writes a piece colored with that level (iLNow) and one colored with the next
' level (iLNext) into shared scratch arrays of triangles, quads and polygons. Stored cut points
' and codes let each level replace or join the piece the previous level left. Triangles outside or
' between levels are added whole, and quads and polygons are finally fanned into triangles.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIABaseClass

Namespace CalroTec.Algorithms

    Partial Public Class Contouring

        Partial Private Class ContouringCalculator

            'Flood Contours 3D
            Public Overloads Shared Sub CalculateContourFlood3D_Triangle(ByVal fill As ContourFilld, ByVal settings As SYMENIAContourSettings, ByVal contourValue As Single(), ByVal regionNumber As Integer, ByVal regionColor As Byte(), ByVal pointXYZ As Single(,), ByVal pointValues As Single())
                ' index, index0 and index1 hold the sign (-1, 0 or +1) of vertices 0, 1 and 2
                ' against the current level and are recomputed for every level in range. index2 is
                ' the case number read from the table with those signs as indices, and it alone
                ' decides which branch of the Select runs.
                Dim index, index0, index1, index2 As Integer
                ' delta(i) is the value at vertex i minus the current level. Its sign picks the
                ' case and its size weights every edge interpolation, so it is taken from the real
                ' level before iLNow may be replaced by zMin for coloring.
                Dim delta(2) As Single
                ' Only the fallback after the level loop reads it, to choose the band of a
                ' triangle that no level crosses; vertex values 12, 14 and 16 give 14.
                Dim zc As Single = (pointValues(0) + pointValues(1) + pointValues(2)) / 3 'centroid value used for contour on center
                ' zMax and zMin bound the three vertex values and choose between the band loop,
                ' the below-all branch and the above-all branch. They also limit which levels
                ' count as cutting: values 5, 15 and 25 give zMax 25 and zMin 5.
                Dim zMax As Single = Math.Max(pointValues(0), pointValues(1))
                zMax = Math.Max(zMax, pointValues(2))
                Dim zMin As Single = Math.Min(pointValues(0), pointValues(1))
                zMin = Math.Min(zMin, pointValues(2))
                ' In every case one set of pieces gets iLNow and the other iLNext as its color
                ' value. iLNext never enters the geometry; iLNow sets the deltas, but only before
                ' it may be replaced for coloring.
                Dim iLNow, iLNext As Single ' current & next color band value
                ' Their meaning changes by case. In cases 9 to 14 x0/y0/z0 is the vertex the cut
                ' passes through and x1/y1/z1 the crossing on the opposite edge. In cases 15 to 20
                ' both are edge crossings, on the edges named in each case's solve comments.
                Dim x0, y0, x1, y1 As Single 'intersection points
                Dim z0, z1 As Single

                ' These are row counts into the shared _levelTrianglesF, _levelQuadsF and
                ' _levelPolysF arrays. They start at zero on each call, so rows left by an earlier
                ' call are overwritten, and only rows below the final counts reach fill. Several
                ' cases step a count back by one so the next write reuses the last row, which is
                ' how a piece from the previous level is replaced. Since the arrays are shared
                ' across calls, calls must not overlap.
                Dim numLevelTriangles As Integer = 0
                Dim numLevelQuads As Integer = 0
                Dim numLevelPolys As Integer = 0
                ' Codes for the last stored cut: -1 after case 2, 0 after cases 4, 6 and 8, and
                ' two digits after cases 9 to 20, where each code's digits are the one-based end
                ' vertices of an edge holding the matching prev point (13 is edge 0-2). Pairings:
                ' 13/23 from cases 9, 11 and 15 is matched by 15. 12/32 from 10, 13 and 16 is
                ' matched by 16. 21/31 from 12, 14 and 17 is matched by 17. 12/13 from 18, 21/23
                ' from 19 and 31/32 from 20 are matched by two of cases 15, 16 and 17 each.
                Dim prevx, prevy As Integer ' kind of the previous piece
                ' These are the two points of the last cut line, stored by cases 4, 6, 8 and 9 to
                ' 20, so the next level can bound its piece by this level's cut. Like every
                ' uninitialized Single local they start at 0.
                Dim prevx0, prevy0, prevz0 As Single ' previous interpolated line points for polys
                Dim prevx1, prevy1, prevz1 As Single
                ' deltaz is the denominator of each edge interpolation, the difference of the two
                ' end deltas. When the ends have opposite signs it is nonzero, and the division
                ' gives the point where the linearly interpolated value equals the level.
                Dim deltaz As Single

                ' The first element is treated as the lowest level and the last as the highest,
                ' and the array must hold at least one element or the index throws. With levels
                ' {0, 10, 20}, values 5, 15, 25 enter the band loop, values -3, -2, -1 take the
                ' below branch, and values 22, 24, 30 the above branch. A triangle whose largest
                ' value reaches Single.MaxValue skips the loop and is added only if its smallest
                ' value lies above the last level.
                If zMax >= contourValue(0) And zMin <= contourValue(contourValue.Length - 1) And zMax < Single.MaxValue Then
                    ' This flag turns True as soon as any level falls inside the triangle's range.
                    ' If it is still False after the loop, no level crosses the triangle and the
                    ' fallback adds it whole.
                    Dim noneDrawn As Boolean = False
                    ' Both flags come from the color map once per call. They only widen the outer
                    ' bands, changing the color value of the first level's iLNow pieces and the
                    ' last level's iLNext pieces.
                    Dim minOutofRange As Boolean = settings.GetColorMap.ContourOutOfRange(zMin)
                    Dim maxOutofRange As Boolean = settings.GetColorMap.ContourOutOfRange(zMax)
                    ' Levels are visited in array order, and the order matters: each case may
                    ' replace or join what the previous level stored through the row counts and
                    ' the prev state. Trace with levels {0, 10, 20} and values 5, 15, 25: level 0
                    ' is skipped; level 10 gives deltas -5, 5, 15, signs (-1, +1, +1) and iLNext
                    ' 20; level 20 gives deltas -15, -5, 5, signs (-1, -1, +1) and iLNext 25.
                    For i0 As Integer = 0 To contourValue.Length - 1
                        iLNow = contourValue(i0)
                        ' Above the last level there is no next level, so that band is colored
                        ' with the triangle's own maximum. With levels {0, 10, 20} and zMax 25,
                        ' the last level's iLNext pieces get 25.
                        iLNext = zMax 'use zMax to get the last contour band done
                        If i0 < contourValue.Length - 1 Then
                            iLNext = contourValue(i0 + 1)
                        End If
                        ' Both ends are inclusive, so a level equal to a vertex value still cuts
                        ' and gives that vertex a zero delta. Levels outside the range are skipped
                        ' without touching the counts or the prev state.
                        If zMin <= iLNow And iLNow <= zMax Then
                            noneDrawn = True
                            For ii As Integer = 0 To 2
                                delta(ii) = pointValues(ii) - iLNow
                            Next
                            'determine the triangle case (a vertex on the cutting plane is neither > nor <)
                            index = 0
                            index0 = 0
                            index1 = 0
                            ' Each test is strict, so a delta of exactly 0 keeps its sign at 0.
                            ' For example, deltas (-5, 0, 15) give signs (-1, 0, +1), which become
                            ' table indices (0, 1, 2).
                            If delta(0) > 0 Then
                                index = 1
                            ElseIf delta(0) < 0 Then
                                index = -1
                            End If
                            If delta(1) > 0 Then
                                index0 = 1
                            ElseIf delta(1) < 0 Then
                                index0 = -1
                            End If
                            If delta(2) > 0 Then
                                index1 = 1
                            ElseIf delta(2) < 0 Then
                                index1 = -1
                            End If
                            ' When the color map reports zMin out of range, the first level's
                            ' iLNow pieces take zMin as their color value instead of the level.
                            ' The cut position is unaffected because the deltas were computed
                            ' above.
                            If minOutofRange AndAlso i0 = 0 Then iLNow = zMin
                            If maxOutofRange AndAlso i0 = contourValue.Length - 1 Then iLNext = zMax
                            ' Signs -1..+1 shift to indices 0..2 of the three-dimensional case
                            ' table, giving 27 sign combinations. The branches below handle case
                            ' numbers 1 to 20 and 22; any other number, such as 0 or 21, falls to
                            ' Case Else and adds nothing for this level.
                            index2 = Contouring.caseTabFlood()(index + 1, index0 + 1, index1 + 1)
                            Select Case index2
                                ' This writes the whole triangle in the iLNow color, but only
                                ' while no triangle is stored; quads and polygons are not checked.
                                ' Continue For skips to the next level, because the loop over the
                                ' three deltas has already closed.
                                Case 1
                                    If numLevelTriangles <> 0 Then Continue For
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(1, 0)
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(1, 1)
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(1, 2)
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = pointXYZ(2, 0)
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = pointXYZ(2, 1)
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                    numLevelTriangles = numLevelTriangles + 1
                                ' The whole triangle is appended in the iLNext color with no check
                                ' of the counts; the prev points keep whatever the last case
                                ' stored.
                                Case 2
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(1, 0)
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(1, 1)
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(1, 2)
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = pointXYZ(2, 0)
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = pointXYZ(2, 1)
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNext)
                                    numLevelTriangles = numLevelTriangles + 1
                                    ' Codes of -1 match none of the prev-code branches in cases
                                    ' 15, 16 and 17. After this case, those cases add an iLNow
                                    ' quad only through their first branch, which runs when no
                                    ' quad or polygon exists yet.
                                    prevx = -1
                                    prevy = -1
                                ' This writes the whole triangle in the iLNow color only when no
                                ' triangle, quad or polygon has been stored by an earlier level;
                                ' otherwise the level is skipped. The guard tests all three
                                ' counts, unlike case 1, which tests triangles only.
                                Case 3
                                    If numLevelTriangles <> 0 Or numLevelQuads <> 0 Or numLevelPolys <> 0 Then Continue For
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(1, 0)
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(1, 1)
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(1, 2)
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = pointXYZ(2, 0)
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = pointXYZ(2, 1)
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                    numLevelTriangles = numLevelTriangles + 1
                                ' The whole triangle is colored with iLNext but stored as a quad.
                                ' That way a later case 9 to 14 or 18 to 20 takes its quad branch,
                                ' and a later case 15, 16 or 17 takes its 0/0 branch, and both
                                ' overwrite this row.
                                Case 4
                                    _levelQuadsF(numLevelQuads, 0, 0) = pointXYZ(0, 0)
                                    _levelQuadsF(numLevelQuads, 0, 1) = pointXYZ(0, 1)
                                    _levelQuadsF(numLevelQuads, 0, 2) = pointXYZ(0, 2)
                                    _levelQuadsF(numLevelQuads, 1, 0) = pointXYZ(1, 0)
                                    _levelQuadsF(numLevelQuads, 1, 1) = pointXYZ(1, 1)
                                    _levelQuadsF(numLevelQuads, 1, 2) = pointXYZ(1, 2)
                                    _levelQuadsF(numLevelQuads, 2, 0) = pointXYZ(2, 0)
                                    _levelQuadsF(numLevelQuads, 2, 1) = pointXYZ(2, 1)
                                    _levelQuadsF(numLevelQuads, 2, 2) = pointXYZ(2, 2)
                                    ' Point 3 repeats vertex 2 so the three-point piece fits the
                                    ' four-point quad layout; at output its second fan triangle
                                    ' (0, 2, 3) has no area.
                                    _levelQuadsF(numLevelQuads, 3, 0) = pointXYZ(2, 0)
                                    _levelQuadsF(numLevelQuads, 3, 1) = pointXYZ(2, 1)
                                    _levelQuadsF(numLevelQuads, 3, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNext)
                                    numLevelQuads = numLevelQuads + 1
                                    ' Vertices 0 and 1 become the stored cut, the edge that the
                                    ' next level's piece is built against.
                                    prevx0 = pointXYZ(0, 0)
                                    prevy0 = pointXYZ(0, 1)
                                    prevz0 = pointXYZ(0, 2)
                                    prevx1 = pointXYZ(1, 0)
                                    prevy1 = pointXYZ(1, 1)
                                    prevz1 = pointXYZ(1, 2)
                                    ' Codes 0/0 send a following case 15, 16 or 17 to its last
                                    ' branch, which steps the quad count back and rewrites this
                                    ' row. Zero is also what these locals hold before any case
                                    ' sets them.
                                    prevx = 0
                                    prevy = 0
                                ' Same as case 3: the whole triangle in the iLNow color, only when
                                ' nothing at all has been stored yet.
                                Case 5
                                    If numLevelTriangles <> 0 Or numLevelQuads <> 0 Or numLevelPolys <> 0 Then Continue For
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(1, 0)
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(1, 1)
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(1, 2)
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = pointXYZ(2, 0)
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = pointXYZ(2, 1)
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                    numLevelTriangles = numLevelTriangles + 1
                                ' Same as case 4: the whole triangle as a quad with vertex 2
                                ' repeated, colored with iLNext. Here the stored edge is vertices
                                ' 1 and 2.
                                Case 6
                                    _levelQuadsF(numLevelQuads, 0, 0) = pointXYZ(0, 0)
                                    _levelQuadsF(numLevelQuads, 0, 1) = pointXYZ(0, 1)
                                    _levelQuadsF(numLevelQuads, 0, 2) = pointXYZ(0, 2)
                                    _levelQuadsF(numLevelQuads, 1, 0) = pointXYZ(1, 0)
                                    _levelQuadsF(numLevelQuads, 1, 1) = pointXYZ(1, 1)
                                    _levelQuadsF(numLevelQuads, 1, 2) = pointXYZ(1, 2)
                                    _levelQuadsF(numLevelQuads, 2, 0) = pointXYZ(2, 0)
                                    _levelQuadsF(numLevelQuads, 2, 1) = pointXYZ(2, 1)
                                    _levelQuadsF(numLevelQuads, 2, 2) = pointXYZ(2, 2)
                                    _levelQuadsF(numLevelQuads, 3, 0) = pointXYZ(2, 0)
                                    _levelQuadsF(numLevelQuads, 3, 1) = pointXYZ(2, 1)
                                    _levelQuadsF(numLevelQuads, 3, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNext)
                                    numLevelQuads = numLevelQuads + 1
                                    prevx0 = pointXYZ(1, 0)
                                    prevy0 = pointXYZ(1, 1)
                                    prevz0 = pointXYZ(1, 2)
                                    prevx1 = pointXYZ(2, 0)
                                    prevy1 = pointXYZ(2, 1)
                                    prevz1 = pointXYZ(2, 2)
                                    prevx = 0
                                    prevy = 0
                                ' This is the third guarded whole-triangle case. Like cases 3 and
                                ' 5 it leaves the prev points and codes untouched, so a later
                                ' level still stitches to the cut stored before it.
                                Case 7
                                    If numLevelTriangles <> 0 Or numLevelQuads <> 0 Or numLevelPolys <> 0 Then Continue For
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(1, 0)
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(1, 1)
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(1, 2)
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = pointXYZ(2, 0)
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = pointXYZ(2, 1)
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                    numLevelTriangles = numLevelTriangles + 1
                                ' Same as cases 4 and 6, with the stored edge running from vertex
                                ' 0 to vertex 2.
                                Case 8
                                    _levelQuadsF(numLevelQuads, 0, 0) = pointXYZ(0, 0)
                                    _levelQuadsF(numLevelQuads, 0, 1) = pointXYZ(0, 1)
                                    _levelQuadsF(numLevelQuads, 0, 2) = pointXYZ(0, 2)
                                    _levelQuadsF(numLevelQuads, 1, 0) = pointXYZ(1, 0)
                                    _levelQuadsF(numLevelQuads, 1, 1) = pointXYZ(1, 1)
                                    _levelQuadsF(numLevelQuads, 1, 2) = pointXYZ(1, 2)
                                    _levelQuadsF(numLevelQuads, 2, 0) = pointXYZ(2, 0)
                                    _levelQuadsF(numLevelQuads, 2, 1) = pointXYZ(2, 1)
                                    _levelQuadsF(numLevelQuads, 2, 2) = pointXYZ(2, 2)
                                    _levelQuadsF(numLevelQuads, 3, 0) = pointXYZ(2, 0)
                                    _levelQuadsF(numLevelQuads, 3, 1) = pointXYZ(2, 1)
                                    _levelQuadsF(numLevelQuads, 3, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNext)
                                    numLevelQuads = numLevelQuads + 1
                                    prevx0 = pointXYZ(0, 0)
                                    prevy0 = pointXYZ(0, 1)
                                    prevz0 = pointXYZ(0, 2)
                                    prevx1 = pointXYZ(2, 0)
                                    prevy1 = pointXYZ(2, 1)
                                    prevz1 = pointXYZ(2, 2)
                                    prevx = 0
                                    prevy = 0
                                ' The cut runs through vertex 0 and crosses edge 1-2. The iLNow
                                ' piece is vertex 0, vertex 1 and the crossing; the iLNext piece
                                ' is vertex 0, the crossing and vertex 2.
                                Case 9
                                    'solve for the line 1 - 2
                                    x0 = pointXYZ(0, 0)
                                    ' x0/y0/z0 keep vertex 0 itself, because the cut passes
                                    ' through it and only the opposite edge needs interpolating.
                                    y0 = pointXYZ(0, 1)
                                    z0 = pointXYZ(0, 2)
                                    ' Example: delta(1) = -2, delta(2) = 6, vertex 1 at x = 1 and
                                    ' vertex 2 at x = 9 give deltaz = 8 and x1 = (6*1 - (-2)*9) /
                                    ' 8 = 3. That point is a quarter of the way from vertex 1,
                                    ' where the interpolated value meets the level.
                                    deltaz = delta(2) - delta(1)
                                    ' The crossing is p1 + t(p2 - p1) with t = delta(1) /
                                    ' (delta(1) - delta(2)). Expanded, it becomes this weighted
                                    ' form, where each end is weighted by the other end's delta;
                                    ' the same pattern serves every edge below.
                                    x1 = ((delta(2) * pointXYZ(1, 0)) - (delta(1) * pointXYZ(2, 0))) / deltaz
                                    y1 = ((delta(2) * pointXYZ(1, 1)) - (delta(1) * pointXYZ(2, 1))) / deltaz
                                    z1 = ((delta(2) * pointXYZ(1, 2)) - (delta(1) * pointXYZ(2, 2))) / deltaz
                                    ' If only triangles are stored so far, the iLNow piece is
                                    ' written as a triangle. Once any quad or polygon is stored,
                                    ' the last quad row is rewritten instead.
                                    If numLevelQuads = 0 And numLevelPolys = 0 Then
                                        If numLevelTriangles > 0 Then
                                            ' Stepping back makes the write below land on the last
                                            ' triangle row, which replaces the triangle stored
                                            ' there. With no triangle stored yet, it simply
                                            ' appends.
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                        _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                        _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(1, 0)
                                        _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(1, 1)
                                        _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(1, 2)
                                        _levelTrianglesF(numLevelTriangles, 2, 0) = x1
                                        _levelTrianglesF(numLevelTriangles, 2, 1) = y1
                                        _levelTrianglesF(numLevelTriangles, 2, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                        numLevelTriangles = numLevelTriangles + 1
                                    Else
                                        ' The last quad row is rewritten as the band between the
                                        ' previous cut and this one: prev0, prev1, the crossing
                                        ' and vertex 0, colored with iLNow. The count is stepped
                                        ' back so the row is reused, then restored after the
                                        ' write.
                                        numLevelQuads = numLevelQuads - 1
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 1, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 1, 2) = prevz1
                                        _levelQuadsF(numLevelQuads, 2, 0) = x1
                                        _levelQuadsF(numLevelQuads, 2, 1) = y1
                                        _levelQuadsF(numLevelQuads, 2, 2) = z1
                                        _levelQuadsF(numLevelQuads, 3, 0) = pointXYZ(0, 0)
                                        _levelQuadsF(numLevelQuads, 3, 1) = pointXYZ(0, 1)
                                        _levelQuadsF(numLevelQuads, 3, 2) = pointXYZ(0, 2)
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    End If
                                    ' The iLNext piece is always appended as a new triangle, so
                                    ' after this case the last triangle row holds it for a
                                    ' following level to replace or release.
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = x1
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = y1
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = z1
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = pointXYZ(2, 0)
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = pointXYZ(2, 1)
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNext)
                                    numLevelTriangles = numLevelTriangles + 1
                                    ' The stored cut is vertex 0 followed by the crossing, with
                                    ' codes 13 and 23. A following case 15 matches exactly this
                                    ' pair and adds a quad between this cut and its own.
                                    prevx0 = x0
                                    prevy0 = y0
                                    prevz0 = z0
                                    prevx1 = x1
                                    prevy1 = y1
                                    prevz1 = z1
                                    prevx = 13
                                    prevy = 23
                                ' This uses the same cut as case 9, through vertex 0 and across
                                ' edge 1-2, with the sides swapped. The iLNow piece is vertex 0,
                                ' the crossing and vertex 2; the iLNext piece is vertex 0, vertex
                                ' 1 and the crossing.
                                Case 10
                                    'solve for the line 1 - 2
                                    x0 = pointXYZ(0, 0)
                                    y0 = pointXYZ(0, 1)
                                    z0 = pointXYZ(0, 2)
                                    ' Example with the opposite sign order: delta(1) = 3 and
                                    ' delta(2) = -1 give deltaz = -4, so the crossing lies three
                                    ' quarters of the way from vertex 1 to vertex 2.
                                    deltaz = delta(2) - delta(1)
                                    x1 = ((delta(2) * pointXYZ(1, 0)) - (delta(1) * pointXYZ(2, 0))) / deltaz
                                    y1 = ((delta(2) * pointXYZ(1, 1)) - (delta(1) * pointXYZ(2, 1))) / deltaz
                                    z1 = ((delta(2) * pointXYZ(1, 2)) - (delta(1) * pointXYZ(2, 2))) / deltaz
                                    If numLevelQuads = 0 And numLevelPolys = 0 Then
                                        If numLevelTriangles > 0 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                        _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                        _levelTrianglesF(numLevelTriangles, 1, 0) = x1
                                        _levelTrianglesF(numLevelTriangles, 1, 1) = y1
                                        _levelTrianglesF(numLevelTriangles, 1, 2) = z1
                                        _levelTrianglesF(numLevelTriangles, 2, 0) = pointXYZ(2, 0)
                                        _levelTrianglesF(numLevelTriangles, 2, 1) = pointXYZ(2, 1)
                                        _levelTrianglesF(numLevelTriangles, 2, 2) = pointXYZ(2, 2)
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                        numLevelTriangles = numLevelTriangles + 1
                                    Else
                                        ' The quad is reshaped for this side as prev0, vertex 0,
                                        ' the crossing and prev1, so its outline runs from the
                                        ' previous cut through vertex 0 to this crossing and back.
                                        numLevelQuads = numLevelQuads - 1
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = pointXYZ(0, 0)
                                        _levelQuadsF(numLevelQuads, 1, 1) = pointXYZ(0, 1)
                                        _levelQuadsF(numLevelQuads, 1, 2) = pointXYZ(0, 2)
                                        _levelQuadsF(numLevelQuads, 2, 0) = x1
                                        _levelQuadsF(numLevelQuads, 2, 1) = y1
                                        _levelQuadsF(numLevelQuads, 2, 2) = z1
                                        _levelQuadsF(numLevelQuads, 3, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 3, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 3, 2) = prevz1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    End If
                                    ' The iLNext triangle (vertex 0, vertex 1, crossing) is
                                    ' appended as the new last triangle.
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(1, 0)
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(1, 1)
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(1, 2)
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = x1
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = y1
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = z1
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNext)
                                    numLevelTriangles = numLevelTriangles + 1
                                    ' The stored cut is again vertex 0 then the crossing, now
                                    ' under codes 12 and 32, the pair a following case 16 looks
                                    ' for.
                                    prevx0 = x0
                                    prevy0 = y0
                                    prevz0 = z0
                                    prevx1 = x1
                                    prevy1 = y1
                                    prevz1 = z1
                                    prevx = 12
                                    prevy = 32
                                ' The cut passes through vertex 1 and crosses edge 2-0. The iLNow
                                ' piece is vertices 0 and 1 with the crossing; the iLNext piece is
                                ' vertices 1 and 2 with the crossing.
                                Case 11
                                    'solve for the line 2 - 0
                                    x0 = pointXYZ(1, 0)
                                    y0 = pointXYZ(1, 1)
                                    z0 = pointXYZ(1, 2)
                                    ' Here the formula interpolates from vertex 0 to vertex 2.
                                    ' With delta(0) = 4, delta(2) = -4, vertex 0 at x = 0 and
                                    ' vertex 2 at x = 10, deltaz is 8 and x1 = (4*10 - (-4)*0) / 8
                                    ' = 5, the midpoint.
                                    deltaz = delta(0) - delta(2)
                                    x1 = ((delta(0) * pointXYZ(2, 0)) - (delta(2) * pointXYZ(0, 0))) / deltaz
                                    y1 = ((delta(0) * pointXYZ(2, 1)) - (delta(2) * pointXYZ(0, 1))) / deltaz
                                    z1 = ((delta(0) * pointXYZ(2, 2)) - (delta(2) * pointXYZ(0, 2))) / deltaz
                                    If numLevelQuads = 0 And numLevelPolys = 0 Then
                                        If numLevelTriangles > 0 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                        ' Triangles-only branch: the last triangle is replaced by
                                        ' vertex 0, vertex 1 and the crossing on edge 2-0, or one
                                        ' is appended if none exists.
                                        _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                        _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(1, 0)
                                        _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(1, 1)
                                        _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(1, 2)
                                        _levelTrianglesF(numLevelTriangles, 2, 0) = x1
                                        _levelTrianglesF(numLevelTriangles, 2, 1) = y1
                                        _levelTrianglesF(numLevelTriangles, 2, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                        numLevelTriangles = numLevelTriangles + 1
                                    Else
                                        ' Otherwise the last quad row becomes prev0, vertex 1, the
                                        ' crossing and prev1, colored with iLNow.
                                        numLevelQuads = numLevelQuads - 1
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = pointXYZ(1, 0)
                                        _levelQuadsF(numLevelQuads, 1, 1) = pointXYZ(1, 1)
                                        _levelQuadsF(numLevelQuads, 1, 2) = pointXYZ(1, 2)
                                        _levelQuadsF(numLevelQuads, 2, 0) = x1
                                        _levelQuadsF(numLevelQuads, 2, 1) = y1
                                        _levelQuadsF(numLevelQuads, 2, 2) = z1
                                        _levelQuadsF(numLevelQuads, 3, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 3, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 3, 2) = prevz1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    End If
                                    ' The iLNext triangle (vertex 1, vertex 2, crossing) is
                                    ' appended.
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(1, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(1, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(1, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(2, 0)
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(2, 1)
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(2, 2)
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = x1
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = y1
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = z1
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNext)
                                    numLevelTriangles = numLevelTriangles + 1
                                    ' The stored order is reversed compared with case 9: prev0 is
                                    ' the crossing and prev1 the kept vertex 1. The codes are the
                                    ' same 13 and 23 that case 15 matches.
                                    prevx0 = x1
                                    prevy0 = y1
                                    prevz0 = z1
                                    prevx1 = x0
                                    prevy1 = y0
                                    prevz1 = z0
                                    prevx = 13
                                    prevy = 23
                                ' The cut again passes through vertex 1 across edge 2-0, with the
                                ' sides swapped from case 11. The iLNow piece is vertices 1 and 2
                                ' with the crossing; the iLNext piece is vertex 1, the crossing
                                ' and vertex 0.
                                Case 12
                                    'solve for the line 2 - 0
                                    x0 = pointXYZ(1, 0)
                                    y0 = pointXYZ(1, 1)
                                    z0 = pointXYZ(1, 2)
                                    deltaz = delta(0) - delta(2)
                                    x1 = ((delta(0) * pointXYZ(2, 0)) - (delta(2) * pointXYZ(0, 0))) / deltaz
                                    y1 = ((delta(0) * pointXYZ(2, 1)) - (delta(2) * pointXYZ(0, 1))) / deltaz
                                    z1 = ((delta(0) * pointXYZ(2, 2)) - (delta(2) * pointXYZ(0, 2))) / deltaz
                                    If numLevelQuads = 0 And numLevelPolys = 0 Then
                                        If numLevelTriangles > 0 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                        _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(1, 0)
                                        _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(1, 1)
                                        _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(1, 2)
                                        _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(2, 0)
                                        _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(2, 1)
                                        _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(2, 2)
                                        _levelTrianglesF(numLevelTriangles, 2, 0) = x1
                                        _levelTrianglesF(numLevelTriangles, 2, 1) = y1
                                        _levelTrianglesF(numLevelTriangles, 2, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                        numLevelTriangles = numLevelTriangles + 1
                                    Else
                                        ' Quad reshape: prev0, the crossing, vertex 1 and prev1,
                                        ' colored with iLNow.
                                        numLevelQuads = numLevelQuads - 1
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = x1
                                        _levelQuadsF(numLevelQuads, 1, 1) = y1
                                        _levelQuadsF(numLevelQuads, 1, 2) = z1
                                        _levelQuadsF(numLevelQuads, 2, 0) = pointXYZ(1, 0)
                                        _levelQuadsF(numLevelQuads, 2, 1) = pointXYZ(1, 1)
                                        _levelQuadsF(numLevelQuads, 2, 2) = pointXYZ(1, 2)
                                        _levelQuadsF(numLevelQuads, 3, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 3, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 3, 2) = prevz1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    End If
                                    ' The iLNext triangle (vertex 1, crossing, vertex 0) is
                                    ' appended.
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(1, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(1, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(1, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = x1
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = y1
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = z1
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = pointXYZ(0, 0)
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = pointXYZ(0, 1)
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = pointXYZ(0, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNext)
                                    numLevelTriangles = numLevelTriangles + 1
                                    ' The stored cut is vertex 1 then the crossing, with codes 21
                                    ' and 31, the pair a following case 17 matches to add a quad.
                                    prevx0 = x0
                                    prevy0 = y0
                                    prevz0 = z0
                                    prevx1 = x1
                                    prevy1 = y1
                                    prevz1 = z1
                                    prevx = 21
                                    prevy = 31
                                ' The cut passes through vertex 2 and crosses edge 0-1. The iLNow
                                ' piece is vertex 0, the crossing and vertex 2; the iLNext piece
                                ' is vertices 1 and 2 with the crossing.
                                Case 13
                                    'solve for the line 0 - 1
                                    x0 = pointXYZ(2, 0)
                                    y0 = pointXYZ(2, 1)
                                    z0 = pointXYZ(2, 2)
                                    ' Interpolation from vertex 0 to vertex 1: delta(0) = 3,
                                    ' delta(1) = -1, vertex 0 at x = 0 and vertex 1 at x = 4 give
                                    ' deltaz = -4 and x1 = (-1*0 - 3*4) / -4 = 3.
                                    deltaz = delta(1) - delta(0)
                                    x1 = ((delta(1) * pointXYZ(0, 0)) - (delta(0) * pointXYZ(1, 0))) / deltaz
                                    y1 = ((delta(1) * pointXYZ(0, 1)) - (delta(0) * pointXYZ(1, 1))) / deltaz
                                    z1 = ((delta(1) * pointXYZ(0, 2)) - (delta(0) * pointXYZ(1, 2))) / deltaz
                                    If numLevelQuads = 0 And numLevelPolys = 0 Then
                                        If numLevelTriangles > 0 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                        _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                        _levelTrianglesF(numLevelTriangles, 1, 0) = x1
                                        _levelTrianglesF(numLevelTriangles, 1, 1) = y1
                                        _levelTrianglesF(numLevelTriangles, 1, 2) = z1
                                        _levelTrianglesF(numLevelTriangles, 2, 0) = pointXYZ(2, 0)
                                        _levelTrianglesF(numLevelTriangles, 2, 1) = pointXYZ(2, 1)
                                        _levelTrianglesF(numLevelTriangles, 2, 2) = pointXYZ(2, 2)
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                        numLevelTriangles = numLevelTriangles + 1
                                    Else
                                        ' Quad reshape: prev0, the crossing, vertex 2 and prev1,
                                        ' colored with iLNow.
                                        numLevelQuads = numLevelQuads - 1
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = x1
                                        _levelQuadsF(numLevelQuads, 1, 1) = y1
                                        _levelQuadsF(numLevelQuads, 1, 2) = z1
                                        _levelQuadsF(numLevelQuads, 2, 0) = pointXYZ(2, 0)
                                        _levelQuadsF(numLevelQuads, 2, 1) = pointXYZ(2, 1)
                                        _levelQuadsF(numLevelQuads, 2, 2) = pointXYZ(2, 2)
                                        _levelQuadsF(numLevelQuads, 3, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 3, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 3, 2) = prevz1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    End If
                                    ' The iLNext triangle (vertex 1, vertex 2, crossing) is
                                    ' appended.
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(1, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(1, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(1, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(2, 0)
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(2, 1)
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(2, 2)
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = x1
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = y1
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = z1
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNext)
                                    numLevelTriangles = numLevelTriangles + 1
                                    ' The stored cut is the crossing then vertex 2, with codes 12
                                    ' and 32 for a following case 16.
                                    prevx0 = x1
                                    prevy0 = y1
                                    prevz0 = z1
                                    prevx1 = x0
                                    prevy1 = y0
                                    prevz1 = z0
                                    prevx = 12
                                    prevy = 32
                                ' The cut passes through vertex 2 across edge 0-1, with the sides
                                ' swapped from case 13. The iLNow piece is vertices 1 and 2 with
                                ' the crossing; the iLNext piece is vertex 2, vertex 0 and the
                                ' crossing.
                                Case 14
                                    'solve for the line 0 - 1
                                    x0 = pointXYZ(2, 0)
                                    y0 = pointXYZ(2, 1)
                                    z0 = pointXYZ(2, 2)
                                    deltaz = delta(1) - delta(0)
                                    x1 = ((delta(1) * pointXYZ(0, 0)) - (delta(0) * pointXYZ(1, 0))) / deltaz
                                    y1 = ((delta(1) * pointXYZ(0, 1)) - (delta(0) * pointXYZ(1, 1))) / deltaz
                                    z1 = ((delta(1) * pointXYZ(0, 2)) - (delta(0) * pointXYZ(1, 2))) / deltaz
                                    If numLevelQuads = 0 And numLevelPolys = 0 Then
                                        If numLevelTriangles > 0 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                        _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(1, 0)
                                        _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(1, 1)
                                        _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(1, 2)
                                        _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(2, 0)
                                        _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(2, 1)
                                        _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(2, 2)
                                        _levelTrianglesF(numLevelTriangles, 2, 0) = x1
                                        _levelTrianglesF(numLevelTriangles, 2, 1) = y1
                                        _levelTrianglesF(numLevelTriangles, 2, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                        numLevelTriangles = numLevelTriangles + 1
                                    Else
                                        ' Quad reshape: prev0, prev1, vertex 2 and the crossing,
                                        ' colored with iLNow.
                                        numLevelQuads = numLevelQuads - 1
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 1, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 1, 2) = prevz1
                                        _levelQuadsF(numLevelQuads, 2, 0) = pointXYZ(2, 0)
                                        _levelQuadsF(numLevelQuads, 2, 1) = pointXYZ(2, 1)
                                        _levelQuadsF(numLevelQuads, 2, 2) = pointXYZ(2, 2)
                                        _levelQuadsF(numLevelQuads, 3, 0) = x1
                                        _levelQuadsF(numLevelQuads, 3, 1) = y1
                                        _levelQuadsF(numLevelQuads, 3, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    End If
                                    ' The iLNext triangle (vertex 2, vertex 0, crossing) is
                                    ' appended.
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(2, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(2, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(2, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(0, 0)
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(0, 1)
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(0, 2)
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = x1
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = y1
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = z1
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNext)
                                    numLevelTriangles = numLevelTriangles + 1
                                    ' The stored cut is the crossing then vertex 2, with codes 21
                                    ' and 31 for a following case 17.
                                    prevx0 = x1
                                    prevy0 = y1
                                    prevz0 = z1
                                    prevx1 = x0
                                    prevy1 = y0
                                    prevz1 = z0
                                    prevx = 21
                                    prevy = 31
                                ' Both crossings are true edge crossings, on edge 0-2 (x1) and
                                ' edge 1-2 (x0). Vertices 0 and 1 share the iLNow side, and vertex
                                ' 2 alone forms the iLNext triangle. The iLNow piece is built by
                                ' one of five branches, depending on what earlier levels left.
                                Case 15
                                    'quad then tri
                                    ' solve for the line 0 - 2 (x1, y1)
                                    deltaz = delta(0) - delta(2)
                                    x1 = ((delta(0) * pointXYZ(2, 0)) - (delta(2) * pointXYZ(0, 0))) / deltaz
                                    y1 = ((delta(0) * pointXYZ(2, 1)) - (delta(2) * pointXYZ(0, 1))) / deltaz
                                    z1 = ((delta(0) * pointXYZ(2, 2)) - (delta(2) * pointXYZ(0, 2))) / deltaz
                                    ' solve for the line 1 - 2 (x0, y0)
                                    deltaz = delta(2) - delta(1)
                                    x0 = ((delta(2) * pointXYZ(1, 0)) - (delta(1) * pointXYZ(2, 0))) / deltaz
                                    y0 = ((delta(2) * pointXYZ(1, 1)) - (delta(1) * pointXYZ(2, 1))) / deltaz
                                    z0 = ((delta(2) * pointXYZ(1, 2)) - (delta(1) * pointXYZ(2, 2))) / deltaz
                                    ' This branch runs when this level produces the first quad:
                                    ' the iLNow piece is vertices 0 and 1 with both crossings.
                                    ' Only a count of exactly one triangle is stepped back; that
                                    ' single stored triangle is dropped, and the iLNext triangle
                                    ' below reuses its row.
                                    If numLevelQuads = 0 And numLevelPolys = 0 Then
                                        If numLevelTriangles = 1 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                        _levelQuadsF(numLevelQuads, 0, 0) = pointXYZ(0, 0)
                                        _levelQuadsF(numLevelQuads, 0, 1) = pointXYZ(0, 1)
                                        _levelQuadsF(numLevelQuads, 0, 2) = pointXYZ(0, 2)
                                        _levelQuadsF(numLevelQuads, 1, 0) = pointXYZ(1, 0)
                                        _levelQuadsF(numLevelQuads, 1, 1) = pointXYZ(1, 1)
                                        _levelQuadsF(numLevelQuads, 1, 2) = pointXYZ(1, 2)
                                        _levelQuadsF(numLevelQuads, 2, 0) = x0
                                        _levelQuadsF(numLevelQuads, 2, 1) = y0
                                        _levelQuadsF(numLevelQuads, 2, 2) = z0
                                        _levelQuadsF(numLevelQuads, 3, 0) = x1
                                        _levelQuadsF(numLevelQuads, 3, 1) = y1
                                        _levelQuadsF(numLevelQuads, 3, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    ElseIf prevx = 13 And prevy = 23 Then
                                        ' poly connection
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        ' After cases 9, 11 or 15 (codes 13/23), a new quad spans
                                        ' the previous cut and this one: prev0, prev1, the
                                        ' crossing on edge 1-2 and the crossing on edge 0-2. It is
                                        ' appended rather than overwritten. Afterwards the last
                                        ' triangle row, where those cases put their iLNext
                                        ' triangle, is released, and the iLNext triangle below
                                        ' takes its place.
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 1, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 1, 2) = prevz1
                                        _levelQuadsF(numLevelQuads, 2, 0) = x0
                                        _levelQuadsF(numLevelQuads, 2, 1) = y0
                                        _levelQuadsF(numLevelQuads, 2, 2) = z0
                                        _levelQuadsF(numLevelQuads, 3, 0) = x1
                                        _levelQuadsF(numLevelQuads, 3, 1) = y1
                                        _levelQuadsF(numLevelQuads, 3, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                        If numLevelTriangles > 0 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                    ElseIf prevx = 12 And prevy = 13 Then
                                        'poly connection
                                        _levelPolysF(numLevelPolys, 0, 0) = prevx0
                                        ' After case 18 (codes 12/13), whose iLNext piece is a
                                        ' quad, the five-point polygon prev0, vertex 1, crossing
                                        ' 1-2, crossing 0-2, prev1 takes the band. The quad count
                                        ' is then stepped back, so that quad row is dropped from
                                        ' the output.
                                        _levelPolysF(numLevelPolys, 0, 1) = prevy0
                                        _levelPolysF(numLevelPolys, 0, 2) = prevz0
                                        _levelPolysF(numLevelPolys, 1, 0) = pointXYZ(1, 0)
                                        _levelPolysF(numLevelPolys, 1, 1) = pointXYZ(1, 1)
                                        _levelPolysF(numLevelPolys, 1, 2) = pointXYZ(1, 2)
                                        _levelPolysF(numLevelPolys, 2, 0) = x0
                                        _levelPolysF(numLevelPolys, 2, 1) = y0
                                        _levelPolysF(numLevelPolys, 2, 2) = z0
                                        _levelPolysF(numLevelPolys, 3, 0) = x1
                                        _levelPolysF(numLevelPolys, 3, 1) = y1
                                        _levelPolysF(numLevelPolys, 3, 2) = z1
                                        _levelPolysF(numLevelPolys, 4, 0) = prevx1
                                        _levelPolysF(numLevelPolys, 4, 1) = prevy1
                                        _levelPolysF(numLevelPolys, 4, 2) = prevz1
                                        AddContourFloodColor(settings, regionColor, _levelPolysF, numLevelPolys, 5, iLNow)
                                        ' The polygon count rises and the quad count falls in the
                                        ' same step, so the number of stored band pieces stays the
                                        ' same.
                                        numLevelQuads = numLevelQuads - 1
                                        numLevelPolys = numLevelPolys + 1
                                    ElseIf prevx = 21 And prevy = 23 Then
                                        'poly connection
                                        _levelPolysF(numLevelPolys, 0, 0) = prevx0
                                        ' After case 19 (codes 21/23), the polygon is prev0,
                                        ' prev1, crossing 1-2, crossing 0-2, vertex 0, and it
                                        ' replaces case 19's iLNext quad in the same way.
                                        _levelPolysF(numLevelPolys, 0, 1) = prevy0
                                        _levelPolysF(numLevelPolys, 0, 2) = prevz0
                                        _levelPolysF(numLevelPolys, 1, 0) = prevx1
                                        _levelPolysF(numLevelPolys, 1, 1) = prevy1
                                        _levelPolysF(numLevelPolys, 1, 2) = prevz1
                                        _levelPolysF(numLevelPolys, 2, 0) = x0
                                        _levelPolysF(numLevelPolys, 2, 1) = y0
                                        _levelPolysF(numLevelPolys, 2, 2) = z0
                                        _levelPolysF(numLevelPolys, 3, 0) = x1
                                        _levelPolysF(numLevelPolys, 3, 1) = y1
                                        _levelPolysF(numLevelPolys, 3, 2) = z1
                                        _levelPolysF(numLevelPolys, 4, 0) = pointXYZ(0, 0)
                                        _levelPolysF(numLevelPolys, 4, 1) = pointXYZ(0, 1)
                                        _levelPolysF(numLevelPolys, 4, 2) = pointXYZ(0, 2)
                                        AddContourFloodColor(settings, regionColor, _levelPolysF, numLevelPolys, 5, iLNow)
                                        numLevelQuads = numLevelQuads - 1
                                        numLevelPolys = numLevelPolys + 1
                                    ElseIf prevx = 0 And prevy = 0 Then
                                        'rectangle connected to last triangle (already in list)
                                        numLevelQuads = numLevelQuads - 1
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 1, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 1, 2) = prevz1
                                        _levelQuadsF(numLevelQuads, 2, 0) = x0
                                        _levelQuadsF(numLevelQuads, 2, 1) = y0
                                        _levelQuadsF(numLevelQuads, 2, 2) = z0
                                        _levelQuadsF(numLevelQuads, 3, 0) = x1
                                        _levelQuadsF(numLevelQuads, 3, 1) = y1
                                        _levelQuadsF(numLevelQuads, 3, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    End If
                                    ' The iLNext triangle (vertex 2 and both crossings) is
                                    ' appended whichever branch ran. If the codes matched no
                                    ' branch, for example -1 after case 2 with a quad already
                                    ' stored, no iLNow piece is written for this level.
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(2, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(2, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(2, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = x1
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = y1
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = z1
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = x0
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = y0
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = z0
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNext)
                                    numLevelTriangles = numLevelTriangles + 1
                                    ' prev0 becomes the crossing on edge 0-2 and prev1 the
                                    ' crossing on edge 1-2. Codes 13 and 23 let a following case
                                    ' 15 join the two cuts with a quad.
                                    prevx0 = x1
                                    prevy0 = y1
                                    prevz0 = z1
                                    prevx1 = x0
                                    prevy1 = y0
                                    prevz1 = z0
                                    prevx = 13
                                    prevy = 23
                                ' The crossings are on edge 0-1 (x1) and edge 1-2 (x0). Vertices 0
                                ' and 2 share the iLNow side, and vertex 1 alone forms the iLNext
                                ' triangle.
                                Case 16
                                    'quad then tri
                                    ' solve for the line 0 - 1 (x1, y1)
                                    deltaz = delta(1) - delta(0)
                                    x1 = ((delta(1) * pointXYZ(0, 0)) - (delta(0) * pointXYZ(1, 0))) / deltaz
                                    y1 = ((delta(1) * pointXYZ(0, 1)) - (delta(0) * pointXYZ(1, 1))) / deltaz
                                    z1 = ((delta(1) * pointXYZ(0, 2)) - (delta(0) * pointXYZ(1, 2))) / deltaz
                                    'solve for the line 1 - 2
                                    deltaz = delta(2) - delta(1)
                                    x0 = ((delta(2) * pointXYZ(1, 0)) - (delta(1) * pointXYZ(2, 0))) / deltaz
                                    y0 = ((delta(2) * pointXYZ(1, 1)) - (delta(1) * pointXYZ(2, 1))) / deltaz
                                    z0 = ((delta(2) * pointXYZ(1, 2)) - (delta(1) * pointXYZ(2, 2))) / deltaz
                                    ' First-quad branch: the iLNow quad is vertex 2, vertex 0,
                                    ' crossing 0-1, crossing 1-2, with the same single-triangle
                                    ' drop as case 15.
                                    If numLevelQuads = 0 And numLevelPolys = 0 Then
                                        If numLevelTriangles = 1 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                        _levelQuadsF(numLevelQuads, 0, 0) = pointXYZ(2, 0)
                                        _levelQuadsF(numLevelQuads, 0, 1) = pointXYZ(2, 1)
                                        _levelQuadsF(numLevelQuads, 0, 2) = pointXYZ(2, 2)
                                        _levelQuadsF(numLevelQuads, 1, 0) = pointXYZ(0, 0)
                                        _levelQuadsF(numLevelQuads, 1, 1) = pointXYZ(0, 1)
                                        _levelQuadsF(numLevelQuads, 1, 2) = pointXYZ(0, 2)
                                        _levelQuadsF(numLevelQuads, 2, 0) = x1
                                        _levelQuadsF(numLevelQuads, 2, 1) = y1
                                        _levelQuadsF(numLevelQuads, 2, 2) = z1
                                        _levelQuadsF(numLevelQuads, 3, 0) = x0
                                        _levelQuadsF(numLevelQuads, 3, 1) = y0
                                        _levelQuadsF(numLevelQuads, 3, 2) = z0
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    ElseIf prevx = 12 And prevy = 32 Then
                                        'poly connection (remove triangle from list)
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        ' After cases 10, 13 or 16 (codes 12/32), the quad prev0,
                                        ' crossing 0-1, crossing 1-2, prev1 is appended. The last
                                        ' triangle, which is the iLNext triangle those cases
                                        ' appended, is then released for the triangle below.
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = x1
                                        _levelQuadsF(numLevelQuads, 1, 1) = y1
                                        _levelQuadsF(numLevelQuads, 1, 2) = z1
                                        _levelQuadsF(numLevelQuads, 2, 0) = x0
                                        _levelQuadsF(numLevelQuads, 2, 1) = y0
                                        _levelQuadsF(numLevelQuads, 2, 2) = z0
                                        _levelQuadsF(numLevelQuads, 3, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 3, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 3, 2) = prevz1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                        If numLevelTriangles > 0 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                    ElseIf prevx = 12 And prevy = 13 Then
                                        'poly connection
                                        _levelPolysF(numLevelPolys, 0, 0) = prevx0
                                        ' After case 18 (codes 12/13), the polygon prev0, crossing
                                        ' 0-1, crossing 1-2, vertex 2, prev1 replaces case 18's
                                        ' iLNext quad.
                                        _levelPolysF(numLevelPolys, 0, 1) = prevy0
                                        _levelPolysF(numLevelPolys, 0, 2) = prevz0
                                        _levelPolysF(numLevelPolys, 1, 0) = x1
                                        _levelPolysF(numLevelPolys, 1, 1) = y1
                                        _levelPolysF(numLevelPolys, 1, 2) = z1
                                        _levelPolysF(numLevelPolys, 2, 0) = x0
                                        _levelPolysF(numLevelPolys, 2, 1) = y0
                                        _levelPolysF(numLevelPolys, 2, 2) = z0
                                        _levelPolysF(numLevelPolys, 3, 0) = pointXYZ(2, 0)
                                        _levelPolysF(numLevelPolys, 3, 1) = pointXYZ(2, 1)
                                        _levelPolysF(numLevelPolys, 3, 2) = pointXYZ(2, 2)
                                        _levelPolysF(numLevelPolys, 4, 0) = prevx1
                                        _levelPolysF(numLevelPolys, 4, 1) = prevy1
                                        _levelPolysF(numLevelPolys, 4, 2) = prevz1
                                        AddContourFloodColor(settings, regionColor, _levelPolysF, numLevelPolys, 5, iLNow)
                                        numLevelQuads = numLevelQuads - 1
                                        numLevelPolys = numLevelPolys + 1
                                    ElseIf prevx = 31 And prevy = 32 Then
                                        'poly connection
                                        _levelPolysF(numLevelPolys, 0, 0) = prevx0
                                        ' After case 20 (codes 31/32), the polygon is prev0,
                                        ' vertex 0, crossing 0-1, crossing 1-2, prev1, and the
                                        ' last quad is dropped again.
                                        _levelPolysF(numLevelPolys, 0, 1) = prevy0
                                        _levelPolysF(numLevelPolys, 0, 2) = prevz0
                                        _levelPolysF(numLevelPolys, 1, 0) = pointXYZ(0, 0)
                                        _levelPolysF(numLevelPolys, 1, 1) = pointXYZ(0, 1)
                                        _levelPolysF(numLevelPolys, 1, 2) = pointXYZ(0, 2)
                                        _levelPolysF(numLevelPolys, 2, 0) = x1
                                        _levelPolysF(numLevelPolys, 2, 1) = y1
                                        _levelPolysF(numLevelPolys, 2, 2) = z1
                                        _levelPolysF(numLevelPolys, 3, 0) = x0
                                        _levelPolysF(numLevelPolys, 3, 1) = y0
                                        _levelPolysF(numLevelPolys, 3, 2) = z0
                                        _levelPolysF(numLevelPolys, 4, 0) = prevx1
                                        _levelPolysF(numLevelPolys, 4, 1) = prevy1
                                        _levelPolysF(numLevelPolys, 4, 2) = prevz1
                                        AddContourFloodColor(settings, regionColor, _levelPolysF, numLevelPolys, 5, iLNow)
                                        numLevelQuads = numLevelQuads - 1
                                        numLevelPolys = numLevelPolys + 1
                                    ElseIf prevx = 0 And prevy = 0 Then
                                        'rectangle connected to last triangle (already in list)
                                        numLevelQuads = numLevelQuads - 1
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = x1
                                        _levelQuadsF(numLevelQuads, 1, 1) = y1
                                        _levelQuadsF(numLevelQuads, 1, 2) = z1
                                        _levelQuadsF(numLevelQuads, 2, 0) = x0
                                        _levelQuadsF(numLevelQuads, 2, 1) = y0
                                        _levelQuadsF(numLevelQuads, 2, 2) = z0
                                        _levelQuadsF(numLevelQuads, 3, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 3, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 3, 2) = prevz1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    End If
                                    ' The iLNext triangle (vertex 1, crossing 1-2, crossing 0-1)
                                    ' is always appended.
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(1, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(1, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(1, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = x0
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = y0
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = z0
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = x1
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = y1
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = z1
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNext)
                                    numLevelTriangles = numLevelTriangles + 1
                                    ' The stored cut is crossing 0-1 then crossing 1-2, with codes
                                    ' 12/32, so a following case 16 can join it with a quad.
                                    prevx0 = x1
                                    prevy0 = y1
                                    prevz0 = z1
                                    prevx1 = x0
                                    prevy1 = y0
                                    prevz1 = z0
                                    prevx = 12
                                    prevy = 32
                                ' The crossings are on edge 0-1 (x1) and edge 2-0 (x0). Vertices 1
                                ' and 2 share the iLNow side, and vertex 0 alone forms the iLNext
                                ' triangle.
                                Case 17
                                    ' solve for the line 0 - 1 (x1, y1)
                                    deltaz = delta(1) - delta(0)
                                    x1 = ((delta(1) * pointXYZ(0, 0)) - (delta(0) * pointXYZ(1, 0))) / deltaz
                                    y1 = ((delta(1) * pointXYZ(0, 1)) - (delta(0) * pointXYZ(1, 1))) / deltaz
                                    z1 = ((delta(1) * pointXYZ(0, 2)) - (delta(0) * pointXYZ(1, 2))) / deltaz
                                    ' solve for the line 2 - 0
                                    deltaz = delta(0) - delta(2)
                                    ' Example: delta(0) = 2, delta(2) = -6, vertex 0 at x = 0 and
                                    ' vertex 2 at x = 8 give deltaz = 8 and x0 = (2*8 - (-6)*0) /
                                    ' 8 = 2, a quarter of the way from vertex 0.
                                    x0 = ((delta(0) * pointXYZ(2, 0)) - (delta(2) * pointXYZ(0, 0))) / deltaz
                                    y0 = ((delta(0) * pointXYZ(2, 1)) - (delta(2) * pointXYZ(0, 1))) / deltaz
                                    z0 = ((delta(0) * pointXYZ(2, 2)) - (delta(2) * pointXYZ(0, 2))) / deltaz
                                    ' First-quad branch: vertex 1, vertex 2, crossing 2-0,
                                    ' crossing 0-1, with the same single-triangle drop.
                                    If numLevelQuads = 0 And numLevelPolys = 0 Then
                                        If numLevelTriangles = 1 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                        _levelQuadsF(numLevelQuads, 0, 0) = pointXYZ(1, 0)
                                        _levelQuadsF(numLevelQuads, 0, 1) = pointXYZ(1, 1)
                                        _levelQuadsF(numLevelQuads, 0, 2) = pointXYZ(1, 2)
                                        _levelQuadsF(numLevelQuads, 1, 0) = pointXYZ(2, 0)
                                        _levelQuadsF(numLevelQuads, 1, 1) = pointXYZ(2, 1)
                                        _levelQuadsF(numLevelQuads, 1, 2) = pointXYZ(2, 2)
                                        _levelQuadsF(numLevelQuads, 2, 0) = x0
                                        _levelQuadsF(numLevelQuads, 2, 1) = y0
                                        _levelQuadsF(numLevelQuads, 2, 2) = z0
                                        _levelQuadsF(numLevelQuads, 3, 0) = x1
                                        _levelQuadsF(numLevelQuads, 3, 1) = y1
                                        _levelQuadsF(numLevelQuads, 3, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    ElseIf prevx = 21 And prevy = 31 Then
                                        'poly connection (remove triangle from list)
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        ' After cases 12, 14 or 17 (codes 21/31), the quad prev0,
                                        ' prev1, crossing 2-0, crossing 0-1 is appended. The
                                        ' iLNext triangle left by those cases is then released.
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 1, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 1, 2) = prevz1
                                        _levelQuadsF(numLevelQuads, 2, 0) = x0
                                        _levelQuadsF(numLevelQuads, 2, 1) = y0
                                        _levelQuadsF(numLevelQuads, 2, 2) = z0
                                        _levelQuadsF(numLevelQuads, 3, 0) = x1
                                        _levelQuadsF(numLevelQuads, 3, 1) = y1
                                        _levelQuadsF(numLevelQuads, 3, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                        If numLevelTriangles > 0 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                    ElseIf prevx = 31 And prevy = 32 Then
                                        'poly connection
                                        _levelPolysF(numLevelPolys, 0, 0) = prevx0
                                        ' After case 20 (codes 31/32), the polygon prev0, crossing
                                        ' 2-0, crossing 0-1, vertex 1, prev1 replaces case 20's
                                        ' iLNext quad.
                                        _levelPolysF(numLevelPolys, 0, 1) = prevy0
                                        _levelPolysF(numLevelPolys, 0, 2) = prevz0
                                        _levelPolysF(numLevelPolys, 1, 0) = x0
                                        _levelPolysF(numLevelPolys, 1, 1) = y0
                                        _levelPolysF(numLevelPolys, 1, 2) = z0
                                        _levelPolysF(numLevelPolys, 2, 0) = x1
                                        _levelPolysF(numLevelPolys, 2, 1) = y1
                                        _levelPolysF(numLevelPolys, 2, 2) = z1
                                        _levelPolysF(numLevelPolys, 3, 0) = pointXYZ(1, 0)
                                        _levelPolysF(numLevelPolys, 3, 1) = pointXYZ(1, 1)
                                        _levelPolysF(numLevelPolys, 3, 2) = pointXYZ(1, 2)
                                        _levelPolysF(numLevelPolys, 4, 0) = prevx1
                                        _levelPolysF(numLevelPolys, 4, 1) = prevy1
                                        _levelPolysF(numLevelPolys, 4, 2) = prevz1
                                        AddContourFloodColor(settings, regionColor, _levelPolysF, numLevelPolys, 5, iLNow)
                                        numLevelQuads = numLevelQuads - 1
                                        numLevelPolys = numLevelPolys + 1
                                    ElseIf prevx = 21 And prevy = 23 Then
                                        'poly connection
                                        _levelPolysF(numLevelPolys, 0, 0) = prevx0
                                        ' After case 19 (codes 21/23), the polygon is prev0,
                                        ' prev1, vertex 2, crossing 2-0, crossing 0-1.
                                        _levelPolysF(numLevelPolys, 0, 1) = prevy0
                                        _levelPolysF(numLevelPolys, 0, 2) = prevz0
                                        _levelPolysF(numLevelPolys, 1, 0) = prevx1
                                        _levelPolysF(numLevelPolys, 1, 1) = prevy1
                                        _levelPolysF(numLevelPolys, 1, 2) = prevz1
                                        _levelPolysF(numLevelPolys, 2, 0) = pointXYZ(2, 0)
                                        _levelPolysF(numLevelPolys, 2, 1) = pointXYZ(2, 1)
                                        _levelPolysF(numLevelPolys, 2, 2) = pointXYZ(2, 2)
                                        _levelPolysF(numLevelPolys, 3, 0) = x0
                                        _levelPolysF(numLevelPolys, 3, 1) = y0
                                        _levelPolysF(numLevelPolys, 3, 2) = z0
                                        _levelPolysF(numLevelPolys, 4, 0) = x1
                                        _levelPolysF(numLevelPolys, 4, 1) = y1
                                        _levelPolysF(numLevelPolys, 4, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelPolysF, numLevelPolys, 5, iLNow)
                                        numLevelQuads = numLevelQuads - 1
                                        numLevelPolys = numLevelPolys + 1
                                    ElseIf prevx = 0 And prevy = 0 Then
                                        'rectangle connected to last triangle (already in list)
                                        numLevelQuads = numLevelQuads - 1
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 1, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 1, 2) = prevz1
                                        _levelQuadsF(numLevelQuads, 2, 0) = x0
                                        _levelQuadsF(numLevelQuads, 2, 1) = y0
                                        _levelQuadsF(numLevelQuads, 2, 2) = z0
                                        _levelQuadsF(numLevelQuads, 3, 0) = x1
                                        _levelQuadsF(numLevelQuads, 3, 1) = y1
                                        _levelQuadsF(numLevelQuads, 3, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    End If
                                    ' The iLNext triangle is vertex 0, crossing 0-1 and crossing
                                    ' 2-0. Its two crossings become the stored cut, in that order,
                                    ' with codes 21/31 for a following case 17.
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = x1
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = y1
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = z1
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = x0
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = y0
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = z0
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNext)
                                    numLevelTriangles = numLevelTriangles + 1
                                    prevx0 = x1
                                    prevy0 = y1
                                    prevz0 = z1
                                    prevx1 = x0
                                    prevy1 = y0
                                    prevz1 = z0
                                    prevx = 21
                                    prevy = 31
                                ' These are the same crossings as case 17 with the sides swapped.
                                ' Vertex 0 alone is the iLNow triangle, and vertices 1 and 2 with
                                ' both crossings form the iLNext quad.
                                Case 18
                                    'solve for the line 0 - 1 (x1, y1)
                                    deltaz = delta(1) - delta(0)
                                    x1 = ((delta(1) * pointXYZ(0, 0)) - (delta(0) * pointXYZ(1, 0))) / deltaz
                                    y1 = ((delta(1) * pointXYZ(0, 1)) - (delta(0) * pointXYZ(1, 1))) / deltaz
                                    z1 = ((delta(1) * pointXYZ(0, 2)) - (delta(0) * pointXYZ(1, 2))) / deltaz
                                    ' solve for the line 2 - 0
                                    deltaz = delta(0) - delta(2)
                                    x0 = ((delta(0) * pointXYZ(2, 0)) - (delta(2) * pointXYZ(0, 0))) / deltaz
                                    y0 = ((delta(0) * pointXYZ(2, 1)) - (delta(2) * pointXYZ(0, 1))) / deltaz
                                    z0 = ((delta(0) * pointXYZ(2, 2)) - (delta(2) * pointXYZ(0, 2))) / deltaz
                                    ' Triangles-only branch: the last triangle is replaced by
                                    ' vertex 0, crossing 0-1 and crossing 2-0, or one is appended
                                    ' if none exists.
                                    If numLevelQuads = 0 And numLevelPolys = 0 Then
                                        If numLevelTriangles > 0 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                        _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                        _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                        _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                        _levelTrianglesF(numLevelTriangles, 1, 0) = x1
                                        _levelTrianglesF(numLevelTriangles, 1, 1) = y1
                                        _levelTrianglesF(numLevelTriangles, 1, 2) = z1
                                        _levelTrianglesF(numLevelTriangles, 2, 0) = x0
                                        _levelTrianglesF(numLevelTriangles, 2, 1) = y0
                                        _levelTrianglesF(numLevelTriangles, 2, 2) = z0
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                        numLevelTriangles = numLevelTriangles + 1
                                    Else
                                        ' Otherwise the last quad row becomes prev0, crossing 0-1,
                                        ' crossing 2-0, prev1, colored with iLNow.
                                        numLevelQuads = numLevelQuads - 1
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = x1
                                        _levelQuadsF(numLevelQuads, 1, 1) = y1
                                        _levelQuadsF(numLevelQuads, 1, 2) = z1
                                        _levelQuadsF(numLevelQuads, 2, 0) = x0
                                        _levelQuadsF(numLevelQuads, 2, 1) = y0
                                        _levelQuadsF(numLevelQuads, 2, 2) = z0
                                        _levelQuadsF(numLevelQuads, 3, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 3, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 3, 2) = prevz1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    End If
                                    ' The iLNext piece is a quad (vertex 1, vertex 2, crossing
                                    ' 2-0, crossing 0-1) appended as the new last quad. This is
                                    ' why cases 15 and 16 answer codes 12/13 by dropping a quad
                                    ' rather than a triangle.
                                    _levelQuadsF(numLevelQuads, 0, 0) = pointXYZ(1, 0)
                                    _levelQuadsF(numLevelQuads, 0, 1) = pointXYZ(1, 1)
                                    _levelQuadsF(numLevelQuads, 0, 2) = pointXYZ(1, 2)
                                    _levelQuadsF(numLevelQuads, 1, 0) = pointXYZ(2, 0)
                                    _levelQuadsF(numLevelQuads, 1, 1) = pointXYZ(2, 1)
                                    _levelQuadsF(numLevelQuads, 1, 2) = pointXYZ(2, 2)
                                    _levelQuadsF(numLevelQuads, 2, 0) = x0
                                    _levelQuadsF(numLevelQuads, 2, 1) = y0
                                    _levelQuadsF(numLevelQuads, 2, 2) = z0
                                    _levelQuadsF(numLevelQuads, 3, 0) = x1
                                    _levelQuadsF(numLevelQuads, 3, 1) = y1
                                    _levelQuadsF(numLevelQuads, 3, 2) = z1
                                    AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNext)
                                    numLevelQuads = numLevelQuads + 1
                                    ' The two crossings become the next level's prev points. They
                                    ' form the cut side of the quad just stored, in the order
                                    ' crossing 0-1 then crossing 2-0.
                                    prevx0 = x1
                                    prevy0 = y1
                                    prevz0 = z1
                                    prevx1 = x0
                                    prevy1 = y0
                                    prevz1 = z0
                                    ' Codes 12 and 13 are set only here and are matched by cases
                                    ' 15 and 16, which turn this quad into a polygon.
                                    prevx = 12
                                    prevy = 13
                                ' The crossings are on edge 0-1 (x1) and edge 1-2 (x0). Vertex 1
                                ' alone is the iLNow triangle, and vertices 2 and 0 with both
                                ' crossings form the iLNext quad.
                                Case 19
                                    'solve for the line 0 - 1 (x1, y1)
                                    deltaz = delta(1) - delta(0)
                                    x1 = ((delta(1) * pointXYZ(0, 0)) - (delta(0) * pointXYZ(1, 0))) / deltaz
                                    y1 = ((delta(1) * pointXYZ(0, 1)) - (delta(0) * pointXYZ(1, 1))) / deltaz
                                    z1 = ((delta(1) * pointXYZ(0, 2)) - (delta(0) * pointXYZ(1, 2))) / deltaz
                                    'solve for the line 1 - 2 (x0, y0)
                                    deltaz = delta(2) - delta(1)
                                    x0 = ((delta(2) * pointXYZ(1, 0)) - (delta(1) * pointXYZ(2, 0))) / deltaz
                                    y0 = ((delta(2) * pointXYZ(1, 1)) - (delta(1) * pointXYZ(2, 1))) / deltaz
                                    z0 = ((delta(2) * pointXYZ(1, 2)) - (delta(1) * pointXYZ(2, 2))) / deltaz
                                    If numLevelQuads = 0 And numLevelPolys = 0 Then
                                        If numLevelTriangles > 0 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                        _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(1, 0)
                                        _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(1, 1)
                                        _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(1, 2)
                                        _levelTrianglesF(numLevelTriangles, 1, 0) = x0
                                        _levelTrianglesF(numLevelTriangles, 1, 1) = y0
                                        _levelTrianglesF(numLevelTriangles, 1, 2) = z0
                                        _levelTrianglesF(numLevelTriangles, 2, 0) = x1
                                        _levelTrianglesF(numLevelTriangles, 2, 1) = y1
                                        _levelTrianglesF(numLevelTriangles, 2, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                        numLevelTriangles = numLevelTriangles + 1
                                    Else
                                        ' Quad reshape: prev0, prev1, crossing 1-2, crossing 0-1,
                                        ' colored with iLNow.
                                        numLevelQuads = numLevelQuads - 1
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 1, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 1, 2) = prevz1
                                        _levelQuadsF(numLevelQuads, 2, 0) = x0
                                        _levelQuadsF(numLevelQuads, 2, 1) = y0
                                        _levelQuadsF(numLevelQuads, 2, 2) = z0
                                        _levelQuadsF(numLevelQuads, 3, 0) = x1
                                        _levelQuadsF(numLevelQuads, 3, 1) = y1
                                        _levelQuadsF(numLevelQuads, 3, 2) = z1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    End If
                                    ' The iLNext quad (vertex 2, vertex 0, crossing 0-1, crossing
                                    ' 1-2) is appended as the new last quad.
                                    _levelQuadsF(numLevelQuads, 0, 0) = pointXYZ(2, 0)
                                    _levelQuadsF(numLevelQuads, 0, 1) = pointXYZ(2, 1)
                                    _levelQuadsF(numLevelQuads, 0, 2) = pointXYZ(2, 2)
                                    _levelQuadsF(numLevelQuads, 1, 0) = pointXYZ(0, 0)
                                    _levelQuadsF(numLevelQuads, 1, 1) = pointXYZ(0, 1)
                                    _levelQuadsF(numLevelQuads, 1, 2) = pointXYZ(0, 2)
                                    _levelQuadsF(numLevelQuads, 2, 0) = x1
                                    _levelQuadsF(numLevelQuads, 2, 1) = y1
                                    _levelQuadsF(numLevelQuads, 2, 2) = z1
                                    _levelQuadsF(numLevelQuads, 3, 0) = x0
                                    _levelQuadsF(numLevelQuads, 3, 1) = y0
                                    _levelQuadsF(numLevelQuads, 3, 2) = z0
                                    AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNext)
                                    numLevelQuads = numLevelQuads + 1
                                    ' The stored cut is crossing 0-1 then crossing 1-2, the cut
                                    ' side of that quad.
                                    prevx0 = x1
                                    prevy0 = y1
                                    prevz0 = z1
                                    prevx1 = x0
                                    prevy1 = y0
                                    prevz1 = z0
                                    ' Codes 21 and 23 are set only here; cases 15 and 17 match
                                    ' them with a polygon.
                                    prevx = 21
                                    prevy = 23
                                ' The crossings are on edge 2-0 (x1) and edge 1-2 (x0). Vertex 2
                                ' alone is the iLNow triangle, and vertices 0 and 1 with both
                                ' crossings form the iLNext quad.
                                Case 20
                                    'solve for the line 2 - 0 (x1, y1)
                                    deltaz = delta(0) - delta(2)
                                    x1 = ((delta(0) * pointXYZ(2, 0)) - (delta(2) * pointXYZ(0, 0))) / deltaz
                                    y1 = ((delta(0) * pointXYZ(2, 1)) - (delta(2) * pointXYZ(0, 1))) / deltaz
                                    z1 = ((delta(0) * pointXYZ(2, 2)) - (delta(2) * pointXYZ(0, 2))) / deltaz
                                    'solve for the line 1 - 2 (x0, y0)
                                    deltaz = delta(2) - delta(1)
                                    x0 = ((delta(2) * pointXYZ(1, 0)) - (delta(1) * pointXYZ(2, 0))) / deltaz
                                    y0 = ((delta(2) * pointXYZ(1, 1)) - (delta(1) * pointXYZ(2, 1))) / deltaz
                                    z0 = ((delta(2) * pointXYZ(1, 2)) - (delta(1) * pointXYZ(2, 2))) / deltaz
                                    If numLevelQuads = 0 And numLevelPolys = 0 Then
                                        If numLevelTriangles > 0 Then
                                            numLevelTriangles = numLevelTriangles - 1
                                        End If
                                        _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(2, 0)
                                        _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(2, 1)
                                        _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(2, 2)
                                        _levelTrianglesF(numLevelTriangles, 1, 0) = x1
                                        _levelTrianglesF(numLevelTriangles, 1, 1) = y1
                                        _levelTrianglesF(numLevelTriangles, 1, 2) = z1
                                        _levelTrianglesF(numLevelTriangles, 2, 0) = x0
                                        _levelTrianglesF(numLevelTriangles, 2, 1) = y0
                                        _levelTrianglesF(numLevelTriangles, 2, 2) = z0
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                        numLevelTriangles = numLevelTriangles + 1
                                    Else
                                        ' Quad reshape: prev0, crossing 2-0, crossing 1-2, prev1,
                                        ' colored with iLNow.
                                        numLevelQuads = numLevelQuads - 1
                                        _levelQuadsF(numLevelQuads, 0, 0) = prevx0
                                        _levelQuadsF(numLevelQuads, 0, 1) = prevy0
                                        _levelQuadsF(numLevelQuads, 0, 2) = prevz0
                                        _levelQuadsF(numLevelQuads, 1, 0) = x1
                                        _levelQuadsF(numLevelQuads, 1, 1) = y1
                                        _levelQuadsF(numLevelQuads, 1, 2) = z1
                                        _levelQuadsF(numLevelQuads, 2, 0) = x0
                                        _levelQuadsF(numLevelQuads, 2, 1) = y0
                                        _levelQuadsF(numLevelQuads, 2, 2) = z0
                                        _levelQuadsF(numLevelQuads, 3, 0) = prevx1
                                        _levelQuadsF(numLevelQuads, 3, 1) = prevy1
                                        _levelQuadsF(numLevelQuads, 3, 2) = prevz1
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNow)
                                        numLevelQuads = numLevelQuads + 1
                                    End If
                                    ' The iLNext quad (vertex 0, vertex 1, crossing 1-2, crossing
                                    ' 2-0) is appended as the new last quad.
                                    _levelQuadsF(numLevelQuads, 0, 0) = pointXYZ(0, 0)
                                    _levelQuadsF(numLevelQuads, 0, 1) = pointXYZ(0, 1)
                                    _levelQuadsF(numLevelQuads, 0, 2) = pointXYZ(0, 2)
                                    _levelQuadsF(numLevelQuads, 1, 0) = pointXYZ(1, 0)
                                    _levelQuadsF(numLevelQuads, 1, 1) = pointXYZ(1, 1)
                                    _levelQuadsF(numLevelQuads, 1, 2) = pointXYZ(1, 2)
                                    _levelQuadsF(numLevelQuads, 2, 0) = x0
                                    _levelQuadsF(numLevelQuads, 2, 1) = y0
                                    _levelQuadsF(numLevelQuads, 2, 2) = z0
                                    _levelQuadsF(numLevelQuads, 3, 0) = x1
                                    _levelQuadsF(numLevelQuads, 3, 1) = y1
                                    _levelQuadsF(numLevelQuads, 3, 2) = z1
                                    AddContourFloodColor(settings, regionColor, _levelQuadsF, numLevelQuads, 4, iLNext)
                                    numLevelQuads = numLevelQuads + 1
                                    ' The stored cut is crossing 2-0 then crossing 1-2, the cut
                                    ' side of that quad.
                                    prevx0 = x1
                                    prevy0 = y1
                                    prevz0 = z1
                                    prevx1 = x0
                                    prevy1 = y0
                                    prevz1 = z0
                                    ' Codes 31 and 32 are set only here; cases 16 and 17 match
                                    ' them with a polygon.
                                    prevx = 31
                                    prevy = 32
                                ' The whole triangle is appended in the iLNow color with no check
                                ' of the counts, and the prev points and codes are left as they
                                ' were.
                                Case 22
                                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                                    _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(1, 0)
                                    _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(1, 1)
                                    _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(1, 2)
                                    _levelTrianglesF(numLevelTriangles, 2, 0) = pointXYZ(2, 0)
                                    _levelTrianglesF(numLevelTriangles, 2, 1) = pointXYZ(2, 1)
                                    _levelTrianglesF(numLevelTriangles, 2, 2) = pointXYZ(2, 2)
                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, iLNow)
                                    numLevelTriangles = numLevelTriangles + 1
                                ' Any other case number adds no piece and leaves the counts and
                                ' the prev state unchanged.
                                Case Else
                            End Select
                        End If
                    Next
                    ' This runs when the value range overlaps the levels but no level lies inside
                    ' it, so the triangle sits within one band and is added whole. With levels {0,
                    ' 10, 20} and values 12, 14, 16, no level falls in [12, 16], and zc is 14.
                    If noneDrawn = False Then 'add the whole triangle in the band of its centroid
                        _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                        _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                        _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                        _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(1, 0)
                        _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(1, 1)
                        _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(1, 2)
                        _levelTrianglesF(numLevelTriangles, 2, 0) = pointXYZ(2, 0)
                        _levelTrianglesF(numLevelTriangles, 2, 1) = pointXYZ(2, 1)
                        _levelTrianglesF(numLevelTriangles, 2, 2) = pointXYZ(2, 2)
                        ' The color value is the level one index above the index ContourIndex
                        ' returns for the centroid value, both read from the color map and
                        ' converted to Single.
                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, CSng(settings.GetColorMap.TheLevelFromIndex(settings.GetColorMap.ContourIndex(zc) + 1)))
                        numLevelTriangles = numLevelTriangles + 1
                    End If
                ElseIf zMax < contourValue(0) Then
                    'triangle below bottom
                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                    _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(1, 0)
                    _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(1, 1)
                    _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(1, 2)
                    _levelTrianglesF(numLevelTriangles, 2, 0) = pointXYZ(2, 0)
                    _levelTrianglesF(numLevelTriangles, 2, 1) = pointXYZ(2, 1)
                    _levelTrianglesF(numLevelTriangles, 2, 2) = pointXYZ(2, 2)
                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, zMax)
                    numLevelTriangles = numLevelTriangles + 1
                ElseIf zMin > contourValue(contourValue.Length - 1) Then
                    'triangle above top
                    _levelTrianglesF(numLevelTriangles, 0, 0) = pointXYZ(0, 0)
                    _levelTrianglesF(numLevelTriangles, 0, 1) = pointXYZ(0, 1)
                    _levelTrianglesF(numLevelTriangles, 0, 2) = pointXYZ(0, 2)
                    _levelTrianglesF(numLevelTriangles, 1, 0) = pointXYZ(1, 0)
                    _levelTrianglesF(numLevelTriangles, 1, 1) = pointXYZ(1, 1)
                    _levelTrianglesF(numLevelTriangles, 1, 2) = pointXYZ(1, 2)
                    _levelTrianglesF(numLevelTriangles, 2, 0) = pointXYZ(2, 0)
                    _levelTrianglesF(numLevelTriangles, 2, 1) = pointXYZ(2, 1)
                    _levelTrianglesF(numLevelTriangles, 2, 2) = pointXYZ(2, 2)
                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, numLevelTriangles, 3, zMin)
                    numLevelTriangles = numLevelTriangles + 1
                End If
                ' Output stage: only rows below the final counts are emitted, each tagged with
                ' regionNumber. Each triangle's color is read from row 3 of its piece, the same
                ' number passed to AddContourFloodColor as the point count. CByte rounds each
                ' component and throws OverflowException outside 0 to 255.
                For i As Integer = 0 To numLevelTriangles - 1
                    Dim clr() As Byte = {CByte(_levelTrianglesF(i, 3, 0)), CByte(_levelTrianglesF(i, 3, 1)), CByte(_levelTrianglesF(i, 3, 2))}
                    fill.Add(New ContourFillTriangled(regionNumber, clr, _levelTrianglesF(i, 0, 0), _levelTrianglesF(i, 0, 1), _levelTrianglesF(i, 0, 2), _levelTrianglesF(i, 1, 0), _levelTrianglesF(i, 1, 1), _levelTrianglesF(i, 1, 2), _levelTrianglesF(i, 2, 0), _levelTrianglesF(i, 2, 1), _levelTrianglesF(i, 2, 2)))
                Next
                ' Each quad is split along its diagonal 0-2 into triangles (0, 1, 2) and (0, 2,
                ' 3), colored from row 4. For the whole-triangle quads of cases 4, 6 and 8, the
                ' second triangle has two equal points and no area.
                For i As Integer = 0 To numLevelQuads - 1
                    Dim clr() As Byte = {CByte(_levelQuadsF(i, 4, 0)), CByte(_levelQuadsF(i, 4, 1)), CByte(_levelQuadsF(i, 4, 2))}
                    fill.Add(New ContourFillTriangled(regionNumber, clr, _levelQuadsF(i, 0, 0), _levelQuadsF(i, 0, 1), _levelQuadsF(i, 0, 2), _levelQuadsF(i, 1, 0), _levelQuadsF(i, 1, 1), _levelQuadsF(i, 1, 2), _levelQuadsF(i, 2, 0), _levelQuadsF(i, 2, 1), _levelQuadsF(i, 2, 2)))
                    fill.Add(New ContourFillTriangled(regionNumber, clr, _levelQuadsF(i, 0, 0), _levelQuadsF(i, 0, 1), _levelQuadsF(i, 0, 2), _levelQuadsF(i, 2, 0), _levelQuadsF(i, 2, 1), _levelQuadsF(i, 2, 2), _levelQuadsF(i, 3, 0), _levelQuadsF(i, 3, 1), _levelQuadsF(i, 3, 2)))
                Next
                ' Each five-point polygon is fanned from point 0 into triangles (0, 1, 2), (0, 2,
                ' 3) and (0, 3, 4), all colored from row 5.
                For i As Integer = 0 To numLevelPolys - 1
                    Dim clr() As Byte = {CByte(_levelPolysF(i, 5, 0)), CByte(_levelPolysF(i, 5, 1)), CByte(_levelPolysF(i, 5, 2))}
                    fill.Add(New ContourFillTriangled(regionNumber, clr, _levelPolysF(i, 0, 0), _levelPolysF(i, 0, 1), _levelPolysF(i, 0, 2), _levelPolysF(i, 1, 0), _levelPolysF(i, 1, 1), _levelPolysF(i, 1, 2), _levelPolysF(i, 2, 0), _levelPolysF(i, 2, 1), _levelPolysF(i, 2, 2)))
                    fill.Add(New ContourFillTriangled(regionNumber, clr, _levelPolysF(i, 0, 0), _levelPolysF(i, 0, 1), _levelPolysF(i, 0, 2), _levelPolysF(i, 2, 0), _levelPolysF(i, 2, 1), _levelPolysF(i, 2, 2), _levelPolysF(i, 3, 0), _levelPolysF(i, 3, 1), _levelPolysF(i, 3, 2)))
                    fill.Add(New ContourFillTriangled(regionNumber, clr, _levelPolysF(i, 0, 0), _levelPolysF(i, 0, 1), _levelPolysF(i, 0, 2), _levelPolysF(i, 3, 0), _levelPolysF(i, 3, 1), _levelPolysF(i, 3, 2), _levelPolysF(i, 4, 0), _levelPolysF(i, 4, 1), _levelPolysF(i, 4, 2)))
                Next
            End Sub

        End Class

    End Class

End Namespace
