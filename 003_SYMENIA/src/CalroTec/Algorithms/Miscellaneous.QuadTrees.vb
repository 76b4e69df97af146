Option Strict On
Option Explicit On
Option Infer Off

Imports SYMENIA.CalroTec.Geometry
Imports System.Net.Sockets
'Imports System.Data.SQLite
Imports System.IO.Compression
Imports System.Security.Cryptography


Namespace CalroTec.Algorithms
Partial Public Class Miscellaneous

#Region "QuadTree"

    ''' <summary>
    ''' Gets the elevation from a quadtree of triangles at the given location
    ''' </summary>
    ''' <param name="quadtree"></param>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <param name="exact"></param>
    ''' <param name="minDistanceSq"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetTheElevationFromQuadTree(ByVal quadtree As LooseQuadtree(Of Geometry.Polygon3d),
                                                        ByVal x As Double,
                                                        ByVal y As Double,
                                                        ByVal exact As Boolean,
                                                        ByRef minDistanceSq As Double) As Double

        ' Candidates come back from the tree's own index, so they may not contain the point; each
        ' one is checked with barycentric coordinates below.
        Dim matchingTriangles As New Generic.List(Of Geometry.Polygon3d)
        quadtree.GetPointIntersection(matchingTriangles, x, y)

        ' Starts empty so that a Count below 2 after the loop means no three-vertex candidate was
        ' seen.
        Dim theTriangle As New Geometry.Polygon3d 'The best triangle we've found so far
        ' This holds the barycentric overshoot used to rank candidates, not a true squared
        ' distance. The real squared distance is computed only once, after the loop.
        Dim minDistanceSquare As Double = Double.MaxValue 'The square of the minimum distance we've found so far
        Dim theElevation As Double = 0.0

        ' the array to use for holding our barycentric coordinates
        Dim bary(2) As Double

        For i As Integer = 0 To matchingTriangles.Count - 1
            Dim aTriangle As Geometry.Polygon3d = matchingTriangles(i)
            ' Candidates that do not have exactly three vertices are skipped.
            If aTriangle.Count = 3 Then
                'Calculate the barycentric coordinates of the point in the triangle
                GetBarycentricCoordinates(aTriangle(0), aTriangle(1), aTriangle(2), x, y, bary(0), bary(1), bary(2))

                ' The elevation is worked out before the inside test, so a hit can return at once.
                ' For a point outside the triangle this extends the triangle's plane rather than
                ' clamping to its edge.
                Dim curElevation As Double = bary(0) * aTriangle(0).Z + bary(1) * aTriangle(1).Z + bary(2) * aTriangle(2).Z

                ' curDistance is the largest amount by which any coordinate falls outside [0,1].
                ' For example, (1.2, -0.1, -0.1) gives 0.2.
                Dim curDistance As Double = 0.0
                If bary(0) < 0.0 Then
                    curDistance = -bary(0)
                ElseIf bary(0) > 1.0 Then
                    curDistance = bary(0) - 1.0
                End If

                If bary(1) < 0.0 Then
                    curDistance = Math.Max(curDistance, -bary(1))
                ElseIf bary(1) > 1.0 Then
                    curDistance = Math.Max(curDistance, bary(1) - 1.0)
                End If

                If bary(2) < 0.0 Then
                    curDistance = Math.Max(curDistance, -bary(2))
                ElseIf bary(2) > 1.0 Then
                    curDistance = Math.Max(curDistance, bary(2) - 1.0)
                End If

                ' This is exact equality, so a point on an edge or vertex counts as inside. The
                ' first containing candidate wins, in whatever order the tree returned them.
                If curDistance = 0.0 Then
                    'We're on the triangle
                    minDistanceSq = 0.0
                    Return curElevation
                End If

                'We're not on the triangle (yet). figure out if this is the best triangle we've found so far.
                If minDistanceSquare > curDistance Then
                    ' The comparison is strict, so on a tie the earlier candidate is kept.
                    theTriangle = aTriangle
                    minDistanceSquare = curDistance
                    theElevation = curElevation
                End If
            End If
        Next i

        ' In exact mode a miss gives NaN, and it also gives NaN when there were no candidates.
        ' minDistanceSq is still 0, so callers must test for NaN, not for the distance.
        If exact OrElse theTriangle.Count < 2 Then
            minDistanceSq = 0.0
            Return Double.NaN
        Else
            ' The distance is measured in XY only, because the vertices are reduced to 2D.
            CalculateDistanceSqToTriangle(New Geometry.Vector2d(x, y), theTriangle(0).ToVector2d, theTriangle(1).ToVector2d, theTriangle(2).ToVector2d, minDistanceSq)
            Return theElevation
        End If

    End Function

    ''' <summary>
    ''' a quick version of BuildQuadTree for 3D terrain (z is used as elevation height). Nodes are assumed to be three sided polygons where every
    ''' three elements of the list comprise a triangle in the polygon.
    ''' </summary>
    ''' <param name="nodes"></param>
    ''' <param name="NumLevels"></param>
    ''' <returns></returns>
    ''' <remarks>Instead of triangles as nodes as input, we are using a polygon such that 
    ''' every three consecutive nodes makes up a triangle</remarks>
    Public Shared Function BuildQuadTree(ByVal nodes As Geometry.Polygon3d,
                                     ByVal indexes As Generic.List(Of Integer),
                                     Optional ByVal NumLevels As Integer = 10,
                                     Optional ByVal allowVerticalTriangles As Boolean = False) As LooseQuadtree(Of Geometry.Polygon3d)

        ' The tolerance is 0.1 × the XY diagonal × log10(NumLevels) / log10(triangle count). With
        ' a diagonal of 1000, 10 levels and 1000 triangles it is 0.1 × 1000 × 1 / 3 ≈ 33.3. With
        ' exactly one triangle the divisor is 0, so the tolerance becomes infinite and nothing is
        ' subdivided.
        Dim theBoundingBox As Geometry.BoundingBox2d = New Geometry.BoundingBox3d(nodes).ToBoundingBox2d


        ' if the bulk of the triangles are vertical, the tolerance will become too small, and the
        ' system will hang. fix: 
        ' make the tolerance larger so that the generated tree will be small with significantly fewer leaves
        Dim theTolerance As Double = 0.1 * theBoundingBox.Delta.Length * Math.Log10(NumLevels) / Math.Log10(indexes.Count \ 3)

        ' The tree covers the XY extent of every node, including nodes that no index refers to.
        Dim mytree As New LooseQuadtree(Of Geometry.Polygon3d)(NumLevels, theBoundingBox)
        Dim tmpTriangle As Geometry.Polygon3d = Nothing

        If indexes IsNot Nothing Then
            ' Each group of three entries in indexes is one triangle. One or two leftover entries
            ' at the end are ignored.
            For i As Integer = 0 To indexes.Count - 1 Step 3

                ' need to check if there are enough values remaining, and that we aren't picking up three values
                ' that have multiple identical values
                If i + 2 < indexes.Count Then
                    ' A group that repeats a node index is degenerate and is skipped.
                    If indexes(i) <> indexes(i + 1) AndAlso indexes(i) <> indexes(i + 2) AndAlso indexes(i + 1) <> indexes(i + 2) Then
                        tmpTriangle = New Geometry.Polygon3d
                        tmpTriangle.Add(nodes(indexes(i)))
                        tmpTriangle.Add(nodes(indexes(i + 1)))
                        tmpTriangle.Add(nodes(indexes(i + 2)))

                        ' Every triangle enters the helper at depth 0. The helper may store
                        ' sub-triangles instead of the triangle built here.
                        BuildQuadTreeHelper(mytree, 0, theTolerance, tmpTriangle, allowVerticalTriangles)
                    End If
                End If
            Next i
        End If

        Return mytree

    End Function

    ''' <summary>
    ''' a quick version of BuildQuadTree for 3D terrain (z is used as elevation height). Nodes are assumed to be three sided polygons where every
    ''' three elements of the list comprise a triangle in the polygon.
    ''' </summary>
    ''' <param name="nodes"></param>
    ''' <param name="NumLevels"></param>
    ''' <returns></returns>
    ''' <remarks>Instead of triangles as nodes as input, we are using a polygon such that 
    ''' every three consecutive nodes makes up a triangle</remarks>
    Public Shared Function BuildQuadTree(ByVal nodes As Geometry.Polygon3d,
                                     Optional ByVal NumLevels As Integer = 10,
                                     Optional ByVal allowVerticalTriangles As Boolean = False) As LooseQuadtree(Of Geometry.Polygon3d)

        Dim theBoundingBox As Geometry.BoundingBox2d = New Geometry.BoundingBox3d(nodes).ToBoundingBox2d

        ' The same tolerance formula as the indexed overload, but the triangle count comes from
        ' nodes.Count \ 3 and the value is computed inside the loop.
        Dim theTolerance As Double = theBoundingBox.Delta.Length

        Dim mytree As New LooseQuadtree(Of Geometry.Polygon3d)(NumLevels, theBoundingBox)
        Dim tmpTriangle As Geometry.Polygon3d = Nothing

        ' Nodes are read as consecutive triples. A trailing one or two nodes are ignored. Repeated
        ' vertices are not filtered here, so the area check in the helper is what drops them.
        For i As Integer = 0 To nodes.Count - 1 Step 3
            If i + 2 < nodes.Count Then
                tmpTriangle = New Geometry.Polygon3d
                tmpTriangle.Add(nodes(i))
                tmpTriangle.Add(nodes(i + 1))
                tmpTriangle.Add(nodes(i + 2))

                BuildQuadTreeHelper(mytree, 0, 0.1 * theTolerance * Math.Log10(NumLevels) / Math.Log10(nodes.Count \ 3), tmpTriangle, allowVerticalTriangles)
            End If
        Next i

        Return mytree

    End Function

    ''' <summary>
    ''' Inserts a triangle, or the pieces of a sliver triangle, into the tree. Pieces are made from
    ''' edge midpoints. (a + b) / 2 averages Z as well, so every piece lies in the plane of the
    ''' original and interpolated elevations do not change.
    ''' </summary>
    Private Shared Sub BuildQuadTreeHelper(ByVal quadtree As LooseQuadtree(Of Geometry.Polygon3d), ByVal depth As Integer, ByVal tolerance As Double, ByVal triangle As Geometry.Polygon3d, ByVal allowVerticalTriangles As Boolean)

        ' more strict version of polygon picking: lengths of all sides of triangle must be greater than tolerance
        ' --- 
        ' REVISED 3/12/2013: this isn't actually doing what we want. 
        ' if the triangle is vertical, we end up with the entire triangle being subdivided, which is unnecessary
        ' (a TIN should never have vertical triangles, and only has shear-vertical for walls).
        ' instead we want to use the area of the triangle, so that we ignore triangles that are way small.
        ' Vertical triangles should not be a problem because they will have zero area, and will be ignored.
        ' First, get the area of the 2d representation of the triangle
        ' if the area is small but comes out as non-zero due to roundoff error, then it will be a small area triangle, which
        ' is what we have been trying to avoid anyway. If it is zero, we avoid a fatal error in later calculations.
        If allowVerticalTriangles Then
            ' With vertical triangles allowed, the area is measured in 3D. A wall with no XY
            ' footprint can therefore pass.
            Dim A As Geometry.Vector3d = triangle(1) - triangle(0)
            Dim b As Geometry.Vector3d = triangle(2) - triangle(0)

            ' The length of the cross product is twice the triangle's area, hence the division by
            ' 2.
            Dim area As Double = A.Cross(b).Length / 2.0

            ' do nothing if within roundoff error of zero area
            If area < Geometry.General.POW10M(6) Then Return
        Else
            ' The shoelace sum gives twice the signed XY area. For (0,0), (1,0), (0,1) it gives 1,
            ' which is an area of 0.5. Abs removes the effect of winding order.
            Dim polyArea As Double = triangle(0).X * (triangle(1).Y - triangle(2).Y) + triangle(1).X * (triangle(2).Y - triangle(0).Y) + triangle(2).X * (triangle(0).Y - triangle(1).Y)
            If Math.Abs(polyArea) < Geometry.General.POW10M(6) Then Return
        End If

        ' The top-level call arrives with 0 and becomes 1. Pieces are inserted once depth passes
        ' 3, so a triangle is split at most three times.
        depth += 1
        Dim theBBox3d As New Geometry.BoundingBox3d(triangle)

        ' Only the XY extent is used as the tree key, even though the triangle keeps its Z values.
        Dim theBBox2d As New Geometry.BoundingBox2d(theBBox3d.MinX, theBBox3d.MaxX, theBBox3d.MinY, theBBox3d.MaxY)

        ' Get the lengths of each side.
        Dim sideA As Double = triangle(0).DistanceXYTo(triangle(1))  ' Distance between C0 and C1.
        Dim sideB As Double = triangle(0).DistanceXYTo(triangle(2))  ' Distance between C0 and C2.
        Dim sideC As Double = triangle(1).DistanceXYTo(triangle(2))  ' Distance between C1 and C2.

        ' Calculate the angles, in radians.
        Dim angleA As Double = Math.Acos((sideA * sideA + sideB * sideB - sideC * sideC) / (2 * sideA * sideB)) ' Angle at C0.
        ' These angles come from the law of cosines. A zero-length XY side, or roundoff that
        ' pushes the argument outside [-1,1], yields NaN. Comparisons with NaN are false, so no
        ' split branch runs and the triangle is inserted whole at the end.
        Dim angleB As Double = Math.Acos((sideA * sideA + sideC * sideC - sideB * sideB) / (2 * sideA * sideC)) ' Angle at C1.
        Dim angleC As Double = Math.Acos((sideB * sideB + sideC * sideC - sideA * sideA) / (2 * sideB * sideC)) ' Angle at C2.

        ' If all sides are smaller than the tolerance, or the depth is greater than 3 or so, then this
        ' is the lowest level; add the triangle to the tree. The last case should never occur except
        ' in exteme cases of an extremely poor quality TIN or a vertical triangle (which has already
        ' been eliminated based on a small area. Debugging will catch this last case though.
        If Math.Max(sideA, Math.Max(sideB, sideC)) < tolerance OrElse depth > 3 Then
            ' Small triangles are stored unsplit. Large triangles are split only when one of their
            ' angles is under 0.02 rad, and are otherwise inserted whole at the end.
            quadtree.Insert(triangle, theBBox2d)
            Return
        End If

        ' otherwise, we must subdivide the triangle into three sub triangles and recurse
        Dim newTriangle As Polygon3d

        ' If a corner angle is shallow, there is likely a bad point with the other two sides to that point.
        ' Select split point so that far point and close points are separated.
        If angleA < 0.02 AndAlso angleB < 0.02 Then

            ' Side opposite angle C is subdivided.
            newTriangle = New Polygon3d
            ' Shallow angles at C0 and C1 put C2 close to segment C0–C1. Halving that long side at
            ' its midpoint gives two pieces that both keep C2.
            newTriangle.Add(triangle(0))
            newTriangle.Add(triangle(2))
            newTriangle.Add((triangle(0) + triangle(1)) / 2.0)
            BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)

            newTriangle = New Polygon3d
            newTriangle.Add((triangle(0) + triangle(1)) / 2.0)
            newTriangle.Add(triangle(1))
            newTriangle.Add(triangle(2))
            BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)
            Return
        End If

        ' Shallow angles at C0 and C2 put C1 close to segment C0–C2, so that side is halved.
        If angleA < 0.02 AndAlso angleC < 0.02 Then

            ' Side opposite angle B is subdivided.
            newTriangle = New Polygon3d
            newTriangle.Add(triangle(0))
            newTriangle.Add(triangle(1))
            newTriangle.Add((triangle(0) + triangle(2)) / 2.0)
            BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)

            newTriangle = New Polygon3d
            newTriangle.Add((triangle(0) + triangle(2)) / 2.0)
            newTriangle.Add(triangle(1))
            newTriangle.Add(triangle(2))
            BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)
            Return
        End If

        ' Shallow angles at C1 and C2 put C0 close to segment C1–C2, so that side is halved.
        If angleB < 0.02 AndAlso angleC < 0.02 Then

            ' Side opposite angle A is subdivided.
            newTriangle = New Polygon3d
            newTriangle.Add(triangle(0))
            newTriangle.Add(triangle(1))
            newTriangle.Add((triangle(1) + triangle(2)) / 2.0)
            BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)

            newTriangle = New Polygon3d
            newTriangle.Add((triangle(1) + triangle(2)) / 2.0)
            newTriangle.Add(triangle(2))
            newTriangle.Add(triangle(0))
            BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)
            Return
        End If

        ' If a corner angle is shallow, there is likely a bad point with the other two sides to that point.
        ' Select a median point at the opposite side to subdivide the triangle.
        If (Math.Min(angleA, Math.Min(angleB, angleC)) < 0.02) Then

            ' A single sharp corner at C0 is cut off by joining the midpoints of its two sides.
            ' The three pieces together cover the original, and the narrow tip is isolated with
            ' sides half as long.
            If (angleA < 0.02) Then

                newTriangle = New Polygon3d
                newTriangle.Add((triangle(0) + triangle(1)) / 2.0)
                newTriangle.Add(triangle(1))
                newTriangle.Add(triangle(2))
                BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)

                newTriangle = New Polygon3d
                newTriangle.Add((triangle(0) + triangle(2)) / 2.0)
                newTriangle.Add((triangle(0) + triangle(1)) / 2.0)
                newTriangle.Add(triangle(2))
                BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)

                newTriangle = New Polygon3d
                newTriangle.Add(triangle(0))
                newTriangle.Add((triangle(0) + triangle(1)) / 2.0)
                newTriangle.Add((triangle(0) + triangle(2)) / 2.0)
                BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)
                Return
            End If

            ' The same three-piece cut, with the sharp corner at C1.
            If (angleB < 0.02) Then

                newTriangle = New Polygon3d
                newTriangle.Add((triangle(1) + triangle(2)) / 2.0)
                newTriangle.Add(triangle(2))
                newTriangle.Add(triangle(0))
                BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)

                newTriangle = New Polygon3d
                newTriangle.Add((triangle(1) + triangle(0)) / 2.0)
                newTriangle.Add((triangle(1) + triangle(2)) / 2.0)
                newTriangle.Add(triangle(0))
                BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)

                newTriangle = New Polygon3d
                newTriangle.Add(triangle(1))
                newTriangle.Add((triangle(1) + triangle(2)) / 2.0)
                newTriangle.Add((triangle(1) + triangle(0)) / 2.0)
                BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)
                Return
            End If

            ' By elimination only C2 is sharp here.
            newTriangle = New Polygon3d
            newTriangle.Add((triangle(2) + triangle(0)) / 2.0)
            newTriangle.Add(triangle(0))
            newTriangle.Add(triangle(1))
            BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)

            newTriangle = New Polygon3d
            newTriangle.Add((triangle(2) + triangle(1)) / 2.0)
            newTriangle.Add((triangle(2) + triangle(0)) / 2.0)
            newTriangle.Add(triangle(1))
            BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)

            newTriangle = New Polygon3d
            newTriangle.Add(triangle(2))
            newTriangle.Add((triangle(2) + triangle(0)) / 2.0)
            newTriangle.Add((triangle(2) + triangle(1)) / 2.0)
            BuildQuadTreeHelper(quadtree, depth, tolerance, newTriangle, allowVerticalTriangles)
            Return
        End If

        ' insert the triangle into the tree
        quadtree.Insert(triangle, theBBox2d)

    End Sub

    ''' <summary>
    ''' Gets the intersection triangle and elevation from a quadtree for an integer quadtree (used for triangles one at a time in initial quadtree version)
    ''' </summary>
    ''' <param name="quadtree"></param>
    ''' <param name="aPoint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTheTriangleFromIndexedQuadTree(ByVal quadtree As SYMENIA.CalroTec.Algorithms.LooseQuadtree(Of Integer),
                                                             ByVal nodes As SYMENIA.CalroTec.Geometry.Polygon3d,
                                                             ByVal indexes As List(Of Integer),
                                                             ByVal aPoint As Geometry.Vector2d) As SYMENIA.CalroTec.Geometry.Polygon3d
        ' The exact form: a miss returns an empty triangle. The distance value is discarded.
        Dim minDistanceSquare As Double = 0.0
        Return GetTheTriangleFromIndexedQuadTree(quadtree, nodes, indexes, aPoint, True, minDistanceSquare)
    End Function

    ''' <summary>
    ''' Gets the intersection triangle and elevation from a quadtree for an integer quadtree
    ''' </summary>
    ''' <param name="quadtree"></param>
    ''' <param name="aPoint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTheTriangleFromIndexedQuadTree(ByVal quadtree As SYMENIA.CalroTec.Algorithms.LooseQuadtree(Of Integer),
                                                             ByVal nodes As SYMENIA.CalroTec.Geometry.Polygon3d,
                                                             ByVal indexes As List(Of Integer),
                                                             ByVal aPoint As Geometry.Vector2d,
                                                             ByRef minDistanceSq As Double) As SYMENIA.CalroTec.Geometry.Polygon3d
        ' The non-exact form: the nearest candidate is returned, with its XY squared distance in
        ' minDistanceSq.
        Return GetTheTriangleFromIndexedQuadTree(quadtree, nodes, indexes, aPoint, False, minDistanceSq)
    End Function
    ''' <summary>
    ''' Gets the intersection triangle(s) and elevation from a quadtree for an integer quadtree and a list of IDs (this version for data where each triangle has its own data and indexes are valid triangle locations
    ''' </summary>
    ''' <param name="quadtree"></param>
    ''' <param name="nodes"></param>
    ''' <param name="exact"></param>
    ''' <param name="indexes"></param>
    ''' <param name="aPoint"></param>
    ''' <param name="minDistanceSq"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetTheTriangleFromIndexedQuadTree(ByVal quadtree As SYMENIA.CalroTec.Algorithms.LooseQuadtree(Of Integer),
                                                              ByVal nodes As SYMENIA.CalroTec.Geometry.Polygon3d,
                                                              ByVal indexes As List(Of Integer),
                                                              ByVal aPoint As Geometry.Vector2d,
                                                              ByVal exact As Boolean,
                                                              ByRef minDistanceSq As Double) As SYMENIA.CalroTec.Geometry.Polygon3d

        Dim matchingIndexes As New Generic.List(Of Integer)
        ' Each stored integer is the position in indexes of a triangle's first entry. Positions
        ' index+1 and index+2 must also exist.
        quadtree.GetPointIntersection(matchingIndexes, aPoint.X, aPoint.Y)

        ' A new polygon is built on every call, so the caller can keep the result.
        Dim theTriangle As New SYMENIA.CalroTec.Geometry.Polygon3d 'The best triangle we've found so far
        Dim minDistanceSquare As Double = Double.MaxValue 'The square of the minimum distance we've found so far

        ' the array to use for holding our barycentric coordinates
        Dim bary(2) As Double

        For Each index As Integer In matchingIndexes
            Dim zero As SYMENIA.CalroTec.Geometry.Vector3d = nodes(indexes(index))
            Dim one As SYMENIA.CalroTec.Geometry.Vector3d = nodes(indexes(index + 1))
            Dim two As SYMENIA.CalroTec.Geometry.Vector3d = nodes(indexes(index + 2))

            'Calculate the barycentric coordinates of the point in the triangle
            '(This is extremely fast and doesn't take a lot of processing power)
            GetBarycentricCoordinates(zero, one, two, aPoint.X, aPoint.Y, bary(0), bary(1), bary(2))

            'Since the origin lies on the triangle if and only if each value is between zero and one 
            'inclusive, we can check, in ascending order, how far outside [0,1] the value is.  
            'The first value to get within [0,1] will be the one that doesn't need to be clamped.
            Dim curDistance As Double = 0.0
            ' The ranking works as in GetTheElevationFromQuadTree: the largest overshoot of any
            ' coordinate outside [0,1], compared with strict > so the earlier candidate wins a
            ' tie.
            If bary(0) < 0.0 Then
                curDistance = -bary(0)
            ElseIf bary(0) > 1.0 Then
                curDistance = bary(0) - 1.0
            End If

            If bary(1) < 0.0 Then
                curDistance = Math.Max(curDistance, -bary(1))
            ElseIf bary(1) > 1.0 Then
                curDistance = Math.Max(curDistance, bary(1) - 1.0)
            End If

            If bary(2) < 0.0 Then
                curDistance = Math.Max(curDistance, -bary(2))
            ElseIf bary(2) > 1.0 Then
                curDistance = Math.Max(curDistance, bary(2) - 1.0)
            End If

            '    If the sum of the barycentric coordinates is zero, that means the origin is on this triangle. 
            '    Things like roundoff error will be taken care of here, and we take it as infinite precision.
            If curDistance = 0.0 Then
                'We're on the triangle
                minDistanceSq = 0.0 'no need for more calculations
                ' Exact zero overshoot, so points on an edge count as a hit, and the first hit in
                ' the tree's order is returned.
                theTriangle.Clear()
                theTriangle.Add(zero)
                theTriangle.Add(one)
                theTriangle.Add(two)
                Return theTriangle
            Else
                'We're not on the triangle (yet). figure out if this is the best triangle we've found so far.
                If minDistanceSquare > curDistance Then
                    theTriangle.Clear()
                    theTriangle.Add(zero)
                    theTriangle.Add(one)
                    theTriangle.Add(two)
                    minDistanceSquare = curDistance
                End If
            End If
        Next

        ' A miss in exact mode, or no candidates at all, returns an empty polygon with
        ' minDistanceSq set to 0. Callers should test Count, not the distance.
        If exact OrElse theTriangle.Count < 2 Then
            'We didn't find a triangle on which the point lies. We need to find the closest point on that triangle.
            'Technically, this would be accomplished by projecting onto the plane. However, since we're doing it 
            'with a TIN, there's a simpler method that doesn't change the answer. If we project the point in question
            'onto the one of the three lines making up the triangle (the best one to work with being calculated above),
            'and then find the closest point to that on the line, that is the same as projecting the point from the triangle
            'to the point onto the plane of the triangle and then taking the closest.

            minDistanceSq = 0.0
            theTriangle.Clear()
            Return theTriangle
        Else
            ' theTriangle already exists, just need to calculate minDistance and then pass it back
            CalculateDistanceSqToTriangle(aPoint, theTriangle(0).ToVector2d, theTriangle(1).ToVector2d, theTriangle(2).ToVector2d, minDistanceSq)
            Return theTriangle
        End If

    End Function

    ''' <summary>
    ''' Gets the intersection triangle and elevation from a quadtree for an integer quadtree (used for elevations already in a triangle for initial quadtree version)
    ''' </summary>
    ''' <param name="quadtree"></param>
    ''' <param name="aPoint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTheTriangleFromIndexedQuadTree(ByVal quadtree As SYMENIA.CalroTec.Algorithms.LooseQuadtree(Of Integer),
                                                             ByVal nodes As SYMENIA.CalroTec.Geometry.Polygon3d,
                                                             ByVal aPoint As Geometry.Vector2d) As SYMENIA.CalroTec.Geometry.Polygon3d
        Dim minDistanceSquare As Double = 0.0
        ' The exact form of the version without indexes: a miss returns an empty polygon.
        Return GetTheTriangleFromIndexedQuadTree(quadtree, nodes, aPoint, True, minDistanceSquare)
    End Function

    ''' <summary>
    ''' Gets the intersection triangle and elevation from a quadtree for an integer quadtree (used for elevations already in a triangle for initial quadtree version)
    ''' </summary>
    ''' <param name="quadtree"></param>
    ''' <param name="aPoint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTheTriangleFromIndexedQuadTree(ByVal quadtree As SYMENIA.CalroTec.Algorithms.LooseQuadtree(Of Integer),
                                                             ByVal nodes As SYMENIA.CalroTec.Geometry.Polygon3d,
                                                             ByVal aPoint As Geometry.Vector2d,
                                                             ByRef minDistanceSq As Double) As SYMENIA.CalroTec.Geometry.Polygon3d
        Return GetTheTriangleFromIndexedQuadTree(quadtree, nodes, aPoint, False, minDistanceSq)
    End Function

    ''' <summary>
    ''' Gets the intersection triangle(s) and elevation from a quadtree for an integer quadtree and a list of IDs (this version
    ''' assumes that our quadtree refers back to triangles, rather than elevations)
    ''' </summary>
    ''' <param name="quadtree"></param>
    ''' <param name="nodes"></param>
    ''' <param name="exact"></param>
    ''' <param name="aPoint"></param>
    ''' <param name="minDistanceSq"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetTheTriangleFromIndexedQuadTree(ByVal quadtree As SYMENIA.CalroTec.Algorithms.LooseQuadtree(Of Integer),
                                                              ByVal nodes As SYMENIA.CalroTec.Geometry.Polygon3d,
                                                              ByVal aPoint As Geometry.Vector2d,
                                                              ByVal exact As Boolean,
                                                              ByRef minDistanceSq As Double) As SYMENIA.CalroTec.Geometry.Polygon3d

        Dim matchingIndexes As New Generic.List(Of Integer)
        quadtree.GetPointIntersection(matchingIndexes, aPoint.X, aPoint.Y)

        Dim theTriangle As New SYMENIA.CalroTec.Geometry.Polygon3d 'The best triangle we've found so far
        Dim minDistanceSquare As Double = Double.MaxValue 'The square of the minimum distance we've found so far

        ' the array to use for holding our barycentric coordinates
        Dim bary(2) As Double

        For Each index As Integer In matchingIndexes
            ' Here each stored integer is the position in nodes of the first of three consecutive
            ' vertices. nodes must hold index+2.
            Dim zero As SYMENIA.CalroTec.Geometry.Vector3d = nodes(index)
            Dim one As SYMENIA.CalroTec.Geometry.Vector3d = nodes(index + 1)
            Dim two As SYMENIA.CalroTec.Geometry.Vector3d = nodes(index + 2)

            'Calculate the barycentric coordinates of the point in the triangle
            '(This is extremely fast and doesn't take a lot of processing power)
            GetBarycentricCoordinates(zero, one, two, aPoint.X, aPoint.Y, bary(0), bary(1), bary(2))

            'Since the origin lies on the triangle if and only if each value is between zero and one 
            'inclusive, we can check, in ascending order, how far outside [0,1] the value is.  
            'The first value to get within [0,1] will be the one that doesn't need to be clamped.
            Dim curDistance As Double = 0.0
            If bary(0) < 0.0 Then
                curDistance = -bary(0)
            ElseIf bary(0) > 1.0 Then
                curDistance = bary(0) - 1.0
            End If

            If bary(1) < 0.0 Then
                curDistance = Math.Max(curDistance, -bary(1))
            ElseIf bary(1) > 1.0 Then
                curDistance = Math.Max(curDistance, bary(1) - 1.0)
            End If

            If bary(2) < 0.0 Then
                curDistance = Math.Max(curDistance, -bary(2))
            ElseIf bary(2) > 1.0 Then
                curDistance = Math.Max(curDistance, bary(2) - 1.0)
            End If

            '    If the sum of the barycentric coordinates is zero, that means the origin is on this triangle. 
            '    Things like roundoff error will be taken care of here, and we take it as infinite precision.
            If curDistance = 0.0 Then
                'We're on the triangle
                minDistanceSq = 0.0 'no need for more calculations
                theTriangle.Clear()
                theTriangle.Add(zero)
                theTriangle.Add(one)
                theTriangle.Add(two)
                Return theTriangle
            Else
                'We're not on the triangle (yet). figure out if this is the best triangle we've found so far.
                If minDistanceSquare > curDistance Then
                    theTriangle.Clear()
                    theTriangle.Add(zero)
                    theTriangle.Add(one)
                    theTriangle.Add(two)
                    minDistanceSquare = curDistance
                End If
            End If
        Next

        ' The same outcome rules as the indexed form: in exact mode a miss gives an empty polygon,
        ' and minDistanceSq is 0 whenever the polygon is empty.
        If exact OrElse theTriangle.Count < 2 Then
            'We didn't find a triangle on which the point lies. We need to find the closest point on that triangle.
            'Technically, this would be accomplished by projecting onto the plane. However, since we're doing it 
            'with a TIN, there's a simpler method that doesn't change the answer. If we project the point in question
            'onto the one of the three lines making up the triangle (the best one to work with being calculated above),
            'and then find the closest point to that on the line, that is the same as projecting the point from the triangle
            'to the point onto the plane of the triangle and then taking the closest.

            minDistanceSq = 0.0
            theTriangle.Clear()
            Return theTriangle
        Else
            ' theTriangle already exists, just need to calculate minDistance and then pass it back
            CalculateDistanceSqToTriangle(aPoint, theTriangle(0).ToVector2d, theTriangle(1).ToVector2d, theTriangle(2).ToVector2d, minDistanceSq)
            Return theTriangle
        End If

    End Function

    ''' <summary>
    ''' Gets the elevation from a quadtree for an integer quadtree and a list of IDs
    ''' </summary>
    ''' <param name="quadtree"></param>
    ''' <param name="nodes"></param>
    ''' <param name="indexes"></param>
    ''' <param name="aPoint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function GetTheElevationFromIndexedQuadTree(ByVal quadtree As SYMENIA.CalroTec.Algorithms.LooseQuadtree(Of Integer),
                                                              ByVal nodes As SYMENIA.CalroTec.Geometry.Polygon3d,
                                                              ByVal indexes As List(Of Integer),
                                                              ByVal aPoint As Geometry.Vector2d) As Double
        Dim minDistanceSquare As Double = 0.0
        ' The exact form: the caller cannot see the distance, and only a hit gives a usable
        ' elevation.
        Return GetTheElevationFromIndexedQuadTree(quadtree, nodes, indexes, aPoint, True, minDistanceSquare)
    End Function

    ''' <summary>
    ''' Gets the elevation from a quadtree for an integer quadtree and a list of IDs
    ''' </summary>
    ''' <param name="quadtree"></param>
    ''' <param name="nodes"></param>
    ''' <param name="indexes"></param>
    ''' <param name="aPoint"></param>
    ''' <param name="minDistanceSq"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function GetTheElevationFromIndexedQuadTree(ByVal quadtree As SYMENIA.CalroTec.Algorithms.LooseQuadtree(Of Integer),
                                                              ByVal nodes As SYMENIA.CalroTec.Geometry.Polygon3d,
                                                              ByVal indexes As List(Of Integer),
                                                              ByVal aPoint As Geometry.Vector2d,
                                                              ByRef minDistanceSq As Double) As Double
        ' The non-exact form returns the nearest candidate's elevation together with its XY
        ' squared distance.
        Return GetTheElevationFromIndexedQuadTree(quadtree, nodes, indexes, aPoint, False, minDistanceSq)
    End Function

#End Region 'QuadTree

End Class ' Miscellaneous
End Namespace
