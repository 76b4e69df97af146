' Shared helpers for slope loads that find the region polygon edge nearest a point, scale a line
' or distributed load against the largest staged load magnitude, and keep a single load selected
' across the load lists. RegionPointNearestPoint and GetSlopeLineLoadIntersectedPoint both walk
' every vertex pair of every polygon, closing each polygon through a Mod wrap, and keep the edge
' with the smallest distance from PointLineSegmentIntersection. RegionSegmentNearestPoint
' delegates to GetSlopeLineLoadIntersectedPoint and stores the winning region index in the shared
' _regionIndex, so RegionIndex reflects the most recent call. The selection setters clear the flag
' on every other item; the 3D setters replace each list element with an XML deep clone instead of
' editing it in place.
Imports SYMENIA.CalroTec.Geometry

Namespace SVSFEModels.EvneRa.Common
Public Class External_Load
    ''' <summary>
    ''' Written only by RegionSegmentNearestPoint through a ByRef argument; if that call finds no
    ''' usable edge, the value from the previous call is kept.
    ''' </summary>
    Private Shared _regionIndex As Integer

    Public Shared ReadOnly Property RegionIndex() As Integer
        Get
            Return _regionIndex
        End Get
    End Property

    ''' <summary>
    ''' Returns the nearest point on any region edge, with its distance. With no regions or no
    ''' vertices, the distance stays Double.MaxValue and the point is the freshly constructed
    ''' Vector2d.
    ''' </summary>
    Public Shared Function RegionPointNearestPoint(ByVal regions As ArrayList, ByVal point As Vector2d) As Tuple(Of Vector2d, Double)
        Dim resultPoint As New Vector2d
        Dim closestDist As Double = Double.MaxValue

        For Each oneRegion As OneRegion In regions
            For Each oneRegionPolygon As OneRegionPolygon In oneRegion.PolygonList
                For i As Integer = 0 To oneRegionPolygon.nVertex - 1
                    Dim p1 As OneRegionPoint = oneRegionPolygon.pVertex(i)
                    ' Mod wraps the last vertex back to the first so the closing edge is tested
                    ' too; with nVertex = 4 and i = 3 the edge runs from vertex 3 to vertex 0.
                    Dim p2 As OneRegionPoint = oneRegionPolygon.pVertex((i + 1) Mod oneRegionPolygon.nVertex)

                    Dim X As Double
                    Dim Y As Double
                    Dim dist As Double

                    ' X, Y and dist are read back as the nearest point on the edge p1-p2 and its
                    ' distance from the query point.
                    SYMENIA.SYMENIAUtilities.Geometry.PointLineSegmentIntersection(point.X, point.Y, p1.X, p1.Y, p2.X, p2.Y, X, Y, dist)
                    ' Strict less-than keeps the first edge found when distances tie.
                    If dist < closestDist Then
                        resultPoint.X = X
                        resultPoint.Y = Y
                        closestDist = dist
                    End If
                Next
            Next
        Next

        Return New Tuple(Of Vector2d, Double)(resultPoint, closestDist)
    End Function

    ''' <summary>
    ''' Find a line segment whose end point is nearest to the points face value
    ''' </summary>
    ''' <param name="regions">Regions points list to find neares segment</param>
    ''' <param name="point">Point to find nearest segment</param>
    ''' <returns>Line segment and distance points</returns>
    Public Shared Function RegionSegmentNearestPoint(ByVal regions As ArrayList, ByVal point As Vector2d) As Tuple(Of LineSegmentd, Double)
        ' Start and end points are created up front so the search below has objects whose X and Y
        ' it can fill.
        Dim lineSegment As New LineSegmentd With {.StartPoint = New Vector3d, .EndPoint = New Vector3d}
        Dim closestDist As Double = Double.MaxValue
        Dim nearX As Double = Double.NaN
        Dim nearY As Double = Double.NaN
        ' Unit scales make the scaled angle equal the plain one, and the edge index argument is a
        ' literal whose result is discarded. nearX and nearY start as NaN to mark "nothing found".
        GetSlopeLineLoadIntersectedPoint(regions, 1.0, 1.0, point.X, point.Y, nearX, nearY, lineSegment.StartPoint.X,
                                         lineSegment.StartPoint.Y, lineSegment.EndPoint.X, lineSegment.EndPoint.Y, 0, _regionIndex)
        ' If every edge was degenerate or there were no regions, nearX is still NaN and the
        ' distance returned is Double.MaxValue. Otherwise the distance is recomputed from the
        ' returned point.
        If Not Double.IsNaN(nearX) Then
            closestDist = Math.Sqrt((point.X - nearX) ^ 2 + (point.Y - nearY) ^ 2)
        End If
        Return New Tuple(Of LineSegmentd, Double)(lineSegment, closestDist)
    End Function

    ''' <summary>
    ''' Finds the nearest non-degenerate edge to (x0, y0) and reports the nearest point, the edge
    ''' endpoints ordered by the polygon's winding, the region, polygon and vertex indices, and the
    ''' edge's plain and axis-scaled angles. Outputs are written only when a closer edge is found,
    ''' so callers should seed them. Returns True once any vertex is visited; it returns False only
    ''' if no polygon has a vertex.
    ''' </summary>
    Public Shared Function GetSlopeLineLoadIntersectedPoint(ByVal regions As ArrayList, scaleX As Double, scaleY As Double,
                                                            ByVal x0 As Double, ByVal y0 As Double, ByRef x As Double, ByRef y As Double,
                                                            ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double,
                                                            ByRef boundaryEdgeIndex As Integer, Optional ByRef regionIndex As Integer = -1,
                                                            Optional ByRef polygonIndex As Integer = -1, Optional ByRef pointIndex As Integer = -1,
                                                            Optional ByRef lineAngle As Double = -1, Optional ByRef scaledLineAngle As Double = -1) As Boolean
        Dim r As Integer, p As Integer, i As Integer
        Dim tmpX As Double, tmpY As Double, dist As Double
        Dim minDist As Double = Double.MaxValue
        Dim px As Double, py As Double, px2 As Double, py2 As Double
        Dim oneRegion As OneRegion
        Dim oneRegionPolygon As OneRegionPolygon
        'for each region
        'regions in Each region, Is possible that Not contiguous, for example a region over a region.
        For r = regions.Count - 1 To 0 Step -1
            oneRegion = regions(r)

            'for each polygon
            For p = oneRegion.PolygonList.Count - 1 To 0 Step -1
                oneRegionPolygon = oneRegion.PolygonList(p)

                'for each point
                For i = 0 To oneRegionPolygon.nVertex - 1
                    Dim p1 As OneRegionPoint = oneRegionPolygon.pVertex(i)
                    px = p1.X
                    py = p1.Y
                    Dim p2 As OneRegionPoint = oneRegionPolygon.pVertex((i + 1) Mod oneRegionPolygon.nVertex)
                    px2 = p2.X
                    py2 = p2.Y

                    'reset selected properties
                    p2.Selected = False

                    ' Zero-length edges are skipped, so a polygon made only of repeated points
                    ' never yields a result.
                    If px <> px2 OrElse py <> py2 Then
                        'get nearest point and distance
                        SYMENIA.SYMENIAUtilities.Geometry.PointLineSegmentIntersection(x0, y0, px, py, px2, py2, tmpX, tmpY, dist)
                        If dist < minDist Then
                            x = tmpX
                            y = tmpY
                            minDist = dist
                            regionIndex = r
                            polygonIndex = p
                            pointIndex = i
                            ' Zero means the winding has not been computed yet. It is computed
                            ' lazily, only for a polygon that produces a new minimum, and then
                            ' cached on the polygon.
                            If oneRegionPolygon.pointsDirection = 0 Then
                                oneRegionPolygon.pointsDirection = SYMENIA.SYMENIAUtilities.Geometry.TestPolygonCCWorCW(oneRegionPolygon.nVertex, oneRegionPolygon.pVertex)
                            End If
                            ' For a clockwise polygon the endpoints keep vertex order; otherwise
                            ' they are swapped, so (x1, y1) to (x2, y2) always runs in the
                            ' clockwise sense.
                            If oneRegionPolygon.pointsDirection = SYMENIA.SYMENIAUtilities.Geometry.POINTS_DIRECTION.CW Then
                                x1 = px
                                y1 = py
                                x2 = px2
                                y2 = py2
                            Else
                                x1 = px2
                                y1 = py2
                                x2 = px
                                y2 = py
                            End If
                            lineAngle = S2D.Geometry.LineSegment_Angle(x1, y1, x2, y2)
                            ' The edge vector is stretched per axis before taking the angle: with
                            ' (x1, y1) = (0, 0), (x2, y2) = (2, 1), scaleX = 1 and scaleY = 2, the
                            ' angle is taken from (0, 0) to (2, 2).
                            scaledLineAngle = S2D.Geometry.LineSegment_Angle(x1, y1, x1 + (x2 - x1) * scaleX, y1 + (y2 - y1) * scaleY)
                        End If
                    End If
                    ' Set on every visited vertex, even when the edge was degenerate or not
                    ' nearer.
                    GetSlopeLineLoadIntersectedPoint = True
                Next
            Next
        Next
    End Function

    'Finds the ratio of the length of the first segment of the line load to the size of the first segment of the equivalent slope segment on the crest of the slope
    Public Shared Function GetSlopeLineLoadLenRatio(pondedLoads As List(Of Slope_DEF.DistributedLoad), distLoads As List(Of Slope_DEF.DistributedLoad),
                                            lineLoads As List(Of Slope_DEF.LineLoad), CurrentLineLoad As Slope_DEF.LineLoad,
                                            pe As SYMENIA.CalroTec.Geometry.SIMPLE_2D_POINT_D, currentStageIndex As Integer, numStages As Integer) As Double
        ' Returns the current line load's magnitude as a fraction of the largest magnitude among
        ' all ponded, distributed and line loads. Each of those loads is scaled by its largest
        ' stage factor; 0.01 is returned when no positive ratio can be formed.
        Dim maxMagnitude As Double = Double.MinValue
        Dim lineLoadMagnitude As Double
        Dim bsf As Double = 1.0
        ' The current load uses only its current-stage factor, and only when it is staged and has
        ' an entry for that stage; otherwise the factor is 1.
        If CurrentLineLoad.StageFactors IsNot Nothing AndAlso CurrentLineLoad.StageFactors.Count > currentStageIndex AndAlso CurrentLineLoad.blnStageIt Then
            bsf = CurrentLineLoad.StageFactors(currentStageIndex)
        End If
        lineLoadMagnitude = Math.Abs(CurrentLineLoad.Magnitude * bsf)

        If pondedLoads IsNot Nothing Then
            For i As Integer = 0 To pondedLoads.Count - 1
                Dim mfActual As Double = 1.0
                Dim mfPonded As Double = 0.0

                ' A staged load contributes its maximum factor over all stages, starting from 0,
                ' so factors 0.5, 1.2 and 0.8 give 1.2, and all-negative factors give 0. An
                ' unstaged load uses 1.
                If (pondedLoads(i).StageFactors IsNot Nothing AndAlso pondedLoads(i).StageFactors.Count > currentStageIndex) AndAlso pondedLoads(i).blnStageIt Then
                    For j = 0 To numStages - 1
                        If ((pondedLoads(i).StageFactors IsNot Nothing) AndAlso pondedLoads(i).blnStageIt) Then
                            mfPonded = Math.Max(mfPonded, pondedLoads(i).StageFactors(j))
                        End If
                    Next
                Else
                    mfPonded = mfActual
                End If

                ' Both end magnitudes are compared without taking absolute values. maxMagnitude
                ' starts at Double.MinValue, so with no loads at all it stays negative and the
                ' 0.01 fallback applies.
                maxMagnitude = Math.Max(pondedLoads(i).MagnitudeOfSP * mfPonded, maxMagnitude)
                maxMagnitude = Math.Max(pondedLoads(i).MagnitudeOfEP * mfPonded, maxMagnitude)
            Next
        End If

        If distLoads IsNot Nothing Then
            For i As Integer = 0 To distLoads.Count - 1
                Dim mfActual As Double = 1.0
                Dim mfDist As Double = 0.0

                If (distLoads(i).StageFactors IsNot Nothing AndAlso distLoads(i).StageFactors.Count > currentStageIndex) AndAlso distLoads(i).blnStageIt Then
                    For j = 0 To numStages - 1
                        mfDist = Math.Max(mfDist, distLoads(i).StageFactors(j))
                    Next
                Else
                    mfDist = mfActual
                End If

                maxMagnitude = Math.Max(distLoads(i).MagnitudeOfSP * mfDist, maxMagnitude)
                maxMagnitude = Math.Max(distLoads(i).MagnitudeOfEP * mfDist, maxMagnitude)
            Next
        End If

        If lineLoads IsNot Nothing Then
            For i As Integer = 0 To lineLoads.Count - 1
                Dim mfActual As Double = 1.0
                Dim mfLine As Double = 0.0

                If (lineLoads(i).StageFactors IsNot Nothing AndAlso lineLoads(i).StageFactors.Count > currentStageIndex) AndAlso lineLoads(i).blnStageIt Then
                    For j = 0 To numStages - 1
                        mfLine = Math.Max(mfLine, lineLoads(i).StageFactors(j))
                    Next
                Else
                    mfLine = mfActual
                End If

                maxMagnitude = Math.Max(lineLoads(i).Magnitude * mfLine, maxMagnitude)
            Next
        End If

        Dim distRatio As Double
        ' Example: current magnitude 10 with factor 1 against a maximum of 40 gives 0.25.
        If lineLoadMagnitude > 0 AndAlso maxMagnitude > 0 Then
            distRatio = lineLoadMagnitude / maxMagnitude
        Else
            distRatio = 0.01
        End If
        Return distRatio
    End Function

    ''' <summary>
    ''' Returns the index of the first selected line load, or the last index when none is selected,
    ''' or -1 for a null or empty list.
    ''' </summary>
    Public Shared Function GetSelectedLineLoad(LineLoadList As List(Of Slope_DEF.LineLoad)) As Integer
        If LineLoadList Is Nothing Then
            Return -1
        End If
        For i As Integer = 0 To LineLoadList.Count - 1
            If LineLoadList(i).Selected = True Then
                Return i
            End If
        Next
        If LineLoadList.Count > 0 Then
            Return LineLoadList.Count - 1
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Same ratio as the line-load version, but for a distributed load, using its start-point or
    ''' end-point magnitude as chosen by startPoint.
    ''' </summary>
    Public Shared Function GetSlopeDistributedLoadLenRatio(pondedLoads As List(Of Slope_DEF.DistributedLoad), distLoads As List(Of Slope_DEF.DistributedLoad),
                                                lineLoads As List(Of Slope_DEF.LineLoad), CurrentDistributedLoad As Slope_DEF.DistributedLoad,
                                                pe As SYMENIA.CalroTec.Geometry.SIMPLE_2D_POINT_D, startPoint As Boolean, currentStageIndex As Integer, numStages As Integer) As Double
        Dim maxMagnitude As Double = Double.MinValue
        Dim magnitudeSP As Double = 0.0
        Dim magnitudeEP As Double = 0.0

        ' A null current load leaves both magnitudes at 0, so the result falls to 0.01.
        If CurrentDistributedLoad IsNot Nothing Then
            Dim bsf As Double = 1.0
            If CurrentDistributedLoad.StageFactors IsNot Nothing AndAlso CurrentDistributedLoad.StageFactors.Count > currentStageIndex AndAlso CurrentDistributedLoad.blnStageIt Then
                bsf = CurrentDistributedLoad.StageFactors(currentStageIndex)
            End If
            magnitudeSP = Math.Abs(CurrentDistributedLoad.MagnitudeOfSP * bsf)
            magnitudeEP = Math.Abs(CurrentDistributedLoad.MagnitudeOfEP * bsf)
        End If

        If pondedLoads IsNot Nothing Then
            For i As Integer = 0 To pondedLoads.Count - 1
                Dim mfActual As Double = 1.0
                Dim mfPonded As Double = 0.0
                ' Here the ponded factor has no count or current-stage check. When StageFactors is
                ' missing or staging is off, the factor stays 0 unless numStages is 0, where it
                ' becomes 1. An unstaged ponded load with three stages therefore contributes 0.
                For j = 0 To numStages - 1
                    If ((pondedLoads(i).StageFactors IsNot Nothing) AndAlso pondedLoads(i).blnStageIt) Then
                        mfPonded = Math.Max(mfPonded, pondedLoads(i).StageFactors(j))
                    End If
                Next
                If (numStages = 0) Then
                    mfPonded = mfActual
                End If

                maxMagnitude = Math.Max(pondedLoads(i).MagnitudeOfSP * mfPonded, maxMagnitude)
                maxMagnitude = Math.Max(pondedLoads(i).MagnitudeOfEP * mfPonded, maxMagnitude)
            Next
        End If

        If distLoads IsNot Nothing Then
            ' mfDist lives outside the loop and is reset for each load.
            Dim mfDist As Double = 0.0
            Dim mfActual As Double = 1.0

            For i As Integer = 0 To distLoads.Count - 1
                mfDist = 0.0
                If (distLoads(i).StageFactors IsNot Nothing AndAlso distLoads(i).StageFactors.Count > currentStageIndex) AndAlso distLoads(i).blnStageIt Then
                    For j = 0 To numStages - 1
                        mfDist = Math.Max(mfDist, distLoads(i).StageFactors(j))
                    Next
                Else
                    mfDist = mfActual
                End If

                maxMagnitude = Math.Max(distLoads(i).MagnitudeOfSP * mfDist, maxMagnitude)
                maxMagnitude = Math.Max(distLoads(i).MagnitudeOfEP * mfDist, maxMagnitude)
            Next
        End If

        If lineLoads IsNot Nothing Then
            Dim mfLine As Double = 0.0
            Dim mfActual As Double = 1.0

            For i As Integer = 0 To lineLoads.Count - 1
                mfLine = 0.0
                If (lineLoads(i).StageFactors IsNot Nothing AndAlso lineLoads(i).StageFactors.Count > currentStageIndex) AndAlso lineLoads(i).blnStageIt Then
                    For j = 0 To numStages - 1
                        If (lineLoads(i).StageFactors IsNot Nothing) Then
                            mfLine = Math.Max(mfLine, lineLoads(i).StageFactors(j))
                        End If
                    Next
                Else
                    mfLine = mfActual
                End If

                maxMagnitude = Math.Max(lineLoads(i).Magnitude * mfLine, maxMagnitude)
            Next
        End If

        Dim distRatio As Double

        ' With startPoint set, only the start magnitude is used: 5 against a maximum of 20 gives
        ' 0.25. A zero start magnitude gives 0.01 without falling back to the end magnitude.
        If startPoint AndAlso magnitudeSP > 0 AndAlso maxMagnitude > 0 Then
            distRatio = magnitudeSP / maxMagnitude
        ElseIf startPoint Then
            distRatio = 0.01
        ElseIf magnitudeEP > 0 AndAlso maxMagnitude > 0 Then
            distRatio = magnitudeEP / maxMagnitude
        Else
            distRatio = 0.01
        End If
        Return distRatio
    End Function

    ''' <summary>
    ''' Same rule as GetSelectedLineLoad: first selected item, else last index, else -1.
    ''' </summary>
    Public Shared Function GetSelectedDistributedLoad(DistributedLoadList As List(Of Slope_DEF.DistributedLoad)) As Integer
        If DistributedLoadList Is Nothing Then
            Return -1
        End If
        For i As Integer = 0 To DistributedLoadList.Count - 1
            If DistributedLoadList(i).Selected = True Then
                Return i
            End If
        Next
        If DistributedLoadList.Count > 0 Then
            Return DistributedLoadList.Count - 1
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' blnPonded decides which list selectedIndex refers to; the other distributed list and all
    ''' line loads are cleared. An index outside the list, such as -1, leaves nothing selected. All
    ''' three lists must be non-null.
    ''' </summary>
    Public Shared Sub SetSelectedDistributedLoad_2D(DistributedLoadList As List(Of Slope_DEF.DistributedLoad), LineLoadList As List(Of Slope_DEF.LineLoad),
                                                    PondedLoadList As List(Of Slope_DEF.DistributedLoad), selectedIndex As Integer, blnPonded As Boolean)
        '-ponded
        If blnPonded Then
            For i As Integer = 0 To PondedLoadList.Count - 1
                ' The second equals sign is a comparison, so only the item at selectedIndex
                ' becomes True.
                PondedLoadList(i).Selected = i = selectedIndex
            Next

            For i As Integer = 0 To DistributedLoadList.Count - 1
                DistributedLoadList(i).Selected = False
            Next
        Else
            '-line & area or line & ponded
            For i As Integer = 0 To DistributedLoadList.Count - 1
                DistributedLoadList(i).Selected = i = selectedIndex
            Next
            For i As Integer = 0 To PondedLoadList.Count - 1
                PondedLoadList(i).Selected = False
            Next
        End If
        '-reset line load selected property
        For i As Integer = 0 To LineLoadList.Count - 1
            LineLoadList(i).Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Selects one line load by index and clears every item of the given distributed list; ponded
    ''' loads passed elsewhere are not touched here.
    ''' </summary>
    Public Shared Sub SetSelectedLineLoad(LineLoadList As List(Of Slope_DEF.LineLoad), DistLoadList As List(Of Slope_DEF.DistributedLoad), selectedIndex As Integer)
        For i As Integer = 0 To LineLoadList.Count - 1
            LineLoadList(i).Selected = i = selectedIndex
        Next
        '-reset distribute load selected property
        For i As Integer = 0 To DistLoadList.Count - 1
            DistLoadList(i).Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Each element is replaced by an XML deep clone with the flag set, so the list ends up holding
    ''' new objects. References to the old elements kept elsewhere will not see the new Selected
    ''' value.
    ''' </summary>
    Public Shared Sub SetSelectedPointLoad(PointLoadList As List(Of Slope_DEF.Point_Load_3D), DistLoadList As List(Of Slope_DEF.Distributed_Load_3D), selectedIndex As Integer)
        For i As Integer = 0 To PointLoadList.Count - 1
            Dim tmpPoint As New Slope_DEF.Point_Load_3D
            tmpPoint = SYMENIA.CalroTec.Extensions.CloneExtensions.DeepCloneXml(Of Slope_DEF.Point_Load_3D)(PointLoadList(i))
            tmpPoint.Selected = (i = selectedIndex)
            PointLoadList(i) = tmpPoint
        Next

        For i As Integer = 0 To DistLoadList.Count - 1
            Dim tmpDist As New Slope_DEF.Distributed_Load_3D
            tmpDist = SYMENIA.CalroTec.Extensions.CloneExtensions.DeepCloneXml(Of Slope_DEF.Distributed_Load_3D)(DistLoadList(i))
            tmpDist.Selected = False
            DistLoadList(i) = tmpDist
        Next
    End Sub

    ''' <summary>
    ''' Mirrors SetSelectedPointLoad with the roles swapped: distributed loads get the selection and
    ''' point loads are cleared, each element again replaced by a deep clone.
    ''' </summary>
    Public Shared Sub SetSelectedDistributedLoad_3D(DistLoadList As List(Of Slope_DEF.Distributed_Load_3D), PointLoadList As List(Of Slope_DEF.Point_Load_3D), selectedIndex As Integer)
        For i As Integer = 0 To DistLoadList.Count - 1
            Dim tmp As New Slope_DEF.Distributed_Load_3D
            tmp = SYMENIA.CalroTec.Extensions.CloneExtensions.DeepCloneXml(Of Slope_DEF.Distributed_Load_3D)(DistLoadList(i))
            tmp.Selected = (i = selectedIndex)
            DistLoadList(i) = tmp

        Next
        For i As Integer = 0 To PointLoadList.Count - 1
            Dim tmp As New Slope_DEF.Point_Load_3D
            tmp = SYMENIA.CalroTec.Extensions.CloneExtensions.DeepCloneXml(Of Slope_DEF.Point_Load_3D)(PointLoadList(i))
            tmp.Selected = False
            PointLoadList(i) = tmp
        Next
    End Sub
End Class
End Namespace
