' Reorders and checks 2D point data for polygon work: it tests closed vertex lists for crossing
' edges, bubble-sorts point lists on one coordinate, chains loose two-point segments into
' polylines, and orders a point cloud into a polygon outline. The crossing tests pair each edge
' with every edge that does not touch it and stop at the first pair that LineLine2DIntersected
' reports. SortContourLines indexes segment start and end points in two KD trees and grows each
' chain from both ends until no neighbour is found. PolygonizationOfPoints_Two_Peasants splits
' points by the line between the leftmost and rightmost points. It then shell-sorts each side by X
' and calls the filtered Bubble_Sort_Points overloads to order points that share the extreme X
' values.
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.ObsaLor
Imports SYMENIA.ObsaLor.MeshDEF
Imports SYMENIA.CalroTec.Geometry

Namespace SYMENIAUtilities

    Partial Public Class Geometry

#Region "Polygon Intersection"


        ''' <summary>
        ''' p holds X in row 0 and Y in row 1, one column per vertex. Edge i runs from vertex i to
        ''' i+1, and edge j runs to (j+1) Mod n, so the closing edge is included. j starts at i+2 so
        ''' edges that share a vertex are never compared. For a square (n=4) only the pairs (0,2)
        ''' and (1,3) are tested. With n=3 the only candidate pair is skipped, so a triangle always
        ''' returns False.
        ''' </summary>
        Public Shared Function PolygonPointsAreIntersected(ByVal n As Integer, ByVal p As Double(,)) As Boolean

            For i = 0 To n - 2
                For j = i + 2 To n - 1
                    ' Edge 0 and the closing edge n-1 share vertex 0, so this pair would always
                    ' touch at that vertex.
                    If i = 0 AndAlso j = (n - 1) Then Continue For
                    Dim x1 As Double = p(0, i)
                    Dim y1 As Double = p(1, i)
                    Dim x2 As Double = p(0, i + 1)
                    Dim y2 As Double = p(1, i + 1)
                    Dim x3 As Double = p(0, j)
                    Dim y3 As Double = p(1, j)
                    ' The Mod wraps the last edge back to vertex 0.
                    Dim x4 As Double = p(0, (j + 1) Mod n)
                    Dim y4 As Double = p(1, (j + 1) Mod n)
                    Dim t1 As Double = 0
                    Dim t2 As Double = 0
                    Dim blnIsParallell As Boolean = False

                    ' All three overloads pass the same tolerance, so they give the same answer
                    ' for the same vertices.
                    If LineLine2DIntersected(x1, y1, x2, y2, x3, y3, x4, y4, t1, t2, blnIsParallell, 0.0044) Then
                        Return True
                    End If

                Next
            Next
            Return False
        End Function

        ''' <summary>
        ''' Same pairing of non-adjacent edges as the array overload, read from Polygon2d items and
        ''' wrapped with p.Count.
        ''' </summary>
        Public Shared Function PolygonPointsAreIntersected(ByVal p As SVCommon.Geometry.Polygon2d) As Boolean

            For i = 0 To p.Count - 2
                For j = i + 2 To p.Count - 1
                    If i = 0 AndAlso j = (p.Count - 1) Then Continue For
                    Dim x1 As Double = p(i).X
                    Dim y1 As Double = p(i).Y
                    Dim x2 As Double = p(i + 1).X
                    Dim y2 As Double = p(i + 1).Y
                    Dim x3 As Double = p(j).X
                    Dim y3 As Double = p(j).Y
                    Dim x4 As Double = p((j + 1) Mod p.Count).X
                    Dim y4 As Double = p((j + 1) Mod p.Count).Y
                    Dim t1 As Double = 0
                    Dim t2 As Double = 0
                    Dim blnIsParallell As Boolean = False

                    If LineLine2DIntersected(x1, y1, x2, y2, x3, y3, x4, y4, t1, t2, blnIsParallell, 0.0044) Then
                        Return True
                    End If
                Next
            Next
            Return False
        End Function

        ''' <summary>
        ''' Same edge pairing as the other overloads, over p.points. The count is cached in n for
        ''' the wrap index.
        ''' </summary>
        Public Shared Function PolygonPointsAreIntersected(ByVal p As MESH_POLY) As Boolean
            Dim n As Integer = p.points.Count
            For i = 0 To n - 2
                For j = i + 2 To n - 1
                    If i = 0 AndAlso j = (n - 1) Then Continue For
                    Dim x1 As Double = p.points(i).X
                    Dim y1 As Double = p.points(i).Y
                    Dim x2 As Double = p.points(i + 1).X
                    Dim y2 As Double = p.points(i + 1).Y
                    Dim x3 As Double = p.points(j).X
                    Dim y3 As Double = p.points(j).Y
                    Dim x4 As Double = p.points((j + 1) Mod n).X
                    Dim y4 As Double = p.points((j + 1) Mod n).Y
                    Dim t1 As Double = 0
                    Dim t2 As Double = 0
                    Dim blnIsParallell As Boolean = False

                    If LineLine2DIntersected(x1, y1, x2, y2, x3, y3, x4, y4, t1, t2, blnIsParallell, 0.0044) Then
                        Return True
                    End If
                Next
            Next
            Return False
        End Function

#End Region

#Region "Bubble sorting points"

        ''' <summary>
        ''' In-place bubble sort on X when blnX is set, otherwise on Y when blnY is set. If both
        ''' flags are False nothing moves. The comparisons are strict, so equal keys are never
        ''' swapped and keep their order. Each outer pass pushes the largest (ascending) or smallest
        ''' (descending) remaining key to index i. Example with X = [3,1,2] ascending: pass i=2
        ''' gives [1,3,2] and then [1,2,3], and pass i=1 swaps nothing. An empty list runs no
        ''' passes. The result is always True.
        ''' </summary>
        Public Shared Function Bubble_Sort_Points(ByVal vList As List(Of SIMPLE_3D_POINT_D), ByVal blnAscending As Boolean, ByVal blnX As Boolean, ByVal blnY As Boolean) As Boolean

            For i As Integer = vList.Count - 1 To 0 Step -1
                For j As Integer = 0 To i - 1

                    ' Both neighbours are read into locals before either slot is written, so the
                    ' swap does not depend on whether the point type is a value or reference type.
                    Dim vjp As SIMPLE_3D_POINT_D = vList(j)
                    Dim vjpnext As SIMPLE_3D_POINT_D = vList(j + 1)

                    If Not blnAscending Then
                        If blnX Then
                            If vjp.X < vjpnext.X Then
                                vList(j) = vjpnext
                                vList(j + 1) = vjp
                            End If
                        ElseIf blnY Then
                            If vjp.Y < vjpnext.Y Then
                                vList(j) = vjpnext
                                vList(j + 1) = vjp
                            End If
                        End If
                    Else
                        If blnX Then
                            If vjp.X > vjpnext.X Then
                                vList(j) = vjpnext
                                vList(j + 1) = vjp
                            End If
                        ElseIf blnY Then
                            If vjp.Y > vjpnext.Y Then
                                vList(j) = vjpnext
                                vList(j + 1) = vjp
                            End If
                        End If
                    End If
                Next
            Next
            Return True
        End Function

        ''' <summary>
        ''' Same bubble sort as the SIMPLE_3D_POINT_D overload, for SIMPLE_2D_POINT_F lists.
        ''' </summary>
        Public Shared Function Bubble_Sort_Points(ByVal vList As List(Of SIMPLE_2D_POINT_F), ByVal blnAscending As Boolean, ByVal blnX As Boolean, ByVal blnY As Boolean) As Boolean

            For i As Integer = vList.Count - 1 To 0 Step -1
                For j As Integer = 0 To i - 1

                    Dim vjp As SIMPLE_2D_POINT_F = vList(j)
                    Dim vjpnext As SIMPLE_2D_POINT_F = vList(j + 1)

                    If Not blnAscending Then
                        If blnX Then
                            If vjp.X < vjpnext.X Then
                                vList(j) = vjpnext
                                vList(j + 1) = vjp
                            End If
                        ElseIf blnY Then
                            If vjp.Y < vjpnext.Y Then
                                vList(j) = vjpnext
                                vList(j + 1) = vjp
                            End If
                        End If
                    Else
                        If blnX Then
                            If vjp.X > vjpnext.X Then
                                vList(j) = vjpnext
                                vList(j + 1) = vjp
                            End If
                        ElseIf blnY Then
                            If vjp.Y > vjpnext.Y Then
                                vList(j) = vjpnext
                                vList(j + 1) = vjp
                            End If
                        End If
                    End If
                Next
            Next
            Return True
        End Function

        ''' <summary>
        ''' Same bubble sort for SIMPLE_3D_POINT_F lists without a filter value.
        ''' </summary>
        Public Shared Function Bubble_Sort_Points(ByVal vList As List(Of SIMPLE_3D_POINT_F), ByVal blnAscending As Boolean, ByVal blnX As Boolean, ByVal blnY As Boolean) As Boolean


            For i As Integer = vList.Count - 1 To 0 Step -1
                For j As Integer = 0 To i - 1

                    Dim vjp As SIMPLE_3D_POINT_F = vList(j)
                    Dim vjpnext As SIMPLE_3D_POINT_F = vList(j + 1)

                    If Not blnAscending Then
                        If blnX Then
                            If vjp.X < vjpnext.X Then
                                vList(j) = vjpnext
                                vList(j + 1) = vjp
                            End If
                        ElseIf blnY Then
                            If vjp.Y < vjpnext.Y Then
                                vList(j) = vjpnext
                                vList(j + 1) = vjp
                            End If
                        End If
                    Else
                        If blnX Then
                            If vjp.X > vjpnext.X Then
                                vList(j) = vjpnext
                                vList(j + 1) = vjp
                            End If
                        ElseIf blnY Then
                            If vjp.Y > vjpnext.Y Then
                                vList(j) = vjpnext
                                vList(j + 1) = vjp
                            End If
                        End If
                    End If
                Next
            Next
            Return True
        End Function
        ''' <summary>
        ''' Filtered bubble sort: with blnX, only neighbours whose Y both equal sngValue exactly are
        ''' compared by X. Otherwise, only neighbours whose X both equal sngValue are compared by Y,
        ''' and only if blnY is set. Points off that value are never moved, and matching points
        ''' separated by a non-matching one are never compared. For example, X = [5,5,2,5] with
        ''' sngValue 5 can reorder indices 0 and 1 but never index 3. Callers therefore need the
        ''' matching points to be contiguous beforehand.
        ''' </summary>
        Public Shared Function Bubble_Sort_Points(ByVal vList As List(Of SIMPLE_3D_POINT_F), ByVal blnAscending As Boolean, ByVal blnX As Boolean, ByVal blnY As Boolean, ByVal sngValue As Single) As Boolean


            For i As Integer = vList.Count - 1 To 0 Step -1
                For j As Integer = 0 To i - 1

                    Dim vjp As SIMPLE_3D_POINT_F = vList(j)
                    Dim vjpnext As SIMPLE_3D_POINT_F = vList(j + 1)

                    If Not blnAscending Then
                        If blnX Then
                            ' The equality test is exact on Single, so a coordinate that differs
                            ' from sngValue only by rounding is left in place.
                            If vjp.Y = sngValue AndAlso vjpnext.Y = sngValue Then
                                If vjp.X < vjpnext.X Then
                                    vList(j) = vjpnext
                                    vList(j + 1) = vjp
                                End If
                            End If
                        Else
                            If vjp.X = sngValue AndAlso vjpnext.X = sngValue Then
                                If blnY Then
                                    If vjp.Y < vjpnext.Y Then
                                        vList(j) = vjpnext
                                        vList(j + 1) = vjp
                                    End If
                                End If
                            End If
                        End If
                    Else
                        If blnX Then
                            If vjp.Y = sngValue AndAlso vjpnext.Y = sngValue Then
                                If vjp.X > vjpnext.X Then
                                    vList(j) = vjpnext
                                    vList(j + 1) = vjp
                                End If
                            End If
                        Else
                            If vjp.X = sngValue AndAlso vjpnext.X = sngValue Then
                                If blnY Then
                                    If vjp.Y > vjpnext.Y Then
                                        vList(j) = vjpnext
                                        vList(j + 1) = vjp
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            Return True
        End Function

        ''' <summary>
        ''' Double version of the filtered sort. The comparison rules and the need for contiguous
        ''' matches are the same, and sngValue is compared exactly as a Double.
        ''' </summary>
        Public Shared Function Bubble_Sort_Points(ByVal vList As List(Of SIMPLE_3D_POINT_D), ByVal blnAscending As Boolean, ByVal blnX As Boolean, ByVal blnY As Boolean, ByVal sngValue As Double) As Boolean


            For i As Integer = vList.Count - 1 To 0 Step -1
                For j As Integer = 0 To i - 1

                    Dim vjp As SIMPLE_3D_POINT_D = vList(j)
                    Dim vjpnext As SIMPLE_3D_POINT_D = vList(j + 1)

                    If Not blnAscending Then
                        If blnX Then
                            If vjp.Y = sngValue AndAlso vjpnext.Y = sngValue Then
                                If vjp.X < vjpnext.X Then
                                    vList(j) = vjpnext
                                    vList(j + 1) = vjp
                                End If
                            End If
                        Else
                            If vjp.X = sngValue AndAlso vjpnext.X = sngValue Then
                                If blnY Then
                                    If vjp.Y < vjpnext.Y Then
                                        vList(j) = vjpnext
                                        vList(j + 1) = vjp
                                    End If
                                End If
                            End If
                        End If
                    Else
                        If blnX Then
                            If vjp.Y = sngValue AndAlso vjpnext.Y = sngValue Then
                                If vjp.X > vjpnext.X Then
                                    vList(j) = vjpnext
                                    vList(j + 1) = vjp
                                End If
                            End If
                        Else
                            If vjp.X = sngValue AndAlso vjpnext.X = sngValue Then
                                If blnY Then
                                    If vjp.Y > vjpnext.Y Then
                                        vList(j) = vjpnext
                                        vList(j + 1) = vjp
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            Return True
        End Function
        ''' <summary>
        ''' Items at indices i and i+1 for each even i form one segment, so the count is expected to
        ''' be even. The method links segments whose endpoints coincide into chains, turns each
        ''' chain into a vertex list and returns the longest one in XY. Inputs with fewer than three
        ''' points come back unchanged.
        ''' </summary>
        Public Shared Function SortContourLines(ByVal unsortedLine As Polygon3d) As Polygon3d
            If unsortedLine.Count < 3 Then Return unsortedLine

            REM  Line segments start with vertex ac0 and end with vertex ac1 and so on for ac2 and ac3 and so on
            Dim _tmpIDstarts As Integer = 0
            ' Leading segments whose two points coincide in XY are passed over so they do not seed
            ' the trees. The loop always leaves at least one pair to read.
            Do While _tmpIDstarts + 2 < unsortedLine.Count AndAlso unsortedLine(_tmpIDstarts).X = unsortedLine(_tmpIDstarts + 1).X AndAlso unsortedLine(_tmpIDstarts).Y = unsortedLine(_tmpIDstarts + 1).Y
                _tmpIDstarts += 2
            Loop
            ' One tree is keyed on segment start XY and the other on end XY. Each node's data is a
            ' list of segment start indices (even i), so a found node maps straight back into
            ' unsortedLine.
            Dim kdRootStarts As New KDNode(Of List(Of Integer))(New Double() {unsortedLine(_tmpIDstarts).X, unsortedLine(_tmpIDstarts).Y}, New List(Of Integer) From {_tmpIDstarts}, 0.0005)
            Dim kdRootEnds As New KDNode(Of List(Of Integer))({unsortedLine(_tmpIDstarts + 1).X, unsortedLine(_tmpIDstarts + 1).Y}, New List(Of Integer) From {_tmpIDstarts}, 0.0005)


            ' Starts after the seed segment, which is already in both trees. Zero-length segments
            ' are left out of the trees and so can never be linked.
            For i = _tmpIDstarts + 2 To unsortedLine.Count - 1 Step 2
                If unsortedLine(i).X = unsortedLine(i + 1).X AndAlso unsortedLine(i).Y = unsortedLine(i + 1).Y Then Continue For

                Dim _kdNodetmpStarts = kdRootStarts.InsertNode({unsortedLine(i).X, unsortedLine(i).Y}, New List(Of Integer) From {i})
                ' When InsertNode returns a node, the index is appended to that node's list. This
                ' is why each search result below is walked as a list of indices.
                If _kdNodetmpStarts IsNot Nothing Then _kdNodetmpStarts.Data.value.Add(i)
                _kdNodetmpStarts = kdRootEnds.InsertNode({unsortedLine(i + 1).X, unsortedLine(i + 1).Y}, New List(Of Integer) From {i})
                If _kdNodetmpStarts IsNot Nothing Then _kdNodetmpStarts.Data.value.Add(i)
            Next

            ' One flag per segment, addressed as i \ 2, marks segments already placed in some
            ' chain so that no segment is used twice.
            Dim linesInserted As New System.Collections.BitArray(unsortedLine.Count \ 2)
            Dim polysFound As New List(Of Polygon3d)

            Dim _searchTol As Double = 0.0011
            ' Each unused, non-zero-length segment seeds a new chain. The chain is a LinkedList so
            ' it can grow at the front and at the back.
            For i = 0 To unsortedLine.Count - 1 Step 2
                If linesInserted(i \ 2) Then Continue For

                If unsortedLine(i).X = unsortedLine(i + 1).X AndAlso unsortedLine(i).Y = unsortedLine(i + 1).Y Then
                    Continue For
                End If
                Dim _newList As New LinkedList(Of TWO_POINTS)

                _newList.AddLast(New TWO_POINTS(unsortedLine(i), unsortedLine(i + 1)))
                linesInserted(i \ 2) = True
' After every added segment, control jumps here and all searches restart from the current front
' and back. A chain is finished only when none of the eight passes below adds a segment.
lstrt:

                ' Despite its name, tmpLast is the front segment. Its start point XS,YS is the
                ' open end searched around, within a box of ±_searchTol.
                Dim tmpLast As TWO_POINTS = _newList.First.Value

                Dim rsltList As List(Of KDNode(Of List(Of Integer)).KDNodeData) = kdRootStarts.FindPointsInBoundingBox(New Double() {tmpLast.XS - _searchTol, tmpLast.XS + _searchTol, tmpLast.YS - _searchTol, tmpLast.YS + _searchTol})
                For m = 0 To rsltList.Count - 1
                    For Each vl In rsltList(m).value
                        If vl = i Then Continue For
                        If linesInserted(vl \ 2) Then Continue For
                        ' Exact matches are tried first. A segment whose start equals the front
                        ' start is flipped before prepending, so its end meets the chain. For
                        ' example, with the front at (1,1), a segment (1,1)->(0,0) is prepended as
                        ' (0,0)->(1,1).
                        If tmpLast.XS = unsortedLine(vl).X AndAlso tmpLast.YS = unsortedLine(vl).Y Then
                            _newList.AddFirst(New TWO_POINTS(unsortedLine(vl + 1), unsortedLine(vl)))
                            linesInserted(vl \ 2) = True
                            GoTo lstrt
                        End If
                    Next
                Next
                Dim rsltList2 As List(Of KDNode(Of List(Of Integer)).KDNodeData) = kdRootEnds.FindPointsInBoundingBox(New Double() {tmpLast.XS - _searchTol, tmpLast.XS + _searchTol, tmpLast.YS - _searchTol, tmpLast.YS + _searchTol})
                For m = 0 To rsltList2.Count - 1
                    For Each vl In rsltList2(m).value
                        If vl = i Then Continue For
                        If linesInserted(vl \ 2) Then Continue For
                        ' A segment whose end equals the front start already points into the
                        ' chain, so it is prepended unchanged.
                        If tmpLast.XS = unsortedLine(vl + 1).X AndAlso tmpLast.YS = unsortedLine(vl + 1).Y Then
                            _newList.AddFirst(New TWO_POINTS(unsortedLine(vl), unsortedLine(vl + 1)))
                            linesInserted(vl \ 2) = True
                            GoTo lstrt
                        End If
                    Next
                Next

                ' Fallback pass: any unused segment in the box is taken without an exact match,
                ' bridging gaps of up to _searchTol in X and Y. Its own coordinates are kept, so
                ' the gap remains as a short jump in the output.
                For m = 0 To rsltList.Count - 1
                    For Each vl In rsltList(m).value
                        If vl = i Then Continue For
                        If linesInserted(vl \ 2) Then Continue For
                        _newList.AddFirst(New TWO_POINTS(unsortedLine(vl + 1), unsortedLine(vl)))
                        linesInserted(vl \ 2) = True
                        GoTo lstrt
                    Next
                Next

                For m = 0 To rsltList2.Count - 1
                    For Each vl In rsltList2(m).value
                        If vl = i Then Continue For
                        If linesInserted(vl \ 2) Then Continue For
                        _newList.AddFirst(New TWO_POINTS(unsortedLine(vl), unsortedLine(vl + 1)))
                        linesInserted(vl \ 2) = True
                        GoTo lstrt
                    Next
                Next

                ' Same four passes at the back of the chain, searched around the last segment's
                ' end point XE,YE and appending instead of prepending.
                Dim tmpLastEnd As TWO_POINTS = _newList.Last.Value
                Dim rsltListEnd As List(Of KDNode(Of List(Of Integer)).KDNodeData) = kdRootStarts.FindPointsInBoundingBox(New Double() {tmpLastEnd.XE - _searchTol, tmpLastEnd.XE + _searchTol, tmpLastEnd.YE - _searchTol, tmpLastEnd.YE + _searchTol})
                For m = 0 To rsltListEnd.Count - 1
                    For Each vl In rsltListEnd(m).value
                        If vl = i Then Continue For
                        If linesInserted(vl \ 2) Then Continue For
                        If tmpLastEnd.XE = unsortedLine(vl).X AndAlso tmpLastEnd.YE = unsortedLine(vl).Y Then
                            _newList.AddLast(New TWO_POINTS(unsortedLine(vl), unsortedLine(vl + 1)))
                            linesInserted(vl \ 2) = True
                            GoTo lstrt
                        End If
                    Next
                Next
                Dim rsltListEnd2 As List(Of KDNode(Of List(Of Integer)).KDNodeData) = kdRootEnds.FindPointsInBoundingBox(New Double() {tmpLastEnd.XE - _searchTol, tmpLastEnd.XE + _searchTol, tmpLastEnd.YE - _searchTol, tmpLastEnd.YE + _searchTol})
                For m = 0 To rsltListEnd2.Count - 1
                    For Each vl In rsltListEnd2(m).value
                        If vl = i Then Continue For
                        If linesInserted(vl \ 2) Then Continue For
                        If tmpLastEnd.XE = unsortedLine(vl + 1).X AndAlso tmpLastEnd.YE = unsortedLine(vl + 1).Y Then
                            ' A segment whose end meets the chain end is flipped so that its start
                            ' joins the chain and its far end becomes the new open end.
                            _newList.AddLast(New TWO_POINTS(unsortedLine(vl + 1), unsortedLine(vl)))
                            linesInserted(vl \ 2) = True
                            GoTo lstrt
                        End If
                    Next
                Next

                For m = 0 To rsltListEnd.Count - 1
                    For Each vl In rsltListEnd(m).value
                        If vl = i Then Continue For
                        If linesInserted(vl \ 2) Then Continue For
                        _newList.AddLast(New TWO_POINTS(unsortedLine(vl), unsortedLine(vl + 1)))
                        linesInserted(vl \ 2) = True
                        GoTo lstrt
                    Next
                Next

                For m = 0 To rsltListEnd2.Count - 1
                    For Each vl In rsltListEnd2(m).value
                        If vl = i Then Continue For
                        If linesInserted(vl \ 2) Then Continue For
                        _newList.AddLast(New TWO_POINTS(unsortedLine(vl + 1), unsortedLine(vl)))
                        linesInserted(vl \ 2) = True
                        GoTo lstrt
                    Next
                Next


                ' The chain becomes one vertex per joint plus the final endpoint, and is reversed
                ' when its first X exceeds its last X. For s0 a->b and s1 b->c this gives a,b,c,
                ' or c,b,a when a.X > c.X, so the output starts at the lower-X end.
                Dim _newPoly As New Polygon3d
                If _newList.First.Value.XS > _newList.Last.Value.XE Then
                    Dim tmpRevPoints = _newList.Reverse
                    For Each vt In tmpRevPoints
                        _newPoly.Add(New Vector3d(vt.XE, vt.YE, vt.ZE))
                    Next
                    ' Last of the reversed sequence is the original first segment, so its start
                    ' point closes the reversed path.
                    _newPoly.Add(New Vector3d(tmpRevPoints.Last.XS, tmpRevPoints.Last.YS, tmpRevPoints.Last.ZS))
                Else
                    Dim tmpPoints = _newList.AsEnumerable
                    For Each vt In tmpPoints
                        _newPoly.Add(New Vector3d(vt.XS, vt.YS, vt.ZS))
                    Next
                    _newPoly.Add(New Vector3d(tmpPoints.Last.XE, tmpPoints.Last.YE, tmpPoints.Last.ZE))
                End If

                polysFound.Add(_newPoly)

            Next
            ' No chains are built when every segment has zero length in XY. In that case the input
            ' is returned as it was.
            If polysFound.Count = 0 Then Return unsortedLine
            If polysFound.Count = 1 Then Return polysFound(0)

            ' Negating LengthXY makes minimization favour the longest chain. Shorter chains found
            ' in the same input are dropped.
            Return polysFound.WhereMinimized(Function(p) -p.LengthXY())
        End Function

        ''' <summary>
        ''' Reorders linePoints in place: the leftmost point, then the points on one side of the
        ''' line to the rightmost point by rising X, then the rightmost point, then the other side
        ''' by falling X. At least one point is required, because index 0 is read unconditionally.
        ''' </summary>
        Public Shared Sub PolygonizationOfPoints_Two_Peasants(ByRef linePoints As List(Of SYMENIA.CalroTec.Geometry.SIMPLE_3D_POINT_F))

            Dim L_R_Partition As New List(Of SYMENIA.CalroTec.Geometry.SIMPLE_3D_POINT_F)
            Dim R_L_Partition As New List(Of SYMENIA.CalroTec.Geometry.SIMPLE_3D_POINT_F)

            Dim vp1 As SVCommon.Geometry.SIMPLE_3D_POINT_F
            Dim vp2 As SVCommon.Geometry.SIMPLE_3D_POINT_F
            Dim vpS As SVCommon.Geometry.SIMPLE_3D_POINT_F
            Dim dMax, dMin As Single
            Dim idMax As Integer = 0
            Dim idMin As Integer = 0
            ' Both extremes start at point 0, so the scan below only has to find better
            ' candidates.
            vp1 = linePoints(idMin)
            vp2 = linePoints(idMax)
            dMin = vp1.X
            dMax = vp1.X

            For i = 1 To linePoints.Count - 1
                vpS = linePoints(i)
                ' On the rightmost X, ties go to the larger Y, and on the leftmost X (next test),
                ' ties go to the smaller Y.
                If vpS.X > dMax OrElse (vpS.X = dMax AndAlso vpS.Y > vp2.Y) Then
                    vp2 = vpS
                    dMax = vpS.X
                    idMax = i
                End If
                If vpS.X < dMin OrElse (vpS.X = dMin AndAlso vpS.Y < vp1.Y) Then
                    vp1 = vpS
                    dMin = vpS.X
                    idMin = i
                End If
            Next
            ' When the chosen leftmost point sits above the rightmost one, the scan is repeated
            ' with the tie rules flipped. dMin and dMax already hold the extreme X values, so only
            ' ties on those columns can change. For example, with leftmost points (0,1) and (0,5)
            ' and rightmost point (9,0), 1 > 0 triggers the rescan and vp1 becomes (0,5).
            If vp1.Y > vp2.Y Then
                For i = 0 To linePoints.Count - 1
                    vpS = linePoints(i)
                    If vpS.X > dMax OrElse (vpS.X = dMax AndAlso vpS.Y < vp2.Y) Then
                        vp2 = vpS
                        dMax = vpS.X
                        idMax = i
                    End If
                    If vpS.X < dMin OrElse (vpS.X = dMin AndAlso vpS.Y > vp1.Y) Then
                        vp1 = vpS
                        dMin = vpS.X
                        idMin = i
                    End If
                Next
            End If

            Dim line12 As New MyLine(vp1, vp2)

            For i = 0 To linePoints.Count - 1
                ' The two extremes are left out here because they are placed explicitly at both
                ' ends of the result.
                If i = idMax OrElse i = idMin Then Continue For
                vpS = linePoints(i)
                ' Points for which onLeft returns True go to L_R_Partition, and every other point
                ' goes to R_L_Partition.
                If line12.onLeft(vpS) Then
                    L_R_Partition.Add(vpS)
                Else
                    R_L_Partition.Add(vpS)
                End If
            Next
            Dim n As Integer = R_L_Partition.Count
            ' Shell sort by X with gaps halved each round. "/" divides as floating point and
            ' assigning to Integer rounds half to even, so n=3 gives gaps 2, 1 and then 0.5 rounds
            ' to 0, which ends the loop. With n=1 the loop never starts.
            Dim h As Integer = n / 2

            While h >= 1
                For j = h To n - 1
                    vpS = R_L_Partition(j)
                    Dim k As Integer = j
                    ' The strict less-than stops the shift on equal X. After this sort, points
                    ' sharing an X value are contiguous, which the filtered bubble sort needs.
                    While k >= h AndAlso (vpS.X < R_L_Partition(k - h).X)
                        R_L_Partition(k) = R_L_Partition(k - h)
                        k = k - h
                    End While
                    R_L_Partition(k) = vpS
                Next
                h /= 2
            End While
            ' On this side, points on the rightmost column end up in ascending Y and points on the
            ' leftmost column in descending Y. The reversal at the end flips both runs.
            Bubble_Sort_Points(R_L_Partition, True, False, True, vp2.X)
            Bubble_Sort_Points(R_L_Partition, False, False, True, vp1.X)

            n = L_R_Partition.Count
            h = n / 2

            While h >= 1
                For j = h To n - 1
                    vpS = L_R_Partition(j)
                    Dim k As Integer = j
                    While k >= h AndAlso (vpS.X < L_R_Partition(k - h).X)
                        L_R_Partition(k) = L_R_Partition(k - h)
                        k = k - h
                    End While
                    L_R_Partition(k) = vpS
                Next
                h /= 2
            End While
            ' The opposite tie order from the other side: descending Y on the rightmost column and
            ' ascending Y on the leftmost column.
            Bubble_Sort_Points(L_R_Partition, False, False, True, vp2.X)
            Bubble_Sort_Points(L_R_Partition, True, False, True, vp1.X)

            ' The list is rebuilt from the extremes and both partitions. It is left open, with the
            ' last point meant to connect back to vp1.
            linePoints.Clear()
            linePoints.Add(vp1)
            linePoints.AddRange(L_R_Partition)
            linePoints.Add(vp2)

            ' Reversing makes the second side run from high X back toward the leftmost point.
            R_L_Partition.Reverse()
            linePoints.AddRange(R_L_Partition)

        End Sub

#End Region

    End Class

End Namespace
