' Simplifies polylines and the region polygons of a model. Point-list overloads return a new list
' with consecutive repeats removed, near points dropped by an axis distance, or a recursive
' Douglas–Peucker reduction. Model-source overloads call Initialize, which puts the source and
' coordinate tolerances in shared fields read by every private helper. They then edit each polygon
' of each region in place and clear the source at the end, so the helpers work only inside such a
' call and concurrent calls would clash. Before a vertex is removed or moved, polygons sharing
' that edge are located and checked, then given the same edit so shared borders stay identical.
Imports System.Windows.Forms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SYMENIAUtilities.algo
    Public Class LineSimplification
        ''' <summary>
        ''' Model being edited by the current in-place call. Initialize sets it, and each
        ''' model-source routine sets it back to Nothing when it finishes. Every helper in the
        ''' region below reads it without checking, so they are only meaningful between those two
        ''' points.
        ''' </summary>
        Private Shared _svDataSource As SYMENIAFrontEndModelSource = Nothing
        ''' <summary>
        ''' Per-axis widths used by XAboutEqual and YAboutEqual. They keep the last computed values
        ''' after the source is cleared, and the next Initialize overwrites them.
        ''' </summary>
        Private Shared _xTolerance As Double = 0
        Private Shared _yTolerance As Double = 0

        ''' <summary>
        ''' Must run before any helper is used. The tolerances come from the bounding box at this
        ''' moment, so the box has to describe the loaded geometry already.
        ''' </summary>
        Private Shared Sub Initialize(ByVal svDataSource As SYMENIAFrontEndModelSource)
            _svDataSource = svDataSource
            ' The coincidence tolerance scales with the larger absolute coordinate bound, not the width,
            ' following the relative precision of Double. Example: MinX 0 and MaxX 2000 give 2000
            ' * 0.00000005 = 0.0001, so X values closer than 0.0001 count as equal in XAboutEqual.
            _xTolerance = Math.Max(Math.Abs(_svDataSource.BoundingBox.MaxX), Math.Abs(_svDataSource.BoundingBox.MinX)) * 0.00000005
            ' Same rule on the Y axis, computed from MinY and MaxY independently of X, so a model
            ' much taller than it is wide gets a wider Y tolerance.
            _yTolerance = Math.Max(Math.Abs(_svDataSource.BoundingBox.MaxY), Math.Abs(_svDataSource.BoundingBox.MinY)) * 0.00000005
            'Just using regular Double data would result in rounding error when attempting to sum or to divide
            'Using Decimal would result in huge performance penalty
        End Sub

        ''' <summary>
        ''' remove duplicate points with same x,y and same BC
        ''' This is intented to do a one-time clean-up after the mesh/poly is read into the svDataSource but before merging but not limited to that
        ''' </summary>
        ''' <param name="svDataSource"></param>
        Public Shared Sub RemoveDuplicatePoints(ByVal svDataSource As SYMENIAFrontEndModelSource)
            ' HasSameBC reads the shared source, so Initialize has to come before the loop.
            Initialize(svDataSource)

            For rIndex As Integer = 0 To _svDataSource.RegionInfoList.Count - 1 Step 1
                Dim oneRegion As OneRegion = _svDataSource.RegionInfoList.Item(rIndex)
                For pIndex As Integer = 0 To oneRegion.PolygonList.Count - 1 Step 1
                    Dim onePolygon As OneRegionPolygon = oneRegion.PolygonList.Item(pIndex)
                    ' Only stored neighbours are compared, using exact equality rather than the
                    ' tolerance. The last vertex is never compared with vertex 0, so a closing
                    ' repeat survives. Example: A,A,B,C with matching BCs deletes index 1 once,
                    ' giving A,B,C, and the loop then stops at three vertices.
                    Dim vIndex As Integer = 0
                    While vIndex < onePolygon.nVertex - 1 AndAlso onePolygon.nVertex > 3 'cannot reduce below 3 or it will not be a polygon
                        If onePolygon.pVertex(vIndex).X = onePolygon.pVertex(vIndex + 1).X AndAlso onePolygon.pVertex(vIndex).Y = onePolygon.pVertex(vIndex + 1).Y AndAlso HasSameBC(onePolygon.pVertex(vIndex), onePolygon.pVertex(vIndex + 1)) Then
                            ' Later vertices shift down by one, so the same vIndex now faces the
                            ' next candidate. A run of several repeats therefore collapses one at
                            ' a time.
                            onePolygon.DeletePoint(vIndex + 1)
                            'Do not increment vIndex !
                        Else
                            vIndex += 1
                        End If
                    End While
                Next
            Next

            ' Ends the scope of the shared source. The tolerances are left as computed.
            _svDataSource = Nothing
        End Sub

        ''' <summary>
        ''' Compares each point with the last one kept, not with its original predecessor, and drops
        ''' it when both X and Y are equal. Only adjacent repeats go: (0,0),(0,0),(1,0),(0,0)
        ''' becomes (0,0),(1,0),(0,0). Point 0 is read unconditionally, so the input needs at least
        ''' one point.
        ''' </summary>
        Public Shared Function RemoveDuplicatePoints(ByVal line As Polygon2f) As Polygon2f
            Dim newLine As New Polygon2f

            newLine.Add(New Vector2f(line.item(0)))
            For i As Integer = 1 To line.Count - 1
                If line.item(i).X <> (newLine.item(newLine.Count - 1).X) OrElse line.item(i).Y <> (newLine.item(newLine.Count - 1).Y) Then
                    newLine.Add(New Vector2f(line.item(i)))
                End If
            Next

            Return newLine
        End Function

        ''' <summary>
        ''' Same filtering for double-precision 2D points, using the default indexer instead of
        ''' item.
        ''' </summary>
        Public Shared Function RemoveDuplicatePoints(ByVal line As Polygon2d) As Polygon2d
            Dim newLine As New Polygon2d

            newLine.Add(New Vector2d(line(0)))
            For i As Integer = 1 To line.Count - 1
                If line(i).X <> (newLine(newLine.Count - 1).X) OrElse line(i).Y <> (newLine(newLine.Count - 1).Y) Then
                    newLine.Add(New Vector2d(line(i)))
                End If
            Next

            Return newLine
        End Function

        ''' <summary>
        ''' Only X and Y are compared. Consecutive 3D points that differ only in Z are treated as
        ''' repeats, and the later one, with its Z, is dropped.
        ''' </summary>
        Public Shared Function RemoveDuplicatePoints(ByVal line As Polygon3f) As Polygon3f
            Dim newLine As New Polygon3f

            newLine.Add(New Vector3f(line.item(0)))
            For i As Integer = 1 To line.Count - 1
                If line.item(i).X <> (newLine.item(newLine.Count - 1).X) OrElse line.item(i).Y <> (newLine.item(newLine.Count - 1).Y) Then
                    newLine.Add(New Vector3f(line.item(i)))
                End If
            Next

            Return newLine
        End Function

        ''' <summary>
        ''' Double-precision 3D version; as with Polygon3f, Z plays no part in deciding what is a
        ''' repeat.
        ''' </summary>
        Public Shared Function RemoveDuplicatePoints(ByVal line As Polygon3d) As Polygon3d
            Dim newLine As New Polygon3d

            newLine.Add(New Vector3d(line(0)))
            For i As Integer = 1 To line.Count - 1
                If line(i).X <> (newLine(newLine.Count - 1).X) OrElse line(i).Y <> (newLine(newLine.Count - 1).Y) Then
                    newLine.Add(New Vector3d(line(i)))
                End If
            Next

            Return newLine
        End Function

        ''' <summary>
        ''' threshold is a fraction of the model extent. Width 1000, height 400 and threshold 0.001
        ''' give 1 in X, 0.4 in Y and a search radius of 0.4. A segment shorter than the X and Y
        ''' distances is collapsed by dropping one of its end vertices. This happens only when every
        ''' other polygon running along that edge can drop its copy of the same vertex and still
        ''' follow the same path.
        ''' </summary>
        Public Shared Sub VertexReduction(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal threshold As Double)
            Initialize(svDataSource)

            Dim reductionDistanceX = Math.Abs(_svDataSource.BoundingBox.MaxX - _svDataSource.BoundingBox.MinX) * threshold
            Dim reductionDistanceY = Math.Abs(_svDataSource.BoundingBox.MaxY - _svDataSource.BoundingBox.MinY) * threshold
            ' The smaller axis distance is the radius within which a vertex of another polygon
            ' that is near, but not on, an end of the edge blocks the edit.
            Dim reductionDistance = Math.Min(reductionDistanceX, reductionDistanceY)
            For rIndex As Integer = 0 To _svDataSource.RegionInfoList.Count - 1 Step 1
                Dim oneRegion As OneRegion = _svDataSource.RegionInfoList.Item(rIndex)
                For pIndex As Integer = 0 To oneRegion.PolygonList.Count - 1 Step 1
                    Dim onePolygon As OneRegionPolygon = oneRegion.PolygonList.Item(pIndex)
                    Dim vIndex As Integer = 0
                    ' The vertex count is re-read on every pass, so deletions in this polygon or
                    ' in a sharing polygon take effect at once. A polygon that reaches three
                    ' vertices is left alone.
                    While vIndex < onePolygon.nVertex - 1 AndAlso onePolygon.nVertex > 3 'cannot reduce below 3 or it will not be a polygon
                        ' Exact repeats with a compatible BC are dropped without consulting other
                        ' polygons, as in RemoveDuplicatePoints.
                        If onePolygon.pVertex(vIndex).X = onePolygon.pVertex(vIndex + 1).X AndAlso onePolygon.pVertex(vIndex).Y = onePolygon.pVertex(vIndex + 1).Y AndAlso HasSameBC(onePolygon.pVertex(vIndex), onePolygon.pVertex(vIndex + 1)) Then
                            onePolygon.DeletePoint(vIndex + 1)
                            'Do not increment vIndex !
                        ElseIf Math.Abs(onePolygon.pVertex(vIndex).X - onePolygon.pVertex(vIndex + 1).X) >= reductionDistanceX OrElse Math.Abs(onePolygon.pVertex(vIndex).Y - onePolygon.pVertex(vIndex + 1).Y) >= reductionDistanceY Then
                            vIndex += 1
                        Else
                            ' FindAllTouchingPointsForThisSegment clears and refills this list on
                            ' each call, so one list serves both attempts.
                            Dim result As New List(Of POINT_INDEX)
                            ' First attempt: keep vIndex and remove vIndex+1. The vIndex <
                            ' nVertex-2 test guarantees that vIndex+2 exists, because the
                            ' shortened polygon continues from vIndex to vIndex+2 and every
                            ' sharing polygon must continue to the same point.
                            If vIndex < onePolygon.nVertex - 2 AndAlso HasSameBC(onePolygon.pVertex(vIndex), onePolygon.pVertex(vIndex + 1)) AndAlso FindAllTouchingPointsForThisSegment(rIndex, pIndex, vIndex, 1, reductionDistance, result) Then
                                'if the expected merge/delete for the opposite point cannot happen, no need to delete anything
                                'traverse through the linked points first and see if the position of the opposite homing point matters or not
                                'Safety first !
                                Dim canBeDeleted As Boolean = True
                                ' Each sharing polygon must also reach our vIndex+2 one step past
                                ' its copy, and its own pair must pass HasSameBC. For a
                                ' same-direction copy the pair is its copies of vIndex and
                                ' vIndex+1. For a reversed copy it is its copies of vIndex+2 and
                                ' vIndex+1, passed in that polygon's stored order with the copy to
                                ' be removed second.
                                For Each pointIndex As POINT_INDEX In result
                                    If Not NextPointCanBeDeleted(pointIndex, onePolygon.pVertex(vIndex + 2)) Then
                                        canBeDeleted = False
                                        Exit For
                                    Else
                                        If (pointIndex.nextIndexOffset = 1 AndAlso Not HasSameBC(GetStartPoint(pointIndex), GetNextPoint(pointIndex))) OrElse (pointIndex.nextIndexOffset = -1 AndAlso Not HasSameBC(GetNextNextPoint(pointIndex), GetNextPoint(pointIndex))) Then
                                            canBeDeleted = False
                                            Exit For
                                        End If
                                    End If
                                Next
                                If canBeDeleted Then
                                    ' Our vertex goes first, then each sharing polygon's copy at
                                    ' vIndexStart+nextIndexOffset. Continue While re-tests the
                                    ' same vIndex against its new neighbour, so several short
                                    ' segments in a row can collapse into one.
                                    onePolygon.DeletePoint(vIndex + 1)
                                    For Each pointIndex As POINT_INDEX In result
                                        _svDataSource.RegionInfoList.Item(pointIndex.rIndex).PolygonList.Item(pointIndex.pIndex).DeletePoint(pointIndex.vIndexStart + pointIndex.nextIndexOffset)
                                    Next
                                    Continue While
                                End If
                            End If

                            ' Second attempt, tried only when the first did not delete: keep
                            ' vIndex-1 and remove vIndex itself. The shared edge is now vIndex-1
                            ' to vIndex, and each sharing polygon must go on to a copy of our
                            ' vIndex+1.
                            If vIndex > 0 AndAlso HasSameBC(onePolygon.pVertex(vIndex - 1), onePolygon.pVertex(vIndex)) AndAlso FindAllTouchingPointsForThisSegment(rIndex, pIndex, vIndex - 1, 1, reductionDistance, result) Then
                                Dim canBeDeleted As Boolean = True
                                For Each pointIndex As POINT_INDEX In result
                                    ' The vertex that must follow is vIndex+1 here, because vIndex
                                    ' is the one that disappears.
                                    If Not NextPointCanBeDeleted(pointIndex, onePolygon.pVertex(vIndex + 1)) Then
                                        canBeDeleted = False
                                        Exit For
                                    Else
                                        If (pointIndex.nextIndexOffset = 1 AndAlso Not HasSameBC(GetStartPoint(pointIndex), GetNextPoint(pointIndex))) OrElse (pointIndex.nextIndexOffset = -1 AndAlso Not HasSameBC(GetNextNextPoint(pointIndex), GetNextPoint(pointIndex))) Then
                                            canBeDeleted = False
                                            Exit For
                                        End If
                                    End If
                                Next
                                If canBeDeleted Then
                                    ' Old vIndex+1 slides into vIndex. The new pair at vIndex is
                                    ' tested next, but the new edge from vIndex-1 is not looked at
                                    ' again in this pass.
                                    onePolygon.DeletePoint(vIndex)
                                    For Each pointIndex As POINT_INDEX In result
                                        _svDataSource.RegionInfoList.Item(pointIndex.rIndex).PolygonList.Item(pointIndex.pIndex).DeletePoint(pointIndex.vIndexStart + pointIndex.nextIndexOffset)
                                    Next
                                    Continue While
                                End If
                            End If

                            ' Neither merge is allowed, so the short segment stays and the scan
                            ' moves on.
                            vIndex += 1
                        End If
                    End While
                Next
            Next

            ' Clears the shared source for this call; nothing keeps a reference to the model after
            ' this line.
            _svDataSource = Nothing
        End Sub

        ''' <summary>
        ''' Keeps point 0, then each point whose X or Y differs by at least epsilon from the last
        ''' kept point. Because distance is measured from the last kept point, slow drift is
        ''' eventually kept. With epsilon 0.5, (0,0),(0.2,0.1),(0.6,0) keeps (0,0) and (0.6,0). The
        ''' final input point is dropped too when it is within epsilon of the last kept one.
        ''' </summary>
        Public Shared Function VertexReduction(ByVal line As Polygon2f, ByVal epsilon As Single) As Polygon2f
            Dim newLine As New Polygon2f

            newLine.Add(New Vector2f(line.item(0)))
            For i As Integer = 1 To line.Count - 1
                If Math.Abs(line.item(i).X - newLine.item(newLine.Count - 1).X) >= epsilon _
                OrElse Math.Abs(line.item(i).Y - newLine.item(newLine.Count - 1).Y) >= epsilon Then
                    newLine.Add(New Vector2f(line.item(i)))
                End If
            Next

            Return newLine
        End Function

        ''' <summary>
        ''' Double-precision 2D version; epsilon stays a Single and is widened to Double for each
        ''' comparison.
        ''' </summary>
        Public Shared Function VertexReduction(ByVal line As Polygon2d, ByVal epsilon As Single) As Polygon2d
            Dim newLine As New Polygon2d

            newLine.Add(New Vector2d(line(0)))
            For i As Integer = 1 To line.Count - 1
                If Math.Abs(line(i).X - newLine(newLine.Count - 1).X) >= epsilon _
                OrElse Math.Abs(line(i).Y - newLine(newLine.Count - 1).Y) >= epsilon Then
                    newLine.Add(New Vector2d(line(i)))
                End If
            Next

            Return newLine
        End Function

        ''' <summary>
        ''' Only X and Y are tested against epsilon, so points that move only in Z are dropped.
        ''' </summary>
        Public Shared Function VertexReduction(ByVal line As Polygon3f, ByVal epsilon As Single) As Polygon3f
            Dim newLine As New Polygon3f

            newLine.Add(New Vector3f(line.item(0)))
            For i As Integer = 1 To line.Count - 1
                If Math.Abs(line.item(i).X - newLine.item(newLine.Count - 1).X) >= epsilon _
                OrElse Math.Abs(line.item(i).Y - newLine.item(newLine.Count - 1).Y) >= epsilon Then
                    newLine.Add(New Vector3f(line.item(i)))
                End If
            Next

            Return newLine
        End Function

        ''' <summary>
        ''' Double 3D version with a Single epsilon widened for the comparison; Z is ignored as in
        ''' the Polygon3f overload.
        ''' </summary>
        Public Shared Function VertexReduction(ByVal line As Polygon3d, ByVal epsilon As Single) As Polygon3d
            Dim newLine As New Polygon3d

            newLine.Add(New Vector3d(line(0)))
            For i As Integer = 1 To line.Count - 1
                If Math.Abs(line(i).X - newLine(newLine.Count - 1).X) >= epsilon _
                OrElse Math.Abs(line(i).Y - newLine(newLine.Count - 1).Y) >= epsilon Then
                    newLine.Add(New Vector3d(line(i)))
                End If
            Next

            Return newLine
        End Function

        ''' <summary>
        ''' threshold is scaled as in VertexReduction. The smaller axis distance serves as both the
        ''' Douglas–Peucker tolerance and the blocking radius. Instead of simplifying a whole
        ''' polygon at once, it grows a run of consecutive vertices whose every edge is shared
        ''' consistently with the same polygons. It then simplifies that run and moves or deletes
        ''' vertices here and in each sharing polygon, so the copies stay identical.
        ''' </summary>
        Public Shared Sub DouglasPeucker(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal threshold As Double)
            Initialize(svDataSource)

            Dim reductionDistanceX = Math.Abs(_svDataSource.BoundingBox.MaxX - _svDataSource.BoundingBox.MinX) * threshold
            Dim reductionDistanceY = Math.Abs(_svDataSource.BoundingBox.MaxY - _svDataSource.BoundingBox.MinY) * threshold
            Dim reductionDistance = Math.Min(reductionDistanceX, reductionDistanceY)
            For rIndex As Integer = 0 To _svDataSource.RegionInfoList.Count - 1 Step 1
                Dim oneRegion As OneRegion = _svDataSource.RegionInfoList.Item(rIndex)
                For pIndex As Integer = 0 To oneRegion.PolygonList.Count - 1 Step 1
                    Dim onePolygon As OneRegionPolygon = oneRegion.PolygonList.Item(pIndex)
                    ' Despite its name, the flag records that a closing copy of vertex 0 was
                    ' appended. That lets the last edge back to vertex 0 join a run like any other
                    ' edge; the copy is removed again after the scan.
                    Dim removedFirstPointInList As Boolean = False
                    ' The comparison is exact, so a polygon whose first and last vertices differ
                    ' only by rounding still gets a closing copy.
                    If (onePolygon.pVertex(0).X <> onePolygon.pVertex(onePolygon.nVertex - 1).X) OrElse (onePolygon.pVertex(0).Y <> onePolygon.pVertex(onePolygon.nVertex - 1).Y) Then
                        onePolygon.AppendPoint(svDataSource, onePolygon.pVertex(0))
                        removedFirstPointInList = True
                    End If

                    Dim vIndex As Integer = 0
                    While vIndex < onePolygon.nVertex - 1 AndAlso onePolygon.nVertex > 3 'cannot reduce below 3 or it will not be a polygon
                        If onePolygon.pVertex(vIndex).X = onePolygon.pVertex(vIndex + 1).X AndAlso onePolygon.pVertex(vIndex).Y = onePolygon.pVertex(vIndex + 1).Y AndAlso HasSameBC(onePolygon.pVertex(vIndex), onePolygon.pVertex(vIndex + 1)) Then
                            onePolygon.DeletePoint(vIndex + 1)
                            'Do not increment vIndex !
                        Else
                            Dim result As New List(Of POINT_INDEX)
                            ' A run may start only where the first edge could lose its end vertex
                            ' under the same rules as VertexReduction, apart from its length test.
                            If vIndex < onePolygon.nVertex - 2 AndAlso HasSameBC(onePolygon.pVertex(vIndex), onePolygon.pVertex(vIndex + 1)) AndAlso FindAllTouchingPointsForThisSegment(rIndex, pIndex, vIndex, 1, reductionDistance, result) Then
                                'Safety first !
                                Dim canBeDeleted As Boolean = True
                                For Each pointIndex As POINT_INDEX In result
                                    If Not NextPointCanBeDeleted(pointIndex, onePolygon.pVertex(vIndex + 2)) Then
                                        canBeDeleted = False
                                        Exit For
                                    Else
                                        If (pointIndex.nextIndexOffset = 1 AndAlso Not HasSameBC(GetStartPoint(pointIndex), GetNextPoint(pointIndex))) OrElse (pointIndex.nextIndexOffset = -1 AndAlso Not HasSameBC(GetNextNextPoint(pointIndex), GetNextPoint(pointIndex))) Then
                                            canBeDeleted = False
                                            Exit For
                                        End If
                                    End If
                                Next
                                If canBeDeleted Then
                                    ' allOverlappedSegments(k) lists the sharing copies of vertex
                                    ' vIndex+k+1, which must follow it when it is moved or
                                    ' deleted. Copies of result are stored because the next lookup
                                    ' clears that list.
                                    Dim allOverlappedSegments As New List(Of List(Of POINT_INDEX))
                                    allOverlappedSegments.Add(New List(Of POINT_INDEX)(result))

                                    canBeDeleted = True
                                    ' i is the start of the edge under test. When the edge is
                                    ' accepted, vertex i+1 joins the run as an interior vertex and
                                    ' i advances. After the loop the run always ends at vertex
                                    ' i+1, which is never moved.
                                    Dim i = vIndex + 1
                                    ' The bound on i leaves room for the test of vertex i+2 below.
                                    While i < onePolygon.nVertex - 2 AndAlso canBeDeleted
                                        If HasSameBC(onePolygon.pVertex(i), onePolygon.pVertex(i + 1)) AndAlso FindAllTouchingPointsForThisSegment(rIndex, pIndex, i, 1, reductionDistance, result) Then
                                            For Each pointIndex As POINT_INDEX In result
                                                If Not NextPointCanBeDeleted(pointIndex, onePolygon.pVertex(i + 2)) Then
                                                    canBeDeleted = False
                                                    Exit For
                                                Else
                                                    If (pointIndex.nextIndexOffset = 1 AndAlso Not HasSameBC(GetStartPoint(pointIndex), GetNextPoint(pointIndex))) OrElse (pointIndex.nextIndexOffset = -1 AndAlso Not HasSameBC(GetNextNextPoint(pointIndex), GetNextPoint(pointIndex))) Then
                                                        canBeDeleted = False
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        Else
                                            ' The lookup or the BC test failed for edge i to i+1,
                                            ' so vertex i becomes the fixed end. A vertex whose
                                            ' following edge is not shared never becomes interior.
                                            i -= 1
                                            canBeDeleted = False
                                        End If
                                        ' Only an accepted edge stores its neighbours and advances
                                        ' i. When a neighbour check failed, i is unchanged, so
                                        ' vertex i+1 stays the fixed end and that lookup is
                                        ' discarded.
                                        If canBeDeleted Then
                                            allOverlappedSegments.Add(New List(Of POINT_INDEX)(result))
                                            i += 1
                                        End If
                                    End While

                                    ' The run vIndex..i+1 becomes a 2D line. DouglasPeucker keeps
                                    ' its two ends, so only interior vertices are moved or
                                    ' deleted.
                                    Dim oneLine2Simplify As New Polygon2d
                                    For j As Integer = vIndex To i + 1
                                        oneLine2Simplify.Add(onePolygon.pVertex(j))
                                    Next
                                    ' Resolves to the IList(Of Vector2d) overload with the double
                                    ' tolerance.
                                    Dim oneSimplifiedLine As Polygon2d = DouglasPeucker(oneLine2Simplify, reductionDistance)
                                    ' The interior is walked from the far end down, so deleting
                                    ' vIndex+index leaves lower, unvisited indices in place.
                                    ' Positions are assigned by rank, not by matching points. A
                                    ' five-point run (i-vIndex = 3) simplified to three points
                                    ' deletes indices 3 and 2 and moves index 1 to simplified
                                    ' point 1, leaving vIndex, the moved vertex and the old end.
                                    For index As Integer = i - vIndex To 1 Step -1
                                        If index < oneSimplifiedLine.Count - 1 Then 'Just simply move the point if possible
                                            onePolygon.pVertex(vIndex + index).X = oneSimplifiedLine.item(index).X
                                            onePolygon.pVertex(vIndex + index).Y = oneSimplifiedLine.item(index).Y
                                            ' Every sharing copy moves to the same coordinates, so
                                            ' the shared edge stays identical in both polygons.
                                            For Each pointIndex As POINT_INDEX In allOverlappedSegments.Item(index - 1)
                                                _svDataSource.RegionInfoList.Item(pointIndex.rIndex).PolygonList.Item(pointIndex.pIndex).pVertex(pointIndex.vIndexStart + pointIndex.nextIndexOffset).X = oneSimplifiedLine.item(index).X
                                                _svDataSource.RegionInfoList.Item(pointIndex.rIndex).PolygonList.Item(pointIndex.pIndex).pVertex(pointIndex.vIndexStart + pointIndex.nextIndexOffset).Y = oneSimplifiedLine.item(index).Y
                                            Next
                                        Else
                                            ' Deleted here and in every sharing polygon. The
                                            ' simplified line is shorter, so this slot has no
                                            ' point to take.
                                            onePolygon.DeletePoint(vIndex + index)
                                            For ii = 0 To allOverlappedSegments.Item(index - 1).Count - 1
                                                Dim pointIndex As POINT_INDEX = allOverlappedSegments.Item(index - 1).Item(ii)
                                                _svDataSource.RegionInfoList.Item(pointIndex.rIndex).PolygonList.Item(pointIndex.pIndex).DeletePoint(pointIndex.vIndexStart + pointIndex.nextIndexOffset)
                                                ' A reversed copy sits at vIndexStart-1, below its
                                                ' start. Entries in that polygon recorded for
                                                ' earlier run vertices hold higher indices there and
                                                ' must shift down by one.
                                                If pointIndex.nextIndexOffset = -1 Then
                                                    For jj = 0 To allOverlappedSegments.Count - 1
                                                        For kk = 0 To allOverlappedSegments.Item(jj).Count - 1
                                                            Dim currentPoint As POINT_INDEX = allOverlappedSegments.Item(jj).Item(kk)
                                                            'look out for "ByRef" in Structure
                                                            currentPoint.vIndexStart -= 1
                                                            ' The structure is copied out of the list, so the
                                                            ' decrement only takes effect when written back.
                                                            ' That happens for the first entry in each list that
                                                            ' is in the same polygon; Exit For leaves only the
                                                            ' kk loop.
                                                            If currentPoint.rIndex = pointIndex.rIndex AndAlso currentPoint.pIndex = pointIndex.pIndex Then
                                                                allOverlappedSegments.Item(jj).Item(kk) = currentPoint
                                                                Exit For
                                                            End If
                                                        Next
                                                    Next
                                                End If
                                            Next
                                        End If
                                    Next
                                    ' Skips the rewritten run: with three simplified points vIndex
                                    ' moves by 2 and lands on the run's fixed end, which starts
                                    ' the next search.
                                    vIndex += (oneSimplifiedLine.Count - 1)
                                    Continue While
                                End If
                            End If
                            ' No run could start at this vertex; move to the next edge.
                            vIndex += 1
                        End If
                    End While

                    If removedFirstPointInList Then
                        ' Drops the last vertex, which is the closing copy appended before the
                        ' scan.
                        onePolygon.DeletePoint(onePolygon.nVertex - 1)
                    End If
                Next
            Next

            _svDataSource = Nothing
        End Sub

        ''' <summary>
        ''' The baseline runs from point 0 to the last point that differs from it in X or Y, so a
        ''' closed ring uses a real chord. The point with the largest t from PointLineIntersection
        ''' is the split candidate. If that t is at least epsilon, the line splits there and both
        ''' halves recurse; otherwise only the two ends remain.
        ''' </summary>
        Public Shared Function DouglasPeucker(ByVal line As Polygon2f, ByVal epsilon As Single) As Polygon2f
            '首末点是一样的就删除循环
            Dim endpoint As Integer = line.Count - 1
            While (endpoint > 0 AndAlso (line.item(0).X = line.item(endpoint).X AndAlso line.item(0).Y = line.item(endpoint).Y))
                endpoint -= 1
            End While

            Dim maxdist As Single = 0
            Dim index As Integer = 0
            ' Every point after 0 is a candidate, including trailing copies of point 0 past
            ' endpoint. A point for which PointLineIntersection returns False is skipped.
            For i As Integer = 1 To line.Count - 1
                Dim newp As New Vector2f()
                Dim t As New Single()
                If (line.item(i).PointLineIntersection(line.item(0), line.item(endpoint), newp, t)) Then
                    If (t > maxdist) Then
                        index = i
                        maxdist = t
                    End If
                End If
            Next

            Dim result As New Polygon2f
            If maxdist >= epsilon Then 'this point needs to be kept, and must belong to both segments since we're using end <>= start + 1
                'Simplify the two intervals
                Dim Line1 As Polygon2f = DouglasPeucker(New Polygon2f(line, 0, index + 1), epsilon)
                Dim Line2 As Polygon2f = DouglasPeucker(New Polygon2f(line, index, line.Count - index), epsilon)

                'recursively construct the line
                For i As Integer = 0 To Line1.Count - 2
                    result.Add(Line1.item(i))
                Next
                For i As Integer = 0 To Line2.Count - 1
                    result.Add(Line2.item(i))
                Next
            Else
                'everything between start and end can be removed.
                result.Add(line.item(0))
                ' Uses the real last point, not endpoint, so a closed ring keeps its closing
                ' point.
                result.Add(line.item(line.Count - 1))
            End If

            Return result
        End Function

        ''' <summary>
        ''' Same algorithm for any list of double 2D points; this is the overload the in-place
        ''' DouglasPeucker calls. With a positive epsilon, empty input yields an empty polygon:
        ''' endpoint is -1, the loop does nothing and the Count guard below skips the ends.
        ''' </summary>
        Public Shared Function DouglasPeucker(ByVal line As IList(Of Vector2d), ByVal epsilon As Double) As Polygon2d
            '首末点是一样的就删除循环
            Dim endpoint As Integer = line.Count - 1
            While (endpoint > 0 AndAlso (line.Item(0).X = line.Item(endpoint).X AndAlso line.Item(0).Y = line.Item(endpoint).Y))
                endpoint -= 1
            End While

            Dim maxdist As Double = 0
            Dim index As Integer = 0
            For i As Integer = 1 To line.Count - 1
                Dim newp As New Vector2d()
                Dim t As New Double()
                If (line.Item(i).PointLineIntersection(line.Item(0), line.Item(endpoint), newp, t)) Then
                    If (t > maxdist) Then
                        index = i
                        maxdist = t
                    End If
                End If
            Next

            Dim result As New Polygon2d
            If maxdist >= epsilon Then 'this point needs to be kept, and must belong to both segments since we're using end <>= start + 1
                'Simplify the two intervals
                Dim Line1 As Polygon2d = DouglasPeucker(New Polygon2d(line, 0, index + 1), epsilon)
                Dim Line2 As Polygon2d = DouglasPeucker(New Polygon2d(line, index, line.Count - index), epsilon)

                'recursively construct the line
                For i As Integer = 0 To Line1.Count - 2
                    result.Add(Line1.item(i))
                Next
                For i As Integer = 0 To Line2.Count - 1
                    result.Add(Line2.item(i))
                Next
            Else
                'everything between start and end can be removed.
                If line.Count > 0 Then
                    result.Add(line.Item(0))
                    result.Add(line.Item(line.Count - 1))
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Split decisions use only X and Y through ToVector2f, so a point that deviates only in Z
        ''' is dropped. Kept points retain their Z.
        ''' </summary>
        Public Shared Function DouglasPeucker(ByVal line As Polygon3f, ByVal epsilon As Single) As Polygon3f
            '首末点是一样的就删除循环
            Dim endpoint As Integer = line.Count - 1
            While (endpoint > 0 AndAlso (line.item(0).X = line.item(endpoint).X AndAlso line.item(0).Y = line.item(endpoint).Y))
                endpoint -= 1
            End While

            Dim maxdist As Single = 0
            Dim index As Integer = 0
            For i As Integer = 1 To line.Count - 1
                Dim newp As New Vector2f()
                Dim t As New Single()
                If (line.item(i).ToVector2f().PointLineIntersection(line.item(0).ToVector2f(), line.item(endpoint).ToVector2f(), newp, t)) Then
                    If (t > maxdist) Then
                        index = i
                        maxdist = t
                    End If
                End If
            Next

            Dim result As New Polygon3f
            If maxdist >= epsilon Then 'this point needs to be kept, and must belong to both segments since we're using end <>= start + 1
                'Simplify the two intervals
                Dim Line1 As Polygon3f = DouglasPeucker(New Polygon3f(line, 0, index + 1), epsilon)
                Dim Line2 As Polygon3f = DouglasPeucker(New Polygon3f(line, index, line.Count - index), epsilon)

                'recursively construct the line
                For i As Integer = 0 To Line1.Count - 2
                    result.Add(Line1.item(i))
                Next
                For i As Integer = 0 To Line2.Count - 1
                    result.Add(Line2.item(i))
                Next
            Else
                'everything between start and end can be removed.
                result.Add(line.item(0))
                result.Add(line.item(line.Count - 1))
            End If

            Return result
        End Function

        ''' <summary>
        ''' Double-precision 3D version; distances are taken on the XY projection via ToVector2d.
        ''' </summary>
        Public Shared Function DouglasPeucker(ByVal line As Polygon3d, ByVal epsilon As Double) As Polygon3d
            '首末点是一样的就删除循环
            Dim endpoint As Integer = line.Count - 1
            While (endpoint > 0 AndAlso (line.item(0).X = line.item(endpoint).X AndAlso line.item(0).Y = line.item(endpoint).Y))
                endpoint -= 1
            End While

            Dim maxdist As Double = 0
            Dim index As Integer = 0
            For i As Integer = 1 To line.Count - 1
                Dim newp As New Vector2d()
                Dim t As New Double()
                If (line.Item(i).ToVector2d().PointLineIntersection(line.Item(0).ToVector2d(), line.Item(endpoint).ToVector2d(), newp, t)) Then
                    If (t > maxdist) Then
                        index = i
                        maxdist = t
                    End If
                End If
            Next

            Dim result As New Polygon3d
            If maxdist >= epsilon Then 'this point needs to be kept, and must belong to both segments since we're using end <>= start + 1
                'Simplify the two intervals
                Dim Line1 As Polygon3d = DouglasPeucker(New Polygon3d(line, 0, index + 1), epsilon)
                Dim Line2 As Polygon3d = DouglasPeucker(New Polygon3d(line, index, line.Count - index), epsilon)

                'recursively construct the line
                For i As Integer = 0 To Line1.Count - 2
                    result.Add(Line1.item(i))
                Next
                For i As Integer = 0 To Line2.Count - 1
                    result.Add(Line2.item(i))
                Next
            Else
                'everything between start and end can be removed.
                result.Add(line.item(0))
                result.Add(line.item(line.Count - 1))
            End If

            Return result
        End Function

        ''' <summary>
        ''' Halves are built lazily with Take and Skip: points 0..index, then index to the end,
        ''' sharing the split point. Each recursive level re-enumerates its source whenever Count or
        ''' an index is read.
        ''' </summary>
        Public Shared Function DouglasPeucker(ByVal line As IEnumerable(Of Vector3d), ByVal epsilon As Double) As List(Of Vector3d)
            '首末点是一样的就删除循环
            Dim endpoint As Integer = line.Count - 1
            While (endpoint > 0 AndAlso (line(0).X = line(endpoint).X AndAlso line(0).Y = line(endpoint).Y))
                endpoint -= 1
            End While

            Dim maxdist As Double = 0
            Dim index As Integer = 0
            For i As Integer = 1 To line.Count - 1
                Dim newp As New Vector2d()
                Dim t As New Double()
                If (line(i).ToVector2d().PointLineIntersection(line(0).ToVector2d(), line(endpoint).ToVector2d(), newp, t)) Then
                    If (t > maxdist) Then
                        index = i
                        maxdist = t
                    End If
                End If
            Next

            ' Built as a Polygon3d and returned as the declared List(Of Vector3d).
            Dim result As New Polygon3d
            If maxdist >= epsilon Then 'this point needs to be kept, and must belong to both segments since we're using end <>= start + 1
                'Simplify the two intervals
                Dim Line1 As List(Of Vector3d) = DouglasPeucker(line.Take(index + 1), epsilon)
                Dim Line2 As List(Of Vector3d) = DouglasPeucker(line.Skip(index).Take(line.Count - index), epsilon)

                'recursively construct the line
                For i As Integer = 0 To Line1.Count - 2
                    result.Add(Line1(i))
                Next
                For i As Integer = 0 To Line2.Count - 1
                    result.Add(Line2(i))
                Next
            Else
                'everything between start and end can be removed.
                result.Add(line(0))
                result.Add(line(line.Count - 1))
            End If

            Return result
        End Function
#Region "Helper for DouglasPeucker"
        ''' <summary>
        ''' Locates an edge in the model: region, polygon, the vertex where it starts and the
        ''' direction to its other end. With nextIndexOffset -1 the edge runs against the stored
        ''' order, so the next vertex is vIndexStart-1 and the one after that vIndexStart-2.
        ''' </summary>
        Private Structure POINT_INDEX
            Dim rIndex As Integer
            Dim pIndex As Integer
            Dim vIndexStart As Integer
            Dim nextIndexOffset As Integer '1: counting up, -1: counting down; 0 not allowed
            Public Overrides Function ToString() As String
                ' Text form for inspection; the direction is not included.
                Return "R" & CStr(rIndex) & " P" & CStr(pIndex) & " V" & CStr(vIndexStart)
            End Function
        End Structure

        ''' <summary>
        ''' Decides whether nextPoint may be merged away after thisPoint. It may go when every BC
        ''' applied to its key is a continue condition. It may also go when both keys carry only
        ''' default BCs and thisPoint's are not all continue. The test is not symmetric; every
        ''' caller passes the vertex to be removed or moved second.
        ''' </summary>
        Private Shared Function HasSameBC(ByVal thisPoint As OneRegionPoint, ByVal nextPoint As OneRegionPoint) As Boolean
            ' A key with no BCs at all also passes here, since AreBCsAllContinue then finds
            ' nothing to reject.
            If AreBCsAllContinue(nextPoint.Key) Then
                Return True
            ElseIf AreBCsAllDefault(thisPoint.Key) AndAlso Not AreBCsAllContinue(thisPoint.Key) AndAlso AreBCsAllDefault(nextPoint.Key) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' True unless some non-default BC is applied to this key; a non-default BC assigned
        ''' elsewhere is ignored. Point BCs are checked for each listed software kind, then solid
        ''' and seismic BCs component by component. For those, the second IsDefault argument is True
        ''' for segment assignments and False for point assignments.
        ''' </summary>
        Private Shared Function AreBCsAllDefault(ByVal key As Integer) As Boolean
            For Each SF As GlobalSettings.SYMENIA_SOFTWARE In {GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW}
                For Each bc In _svDataSource.FindAllPointBCs(SF, key, False)
                    ' In 3D only sidewall assignments count for these point BCs; otherwise the
                    ' plain segment assignment list is checked.
                    If _svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        If bc.IsDefault(SF) OrElse Not bc.AppliedSidewallSegmentIDs.Contains(key) Then
                            Continue For
                        Else
                            Return False
                        End If
                    Else
                        If bc.IsDefault(SF) OrElse Not bc.AppliedSegmentIDs.Contains(key) Then
                            Continue For
                        Else
                            Return False
                        End If
                    End If
                Next
            Next
            ' Components 0 to 2 are checked in 3D and 0 to 1 otherwise. In 3D a segment BC also
            ' counts through its sidewall assignments.
            For Each bc In _svDataSource.FindAllSolidPointBCs(key, False)
                If _svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If Not bc.IsDefault(_svDataSource.SystemType, True, 0, False) OrElse Not bc.IsDefault(_svDataSource.SystemType, True, 1, False) OrElse Not bc.IsDefault(_svDataSource.SystemType, True, 2, False) Then
                        If bc.AppliedSegmentSegmentIDs.Contains(key) OrElse bc.AppliedSidewallSegmentIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                    If Not bc.IsDefault(_svDataSource.SystemType, False, 0, False) OrElse Not bc.IsDefault(_svDataSource.SystemType, False, 1, False) OrElse Not bc.IsDefault(_svDataSource.SystemType, False, 2, False) Then
                        If bc.AppliedPointPointIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                Else
                    If Not bc.IsDefault(_svDataSource.SystemType, True, 0, False) OrElse Not bc.IsDefault(_svDataSource.SystemType, True, 1, False) Then
                        If bc.AppliedSegmentSegmentIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                    If Not bc.IsDefault(_svDataSource.SystemType, False, 0, False) OrElse Not bc.IsDefault(_svDataSource.SystemType, False, 1, False) Then
                        If bc.AppliedPointPointIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                End If
            Next
            ' Seismic BCs follow the same pattern, but their IsDefault takes no fourth argument.
            For Each bc In _svDataSource.FindAllSeismicPointBCs(key, False)
                If _svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If Not bc.IsDefault(_svDataSource.SystemType, True, 0) OrElse Not bc.IsDefault(_svDataSource.SystemType, True, 1) OrElse Not bc.IsDefault(_svDataSource.SystemType, True, 2) Then
                        If bc.AppliedSegmentSegmentIDs.Contains(key) OrElse bc.AppliedSidewallSegmentIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                    If Not bc.IsDefault(_svDataSource.SystemType, False, 0) OrElse Not bc.IsDefault(_svDataSource.SystemType, False, 1) OrElse Not bc.IsDefault(_svDataSource.SystemType, False, 2) Then
                        If bc.AppliedPointPointIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                Else
                    If Not bc.IsDefault(_svDataSource.SystemType, True, 0) OrElse Not bc.IsDefault(_svDataSource.SystemType, True, 1) Then
                        If bc.AppliedSegmentSegmentIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                    If Not bc.IsDefault(_svDataSource.SystemType, False, 0) OrElse Not bc.IsDefault(_svDataSource.SystemType, False, 1) Then
                        If bc.AppliedPointPointIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                End If
            Next
            ' Reached only when nothing returned False, including when the key has no BCs.
            Return True
        End Function

        ''' <summary>
        ''' Mirrors AreBCsAllDefault with continue tests. Point BCs use Is_ContinueBC for each
        ''' software kind. Solid and seismic BCs use AreAllContinue, with True for segment
        ''' assignments and False for point assignments. A key with no BCs counts as all continue.
        ''' </summary>
        Private Shared Function AreBCsAllContinue(ByVal key As Integer) As Boolean
            For Each SF As GlobalSettings.SYMENIA_SOFTWARE In {GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW}
                For Each bc In _svDataSource.FindAllPointBCs(SF, key, False)
                    If _svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        If bc.Is_ContinueBC(SF) OrElse Not bc.AppliedSidewallSegmentIDs.Contains(key) Then
                            Continue For
                        Else
                            Return False
                        End If
                    Else
                        If bc.Is_ContinueBC(SF) OrElse Not bc.AppliedSegmentIDs.Contains(key) Then
                            Continue For
                        Else
                            Return False
                        End If
                    End If
                Next
            Next
            For Each bc In _svDataSource.FindAllSolidPointBCs(key, False)
                If _svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If Not bc.AreAllContinue(_svDataSource.SystemType, True, False) Then
                        If bc.AppliedSegmentSegmentIDs.Contains(key) OrElse bc.AppliedSidewallSegmentIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                    If Not bc.AreAllContinue(_svDataSource.SystemType, False, False) Then
                        If bc.AppliedPointPointIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                Else
                    If Not bc.AreAllContinue(_svDataSource.SystemType, True, False) Then
                        If bc.AppliedSegmentSegmentIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                    If Not bc.AreAllContinue(_svDataSource.SystemType, False, False) Then
                        If bc.AppliedPointPointIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                End If
            Next
            For Each bc In _svDataSource.FindAllSeismicPointBCs(key, False)
                If _svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If Not bc.AreAllContinue(_svDataSource.SystemType, True, False) Then
                        If bc.AppliedSegmentSegmentIDs.Contains(key) OrElse bc.AppliedSidewallSegmentIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                    If Not bc.AreAllContinue(_svDataSource.SystemType, False, False) Then
                        If bc.AppliedPointPointIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                Else
                    If Not bc.AreAllContinue(_svDataSource.SystemType, True, False) Then
                        If bc.AppliedSegmentSegmentIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                    If Not bc.AreAllContinue(_svDataSource.SystemType, False, False) Then
                        If bc.AppliedPointPointIDs.Contains(key) Then
                            Return False
                        End If
                    End If
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Wraps the indices in a POINT_INDEX. Every caller passes direction 1, so the edge runs
        ''' from vIndexStart to vIndexStart+1 of the polygon being edited.
        ''' </summary>
        Private Shared Function FindAllTouchingPointsForThisSegment(ByVal rIndex As Integer, ByVal pIndex As Integer, ByVal vIndexStart As Integer, ByVal nextIndexOffset As Integer, ByVal threshold As Double, ByRef result As List(Of POINT_INDEX)) As Boolean
            Dim thePoint As New POINT_INDEX
            thePoint.rIndex = rIndex
            thePoint.pIndex = pIndex
            thePoint.vIndexStart = vIndexStart
            thePoint.nextIndexOffset = nextIndexOffset
            Return FindAllTouchingPointsForThisSegment(thePoint, threshold, result)
        End Function

        ''' <summary>
        ''' Fills result with each edge of another polygon that matches this edge, within tolerance,
        ''' in either direction. It returns False with result cleared when another polygon has a
        ''' vertex on or within threshold of this edge's start without running along this edge or
        ''' the edge before it. True with an empty list means no other polygon shares the edge.
        ''' </summary>
        Private Shared Function FindAllTouchingPointsForThisSegment(ByVal thePoint As POINT_INDEX, ByVal threshold As Double, ByRef result As List(Of POINT_INDEX)) As Boolean
            result.Clear()
            'go thru all the other regions and all the other polygon within the same region
            'If the neighboring point can be both on this segment (rIindex, pIndex,vIndex)=(rIndex, pIndex, vIndexStart), (nextIndexOffset)
            'Just going through them once will not work, since the first merged point's position may not fall onto the same line/simple-polygon with the rest of the points which should be merged
            For rIndex = 0 To _svDataSource.RegionInfoList.Count - 1 Step 1
                Dim oneRegion As OneRegion = _svDataSource.RegionInfoList.Item(rIndex)
                For pIndex As Integer = 0 To oneRegion.PolygonList.Count - 1 Step 1
                    If Not (rIndex = thePoint.rIndex AndAlso pIndex = thePoint.pIndex) Then
                        Dim onePolygon As OneRegionPolygon = oneRegion.PolygonList.Item(pIndex)
                        ' Only stored edges vIndex to vIndex+1 are scanned, so the other polygon's
                        ' wrap-around edge from its last vertex to vertex 0 is never matched.
                        For vIndex As Integer = 0 To onePolygon.nVertex - 2
                            If XAboutEqual(onePolygon.pVertex(vIndex).X, GetStartPoint(thePoint).X) AndAlso YAboutEqual(onePolygon.pVertex(vIndex).Y, GetStartPoint(thePoint).Y) Then
                                '-------------------------------------------------------------------
                                'Case 1: see a segement and 
                                'Starting point matches
                                Dim isOnSameSegment As Boolean = False
                                ' A same-direction match also needs the other polygon's vertex
                                ' before vIndex, wrapping to its last vertex at index 0, to equal
                                ' our previous vertex when we have one. The two chains must then
                                ' agree over two edges.
                                If XAboutEqual(onePolygon.pVertex(vIndex + 1).X, GetNextPoint(thePoint).X) AndAlso YAboutEqual(onePolygon.pVertex(vIndex + 1).Y, GetNextPoint(thePoint).Y) Then
                                    'if second point matches, check the point before
                                    'whatever is uppdated to the first point must match the previous point 
                                    If Not PrevPointExists(thePoint) OrElse (XAboutEqual(onePolygon.pVertex((vIndex - 1 + onePolygon.nVertex) Mod onePolygon.nVertex).X, GetPrevPoint(thePoint).X) AndAlso YAboutEqual(onePolygon.pVertex((vIndex - 1 + onePolygon.nVertex) Mod onePolygon.nVertex).Y, GetPrevPoint(thePoint).Y)) Then
                                        Dim pointIndex As POINT_INDEX
                                        pointIndex.rIndex = rIndex
                                        pointIndex.pIndex = pIndex
                                        pointIndex.vIndexStart = vIndex
                                        pointIndex.nextIndexOffset = 1
                                        result.Add(pointIndex)
                                        '------------------------
                                        isOnSameSegment = True
                                    End If

                                End If

                                'if this point is near the point to update, but not exactly on the same segment
                                'Then this "other" point will be deleted completely and the thePoint in the polygon may need to be updated
                                '------------------------
                                'Case 2: this point may be a point beyond the end point of this segment, but we are not sure: this point need to be considered
                                'Second point also matches which is the other end of the same segment, but the point before does not match
                                If Not isOnSameSegment Then
                                    ' The other polygon leaves our start toward our previous
                                    ' vertex, so it shares the edge before this one in reverse.
                                    ' That touch does not block the edit and records nothing.
                                    If PrevPointExists(thePoint) AndAlso XAboutEqual(onePolygon.pVertex(vIndex + 1).X, GetPrevPoint(thePoint).X) AndAlso YAboutEqual(onePolygon.pVertex(vIndex + 1).Y, GetPrevPoint(thePoint).Y) Then
                                        Dim dummyDEbuggingLine As Integer = vIndex
                                    Else
                                        result.Clear()
                                        Return False
                                    End If
                                End If

                                'Consider with direction rIndex, pIndex, vIndex = vIndexStart, nextIndexOfset = 1
                            ElseIf onePolygon.pVertex(vIndex).DistanceTo(GetStartPoint(thePoint)) < threshold Then
                                '------------------------
                                'Case 3: One end of the segment is too close to the point, but not exactly at the same position of this point
                                result.Clear()
                                Return False
                            End If

                            '-----------------------------------------------------------
                            'negative direction Case 4: pointing at this other polygon using vertex(vIndex)
                            If XAboutEqual(onePolygon.pVertex(vIndex + 1).X, GetStartPoint(thePoint).X) AndAlso YAboutEqual(onePolygon.pVertex(vIndex + 1).Y, GetStartPoint(thePoint).Y) Then
                                ' The other polygon's vertex vIndex+1 is our start and its vertex
                                ' vIndex is our next, so the edge is shared in reverse. Its vertex
                                ' vIndex+2 (mod count) must match our previous one. The copy is
                                ' recorded from vIndex+1 with direction -1.
                                If XAboutEqual(onePolygon.pVertex(vIndex).X, GetNextPoint(thePoint).X) AndAlso YAboutEqual(onePolygon.pVertex(vIndex).Y, GetNextPoint(thePoint).Y) Then
                                    'if second point matches, check the point before
                                    'whatever is uppdated to the first point must match the previous point 
                                    If Not PrevPointExists(thePoint) OrElse (XAboutEqual(onePolygon.pVertex((vIndex + 2) Mod onePolygon.nVertex).X, GetPrevPoint(thePoint).X) AndAlso YAboutEqual(onePolygon.pVertex((vIndex + 2) Mod onePolygon.nVertex).Y, GetPrevPoint(thePoint).Y)) Then
                                        Dim pointIndex As POINT_INDEX
                                        pointIndex.rIndex = rIndex
                                        pointIndex.pIndex = pIndex
                                        pointIndex.vIndexStart = vIndex + 1
                                        pointIndex.nextIndexOffset = -1
                                        result.Add(pointIndex)
                                        '------------------------
                                        Continue For
                                    End If
                                End If
                                'exactly here vIndexStart vertices are on the same segment [thePoint.rIndex, thePoint.pIndex, thePoint.vIndexStart or vIndexStart]
                                If PrevPointExists(thePoint) AndAlso XAboutEqual(onePolygon.pVertex(vIndex).X, GetPrevPoint(thePoint).X) AndAlso YAboutEqual(onePolygon.pVertex(vIndex).Y, GetPrevPoint(thePoint).Y) Then
                                    ' The other polygon runs from our previous vertex into our
                                    ' start, sharing the edge before this one in the same
                                    ' direction; that is allowed and records nothing.
                                    Dim dummyDEbuggingLine As Integer = vIndex
                                    Continue For
                                Else
                                    result.Clear()
                                    Return False
                                End If
                            ElseIf onePolygon.pVertex(vIndex + 1).DistanceTo(GetStartPoint(thePoint)) < threshold Then
                                'its points are hidden by this thePoint
                                result.Clear()
                                Return False
                            End If

                        Next vIndex
                    End If
                Next pIndex
            Next rIndex
            ' Every vertex of every other polygon passed, so result holds all sharing edges,
            ' possibly none.
            Return True
        End Function

        ''' <summary>
        ''' False at the first stored vertex and at the last or beyond, so an edge starting at
        ''' either end has no previous point to align. It ignores nextIndexOffset; every POINT_INDEX
        ''' passed here is the searched edge, built with direction 1.
        ''' </summary>
        Private Shared Function PrevPointExists(ByVal thepoint As POINT_INDEX) As Boolean
            If thepoint.vIndexStart = 0 Then
                Return False
            ElseIf thepoint.vIndexStart >= _svDataSource.RegionInfoList.Item(thepoint.rIndex).PolygonList.Item(thepoint.pIndex).nVertex - 1 Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' The copy to delete is at vIndexStart+nextIndexOffset and is refused when it is the other
        ''' polygon's first or last stored vertex. Otherwise it may go only if the next vertex in
        ''' the same direction matches valueToMatch. Example: a reversed copy starting at 7 would
        ''' delete 6 and needs vertex 5 to match.
        ''' </summary>
        Private Shared Function NextPointCanBeDeleted(ByVal thepoint As POINT_INDEX, ByVal valueToMatch As OneRegionPoint) As Boolean
            If thepoint.vIndexStart + thepoint.nextIndexOffset = 0 Then
                Return False
            ElseIf thepoint.vIndexStart + thepoint.nextIndexOffset >= _svDataSource.RegionInfoList.Item(thepoint.rIndex).PolygonList.Item(thepoint.pIndex).nVertex - 1 Then
                Return False
            Else
                Dim onepoint As OneRegionPoint = _svDataSource.RegionInfoList.Item(thepoint.rIndex).PolygonList.Item(thepoint.pIndex).pVertex(thepoint.vIndexStart + thepoint.nextIndexOffset + thepoint.nextIndexOffset)
                If XAboutEqual(onepoint.X, valueToMatch.X) AndAlso YAboutEqual(onepoint.Y, valueToMatch.Y) Then
                    onepoint = Nothing
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Steps against the edge direction. Any exception from the lookup, such as an index past
        ''' either end, yields Nothing.
        ''' </summary>
        Private Shared Function GetPrevPoint(ByVal thepoint As POINT_INDEX) As OneRegionPoint
            Try
                Return _svDataSource.RegionInfoList.Item(thepoint.rIndex).PolygonList.Item(thepoint.pIndex).pVertex(thepoint.vIndexStart - thepoint.nextIndexOffset)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Unlike the neighbouring getters it has no Try block, so an out-of-range index propagates
        ''' to the caller.
        ''' </summary>
        Private Shared Function GetStartPoint(ByVal thepoint As POINT_INDEX) As OneRegionPoint
            Return _svDataSource.RegionInfoList.Item(thepoint.rIndex).PolygonList.Item(thepoint.pIndex).pVertex(thepoint.vIndexStart)
        End Function

        ''' <summary>
        ''' One step along the edge direction; a failed lookup yields Nothing.
        ''' </summary>
        Private Shared Function GetNextPoint(ByVal thepoint As POINT_INDEX) As OneRegionPoint
            Try
                Return _svDataSource.RegionInfoList.Item(thepoint.rIndex).PolygonList.Item(thepoint.pIndex).pVertex(thepoint.vIndexStart + thepoint.nextIndexOffset)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Two steps along the edge direction, the vertex that follows the copy to be deleted; a
        ''' failed lookup yields Nothing.
        ''' </summary>
        Private Shared Function GetNextNextPoint(ByVal thepoint As POINT_INDEX) As OneRegionPoint
            Try
                Return _svDataSource.RegionInfoList.Item(thepoint.rIndex).PolygonList.Item(thepoint.pIndex).pVertex(thepoint.vIndexStart + thepoint.nextIndexOffset + thepoint.nextIndexOffset)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Strict less-than: a difference equal to the tolerance counts as different.
        ''' </summary>
        Private Shared Function XAboutEqual(ByVal a As Double, ByVal b As Double) As Boolean
            Return Math.Abs(a - b) < _xTolerance
        End Function

        ''' <summary>
        ''' Same rule on Y with its own tolerance, so the two axes can judge closeness differently.
        ''' </summary>
        Private Shared Function YAboutEqual(ByVal a As Double, ByVal b As Double) As Boolean
            Return Math.Abs(a - b) < _yTolerance
        End Function

#End Region

    End Class
End Namespace
