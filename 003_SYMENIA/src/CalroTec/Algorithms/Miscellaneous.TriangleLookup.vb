' Builds and queries per-block lookup tables that find which mesh triangle contains a 2D point, or
' which triangles have bounding boxes overlapping a 2D box. It also offers helpers that search
' through a loose quadtree instead. GenerateLookupTablesForMesh must run for a block before
' GetTheTriangle or GetTheTriangles query it. It fills shared class-level collections, indexed by
' block ID, that map each distinct min X, max X, min Y and max Y of the triangle boxes to the
' triangle numbers that have that value, and it keeps sorted key lists for binary search. The
' queries binary-search those lists to narrow the candidates, and the point lookup confirms a hit
' with barycentric coordinates. The quadtree helpers need no tables and, in their non-exact form,
' fall back to the candidate the point lies least outside of.
Imports System.IO
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
    Partial Public Class Miscellaneous

#Region "Lookup tables for meshes"

        ''' <summary>
        ''' Rebuilds the tables of one block from a mesh given either as nodes plus a flat index
        ''' list or as bare nodes. Each triangle's bounding box is computed and its triangle number
        ''' is filed under that box's four extremes. Queries must later pass the same nodes and
        ''' indexes, because the stored numbers are positions in this mesh.
        ''' </summary>
        Public Shared Sub GenerateLookupTablesForMesh(ByVal blockID As Integer, ByVal nodes As Polygon3d, ByVal indexes As List(Of Integer))
            If blockID < 0 Then blockID = 0
            ' All nine parallel collections grow together, one entry per block, so every ID up to
            ' blockID exists. The queries check only _allXmins.Count and rely on this equal
            ' growth.
            While _allXmins.Count <= blockID
                _allBB.Add(New BoundingBox3d())
                _allXmins.Add(New SortedDictionary(Of Double, List(Of Integer))())
                _allXmaxes.Add(New SortedDictionary(Of Double, List(Of Integer))())
                _allYmins.Add(New SortedDictionary(Of Double, List(Of Integer))())
                _allYmaxes.Add(New SortedDictionary(Of Double, List(Of Integer))())
                _allXminLists.Add(New List(Of Double)())
                _allXmaxLists.Add(New List(Of Double)())
                _allYminLists.Add(New List(Of Double)())
                _allYmaxLists.Add(New List(Of Double)())
            End While
            Dim _BB As BoundingBox3d = _allBB(blockID)
            Dim _xmins As SortedDictionary(Of Double, List(Of Integer)) = _allXmins(blockID)
            Dim _xmaxes As SortedDictionary(Of Double, List(Of Integer)) = _allXmaxes(blockID)
            Dim _ymins As SortedDictionary(Of Double, List(Of Integer)) = _allYmins(blockID)
            Dim _ymaxes As SortedDictionary(Of Double, List(Of Integer)) = _allYmaxes(blockID)
            Dim _xminList As List(Of Double) = _allXminLists(blockID)
            Dim _xmaxList As List(Of Double) = _allXmaxLists(blockID)
            Dim _yminList As List(Of Double) = _allYminLists(blockID)
            Dim _ymaxList As List(Of Double) = _allYmaxLists(blockID)

            ' Regenerating a block replaces its previous tables instead of merging with them.
            _xmins.Clear()
            _xmaxes.Clear()
            _ymins.Clear()
            _ymaxes.Clear()
            _xminList.Clear()
            _xmaxList.Clear()
            _yminList.Clear()
            _ymaxList.Clear()
            Dim triangleBB As BoundingBox3d = Nothing
            ' With indexes, each run of three consecutive entries names the nodes of one triangle.
            ' The triangle number is i \ 3, so i = 6 gives triangle 2.
            If indexes IsNot Nothing AndAlso indexes.Count > 0 Then
                For i As Integer = 0 To indexes.Count - 1 Step 3
                    triangleBB = New BoundingBox3d(nodes(indexes(i)))
                    triangleBB.Combine(nodes(indexes(i + 1)))
                    triangleBB.Combine(nodes(indexes(i + 2)))
                    ' The first triangle overwrites the block box, so a box from an earlier build
                    ' does not carry over, and later triangles widen it. With no triangles the
                    ' tables end up empty and the box keeps its previous value.
                    If i = 0 Then
                        _BB.MemberCopy(triangleBB)
                    Else
                        _BB.Combine(triangleBB)
                    End If

                    ' Keys are compared as exact Double values, so triangles sharing an identical
                    ' coordinate share one list. Each triangle lands in exactly one list per
                    ' dictionary.
                    If Not _xmins.ContainsKey(triangleBB.MinX) Then
                        Dim aList As New List(Of Integer)
                        aList.Add(i \ 3)
                        _xmins.Add(triangleBB.MinX, aList)
                    Else
                        _xmins(triangleBB.MinX).Add(i \ 3)
                    End If
                    If Not _xmaxes.ContainsKey(triangleBB.MaxX) Then
                        Dim aList As New List(Of Integer)
                        aList.Add(i \ 3)
                        _xmaxes.Add(triangleBB.MaxX, aList)
                    Else
                        _xmaxes(triangleBB.MaxX).Add(i \ 3)
                    End If
                    If Not _ymins.ContainsKey(triangleBB.MinY) Then
                        Dim aList As New List(Of Integer)
                        aList.Add(i \ 3)
                        _ymins.Add(triangleBB.MinY, aList)
                    Else
                        _ymins(triangleBB.MinY).Add(i \ 3)
                    End If
                    If Not _ymaxes.ContainsKey(triangleBB.MaxY) Then
                        Dim aList As New List(Of Integer)
                        aList.Add(i \ 3)
                        _ymaxes.Add(triangleBB.MaxY, aList)
                    Else
                        _ymaxes(triangleBB.MaxY).Add(i \ 3)
                    End If
                Next
            Else
                ' Without indexes, nodes are read as consecutive triples, one triangle each, and
                ' the triangle number is again i \ 3.
                For i As Integer = 0 To nodes.Count - 1 Step 3
                    triangleBB = New BoundingBox3d(nodes(i))
                    triangleBB.Combine(nodes(i + 1))
                    triangleBB.Combine(nodes(i + 2))
                    If i = 0 Then
                        _BB.MemberCopy(triangleBB)
                    Else
                        _BB.Combine(triangleBB)
                    End If

                    If Not _xmins.ContainsKey(triangleBB.MinX) Then
                        Dim aList As New List(Of Integer)
                        aList.Add(i \ 3)
                        _xmins.Add(triangleBB.MinX, aList)
                    Else
                        _xmins(triangleBB.MinX).Add(i \ 3)
                    End If
                    If Not _xmaxes.ContainsKey(triangleBB.MaxX) Then
                        Dim aList As New List(Of Integer)
                        aList.Add(i \ 3)
                        _xmaxes.Add(triangleBB.MaxX, aList)
                    Else
                        _xmaxes(triangleBB.MaxX).Add(i \ 3)
                    End If
                    If Not _ymins.ContainsKey(triangleBB.MinY) Then
                        Dim aList As New List(Of Integer)
                        aList.Add(i \ 3)
                        _ymins.Add(triangleBB.MinY, aList)
                    Else
                        _ymins(triangleBB.MinY).Add(i \ 3)
                    End If
                    If Not _ymaxes.ContainsKey(triangleBB.MaxY) Then
                        Dim aList As New List(Of Integer)
                        aList.Add(i \ 3)
                        _ymaxes.Add(triangleBB.MaxY, aList)
                    Else
                        _ymaxes(triangleBB.MaxY).Add(i \ 3)
                    End If
                Next
            End If
            ' A SortedDictionary enumerates its keys in ascending order, so these lists come out
            ' sorted and free of repeats. List.BinarySearch in the queries depends on both
            ' properties.
            _xminList.AddRange(_xmins.Keys)
            _xmaxList.AddRange(_xmaxes.Keys)
            _yminList.AddRange(_ymins.Keys)
            _ymaxList.AddRange(_ymaxes.Keys)
        End Sub

        ''' <summary>
        ''' The overloads without a block ID use block 0. A Vector3d overload passes only X and Y
        ''' on, so Z plays no part in the search.
        ''' </summary>
        Public Shared Function GetTheTriangle(
       ByVal nodes As Polygon3d,
       ByVal indexes As List(Of Integer),
       ByVal v As Vector2d,
       Optional ByRef theTriangle As Polygon3d = Nothing) As Integer

            Return GetTheTriangle(0, nodes, indexes, v, theTriangle)
        End Function

        Public Shared Function GetTheTriangle(
            ByVal nodes As Polygon3d,
            ByVal indexes As List(Of Integer),
            ByVal v As Vector3d,
            Optional ByRef theTriangle As Polygon3d = Nothing) As Integer

            Return GetTheTriangle(0, nodes, indexes, v, theTriangle)
        End Function

        Public Shared Function GetTheTriangle(
            ByVal nodes As Polygon3d,
            ByVal indexes As List(Of Integer),
            ByVal vx As Double,
            ByVal vy As Double,
            Optional ByRef theTriangle As Polygon3d = Nothing) As Integer

            Return GetTheTriangle(0, nodes, indexes, vx, vy, theTriangle)
        End Function

        ''' <summary>
        ''' Unpacks the vector into plain coordinates and forwards to the coordinate overload.
        ''' </summary>
        Public Shared Function GetTheTriangle(
            ByVal blockID As Integer,
            ByVal nodes As Polygon3d,
            ByVal indexes As List(Of Integer),
            ByVal v As Vector2d,
            Optional ByRef theTriangle As Polygon3d = Nothing) As Integer

            Return GetTheTriangle(blockID, nodes, indexes, v.X, v.Y, theTriangle)
        End Function
        ''' <summary>
        ''' Z is dropped; containment is decided in the XY plane only.
        ''' </summary>
        Public Shared Function GetTheTriangle(
            ByVal blockID As Integer,
            ByVal nodes As Polygon3d,
            ByVal indexes As List(Of Integer),
            ByVal v As Vector3d,
            Optional ByRef theTriangle As Polygon3d = Nothing) As Integer

            Return GetTheTriangle(blockID, nodes, indexes, v.X, v.Y, theTriangle)
        End Function

        ''' <summary>
        ''' Returns the triangle number times three, which is the offset of its first entry in
        ''' indexes, or in nodes when indexes is empty. Returns -1 when no candidate contains the
        ''' point. Only triangles whose box could hold the point are tested, taken from whichever of
        ''' the four key ranges is smallest.
        ''' </summary>
        Public Shared Function GetTheTriangle(
            ByVal blockID As Integer,
            ByVal nodes As Polygon3d,
            ByVal indexes As List(Of Integer),
            ByVal vx As Double,
            ByVal vy As Double,
            Optional ByRef theTriangle As Polygon3d = Nothing) As Integer

            ' Negative IDs fold into block 0, the same way GenerateLookupTablesForMesh treats
            ' them.
            If blockID < 0 Then blockID = 0

            ' A block that was never generated has no tables, so the query fails with an exception
            ' instead of returning -1.
            If _allXmins.Count <= blockID Then
                Throw New InvalidDataException(String.Format("Invalid block ID {0}, value must be between 0 and {1}", blockID, _allXmins.Count - 1))
            End If

            Dim _BB As BoundingBox3d = _allBB(blockID)
            Dim _xmins As SortedDictionary(Of Double, List(Of Integer)) = _allXmins(blockID)
            Dim _xmaxes As SortedDictionary(Of Double, List(Of Integer)) = _allXmaxes(blockID)
            Dim _ymins As SortedDictionary(Of Double, List(Of Integer)) = _allYmins(blockID)
            Dim _ymaxes As SortedDictionary(Of Double, List(Of Integer)) = _allYmaxes(blockID)
            Dim _xminList As List(Of Double) = _allXminLists(blockID)
            Dim _xmaxList As List(Of Double) = _allXmaxLists(blockID)
            Dim _yminList As List(Of Double) = _allYminLists(blockID)
            Dim _ymaxList As List(Of Double) = _allYmaxLists(blockID)

            ' xminPos becomes the count of MinX keys at or below vx. With keys {1, 2, 5}, vx = 2
            ' is found at 1 and becomes 2, while vx = 3 returns the complement of 2, and Xor -1
            ' turns that back into 2.
            Dim xminPos As Integer = _xminList.BinarySearch(vx)
            If xminPos >= 0 Then
                xminPos += 1
            Else
                xminPos = xminPos Xor -1
            End If

            Dim numXmin As Integer = xminPos

            ' xmaxPos becomes the first MaxX key at or above vx. With keys {2, 4, 6}, vx = 4 is
            ' found at 1, and vx = 3 returns the complement of 1, which Xor -1 turns back into 1.
            ' Both give numXmax = 2.
            Dim xmaxPos As Integer = _xmaxList.BinarySearch(vx)
            If xmaxPos < 0 Then xmaxPos = xmaxPos Xor -1

            Dim numXmax As Integer = _xmaxList.Count - xmaxPos

            ' The same rule as for MinX: count the MinY keys at or below vy.
            Dim yminPos As Integer = _yminList.BinarySearch(vy)
            If yminPos >= 0 Then
                yminPos += 1
            Else
                yminPos = yminPos Xor -1
            End If

            Dim numYmin As Integer = yminPos

            ' The same rule as for MaxX: the first MaxY key at or above vy.
            Dim ymaxPos As Integer = _ymaxList.BinarySearch(vy)

            If ymaxPos < 0 Then ymaxPos = ymaxPos Xor -1

            Dim numYmax As Integer = _ymaxList.Count - ymaxPos

            Dim bc(2) As Double

            ' The four counts are numbers of distinct keys, not of triangles, so they estimate how
            ' much each range holds. Ties fall to the earlier test in the order MinX, MaxX, MinY,
            ' MaxY.
            If numXmin <= Math.Min(numXmax, Math.Min(numYmin, numYmax)) Then
                ' Scans every triangle whose box starts at or left of vx. A triangle to the right
                ' of the point can only be rejected here by the barycentric test.
                For i As Integer = 0 To xminPos - 1
                    For Each vertexIndex As Integer In _xmins(_xminList(i))
                        Dim v0 As Vector3d
                        Dim v1 As Vector3d
                        Dim v2 As Vector3d
                        ' The same layout rule as during generation: an empty or missing index
                        ' list means nodes hold consecutive triples.
                        If indexes Is Nothing OrElse indexes.Count = 0 Then
                            v0 = nodes(vertexIndex * 3)
                            v1 = nodes(vertexIndex * 3 + 1)
                            v2 = nodes(vertexIndex * 3 + 2)
                        Else
                            v0 = nodes(indexes(vertexIndex * 3))
                            v1 = nodes(indexes(vertexIndex * 3 + 1))
                            v2 = nodes(indexes(vertexIndex * 3 + 2))
                        End If


                        GetBarycentricCoordinates(v0, v1, v2, vx, vy, bc(0), bc(1), bc(2))
                        ' All three coordinates must lie within [0, 1], with the bounds included.
                        ' A point on an edge shared by two triangles therefore goes to whichever
                        ' triangle the scan reaches first.
                        If bc(0) >= 0 AndAlso bc(1) >= 0 AndAlso bc(2) >= 0 AndAlso bc(0) <= 1 AndAlso bc(1) <= 1 AndAlso bc(2) <= 1 Then
                            If theTriangle IsNot Nothing Then
                                ' The vertices are appended, not assigned, so the caller should
                                ' supply an empty polygon. Passing Nothing skips this step.
                                theTriangle.AddRange({v0, v1, v2})
                            End If
                            Return vertexIndex * 3
                        End If
                    Next
                Next
            ElseIf numXmax <= Math.Min(numXmin, Math.Min(numYmin, numYmax)) Then
                ' Scans the triangles whose box ends at or right of vx, from the first such key
                ' upward.
                For i As Integer = xmaxPos To _xmaxList.Count - 1
                    For Each vertexIndex As Integer In _xmaxes(_xmaxList(i))
                        Dim v0 As Vector3d
                        Dim v1 As Vector3d
                        Dim v2 As Vector3d
                        If indexes Is Nothing OrElse indexes.Count = 0 Then
                            v0 = nodes(vertexIndex * 3)
                            v1 = nodes(vertexIndex * 3 + 1)
                            v2 = nodes(vertexIndex * 3 + 2)
                        Else
                            v0 = nodes(indexes(vertexIndex * 3))
                            v1 = nodes(indexes(vertexIndex * 3 + 1))
                            v2 = nodes(indexes(vertexIndex * 3 + 2))
                        End If


                        GetBarycentricCoordinates(v0, v1, v2, vx, vy, bc(0), bc(1), bc(2))
                        If bc(0) >= 0 AndAlso bc(1) >= 0 AndAlso bc(2) >= 0 AndAlso bc(0) <= 1 AndAlso bc(1) <= 1 AndAlso bc(2) <= 1 Then
                            If theTriangle IsNot Nothing Then
                                theTriangle.AddRange({v0, v1, v2})
                            End If
                            Return vertexIndex * 3
                        End If
                    Next
                Next
            ElseIf numYmin <= Math.Min(numXmin, Math.Min(numXmax, numYmax)) Then
                ' Scans the triangles whose box starts at or below vy.
                For i As Integer = 0 To yminPos - 1
                    For Each vertexIndex As Integer In _ymins(_yminList(i))
                        Dim v0 As Vector3d
                        Dim v1 As Vector3d
                        Dim v2 As Vector3d
                        If indexes Is Nothing OrElse indexes.Count = 0 Then
                            v0 = nodes(vertexIndex * 3)
                            v1 = nodes(vertexIndex * 3 + 1)
                            v2 = nodes(vertexIndex * 3 + 2)
                        Else
                            v0 = nodes(indexes(vertexIndex * 3))
                            v1 = nodes(indexes(vertexIndex * 3 + 1))
                            v2 = nodes(indexes(vertexIndex * 3 + 2))
                        End If


                        GetBarycentricCoordinates(v0, v1, v2, vx, vy, bc(0), bc(1), bc(2))
                        If bc(0) >= 0 AndAlso bc(1) >= 0 AndAlso bc(2) >= 0 AndAlso bc(0) <= 1 AndAlso bc(1) <= 1 AndAlso bc(2) <= 1 Then
                            If theTriangle IsNot Nothing Then
                                theTriangle.AddRange({v0, v1, v2})
                            End If
                            Return vertexIndex * 3
                        End If
                    Next
                Next
            Else
                ' The last branch is reached only when the MaxY range is the smallest, and it
                ' scans the boxes ending at or above vy.
                For i As Integer = ymaxPos To _ymaxList.Count - 1
                    For Each vertexIndex As Integer In _ymaxes(_ymaxList(i))
                        Dim v0 As Vector3d
                        Dim v1 As Vector3d
                        Dim v2 As Vector3d
                        If indexes Is Nothing OrElse indexes.Count = 0 Then
                            v0 = nodes(vertexIndex * 3)
                            v1 = nodes(vertexIndex * 3 + 1)
                            v2 = nodes(vertexIndex * 3 + 2)
                        Else
                            v0 = nodes(indexes(vertexIndex * 3))
                            v1 = nodes(indexes(vertexIndex * 3 + 1))
                            v2 = nodes(indexes(vertexIndex * 3 + 2))
                        End If


                        GetBarycentricCoordinates(v0, v1, v2, vx, vy, bc(0), bc(1), bc(2))
                        If bc(0) >= 0 AndAlso bc(1) >= 0 AndAlso bc(2) >= 0 AndAlso bc(0) <= 1 AndAlso bc(1) <= 1 AndAlso bc(2) <= 1 Then
                            If theTriangle IsNot Nothing Then
                                theTriangle.AddRange({v0, v1, v2})
                            End If
                            Return vertexIndex * 3
                        End If
                    Next
                Next
            End If
            ' Reached when the point lies outside every candidate, including the case where the
            ' block's tables are empty.
            Return -1
        End Function

        ''' <summary>
        ''' Uses block 0.
        ''' </summary>
        Public Shared Function GetTheTriangles(
            ByVal nodes As Polygon3d,
            ByVal indexes As List(Of Integer),
            ByVal bb As BoundingBox2d) As List(Of Integer)

            Return GetTheTriangles(0, nodes, indexes, bb)
        End Function

        ''' <summary>
        ''' Returns the triangle numbers, each times three, of every triangle whose bounding box
        ''' overlaps bb, with touching edges counted as overlap. No containment test is made, so the
        ''' triangle itself may miss bb.
        ''' </summary>
        Public Shared Function GetTheTriangles(
            ByVal blockID As Integer,
            ByVal nodes As Polygon3d,
            ByVal indexes As List(Of Integer),
            ByVal bb As BoundingBox2d) As List(Of Integer)

            ' Block IDs are handled the same way as in GetTheTriangle.
            If blockID < 0 Then blockID = 0

            If _allXmins.Count <= blockID Then
                Throw New InvalidDataException(String.Format("Invalid block ID {0}, value must be between 0 and {1}", blockID, _allXmins.Count - 1))
            End If

            Dim _xmins As SortedDictionary(Of Double, List(Of Integer)) = _allXmins(blockID)
            Dim _xmaxes As SortedDictionary(Of Double, List(Of Integer)) = _allXmaxes(blockID)
            Dim _ymins As SortedDictionary(Of Double, List(Of Integer)) = _allYmins(blockID)
            Dim _ymaxes As SortedDictionary(Of Double, List(Of Integer)) = _allYmaxes(blockID)
            Dim _xminList As List(Of Double) = _allXminLists(blockID)
            Dim _xmaxList As List(Of Double) = _allXmaxLists(blockID)
            Dim _yminList As List(Of Double) = _allYminLists(blockID)
            Dim _ymaxList As List(Of Double) = _allYmaxLists(blockID)

            ' Candidates whose box starts at or left of bb.MaxX. The binary-search result is
            ' adjusted the same way as in the point lookup.
            Dim xminPos As Integer = _xminList.BinarySearch(bb.MaxX)
            If xminPos >= 0 Then
                xminPos += 1
            Else
                xminPos = xminPos Xor -1
            End If

            Dim triangleFromXmin As New List(Of Integer)

            For i As Integer = 0 To xminPos - 1
                triangleFromXmin.AddRange(_xmins(_xminList(i)))
            Next

            ' Candidates whose box ends at or right of bb.MinX.
            Dim xmaxPos As Integer = _xmaxList.BinarySearch(bb.MinX)
            If xmaxPos < 0 Then xmaxPos = xmaxPos Xor -1

            Dim triangleFromXmax As New List(Of Integer)
            For i As Integer = xmaxPos To _xmaxList.Count - 1
                triangleFromXmax.AddRange(_xmaxes(_xmaxList(i)))
            Next

            ' Candidates whose box starts at or below bb.MaxY.
            Dim yminPos As Integer = _yminList.BinarySearch(bb.MaxY)
            If yminPos >= 0 Then
                yminPos += 1
            Else
                yminPos = yminPos Xor -1
            End If

            Dim triangleFromYmin As New List(Of Integer)
            For i As Integer = 0 To yminPos - 1

                triangleFromYmin.AddRange(_ymins(_yminList(i)))
            Next


            ' Candidates whose box ends at or above bb.MinY.
            Dim ymaxPos As Integer = _ymaxList.BinarySearch(bb.MinY)
            If ymaxPos < 0 Then ymaxPos = ymaxPos Xor -1

            Dim triangleFromYmax As New List(Of Integer)
            For i As Integer = ymaxPos To _ymaxList.Count - 1

                triangleFromYmax.AddRange(_ymaxes(_ymaxList(i)))
            Next

            ' Only triangles found in all four candidate lists are kept, without repeats, in the
            ' order of the MinX list. Each entry is a triangle number times three, as in GetTheTriangle.
            Dim triangles As New List(Of Integer)

            For Each triangleIndex As Integer In triangleFromXmin
                If Not triangles.Contains(triangleIndex * 3) AndAlso triangleFromXmin.Contains(triangleIndex) AndAlso triangleFromXmax.Contains(triangleIndex) AndAlso triangleFromYmin.Contains(triangleIndex) AndAlso triangleFromYmax.Contains(triangleIndex) Then
                    triangles.Add(triangleIndex * 3)
                End If
            Next

            For Each triangleIndex As Integer In triangleFromXmax
                If Not triangles.Contains(triangleIndex * 3) AndAlso triangleFromXmin.Contains(triangleIndex) AndAlso triangleFromXmax.Contains(triangleIndex) AndAlso triangleFromYmin.Contains(triangleIndex) AndAlso triangleFromYmax.Contains(triangleIndex) Then
                    triangles.Add(triangleIndex * 3)
                End If
            Next

            For Each triangleIndex As Integer In triangleFromYmin
                If Not triangles.Contains(triangleIndex * 3) AndAlso triangleFromXmin.Contains(triangleIndex) AndAlso triangleFromXmax.Contains(triangleIndex) AndAlso triangleFromYmin.Contains(triangleIndex) AndAlso triangleFromYmax.Contains(triangleIndex) Then
                    triangles.Add(triangleIndex * 3)
                End If
            Next

            For Each triangleIndex As Integer In triangleFromYmax
                If Not triangles.Contains(triangleIndex * 3) AndAlso triangleFromXmin.Contains(triangleIndex) AndAlso triangleFromXmax.Contains(triangleIndex) AndAlso triangleFromYmin.Contains(triangleIndex) AndAlso triangleFromYmax.Contains(triangleIndex) Then
                    triangles.Add(triangleIndex * 3)
                End If
            Next
            ' Empty when no box overlaps bb or when the block has no triangles.
            Return triangles
        End Function

        ''' <summary>
        ''' Gives the smallest of the values that PointLineSegmentIntersection reports for the three
        ''' edges. For a point inside the triangle this is the gap to the nearest edge, not zero.
        ''' </summary>
        Private Shared Sub CalculateDistanceSqToTriangle(ByVal testPoint As Vector2d, ByVal tri0 As Vector2d, ByVal tri1 As Vector2d, ByVal tri2 As Vector2d, ByRef minDistanceSq As Double)
            ' Any value the caller passed in is discarded before the three edges are compared.
            minDistanceSq = Double.MaxValue
            Dim distanceSq As Double
            testPoint.PointLineSegmentIntersection(tri0, tri1, Nothing, distanceSq)
            If minDistanceSq > distanceSq Then
                minDistanceSq = distanceSq
            End If
            testPoint.PointLineSegmentIntersection(tri1, tri2, Nothing, distanceSq)
            If minDistanceSq > distanceSq Then
                minDistanceSq = distanceSq
            End If
            testPoint.PointLineSegmentIntersection(tri2, tri0, Nothing, distanceSq)
            If minDistanceSq > distanceSq Then
                minDistanceSq = distanceSq
            End If
        End Sub

        ''' <summary>
        ''' Exact form: a literal 0 is passed to the ByRef parameter, so no distance reaches the
        ''' caller, and a point outside every candidate yields an empty polygon.
        ''' </summary>
        Public Shared Function GetTheTriangleFromQuadTree(ByVal quadtree As LooseQuadtree(Of Polygon3d), ByVal aPoint As Vector2d) As Polygon3d
            Return GetTheTriangleFromQuadTree(quadtree, aPoint, True, 0)
        End Function

        ''' <summary>
        ''' Non-exact form: when no candidate contains the point, it returns the best candidate and
        ''' reports the distance to its edges through minDistanceSq.
        ''' </summary>
        Public Shared Function GetTheTriangleFromQuadTree(ByVal quadtree As LooseQuadtree(Of Polygon3d), ByVal aPoint As Vector2d, ByRef minDistanceSq As Double) As Polygon3d
            Return GetTheTriangleFromQuadTree(quadtree, aPoint, False, minDistanceSq)
        End Function

        ''' <summary>
        ''' Candidates come from the quadtree at the point, each is scored by how far its
        ''' barycentric coordinates fall outside [0, 1], and the first one that scores zero is
        ''' returned.
        ''' </summary>
        Private Shared Function GetTheTriangleFromQuadTree(ByVal quadtree As LooseQuadtree(Of Polygon3d), ByVal aPoint As Vector2d, ByVal exact As Boolean, ByRef minDistanceSq As Double) As Polygon3d
            Dim results As New List(Of Polygon3d)
            ' Fills results with the polygons the quadtree reports at this point.
            quadtree.GetPointIntersection(results, aPoint.X, aPoint.Y)
            ' Starts empty, so a count below 2 afterwards means that no three-vertex candidate was
            ' scored.
            Dim closestTriangle As New Polygon3d()
            Dim smallestDistance As Double = Double.MaxValue
            Dim bc(2) As Double
            For Each triangle As Polygon3d In results
                ' Polygons without exactly three vertices are ignored.
                If triangle.Count = 3 Then
                    GetBarycentricCoordinates(triangle(0), triangle(1), triangle(2), aPoint.X, aPoint.Y, bc(0), bc(1), bc(2))
                    ' The score is the largest overshoot of any coordinate. For bc = (-0.2, 0.5,
                    ' 0.7) it is 0.2, and for bc = (1.3, -0.1, -0.2) it is 0.3.
                    Dim distance As Double = 0
                    If bc(0) < 0 Then
                        distance = -bc(0)
                    ElseIf bc(0) > 1 Then
                        distance = bc(0) - 1
                    End If
                    If bc(1) < 0 Then
                        distance = Math.Max(distance, -bc(1))
                    ElseIf bc(1) > 1 Then
                        distance = Math.Max(distance, bc(1) - 1)
                    End If
                    If bc(2) < 0 Then
                        distance = Math.Max(distance, -bc(2))
                    ElseIf bc(2) > 1 Then
                        distance = Math.Max(distance, bc(2) - 1)
                    End If
                    ' A score of zero means the point is inside the triangle or on its edge, so
                    ' the search stops at the first such triangle.
                    If distance = 0 Then
                        minDistanceSq = 0
                        Return triangle
                    End If
                    ' Only a strictly smaller score replaces the best one, so ties keep the
                    ' earlier candidate. The ranking uses this overshoot, while the distance
                    ' reported later is measured from the chosen triangle's edges.
                    If smallestDistance > distance Then
                        closestTriangle = triangle
                        smallestDistance = distance
                    End If
                End If
            Next
            ' When no triangle contains the point, the exact form returns an empty polygon, as
            ' does the case with no candidates at all, and minDistanceSq is set to 0 in both.
            If exact OrElse closestTriangle.Count < 2 Then
                minDistanceSq = 0
                Return New Polygon3d()
            Else
                ' The distance is measured in the XY projection of the chosen triangle, using its
                ' first three vertices.
                CalculateDistanceSqToTriangle(aPoint, closestTriangle(0).ToVector2d(), closestTriangle(1).ToVector2d(), closestTriangle(2).ToVector2d(), minDistanceSq)
                Return closestTriangle
            End If
        End Function

        ''' <summary>
        ''' Passes the exact flag and a literal 0 as the ByRef distance, so no distance value can
        ''' come back to the caller.
        ''' </summary>
        Public Shared Function GetTheElevationFromQuadTree(ByVal quadtree As LooseQuadtree(Of Polygon3d), ByVal x As Double, ByVal y As Double) As Double
            Return GetTheElevationFromQuadTree(quadtree, x, y, True, 0)
        End Function

        ''' <summary>
        ''' Passes the exact flag as False, and the distance comes back through minDistanceSq.
        ''' </summary>
        Public Shared Function GetTheElevationFromQuadTree(ByVal quadtree As LooseQuadtree(Of Polygon3d), ByVal x As Double, ByVal y As Double, ByRef minDistanceSq As Double) As Double
            Return GetTheElevationFromQuadTree(quadtree, x, y, False, minDistanceSq)
        End Function

#End Region


    End Class
End Namespace
