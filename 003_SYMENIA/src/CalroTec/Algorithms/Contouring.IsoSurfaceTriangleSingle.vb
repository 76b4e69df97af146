' Cuts one triangle of a scalar field at each contour level and turns the crossings into filled
' triangles. For each level between the triangle's lowest and highest vertex value, the signs of
' vertex value minus level choose a case from caseTabLine. Each case gives one segment as two 3-D
' points, either copied from vertices or interpolated along edges. Segments for a level collect in
' isoLines and count across successive calls that pass the same arrays, and they are joined by
' matching endpoints within the per-axis tolerances deltaX, deltaY and deltaZ. When a third
' segment arrives, or the whole triangle lies on the level, the three or four collected points are
' added to fill as one or two colored triangles.
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports Newtonsoft.Json
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms

Partial Public Class Contouring

    Partial Private Class ContouringCalculator

        ''' <summary>
        ''' pointXYZ(v, axis) holds the x, y and z of vertex v (0 to 2), and pointValues(v) holds
        ''' its field value. isoLines(level, slot, axis) holds up to four points per level, and
        ''' count(level) holds the number of segments seen for that level. Both are read and changed
        ''' here and keep their contents between calls. This method never sets count back to zero,
        ''' so each level's row must be cleared before a new group of triangles starts. Every
        ''' emitted triangle carries regionNumber and the level's color.
        ''' </summary>
        Public Shared Sub CalculateIsoSurface_Triangle(ByVal fill As ContourFilld, ByVal settings As SYMENIABaseClass.SYMENIAContourSettings, ByVal contourValue() As Single,
                                         ByVal deltaX As Single, ByVal deltaY As Single, ByVal deltaZ As Single, ByVal regionNumber As Integer,
                                         ByVal isoLines(,,) As Single, ByVal count As Integer(), ByVal pointXYZ(,) As Single, ByVal pointValues() As Single)
            ' ix, iy and iz are the signs of F(0), F(1) and F(2): 1 above the level, 0 exactly on
            ' it, -1 below it. index is the case number looked up from those signs.
            Dim ix, iy, iz, index As Integer
            Dim vu, vd As Single
            Dim vp As Single
            ' Each case stores in amax, amin and vp the x, y and z of the segment's first
            ' endpoint, and in xd the second endpoint. All of these locals start at zero and keep
            ' their values from one level to the next.
            Dim amax, amin As Single
            ' F(v) is the value at vertex v minus the current level, so its sign shows which side
            ' of the level the vertex lies on.
            Dim F(2) As Single
            Dim xd(2) As Single

            ' vu and vd are the highest and lowest vertex values. The test below skips the
            ' triangle when no level falls in [vd, vu], reading contourValue(0) as the lowest
            ' level and the last entry as the highest, so the levels must be in ascending order.
            ' It also skips a triangle with a vertex at Single.MaxValue, and one with a NaN value,
            ' because NaN fails every comparison. An empty contourValue throws at contourValue(0).
            vu = System.Math.Max(pointValues(0), pointValues(1))
            vu = System.Math.Max(vu, pointValues(2))

            vd = System.Math.Min(pointValues(0), pointValues(1))
            vd = System.Math.Min(vd, pointValues(2))


            'If the data value is outside of the contour bounds, ignore it
            If vu >= contourValue(0) AndAlso vd <= contourValue(contourValue.Length - 1) AndAlso vu < Single.MaxValue Then
                ' Each level is handled on its own, with its own row of isoLines and its own
                ' count. The bounds are inclusive: for values (2, 5, 7) and levels 2, 4 and 8,
                ' levels 2 and 4 are processed and level 8 is skipped.
                For i1 = 0 To contourValue.Length - 1
                    If (vd <= contourValue(i1) And contourValue(i1) <= vu) Then
                        For id = 0 To 2
                            ' Example: values (1, 3, 5) at level 3 give F = (-2, 0, 2).
                            F(id) = pointValues(id) - contourValue(i1)
                        Next id

                        ' The signs start at zero so that a vertex exactly on the level keeps 0.
                        ' For F = (-2, 0, 2) this gives ix = -1, iy = 0 and iz = 1.
                        ix = 0 : iy = 0 : iz = 0
                        If F(0) > 0 Then
                            ix = 1
                        ElseIf F(0) < 0 Then
                            ix = -1
                        End If
                        If F(1) > 0 Then
                            iy = 1
                        ElseIf F(1) < 0 Then
                            iy = -1
                        End If
                        If F(2) > 0 Then
                            iz = 1
                        ElseIf F(2) < 0 Then
                            iz = -1
                        End If
                        ' Each sign is shifted by one to index 0 to 2. For F = (-2, 0, 2) the
                        ' lookup is at (0, 1, 2). The Select handles case numbers 0 through 9; any
                        ' other number leaves the endpoints as they were and still counts as a
                        ' segment.
                        index = caseTabLine()(ix + 1, iy + 1, iz + 1)


                        ' When useLine ends up False, nothing is stored for this level and count
                        ' is left unchanged.
                        Dim useLine As Boolean = True
                        Select Case index

                            Case 0 : 'no crossing
                                ' Here the whole triangle lies on the level. Its three vertices
                                ' are copied into slots 0 to 2, slot 3 is zeroed, and count is
                                ' forced to 4. The increment below then makes it 5, so the count-5
                                ' branch emits the triangle at once. Any segments already
                                ' collected for this level are overwritten.
                                If Math.Abs(F(0)) < 1e-15 And Math.Abs(F(1)) < 1e-15 And Math.Abs(F(2)) < 1e-15 Then
                                    isoLines(i1, 0, 0) = pointXYZ(0, 0)
                                    isoLines(i1, 0, 1) = pointXYZ(0, 1)
                                    isoLines(i1, 0, 2) = pointXYZ(0, 2)
                                    isoLines(i1, 1, 0) = pointXYZ(1, 0)
                                    isoLines(i1, 1, 1) = pointXYZ(1, 1)
                                    isoLines(i1, 1, 2) = pointXYZ(1, 2)
                                    isoLines(i1, 2, 0) = pointXYZ(2, 0)
                                    isoLines(i1, 2, 1) = pointXYZ(2, 1)
                                    isoLines(i1, 2, 2) = pointXYZ(2, 2)
                                    isoLines(i1, 3, 0) = 0.0
                                    isoLines(i1, 3, 1) = 0.0
                                    isoLines(i1, 3, 2) = 0.0
                                    count(i1) = 4
                                Else
                                    ' Otherwise the level touches the triangle without giving a
                                    ' segment.
                                    useLine = False
                                End If
                            Case 1 : 'line(0, 1)
                                ' In cases 1 to 3 the segment is an edge of the triangle, and both
                                ' endpoints are vertices copied unchanged. Case 1 is the edge from
                                ' vertex 0 to vertex 1.
                                amax = pointXYZ(0, 0)
                                amin = pointXYZ(0, 1)
                                vp = pointXYZ(0, 2)
                                xd(0) = pointXYZ(1, 0)
                                xd(1) = pointXYZ(1, 1)
                                xd(2) = pointXYZ(1, 2)

                            Case 2 : 'line(1, 2)
                                ' If all three signs are zero, no segment is produced in this
                                ' case.
                                If (ix = 0 And iy = 0 And iz = 0) Then
                                    useLine = False
                                Else
                                    ' The segment runs from vertex 1 to vertex 2.
                                    amax = pointXYZ(1, 0)
                                    amin = pointXYZ(1, 1)
                                    vp = pointXYZ(1, 2)
                                    xd(0) = pointXYZ(2, 0)
                                    xd(1) = pointXYZ(2, 1)
                                    xd(2) = pointXYZ(2, 2)
                                End If
                            Case 3 : 'line(2, 0)
                                ' The segment runs from vertex 2 to vertex 0.
                                amax = pointXYZ(2, 0)
                                amin = pointXYZ(2, 1)
                                vp = pointXYZ(2, 2)
                                xd(0) = pointXYZ(0, 0)
                                xd(1) = pointXYZ(0, 1)
                                xd(2) = pointXYZ(0, 2)


                            Case 4 : 'triangle(0,1,2)
                                ' In cases 4 to 6 the segment runs from the named vertex to the
                                ' point on the opposite edge where F reaches zero. Here that is
                                ' vertex 0 and the edge from 1 to 2.
                                amax = pointXYZ(0, 0)
                                amin = pointXYZ(0, 1)
                                vp = pointXYZ(0, 2)
                                ' The crossing is (F2*P1 - F1*P2) / (F2 - F1). Example: F1 = -1,
                                ' F2 = 3, x1 = 0, x2 = 4 give (0 + 4) / 4 = 1, a quarter of the
                                ' way from vertex 1. If F1 equals F2, dd is zero and the Single
                                ' division gives an infinity or NaN rather than raising an error.
                                Dim dd As Single = F(2) - F(1)
                                xd(0) = (F(2) * pointXYZ(1, 0) - F(1) * pointXYZ(2, 0)) / dd
                                xd(1) = (F(2) * pointXYZ(1, 1) - F(1) * pointXYZ(2, 1)) / dd
                                xd(2) = (F(2) * pointXYZ(1, 2) - F(1) * pointXYZ(2, 2)) / dd


                            Case 5 : 'triangle(1,2,0)
                                ' The segment runs from vertex 1 to the crossing on the edge from
                                ' vertex 2 to vertex 0.
                                amax = pointXYZ(1, 0)
                                amin = pointXYZ(1, 1)
                                vp = pointXYZ(1, 2)
                                Dim dd As Single = F(0) - F(2)
                                xd(0) = (F(0) * pointXYZ(2, 0) - F(2) * pointXYZ(0, 0)) / dd
                                xd(1) = (F(0) * pointXYZ(2, 1) - F(2) * pointXYZ(0, 1)) / dd
                                xd(2) = (F(0) * pointXYZ(2, 2) - F(2) * pointXYZ(0, 2)) / dd


                            Case 6 : 'triangle(2,0,1)
                                ' The segment runs from vertex 2 to the crossing on the edge from
                                ' vertex 0 to vertex 1.
                                amax = pointXYZ(2, 0)
                                amin = pointXYZ(2, 1)
                                vp = pointXYZ(2, 2)
                                Dim dd As Single = F(1) - F(0)
                                xd(0) = (F(1) * pointXYZ(0, 0) - F(0) * pointXYZ(1, 0)) / dd
                                xd(1) = (F(1) * pointXYZ(0, 1) - F(0) * pointXYZ(1, 1)) / dd
                                xd(2) = (F(1) * pointXYZ(0, 2) - F(0) * pointXYZ(1, 2)) / dd


                            Case 7 : ' quadrilateral(0,1,2,3)
                                ' In cases 7 to 9 both endpoints are interpolated with the same
                                ' formula as above. Here the first lies on edge 0-1 and the second
                                ' on edge 1-2.
                                Dim dd As Single = F(1) - F(0)
                                amax = (F(1) * pointXYZ(0, 0) - F(0) * pointXYZ(1, 0)) / dd
                                amin = (F(1) * pointXYZ(0, 1) - F(0) * pointXYZ(1, 1)) / dd
                                vp = (F(1) * pointXYZ(0, 2) - F(0) * pointXYZ(1, 2)) / dd
                                dd = F(2) - F(1)
                                xd(0) = (F(2) * pointXYZ(1, 0) - F(1) * pointXYZ(2, 0)) / dd
                                xd(1) = (F(2) * pointXYZ(1, 1) - F(1) * pointXYZ(2, 1)) / dd
                                xd(2) = (F(2) * pointXYZ(1, 2) - F(1) * pointXYZ(2, 2)) / dd


                            Case 8 : 'quadrilateral(1,2,3,0)
                                ' The first endpoint lies on edge 1-2 and the second on edge 2-0.
                                Dim dd As Single = F(2) - F(1)
                                amax = (F(2) * pointXYZ(1, 0) - F(1) * pointXYZ(2, 0)) / dd
                                amin = (F(2) * pointXYZ(1, 1) - F(1) * pointXYZ(2, 1)) / dd
                                vp = (F(2) * pointXYZ(1, 2) - F(1) * pointXYZ(2, 2)) / dd
                                dd = F(0) - F(2)
                                xd(0) = (F(0) * pointXYZ(2, 0) - F(2) * pointXYZ(0, 0)) / dd
                                xd(1) = (F(0) * pointXYZ(2, 1) - F(2) * pointXYZ(0, 1)) / dd
                                xd(2) = (F(0) * pointXYZ(2, 2) - F(2) * pointXYZ(0, 2)) / dd


                            Case 9 : 'quadrilateral(2,0,1,3)
                                ' The first endpoint lies on edge 2-0 and the second on edge 0-1.
                                Dim dd As Single = F(0) - F(2)
                                amax = (F(0) * pointXYZ(2, 0) - F(2) * pointXYZ(0, 0)) / dd
                                amin = (F(0) * pointXYZ(2, 1) - F(2) * pointXYZ(0, 1)) / dd
                                vp = (F(0) * pointXYZ(2, 2) - F(2) * pointXYZ(0, 2)) / dd
                                dd = F(1) - F(0)
                                xd(0) = (F(1) * pointXYZ(0, 0) - F(0) * pointXYZ(1, 0)) / dd
                                xd(1) = (F(1) * pointXYZ(0, 1) - F(0) * pointXYZ(1, 1)) / dd
                                xd(2) = (F(1) * pointXYZ(0, 2) - F(0) * pointXYZ(1, 2)) / dd

                        End Select

                        'Save result

                        'Line segment
                        If useLine Then
                            ' count(i1) is the number of segments collected for this level so far.
                            ' Only results of 1, 2, 3 and 5 store or emit anything; a result of 4,
                            ' or above 5, does nothing.
                            count(i1) = count(i1) + 1
                            ' The first segment fills slots 0 and 1 as start and end.
                            If count(i1) = 1 Then 'first point of the segment
                                isoLines(i1, 0, 0) = amax
                                isoLines(i1, 0, 1) = amin
                                isoLines(i1, 0, 2) = vp

                                isoLines(i1, 1, 0) = xd(0)
                                isoLines(i1, 1, 1) = xd(1)
                                isoLines(i1, 1, 2) = xd(2)

                            ElseIf count(i1) = 2 Then
                                ' For the second segment, points count as equal when they differ
                                ' by less than deltaX, deltaY and deltaZ on their axes. Four tests
                                ' run in order: new start on slot 1, new end on slot 1, new start
                                ' on slot 0, new end on slot 0. The first match chains the two
                                ' segments into three points in path order in slots 0 to 2. If the
                                ' other endpoint also coincides, the segment is a repeat and count
                                ' drops back to 1. If nothing matches, the segment is kept
                                ' separately in slots 2 and 3.
                                If (Math.Abs(isoLines(i1, 1, 0) - amax) < deltaX AndAlso
                                                                                                                            Math.Abs(isoLines(i1, 1, 1) - amin) < deltaY AndAlso
                                                                                                                            Math.Abs(isoLines(i1, 1, 2) - vp) < deltaZ) Then
                                    'two line segments have common point, form a triangle
                                    If Math.Abs(isoLines(i1, 0, 0) - xd(0)) > deltaX _
                                            Or Math.Abs(isoLines(i1, 0, 1) - xd(1)) > deltaY _
                                            Or Math.Abs(isoLines(i1, 0, 2) - xd(2)) > deltaZ Then
                                        ' The chain reads old slot 0, then old slot 1, then the
                                        ' new end.
                                        isoLines(i1, 2, 0) = xd(0)
                                        isoLines(i1, 2, 1) = xd(1)
                                        isoLines(i1, 2, 2) = xd(2)
                                    Else
                                        'two line segments formed in here are identical, delete one
                                        'this is special case
                                        count(i1) = count(i1) - 1
                                    End If

                                ElseIf (Math.Abs(isoLines(i1, 1, 0) - xd(0)) < deltaX AndAlso
                                                                                                                                        Math.Abs(isoLines(i1, 1, 1) - xd(1)) < deltaY AndAlso
                                                                                                                                        Math.Abs(isoLines(i1, 1, 2) - xd(2)) < deltaZ) Then
                                    'two line segments have common point, form a triangle
                                    If Math.Abs(isoLines(i1, 0, 0) - amax) > deltaX _
                                            Or Math.Abs(isoLines(i1, 0, 1) - amin) > deltaY _
                                            Or Math.Abs(isoLines(i1, 0, 2) - vp) > deltaZ Then
                                        ' The new end met slot 1, so the new start extends the
                                        ' chain.
                                        isoLines(i1, 2, 0) = amax
                                        isoLines(i1, 2, 1) = amin
                                        isoLines(i1, 2, 2) = vp
                                    Else
                                        'two line segments formed in here are identical, delete one
                                        'this is special case
                                        count(i1) = count(i1) - 1
                                    End If
                                ElseIf Math.Abs(isoLines(i1, 0, 0) - amax) < deltaX AndAlso
                                                                                                                                       Math.Abs(isoLines(i1, 0, 1) - amin) < deltaY AndAlso
                                                                                                                                       Math.Abs(isoLines(i1, 0, 2) - vp) < deltaZ Then
                                    'two line segments have common point, form a triangle
                                    If Math.Abs(isoLines(i1, 1, 0) - xd(0)) > deltaX _
                                            Or Math.Abs(isoLines(i1, 1, 1) - xd(1)) > deltaY _
                                            Or Math.Abs(isoLines(i1, 1, 2) - xd(2)) > deltaZ Then
                                        ' The new start met slot 0, so the old points shift up one
                                        ' slot and the new end goes to the front. Example: stored
                                        ' A→B and new A→C give slots C, A, B.
                                        isoLines(i1, 2, 0) = isoLines(i1, 1, 0)
                                        isoLines(i1, 2, 1) = isoLines(i1, 1, 1)
                                        isoLines(i1, 2, 2) = isoLines(i1, 1, 2)

                                        isoLines(i1, 1, 0) = isoLines(i1, 0, 0)
                                        isoLines(i1, 1, 1) = isoLines(i1, 0, 1)
                                        isoLines(i1, 1, 2) = isoLines(i1, 0, 2)


                                        ' The new end becomes the head of the chain.
                                        isoLines(i1, 0, 0) = xd(0)
                                        isoLines(i1, 0, 1) = xd(1)
                                        isoLines(i1, 0, 2) = xd(2)
                                    Else
                                        'two line segments formed in here are identical, delete one
                                        'this is special case
                                        count(i1) = count(i1) - 1
                                    End If
                                ElseIf Math.Abs(isoLines(i1, 0, 0) - xd(0)) < deltaX AndAlso
                                                                                                                               Math.Abs(isoLines(i1, 0, 1) - xd(1)) < deltaY AndAlso
                                                                                                                               Math.Abs(isoLines(i1, 0, 2) - xd(2)) < deltaZ Then
                                    'two line segments have common point, form a triangle
                                    If Math.Abs(isoLines(i1, 1, 0) - amax) > deltaX _
                                            Or Math.Abs(isoLines(i1, 1, 1) - amin) > deltaY _
                                            Or Math.Abs(isoLines(i1, 1, 2) - vp) > deltaZ Then
                                        ' The new end met slot 0, so the new start becomes the
                                        ' head, giving new start, old slot 0, old slot 1.
                                        isoLines(i1, 2, 0) = isoLines(i1, 1, 0)
                                        isoLines(i1, 2, 1) = isoLines(i1, 1, 1)
                                        isoLines(i1, 2, 2) = isoLines(i1, 1, 2)

                                        isoLines(i1, 1, 0) = isoLines(i1, 0, 0)
                                        isoLines(i1, 1, 1) = isoLines(i1, 0, 1)
                                        isoLines(i1, 1, 2) = isoLines(i1, 0, 2)

                                        isoLines(i1, 0, 0) = amax
                                        isoLines(i1, 0, 1) = amin
                                        isoLines(i1, 0, 2) = vp
                                    Else
                                        'two line segments formed in here are identical, delete one
                                        'this is special case
                                        count(i1) = count(i1) - 1
                                    End If
                                Else
                                    ' No point is shared, so two separate segments are stored as
                                    ' 0-1 and 2-3. The third call tells this state apart by slot 3
                                    ' being non-zero, which fails only for a point exactly at the
                                    ' origin.
                                    isoLines(i1, 2, 0) = amax
                                    isoLines(i1, 2, 1) = amin
                                    isoLines(i1, 2, 2) = vp

                                    isoLines(i1, 3, 0) = xd(0)
                                    isoLines(i1, 3, 1) = xd(1)
                                    isoLines(i1, 3, 2) = xd(2)
                                End If
                            ElseIf count(i1) = 3 Then
                                ' At the third segment, a slot 3 that is all zero means slots 0 to
                                ' 2 form a chain. The long test rejects a new segment that repeats
                                ' any chain edge (0-1, 1-2 or 0-2) in either direction. Otherwise
                                ' the new segment's free end becomes slot 3 when its other end
                                ' touches slot 2 or slot 0, which makes a quadrilateral. If it
                                ' touches neither, slot 3 stays zero and only the chain's triangle
                                ' is emitted.
                                If (Math.Abs(isoLines(i1, 3, 0)) = 0.0 AndAlso
                                    Math.Abs(isoLines(i1, 3, 1)) = 0.0 AndAlso
                                    Math.Abs(isoLines(i1, 3, 2)) = 0.0) Then
                                    'triangle or quadrilateral

                                    'If it has four identical corners, ignore it.
                                    If Not (Math.Abs(isoLines(i1, 0, 0) - amax) < deltaX AndAlso
                                            Math.Abs(isoLines(i1, 0, 1) - amin) < deltaY AndAlso
                                            Math.Abs(isoLines(i1, 0, 2) - vp) < deltaZ AndAlso
                                            Math.Abs(isoLines(i1, 2, 0) - xd(0)) < deltaX AndAlso
                                            Math.Abs(isoLines(i1, 2, 1) - xd(1)) < deltaY AndAlso
                                            Math.Abs(isoLines(i1, 2, 2) - xd(2)) < deltaZ) AndAlso
                                        Not (Math.Abs(isoLines(i1, 0, 0) - xd(0)) < deltaX AndAlso
                                            Math.Abs(isoLines(i1, 0, 1) - xd(1)) < deltaY AndAlso
                                            Math.Abs(isoLines(i1, 0, 2) - xd(2)) < deltaZ AndAlso
                                            Math.Abs(isoLines(i1, 2, 0) - amax) < deltaX AndAlso
                                            Math.Abs(isoLines(i1, 2, 1) - amin) < deltaY AndAlso
                                            Math.Abs(isoLines(i1, 2, 2) - vp) < deltaZ) AndAlso
                                        Not (Math.Abs(isoLines(i1, 0, 0) - xd(0)) < deltaX AndAlso
                                            Math.Abs(isoLines(i1, 0, 1) - xd(1)) < deltaY AndAlso
                                            Math.Abs(isoLines(i1, 0, 2) - xd(2)) < deltaZ AndAlso
                                            Math.Abs(isoLines(i1, 1, 0) - amax) < deltaX AndAlso
                                            Math.Abs(isoLines(i1, 1, 1) - amin) < deltaY AndAlso
                                            Math.Abs(isoLines(i1, 1, 2) - vp) < deltaZ) AndAlso
                                        Not (Math.Abs(isoLines(i1, 0, 0) - amax) < deltaX AndAlso
                                            Math.Abs(isoLines(i1, 0, 1) - amin) < deltaY AndAlso
                                            Math.Abs(isoLines(i1, 0, 2) - vp) < deltaZ AndAlso
                                            Math.Abs(isoLines(i1, 1, 0) - xd(0)) < deltaX AndAlso
                                            Math.Abs(isoLines(i1, 1, 1) - xd(1)) < deltaY AndAlso
                                            Math.Abs(isoLines(i1, 1, 2) - xd(2)) < deltaZ) AndAlso
                                        Not (Math.Abs(isoLines(i1, 1, 0) - xd(0)) < deltaX AndAlso
                                                  Math.Abs(isoLines(i1, 1, 1) - xd(1)) < deltaY AndAlso
                                                  Math.Abs(isoLines(i1, 1, 2) - xd(2)) < deltaZ AndAlso
                                                  Math.Abs(isoLines(i1, 2, 0) - amax) < deltaX AndAlso
                                                  Math.Abs(isoLines(i1, 2, 1) - amin) < deltaY AndAlso
                                                  Math.Abs(isoLines(i1, 2, 2) - vp) < deltaZ) AndAlso
                                        Not (Math.Abs(isoLines(i1, 1, 0) - amax) < deltaX AndAlso
                                                  Math.Abs(isoLines(i1, 1, 1) - amin) < deltaY AndAlso
                                                  Math.Abs(isoLines(i1, 1, 2) - vp) < deltaZ AndAlso
                                                  Math.Abs(isoLines(i1, 2, 0) - xd(0)) < deltaX AndAlso
                                                  Math.Abs(isoLines(i1, 2, 1) - xd(1)) < deltaY AndAlso
                                                  Math.Abs(isoLines(i1, 2, 2) - xd(2)) < deltaZ) Then
                                        'triangle or quadrilateral


                                        If (Math.Abs(isoLines(i1, 2, 0) - amax) < deltaX AndAlso
                                                       Math.Abs(isoLines(i1, 2, 1) - amin) < deltaY AndAlso
                                                       Math.Abs(isoLines(i1, 2, 2) - vp) < deltaZ) Then
                                            ' The new start touches slot 2, so its end becomes the
                                            ' fourth corner.
                                            isoLines(i1, 3, 0) = xd(0)
                                            isoLines(i1, 3, 1) = xd(1)
                                            isoLines(i1, 3, 2) = xd(2)
                                        ElseIf (Math.Abs(isoLines(i1, 2, 0) - xd(0)) < deltaX AndAlso
                                                       Math.Abs(isoLines(i1, 2, 1) - xd(1)) < deltaY AndAlso
                                                       Math.Abs(isoLines(i1, 2, 2) - xd(2)) < deltaZ) Then
                                            ' The new end touches slot 2, so its start becomes the
                                            ' fourth corner.
                                            isoLines(i1, 3, 0) = amax
                                            isoLines(i1, 3, 1) = amin
                                            isoLines(i1, 3, 2) = vp
                                        ElseIf (Math.Abs(isoLines(i1, 0, 0) - amax) < deltaX AndAlso
                                                       Math.Abs(isoLines(i1, 0, 1) - amin) < deltaY AndAlso
                                                       Math.Abs(isoLines(i1, 0, 2) - vp) < deltaZ) Then
                                            ' The new start touches slot 0, so its end becomes the
                                            ' fourth corner, next to slot 0 going around the
                                            ' polygon.
                                            isoLines(i1, 3, 0) = xd(0)
                                            isoLines(i1, 3, 1) = xd(1)
                                            isoLines(i1, 3, 2) = xd(2)
                                        ElseIf (Math.Abs(isoLines(i1, 0, 0) - xd(0)) < deltaX AndAlso
                                                       Math.Abs(isoLines(i1, 0, 1) - xd(1)) < deltaY AndAlso
                                                       Math.Abs(isoLines(i1, 0, 2) - xd(2)) < deltaZ) Then
                                            ' The new end touches slot 0, so its start becomes the
                                            ' fourth corner.
                                            isoLines(i1, 3, 0) = amax
                                            isoLines(i1, 3, 1) = amin
                                            isoLines(i1, 3, 2) = vp
                                        End If

                                    End If
                                ElseIf (Math.Abs(isoLines(i1, 1, 0) - amax) < deltaX AndAlso
                                    Math.Abs(isoLines(i1, 1, 1) - amin) < deltaY AndAlso
                                    Math.Abs(isoLines(i1, 1, 2) - vp) < deltaZ) Then
                                    ' From here on, slots 0-1 and 2-3 hold separate segments and
                                    ' the third segment bridges them. These branches reorder slots
                                    ' 2 and 3 so the corners go around the polygon: the point
                                    ' joined to slot 1 must sit in slot 2, and the point joined to
                                    ' slot 0 in slot 3. Example: stored A→B and C→D with new B→D
                                    ' give A, B, D, C. If the bridged point is already in place,
                                    ' nothing changes.
                                    If (Math.Abs(isoLines(i1, 2, 0) - xd(0)) > deltaX _
                                            Or Math.Abs(isoLines(i1, 2, 1) - xd(1)) > deltaY _
                                            Or Math.Abs(isoLines(i1, 2, 2) - xd(2)) > deltaZ) Then
                                        isoLines(i1, 3, 0) = isoLines(i1, 2, 0)
                                        isoLines(i1, 3, 1) = isoLines(i1, 2, 1)
                                        isoLines(i1, 3, 2) = isoLines(i1, 2, 2)
                                        isoLines(i1, 2, 0) = xd(0)
                                        isoLines(i1, 2, 1) = xd(1)
                                        isoLines(i1, 2, 2) = xd(2)
                                    End If
                                ElseIf (Math.Abs(isoLines(i1, 1, 0) - xd(0)) < deltaX AndAlso
                                    Math.Abs(isoLines(i1, 1, 1) - xd(1)) < deltaY AndAlso
                                    Math.Abs(isoLines(i1, 1, 2) - xd(2)) < deltaZ) Then
                                    ' The new end touches slot 1, so its start must become slot 2
                                    ' and the old slot 2 moves to slot 3.
                                    If (Math.Abs(isoLines(i1, 2, 0) - amax) > deltaX _
                                            Or Math.Abs(isoLines(i1, 2, 1) - amin) > deltaY _
                                            Or Math.Abs(isoLines(i1, 2, 2) - vp) > deltaZ) Then
                                        isoLines(i1, 3, 0) = isoLines(i1, 2, 0)
                                        isoLines(i1, 3, 1) = isoLines(i1, 2, 1)
                                        isoLines(i1, 3, 2) = isoLines(i1, 2, 2)
                                        isoLines(i1, 2, 0) = amax
                                        isoLines(i1, 2, 1) = amin
                                        isoLines(i1, 2, 2) = vp
                                    End If
                                ElseIf (Math.Abs(isoLines(i1, 0, 0) - amax) < deltaX AndAlso
                                    Math.Abs(isoLines(i1, 0, 1) - amin) < deltaY AndAlso
                                    Math.Abs(isoLines(i1, 0, 2) - vp) < deltaZ) Then
                                    ' The new start touches slot 0, so its end belongs in slot 3
                                    ' and the old slot 3 moves to slot 2. Example: A→B, C→D and
                                    ' new A→C give A, B, D, C.
                                    If (Math.Abs(isoLines(i1, 3, 0) - xd(0)) > deltaX _
                                            Or Math.Abs(isoLines(i1, 3, 1) - xd(1)) > deltaY _
                                            Or Math.Abs(isoLines(i1, 3, 2) - xd(2)) > deltaZ) Then
                                        isoLines(i1, 2, 0) = isoLines(i1, 3, 0)
                                        isoLines(i1, 2, 1) = isoLines(i1, 3, 1)
                                        isoLines(i1, 2, 2) = isoLines(i1, 3, 2)
                                        isoLines(i1, 3, 0) = xd(0)
                                        isoLines(i1, 3, 1) = xd(1)
                                        isoLines(i1, 3, 2) = xd(2)
                                    End If
                                ElseIf (Math.Abs(isoLines(i1, 0, 0) - xd(0)) < deltaX AndAlso
                                    Math.Abs(isoLines(i1, 0, 1) - xd(1)) < deltaY AndAlso
                                    Math.Abs(isoLines(i1, 0, 2) - xd(2)) < deltaZ _
                                    AndAlso (Math.Abs(isoLines(i1, 3, 0) - amax) > deltaX _
                                          Or Math.Abs(isoLines(i1, 3, 1) - amin) > deltaY _
                                          Or Math.Abs(isoLines(i1, 3, 2) - vp) > deltaZ)) Then
                                    ' The new end touches slot 0, so its start goes to slot 3
                                    ' after the old slot 3 moves down to slot 2.
                                    isoLines(i1, 2, 0) = isoLines(i1, 3, 0)
                                    isoLines(i1, 2, 1) = isoLines(i1, 3, 1)
                                    isoLines(i1, 2, 2) = isoLines(i1, 3, 2)
                                    isoLines(i1, 3, 0) = amax
                                    isoLines(i1, 3, 1) = amin
                                    isoLines(i1, 3, 2) = vp
                                End If

                                SYMENIAUtilities.Geometry.GetFaceNormal(isoLines(i1, 0, 0), isoLines(i1, 0, 1), isoLines(i1, 0, 2), isoLines(i1, 1, 0), isoLines(i1, 1, 1), isoLines(i1, 1, 2), isoLines(i1, 2, 0), isoLines(i1, 2, 1), isoLines(i1, 2, 2))

                                ' The color comes from the color map for this level's value, and
                                ' both halves of a quadrilateral share it. At count 3 the triangle
                                ' of slots 0, 1 and 2 is always added, even when the third segment
                                ' was rejected as a repeat or joined nothing.
                                Dim contourColor() As Byte = settings.GetColorMap.AverageColor(contourValue(i1))
                                fill.Add(New ContourFillTriangled(regionNumber, contourColor,
                                                           isoLines(i1, 0, 0), isoLines(i1, 0, 1), isoLines(i1, 0, 2),
                                                           isoLines(i1, 1, 0), isoLines(i1, 1, 1), isoLines(i1, 1, 2),
                                                           isoLines(i1, 2, 0), isoLines(i1, 2, 1), isoLines(i1, 2, 2)))

                                'Handle quadrilaterals
                                If Math.Abs(isoLines(i1, 3, 0)) <> 0.0 _
               Or Math.Abs(isoLines(i1, 3, 1)) <> 0.0 _
               Or Math.Abs(isoLines(i1, 3, 2)) <> 0.0 Then
                                    ' Slot 3 counts as present when any of its coordinates is
                                    ' non-zero, as in the test above. Only a point exactly at the
                                    ' origin is treated as absent. The quadrilateral
                                    ' is split along the 0-2 diagonal into (0,1,2) and (0,2,3).
                                    fill.Add(New ContourFillTriangled(regionNumber, contourColor,
                                                           isoLines(i1, 0, 0), isoLines(i1, 0, 1), isoLines(i1, 0, 2),
                                                           isoLines(i1, 2, 0), isoLines(i1, 2, 1), isoLines(i1, 2, 2),
                                                           isoLines(i1, 3, 0), isoLines(i1, 3, 1), isoLines(i1, 3, 2)))
                                End If
                            ElseIf count(i1) = 5 Then
                                ' Count 5 follows case 0's forced count of 4. Slots 0 to 2 then
                                ' hold the input triangle's own vertices, which are emitted as one
                                ' fill triangle in the level's color.
                                SYMENIAUtilities.Geometry.GetFaceNormal(isoLines(i1, 0, 0), isoLines(i1, 0, 1), isoLines(i1, 0, 2), isoLines(i1, 1, 0), isoLines(i1, 1, 1), isoLines(i1, 1, 2), isoLines(i1, 2, 0), isoLines(i1, 2, 1), isoLines(i1, 2, 2))

                                Dim contourColor() As Byte = settings.GetColorMap.AverageColor(contourValue(i1))
                                fill.Add(New ContourFillTriangled(regionNumber, contourColor,
                                                                   isoLines(i1, 0, 0), isoLines(i1, 0, 1), isoLines(i1, 0, 2),
                                                                   isoLines(i1, 1, 0), isoLines(i1, 1, 1), isoLines(i1, 1, 2),
                                                                   isoLines(i1, 2, 0), isoLines(i1, 2, 1), isoLines(i1, 2, 2)))

                                'Handle quadrilaterals
                                If Math.Abs(isoLines(i1, 3, 0)) > deltaX _
               Or Math.Abs(isoLines(i1, 3, 1)) > deltaY _
               Or Math.Abs(isoLines(i1, 3, 2)) > deltaZ Then
                                    ' The second triangle is added only when slot 3 exceeds the
                                    ' tolerance on some axis. Case 0 writes zeros there, so with
                                    ' non-negative deltas this path adds only the single triangle.
                                    fill.Add(New ContourFillTriangled(regionNumber, contourColor,
                                                                           isoLines(i1, 0, 0), isoLines(i1, 0, 1), isoLines(i1, 0, 2),
                                                                           isoLines(i1, 2, 0), isoLines(i1, 2, 1), isoLines(i1, 2, 2),
                                                                           isoLines(i1, 3, 0), isoLines(i1, 3, 1), isoLines(i1, 3, 2)))

                                End If
                            End If
                        End If
                    End If
                Next
            End If 'value is within bounds

        End Sub


    End Class

End Class

End Namespace
