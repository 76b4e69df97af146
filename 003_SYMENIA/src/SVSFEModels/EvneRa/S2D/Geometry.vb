' Provides the 2D geometric queries that the slope-stability model uses: distances, angles,
' segment crossings, and probes along a vertical line that return ground, water-table,
' fluid-layer, bedrock and slip-surface elevations at a given x. findExtremes collects the x
' positions where slices must be split. It tests the ground surface, water and piezometric lines,
' fluid regions, tension cracks and either a circular or a fully specified slip surface, then pins
' the list's ends to the crack points of the sliding mass. The Slice_* routines fill a Slice2D's
' bottom and top elevations from these probes; bottomLeftY must be set before the inclined Sarma
' top point is found, because that search starts from it. All members are Shared and the class
' keeps no fields, so results go out through ByRef arguments, the passed list or slice, and in one
' case the source's ordered ground point list.
Option Strict Off
Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant
Imports SYMENIA.SVSFEModels.EvneRa.Common.Basic_Geotechnics
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.S2D
Imports SYMENIA.SVSFEModels.EvneRa.S2D.Model
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels

Namespace SVSFEModels.EvneRa.S2D
''' <summary>
''' Ground-surface edges are referred to throughout by GroundSurfaceEdgeList, whose entries are
''' 1-based indices into EdgeList, hence the "- 1" at every lookup.
''' </summary>
Public Class Geometry
    ''' <summary>
    ''' Both X and Y must differ by less than calculate_error, so the match region is a square box:
    ''' points offset by 0.9 of the tolerance on each axis still match even though their distance is
    ''' about 1.27 times the tolerance.
    ''' </summary>
    Public Shared Function TwoPoints_are_Consistent(ByVal pt1 As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal pt2 As SVCommon.Geometry.SIMPLE_2D_POINT_D) As Boolean
        If Math.Abs(pt1.X - pt2.X) < Common.Constant.calculate_error AndAlso Math.Abs(pt1.Y - pt2.Y) < Common.Constant.calculate_error Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Inclusive range test that does not depend on which bound is larger: x=5 lies between 8 and 2
    ''' because Min gives 2 and Max gives 8.
    ''' </summary>
    Public Shared Function OnePointIsBetween2Points(ByVal x As Double, ByVal x1 As Double, ByVal x2 As Double) As Boolean
        OnePointIsBetween2Points = False
        If x >= Math.Min(x1, x2) AndAlso x <= Math.Max(x1, x2) Then Return True
    End Function

    ''' <summary>
    ''' Perpendicular distance from p to the infinite line through p1 and p2, using the line form
    ''' Ax+By+C=0 built from the two points; the foot of the perpendicular is not clamped to the
    ''' segment. Example p1=(0,0), p2=(4,0), p=(2,3): A=0, B=-4, C=0, so |-12|/4 = 3, and p=(10,3)
    ''' also gives 3. When p1 equals p2, A and B are both zero and the division yields NaN.
    ''' </summary>
    Public Shared Function DistanceFromPointToSegment(ByVal p As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal p1 As SVCommon.Geometry.SIMPLE_2D_POINT_D, _
    ByVal p2 As SVCommon.Geometry.SIMPLE_2D_POINT_D) As Double
        Dim A As Double = p2.Y - p1.Y
        Dim B As Double = p1.X - p2.X
        Dim C As Double = p1.X * (p1.Y - p2.Y) + p1.Y * (p2.X - p1.X)

        Return Math.Abs(A * p.X + B * p.Y + C) / Math.Sqrt(A * A + B * B)
    End Function

    ''' <summary>
    ''' Same line-distance formula with the segment given as raw coordinates; it gives the same
    ''' value as the point overload for equal inputs.
    ''' </summary>
    Public Shared Function DistanceFromPointToSegment(ByVal p As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal x1 As Double, ByVal y1 As Double, _
    ByVal x2 As Double, ByVal y2 As Double) As Double
        Dim A As Double = y2 - y1
        Dim B As Double = x1 - x2
        Dim C As Double = x1 * (y1 - y2) + y1 * (x2 - x1)

        Return Math.Abs(A * p.X + B * p.Y + C) / Math.Sqrt(A * A + B * B)
    End Function

    ''' <summary>
    ''' Looks for the first non-Lower ground edge whose half-open X range [min, max) holds both x1
    ''' and x2, so both ends lie on one edge. When x1 equals x2, only an edge that is vertical
    ''' within 0.001 and sits at x1 qualifies, and its Y span is not checked. If nothing matches,
    ''' the search is repeated at the midpoint with the x-only overload. Example: with edges over
    ''' [0,10) and [10,20), x1=3 and x2=12 fail here, and the midpoint 7.5 then selects the first
    ''' edge.
    ''' </summary>
    Public Shared Function Get_anUpperEdge_from_BoundaryEdges(ByVal x1 As Double, ByVal x2 As Double, ByVal theSource As SYMENIAFrontEndModelSource, ByRef outPutEdge As GeneralDEF.Edge) As Boolean
        Dim i As Integer
        For i = 0 To theSource.GroundSurfaceEdgeList.Count - 1
            outPutEdge = theSource.EdgeList(theSource.GroundSurfaceEdgeList(i) - 1)
            If outPutEdge.Position <> EDGE_POSITION.Lower Then
                If x1 <> x2 Then
                    If x1 >= Math.Min(outPutEdge.Point1.X, outPutEdge.Point2.X) AndAlso x1 < Math.Max(outPutEdge.Point1.X, outPutEdge.Point2.X) _
                     AndAlso x2 >= Math.Min(outPutEdge.Point1.X, outPutEdge.Point2.X) AndAlso x2 < Math.Max(outPutEdge.Point1.X, outPutEdge.Point2.X) Then
                        Return True
                    End If
                Else
                    If (Math.Abs(outPutEdge.Point1.X - outPutEdge.Point2.X) < 0.001) AndAlso (Math.Abs(x1 - outPutEdge.Point1.X) < 0.001) Then
                        Return True
                    End If
                End If
            End If
        Next i

        ' The retry uses the x-only overload with its EqualLimit margin, so the edge returned may
        ' cover the midpoint but not x1 or x2.
        Return Get_anUpperEdge_from_BoundaryEdges((x1 + x2) / 2, theSource, outPutEdge)
    End Function

    ''' <summary>
    ''' Point variant: x and y must both lie in the edge's half-open bounding box [min, max) on each
    ''' axis. An edge whose ends have exactly equal X instead needs x within 0.001 of that X and y
    ''' in [min, max). A horizontal edge has an empty Y range here, so it can only be returned by
    ''' the x-only fallback at the end, which ignores y.
    ''' </summary>
    Public Shared Function Get_anUpperEdge_from_BoundaryEdges_aPoint(ByVal x As Double, ByVal y As Double, ByVal theSource As SYMENIAFrontEndModelSource, ByRef outPutEdge As GeneralDEF.Edge) As Boolean
        For i = 0 To theSource.GroundSurfaceEdgeList.Count - 1
            outPutEdge = theSource.EdgeList(theSource.GroundSurfaceEdgeList(i) - 1)
            If outPutEdge.Position <> EDGE_POSITION.Lower Then
                If outPutEdge.Point1.X <> outPutEdge.Point2.X Then
                    If x >= Math.Min(outPutEdge.Point1.X, outPutEdge.Point2.X) AndAlso x < Math.Max(outPutEdge.Point1.X, outPutEdge.Point2.X) _
                         AndAlso y >= Math.Min(outPutEdge.Point1.Y, outPutEdge.Point2.Y) AndAlso y < Math.Max(outPutEdge.Point1.Y, outPutEdge.Point2.Y) Then
                        Return True
                    End If
                Else
                    If (Math.Abs(x - outPutEdge.Point1.X) < 0.001) AndAlso y >= Math.Min(outPutEdge.Point1.Y, outPutEdge.Point2.Y) AndAlso y < Math.Max(outPutEdge.Point1.Y, outPutEdge.Point2.Y) Then
                        Return True
                    End If
                End If
            End If
        Next i
        Return Get_anUpperEdge_from_BoundaryEdges(x, theSource, outPutEdge)
    End Function

    ''' <summary>
    ''' Returns the first non-Lower ground edge whose X range, widened by EqualLimit on both sides
    ''' and still open at the top, contains x. Example: for an edge from x=0 to 10, x=-EqualLimit/2
    ''' matches and x=10+EqualLimit does not. When no edge matches, the function ends without an
    ''' explicit Return and yields False, and outPutEdge still holds the last ground edge assigned
    ''' in the loop.
    ''' </summary>
    Public Shared Function Get_anUpperEdge_from_BoundaryEdges(ByVal x As Double, ByVal theSource As SYMENIAFrontEndModelSource, ByRef outPutEdge As GeneralDEF.Edge) As Boolean
        For i = 0 To theSource.GroundSurfaceEdgeList.Count - 1
            outPutEdge = theSource.EdgeList(theSource.GroundSurfaceEdgeList(i) - 1)
            If outPutEdge.Position <> EDGE_POSITION.Lower Then
                If x >= Math.Min(outPutEdge.Point1.X, outPutEdge.Point2.X) - EqualLimit _
                    AndAlso x < Math.Max(outPutEdge.Point1.X, outPutEdge.Point2.X) + EqualLimit Then
                    Return True
                End If
            End If
        Next i
    End Function

    ''' <summary>
    ''' Slope angle in degrees from the arctangent of dy/dx, so the result lies between -90 and 90
    ''' and does not depend on point order: (0,0)-(2,2) gives 45 and (0,0)-(2,-2) gives -45. Edges
    ''' narrower than calculate_error in X are reported as 90, which avoids dividing by a near-zero
    ''' width. On an exception a message box is shown and the function returns its default of 0.
    ''' </summary>
    Public Shared Function Edge_Angle(ByVal anEdge As GeneralDEF.Edge) As Double
        Try
            If Math.Abs(anEdge.Point1.X - anEdge.Point2.X) < Common.Constant.calculate_error Then
                Edge_Angle = 90
            Else
                Edge_Angle = Math.Atan((anEdge.Point1.Y - anEdge.Point2.Y) / (anEdge.Point1.X - anEdge.Point2.X)) * 180 / Math.PI
            End If
            Return Edge_Angle
        Catch ex As Exception
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("EdgeAngle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Full direction angle in [0, 360), measured counter-clockwise from +X, going from aPoint to
    ''' bPoint. The edge's PointsDirection chooses the order: CW or NULL runs from Point2 to Point1
    ''' and any other value from Point1 to Point2, so the same segment can give angles 180 degrees
    ''' apart.
    ''' </summary>
    Public Shared Function Edge_Angle_new(ByVal anEdge As GeneralDEF.Edge) As Double
        Try

            Dim tempAngle As Double
            Dim aPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Dim bPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D
            If anEdge.PointsDirection = SYMENIAUtilities.Geometry.POINTS_DIRECTION.CW OrElse anEdge.PointsDirection = SYMENIAUtilities.Geometry.POINTS_DIRECTION.NULL Then
                aPoint = anEdge.Point2
                bPoint = anEdge.Point1
            Else
                aPoint = anEdge.Point1
                bPoint = anEdge.Point2
            End If
            Edge_Angle_new = 0
            ' A near-zero X difference is vertical, and the sign of the Y change picks 90 (up) or
            ' 270 (down).
            If Math.Abs(aPoint.X - bPoint.X) < Common.Constant.calculate_error Then

                If aPoint.Y < bPoint.Y Then
                    Edge_Angle_new = 90
                Else
                    Edge_Angle_new = 270
                End If
            Else
                ' Reference angle in radians from the absolute slope; the quadrant tests below
                ' turn it into a full direction. Example: aPoint=(0,0), bPoint=(-1,1) gives a
                ' reference of 45 degrees, X decreases and Y increases, so the result is 180-45 =
                ' 135.
                tempAngle = Math.Atan(Math.Abs((bPoint.Y - aPoint.Y) / (bPoint.X - aPoint.X)))
                ' Reference angles below 0.001 rad are snapped to exactly 0 or 180, so nearly
                ' horizontal edges do not come out as values such as 359.97 or 180.03.
                If Math.Abs(tempAngle) < 0.001 Then
                    If aPoint.X < bPoint.X Then
                        Edge_Angle_new = 0
                    Else
                        Edge_Angle_new = 180
                    End If
                ElseIf aPoint.X < bPoint.X AndAlso aPoint.Y <= bPoint.Y Then
                    Edge_Angle_new = tempAngle * 180 / Math.PI
                ElseIf aPoint.X > bPoint.X AndAlso aPoint.Y <= bPoint.Y Then
                    Edge_Angle_new = 180 - tempAngle * 180 / Math.PI
                ElseIf aPoint.X > bPoint.X AndAlso aPoint.Y >= bPoint.Y Then
                    Edge_Angle_new = 180 + tempAngle * 180 / Math.PI
                ElseIf aPoint.X < bPoint.X AndAlso aPoint.Y >= bPoint.Y Then
                    Edge_Angle_new = 360 - tempAngle * 180 / Math.PI
                End If
            End If
            Return Edge_Angle_new
        Catch ex As Exception
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("EdgeAngle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Same quadrant logic as Edge_Angle_new for an explicit segment from (x1,y1) to (x2,y2).
    ''' Example: (0,0) to (1,-1) has a reference angle of 45 and the last branch gives 360-45 = 315;
    ''' (3,0) to (3,-2) is vertical downward and gives 270. On an exception a message box is shown
    ''' and 0 is returned.
    ''' </summary>
    Public Shared Function LineSegment_Angle(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Dim tempAngle As Double
        Dim tempLineSegment_Angle As Double
        Try
            If Math.Abs(x1 - x2) < Common.Constant.calculate_error Then
                If y1 < y2 Then
                    tempLineSegment_Angle = 90
                Else
                    tempLineSegment_Angle = 270
                End If
            Else
                tempAngle = Math.Atan(Math.Abs((y2 - y1) / (x2 - x1)))
                If Math.Abs(tempAngle) < 0.001 Then
                    If x1 < x2 Then
                        tempLineSegment_Angle = 0
                    Else
                        tempLineSegment_Angle = 180
                    End If
                ElseIf x1 < x2 AndAlso y1 <= y2 Then
                    tempLineSegment_Angle = tempAngle * 180 / Math.PI
                ElseIf x1 > x2 AndAlso y1 <= y2 Then
                    tempLineSegment_Angle = 180 - tempAngle * 180 / Math.PI
                ElseIf x1 > x2 AndAlso y1 >= y2 Then
                    tempLineSegment_Angle = 180 + tempAngle * 180 / Math.PI
                ElseIf x1 < x2 AndAlso y1 >= y2 Then
                    tempLineSegment_Angle = 360 - tempAngle * 180 / Math.PI
                End If
            End If

            Return tempLineSegment_Angle
        Catch ex As Exception
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("EdgeAngle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Fills projX with the x positions where slices must be split for aMass, then forces the first
    ''' and last entries to the mass's LeftLower and RightLower crack X. Candidates are added only
    ''' when aPoint_is_Within_SlipSurface accepts their X. With blnSarma set, the ground, water,
    ''' piezometric and fluid-layer vertices are skipped, and crossings of the slip surface with the
    ''' applied Sarma slice boundaries are added instead. dblEqualLimit decides whether an end value
    ''' is inserted as a new entry or only replaces the existing end.
    ''' </summary>
    Public Shared Sub findExtremes(ByVal theSource As SYMENIAFrontEndModelSource, ByVal aMass As SlidingMass2D, ByVal projX As List(Of Double), ByVal dblEqualLimit As Double, ByVal blnSarma As Boolean)
        Dim i As Integer
        Dim anEdge As GeneralDEF.Edge
        '1. find extremes with edges
        If Not blnSarma Then
            For Each i In theSource.GroundSurfaceEdgeList
                anEdge = theSource.EdgeList(i - 1)
                ' Both endpoints of every ground edge are tested, so a vertex shared by
                ' neighbouring edges is added twice before the redundancy pass.
                If aPoint_is_Within_SlipSurface(anEdge.Point1, aMass) Then projX.Add(anEdge.Point1.X)
                If aPoint_is_Within_SlipSurface(anEdge.Point2, aMass) Then projX.Add(anEdge.Point2.X)
            Next i
        End If

        '2. Find Extremes with WaterTable or PiezoLine lines
        If Not blnSarma Then
            GetExtremesWithWaterORPiezLine(theSource, aMass, projX)

        End If
        '3. find extremes with no strength material layers, such as fuild
        If Not blnSarma Then
            GetExtremesWithNoStrengthMaterialLayer(theSource, aMass, projX)
        End If
        '4. find extremes with curved slip sursface
        If aMass.blnCircular Then
            ' Crossings with the slip circle are gathered for both methods; Sarma additionally
            ' intersects its slice boundaries with the circle.
            getExtremesWithCircularSlipSuface(theSource, aMass, projX, blnSarma)
            If blnSarma Then
                getIntersectedPoints_WithCircularSlipSuface_SliceBoundary(theSource, aMass, projX)
            End If
        Else '4. find extremes with fully specified slip sursface
            Call GetExtremesWithFullySuface(theSource, aMass, projX, blnSarma)
            If blnSarma Then
                getIntersectedPoints_WithFullySpecfiedSlipSuface_SliceBoundary(theSource, aMass, projX)
            End If
        End If

        '5. remove redundant
        If projX.Count > 1 Then
            ' The steps below read projX(0) as the left end and the last entry as the right end.
            SlopeUtils.RemoveRedundant(projX)
        End If

        If projX.Count > 0 Then


            ' Left end: a gap larger than dblEqualLimit gets LeftLower.X inserted as a new point,
            ' and the first entry is then overwritten in every case. Example with LeftLower.X=10
            ' and dblEqualLimit=0.01: a first value of 12 causes 10 to be inserted, 10.005 is
            ' replaced by 10, and 9 is also replaced by 10.
            If projX(0) > aMass.Crack4Points.LeftLower.X Then
                If (projX(0) - aMass.Crack4Points.LeftLower.X) > dblEqualLimit Then
                    projX.Insert(0, aMass.Crack4Points.LeftLower.X)
                End If
            End If
            projX(0) = aMass.Crack4Points.LeftLower.X

            ' Right end mirrors the left: RightLower.X is appended when the gap exceeds
            ' dblEqualLimit, and the last entry is then set to RightLower.X in every case.
            If projX(projX.Count - 1) < aMass.Crack4Points.RightLower.X Then
                If (aMass.Crack4Points.RightLower.X - projX(projX.Count - 1)) > dblEqualLimit Then
                    projX.Add(aMass.Crack4Points.RightLower.X)
                End If
            End If
            projX(projX.Count - 1) = aMass.Crack4Points.RightLower.X
        Else
            ' No split position was found, so the two ends come straight from the crack points;
            ' the left one here is LeftUpper.X, not LeftLower.X.
            projX.Add(aMass.Crack4Points.LeftUpper.X)
            projX.Add(aMass.Crack4Points.RightLower.X)
        End If
    End Sub

    ''' <summary>
    ''' For each applied Sarma slice boundary, intersects the boundary segment with the slip circle
    ''' (RotationCenter, SlipRadius) and adds the crossing X when it is in range. With two
    ''' crossings, only the one with the smaller Y is used: crossings (4,2) and (5,8) add 4. If
    ''' Sarma_Settings or its SliceBoundaryList is Nothing, nothing is added.
    ''' </summary>
    Private Shared Sub getIntersectedPoints_WithCircularSlipSuface_SliceBoundary(ByVal theSource As SYMENIAFrontEndModelSource, ByVal aMass As SlidingMass2D, ByVal projX As List(Of Double))
        Dim i As Integer, count As Integer

        Dim ps As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pe As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt1 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt2 As SVCommon.Geometry.SIMPLE_2D_POINT_D

        If Not theSource.GlobalModelSettings.SlopeAnalysisSettings.Sarma_Settings Is Nothing _
            AndAlso Not theSource.GlobalModelSettings.SlopeAnalysisSettings.Sarma_Settings.SliceBoundaryList Is Nothing Then
            For i = 0 To theSource.GlobalModelSettings.SlopeAnalysisSettings.Sarma_Settings.SliceBoundaryList.Count - 1
                If theSource.GlobalModelSettings.SlopeAnalysisSettings.Sarma_Settings.SliceBoundaryList(i).blnApply Then
                    ps = theSource.GlobalModelSettings.SlopeAnalysisSettings.Sarma_Settings.SliceBoundaryList(i).P1
                    pe = theSource.GlobalModelSettings.SlopeAnalysisSettings.Sarma_Settings.SliceBoundaryList(i).P2
                    SYMENIAUtilities.Geometry.LineSegmentCircleIntersected(ps.X, ps.Y, pe.X, pe.Y, aMass.RotationCenter.X, aMass.RotationCenter.Y, _
                    aMass.SlipRadius, pt1.X, pt1.Y, pt2.X, pt2.Y, count)
                    If count = 1 Then
                        If aPoint_is_Within_SlipSurface(pt1, aMass) Then projX.Add(pt1.X)
                    ElseIf count = 2 Then
                        If pt1.Y > pt2.Y Then
                            If aPoint_is_Within_SlipSurface(pt2, aMass) Then projX.Add(pt2.X)
                        Else
                            If aPoint_is_Within_SlipSurface(pt1, aMass) Then projX.Add(pt1.X)
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Intersects every segment of the fully specified slip surface with each applied slice
    ''' boundary through isLineSegmentsPinchOut_LinePoint. That call gives the boundary segment a
    ''' small parameter margin past either end, and each crossing X is added when it is in range.
    ''' </summary>
    Private Shared Sub getIntersectedPoints_WithFullySpecfiedSlipSuface_SliceBoundary(ByVal theSource As SYMENIAFrontEndModelSource, ByVal aMass As SlidingMass2D, ByVal projX As List(Of Double))
        Dim i, j As Integer
        Dim pt_ret As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt3 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt4 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt1 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt2 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        For i = 0 To aMass.aFullySpecifiedSurface.nVertex - 2
            pt1 = aMass.aFullySpecifiedSurface.pVertex(i)
            pt2 = aMass.aFullySpecifiedSurface.pVertex(i + 1)

            If Not theSource.GlobalModelSettings.SlopeAnalysisSettings.Sarma_Settings.SliceBoundaryList Is Nothing Then
                For j = 0 To theSource.GlobalModelSettings.SlopeAnalysisSettings.Sarma_Settings.SliceBoundaryList.Count - 1
                    If theSource.GlobalModelSettings.SlopeAnalysisSettings.Sarma_Settings.SliceBoundaryList(j).blnApply Then
                        pt3 = theSource.GlobalModelSettings.SlopeAnalysisSettings.Sarma_Settings.SliceBoundaryList(j).P1
                        pt4 = theSource.GlobalModelSettings.SlopeAnalysisSettings.Sarma_Settings.SliceBoundaryList(j).P2

                        If isLineSegmentsPinchOut_LinePoint(pt3, pt4, pt1, pt2, pt_ret) Then
                            If aPoint_is_Within_SlipSurface(pt_ret, aMass) Then projX.Add(pt_ret.X)
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Circular slip surface: every inner edge, each tension-crack segment, and each segment of
    ''' every piezometric line and water table is intersected with the slip circle. Each crossing
    ''' whose X is in range is added. Unlike the slice-boundary routine, both crossings are kept
    ''' when a segment cuts the circle twice.
    ''' </summary>
    Private Shared Sub getExtremesWithCircularSlipSuface(ByVal theSource As SYMENIAFrontEndModelSource, ByVal aMass As SlidingMass2D, ByVal projX As List(Of Double), ByVal blnSarma As Boolean)
        Dim i, j, count As Integer
        Dim anEdge As GeneralDEF.Edge

        Dim ps As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pe As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt1 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt2 As SVCommon.Geometry.SIMPLE_2D_POINT_D

        For i = 0 To theSource.EdgeList.Count - 1
            anEdge = theSource.EdgeList(i)
            If anEdge.blnInner Then
                ps = anEdge.Point1
                pe = anEdge.Point2
                SYMENIAUtilities.Geometry.LineSegmentCircleIntersected(ps.X, ps.Y, pe.X, pe.Y, aMass.RotationCenter.X, aMass.RotationCenter.Y, _
                aMass.SlipRadius, pt1.X, pt1.Y, pt2.X, pt2.Y, count)
                ' count is the number of crossings reported; pt1 and pt2 are read only when it is
                ' 1 or 2, so values left over from an earlier segment are never used.
                If count = 1 Then
                    If aPoint_is_Within_SlipSurface(pt1, aMass) Then projX.Add(pt1.X)
                ElseIf count = 2 Then
                    If aPoint_is_Within_SlipSurface(pt1, aMass) Then projX.Add(pt1.X)
                    If aPoint_is_Within_SlipSurface(pt2, aMass) Then projX.Add(pt2.X)
                End If
            End If
        Next i

        '2. find extremes with tension cracks
        If theSource.slpSlope2D.TensionCracks IsNot Nothing Then
            If theSource.slpSlope2D.TensionCracks.nVertex > 1 Then

                For i = 0 To theSource.slpSlope2D.TensionCracks.nVertex - 2
                    ps = theSource.slpSlope2D.TensionCracks.pVertex(i)
                    pe = theSource.slpSlope2D.TensionCracks.pVertex(i + 1)
                    SYMENIAUtilities.Geometry.LineSegmentCircleIntersected(ps.X, ps.Y, pe.X, pe.Y, aMass.RotationCenter.X, aMass.RotationCenter.Y, _
                    aMass.SlipRadius, pt1.X, pt1.Y, pt2.X, pt2.Y, count)
                    If count = 1 Then
                        If aPoint_is_Within_SlipSurface(pt1, aMass) Then projX.Add(pt1.X)
                    ElseIf count = 2 Then
                        If aPoint_is_Within_SlipSurface(pt1, aMass) Then projX.Add(pt1.X)
                        If aPoint_is_Within_SlipSurface(pt2, aMass) Then projX.Add(pt2.X)
                    End If
                Next i
            End If
        End If

        If theSource.Piezoline2DInfoList.Count > 0 Then

            For i = 0 To theSource.Piezoline2DInfoList.Count - 1
                Dim oneFeauturePiezo As OneFeature = theSource.Piezoline2DInfoList(i)
                If oneFeauturePiezo.Polyline.nVertex > 1 Then
                    For j = 0 To oneFeauturePiezo.Polyline.nVertex - 2
                        ps = oneFeauturePiezo.Polyline.pVertex(j).ToSimple2DPointD
                        pe = oneFeauturePiezo.Polyline.pVertex(j + 1).ToSimple2DPointD
                        SYMENIAUtilities.Geometry.LineSegmentCircleIntersected(ps.X, ps.Y, pe.X, pe.Y, aMass.RotationCenter.X, aMass.RotationCenter.Y, _
                        aMass.SlipRadius, pt1.X, pt1.Y, pt2.X, pt2.Y, count)
                        If count = 1 Then
                            If aPoint_is_Within_SlipSurface(pt1, aMass) Then projX.Add(pt1.X)
                        ElseIf count = 2 Then
                            If aPoint_is_Within_SlipSurface(pt1, aMass) Then projX.Add(pt1.X)
                            If aPoint_is_Within_SlipSurface(pt2, aMass) Then projX.Add(pt2.X)
                        End If
                    Next
                End If
            Next
        End If

        If theSource.WaterTable2DInfoList.Count > 0 Then
            For i = 0 To theSource.WaterTable2DInfoList.Count - 1
                Dim oneFeauture As OneFeature = theSource.WaterTable2DInfoList(i)
                If oneFeauture.Polyline.nVertex > 1 Then
                    For j = 0 To oneFeauture.Polyline.nVertex - 2
                        ps = oneFeauture.Polyline.pVertex(j).ToSimple2DPointD
                        pe = oneFeauture.Polyline.pVertex(j + 1).ToSimple2DPointD
                        SYMENIAUtilities.Geometry.LineSegmentCircleIntersected(ps.X, ps.Y, pe.X, pe.Y, aMass.RotationCenter.X, aMass.RotationCenter.Y, _
                        aMass.SlipRadius, pt1.X, pt1.Y, pt2.X, pt2.Y, count)
                        If count = 1 Then
                            If aPoint_is_Within_SlipSurface(pt1, aMass) Then projX.Add(pt1.X)
                        ElseIf count = 2 Then
                            If aPoint_is_Within_SlipSurface(pt1, aMass) Then projX.Add(pt1.X)
                            If aPoint_is_Within_SlipSurface(pt2, aMass) Then projX.Add(pt2.X)
                        End If
                    Next
                End If
            Next
        End If
    End Sub



    ''' <summary>
    ''' Fully specified slip surface, in this order: inner edges against each slip segment via
    ''' isLineSegmentsPinchOut, every slip-surface vertex, tension-crack segments via
    ''' isLineSegmentsPinchOut_LinePoint, then the first crossing of each piezometric line and water
    ''' table with each slip segment. Each candidate adds its X only when it lies within the mass's
    ''' upper crack X range.
    ''' </summary>
    Private Shared Sub GetExtremesWithFullySuface(ByVal theSource As SYMENIAFrontEndModelSource, ByVal aMass As SlidingMass2D, ByVal projX As List(Of Double), ByVal blnSarma As Boolean)
        Dim i, j As Integer
        Dim aFullySlipsurface As Common.Slope_DEF.FullySpecified_Surface
        aFullySlipsurface = aMass.aFullySpecifiedSurface
        Dim anEdge As GeneralDEF.Edge
        '1) extreames with Edge and Line
        Dim pt_ret As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt3 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt4 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt1 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt2 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        For i = 0 To theSource.EdgeList.Count - 1
            anEdge = theSource.EdgeList(i)
            If anEdge.blnInner Then
                pt1 = anEdge.Point1
                pt2 = anEdge.Point2
                For j = 0 To aFullySlipsurface.nVertex - 2
                    pt3 = aFullySlipsurface.pVertex(j)
                    pt4 = aFullySlipsurface.pVertex(j + 1)
                    ' Here the inner edge is the a-b pair, so it receives the two-order end slack
                    ' and the vertical shared-endpoint shortcut.
                    If isLineSegmentsPinchOut(pt1, pt2, pt3, pt4, pt_ret) Then
                        If aPoint_is_Within_SlipSurface(pt_ret, aMass) Then projX.Add(pt_ret.X)
                    End If
                Next j
            End If
        Next i

        '2. find points on Fully specified SlipSuface
        For j = 0 To aFullySlipsurface.nVertex - 1
            pt1 = aFullySlipsurface.pVertex(j)
            ' The slip surface changes slope at its vertices, so each vertex in range becomes a
            ' split position.
            If aPoint_is_Within_SlipSurface(pt1, aMass) Then projX.Add(pt1.X)
        Next j


        '4) extremes with tensionCrack lines
        For j = 0 To aFullySlipsurface.nVertex - 2
            pt3 = aFullySlipsurface.pVertex(j)
            pt4 = aFullySlipsurface.pVertex(j + 1)
            If theSource.slpSlope2D.TensionCracks IsNot Nothing Then
                If theSource.slpSlope2D.TensionCracks.nVertex > 1 Then


                    For i = 0 To theSource.slpSlope2D.TensionCracks.nVertex - 2

                        pt1 = theSource.slpSlope2D.TensionCracks.pVertex(i)
                        pt2 = theSource.slpSlope2D.TensionCracks.pVertex(i + 1)
                        ' The crack segment is the a-b pair and gets slack at both ends, while the
                        ' slip segment may be touched exactly at its start, since this variant
                        ' accepts a c-d parameter of 0.
                        If isLineSegmentsPinchOut_LinePoint(pt1, pt2, pt3, pt4, pt_ret) Then
                            If aPoint_is_Within_SlipSurface(pt_ret, aMass) Then projX.Add(pt_ret.X)
                        End If
                    Next i
                End If
            End If


        Next j

        Dim oneFeauture As OneFeature
        For i = 0 To aFullySlipsurface.nVertex - 2
            pt1 = aFullySlipsurface.pVertex(i)
            pt2 = aFullySlipsurface.pVertex(i + 1)

            For Each oneFeauture In theSource.Piezoline2DInfoList
                ' Only the first crossing of the polyline with this slip segment is returned, so a
                ' line that crosses the same segment twice contributes one X.
                If PorjectX_TwoPoints_and_WaterTableORPiezLine(pt1, pt2, oneFeauture, pt_ret) Then
                    If aPoint_is_Within_SlipSurface(pt_ret, aMass) Then projX.Add(pt_ret.X)
                End If
            Next

            '6. extremes with watertable
            For Each oneFeauture In theSource.WaterTable2DInfoList
                If PorjectX_TwoPoints_and_WaterTableORPiezLine(pt1, pt2, oneFeauture, pt_ret) Then
                    If aPoint_is_Within_SlipSurface(pt_ret, aMass) Then projX.Add(pt_ret.X)
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Walks the polyline's segments in order and returns the first one that crosses a-b, with ep
    ''' set to that crossing. A crossing exactly at a segment's start vertex c is rejected because
    ''' the c-d parameter must be above 0, so a crossing at an interior vertex is reported through
    ''' the segment that ends there. Polylines with fewer than two vertices give False.
    ''' </summary>
    Private Shared Function PorjectX_TwoPoints_and_WaterTableORPiezLine(ByVal a As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal b As SVCommon.Geometry.SIMPLE_2D_POINT_D, _
    ByVal WatertableORPiezLine As OneFeature, ByRef ep As SVCommon.Geometry.SIMPLE_2D_POINT_D) As Boolean
        If WatertableORPiezLine.Polyline.nVertex > 1 Then
            Dim j As Integer
            Dim c As OneRegionPoint, d As OneRegionPoint
            For j = 0 To WatertableORPiezLine.Polyline.nVertex - 2
                c = WatertableORPiezLine.Polyline.pVertex(j)
                d = WatertableORPiezLine.Polyline.pVertex(j + 1)
                If twoLineSegmentsIntersect_oneREgionPiont(a, b, c, d, ep) Then
                    Return True
                End If

            Next j
        End If
        Return False
    End Function

    ''' <summary>
    ''' Adds every vertex of every polygon in the fluid-layer regions whose X falls in the mass's
    ''' range. FluidLayerRegionIndexes are used directly as 0-based indices into RegionInfoList,
    ''' unlike the 1-based ground edge numbers.
    ''' </summary>
    Private Shared Sub GetExtremesWithNoStrengthMaterialLayer(ByVal svFEDataSource As SYMENIAFrontEndModelSource, ByVal aMass As SlidingMass2D, ByVal projX As List(Of Double))

        Dim i, j, k As Integer
        Dim aPt As SVCommon.Geometry.SIMPLE_2D_POINT_D
        For i = 0 To svFEDataSource.slpSlope2D.FluidLayerRegionIndexes.Count - 1
            Dim aRegion As OneRegion = svFEDataSource.RegionInfoList(svFEDataSource.slpSlope2D.FluidLayerRegionIndexes(i))
            For j = 0 To aRegion.PolygonList.Count - 1
                Dim aPolygon As OneRegionPolygon = aRegion.PolygonList(j)
                For k = 0 To aPolygon.nVertex - 1
                    Dim aRpt As OneRegionPoint = aPolygon.pVertex(k)
                    ' The region point is converted through Vector2d to build the point type that
                    ' the range test takes.
                    aPt = New SVCommon.Geometry.SIMPLE_2D_POINT_D(CType(aRpt, SVCommon.Geometry.Vector2d))
                    If aPoint_is_Within_SlipSurface(aPt, aMass) Then
                        projX.Add(aPt.X)
                    End If
                Next k
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Adds the X of every vertex of every piezometric line, then of every water table, when it is
    ''' in the mass's range; only vertices are used here, not crossings.
    ''' </summary>
    Private Shared Sub GetExtremesWithWaterORPiezLine(ByVal theSource As SYMENIAFrontEndModelSource, ByVal aMass As SlidingMass2D, ByVal projX As List(Of Double))
        Dim i, j As Integer
        Dim aPt As SVCommon.Geometry.SIMPLE_2D_POINT_D

        Dim aFeature As OneFeature
        '4. extremes with PiezoLine
        For i = 0 To theSource.Piezoline2DInfoList.Count - 1
            aFeature = theSource.Piezoline2DInfoList(i)

            For j = 0 To aFeature.Polyline.nVertex - 1
                aPt = aFeature.Polyline.pVertex(j).ToSimple2DPointD
                If aPoint_is_Within_SlipSurface(aPt, aMass) Then projX.Add(aPt.X)
            Next j
        Next i
        '5. extremes with WaterTable
        For i = 0 To theSource.WaterTable2DInfoList.Count - 1
            aFeature = theSource.WaterTable2DInfoList(i)
            For j = 0 To aFeature.Polyline.nVertex - 1
                aPt = aFeature.Polyline.pVertex(j).ToSimple2DPointD
                If aPoint_is_Within_SlipSurface(aPt, aMass) Then projX.Add(aPt.X)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Only X is tested: the point qualifies when its X lies between the LeftUpper and RightUpper
    ''' crack X values inclusive, whatever its Y. Example with upper crack X values of 2 and 30:
    ''' (15,-100) gives True and (31,5) gives False.
    ''' </summary>
    Private Shared Function aPoint_is_Within_SlipSurface(ByVal pt As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal aMass As SlidingMass2D) As Boolean
        Dim minX As Double, maxX As Double
        aPoint_is_Within_SlipSurface = False
        minX = Math.Min(aMass.Crack4Points.LeftUpper.X, aMass.Crack4Points.RightUpper.X)
        maxX = Math.Max(aMass.Crack4Points.LeftUpper.X, aMass.Crack4Points.RightUpper.X)
        If pt.X >= minX And pt.X <= maxX Then Return True
    End Function

    ''' <summary>
    ''' Matches on each coordinate separately with ConvergenceTolerance; used to keep one copy of
    ''' each crossing.
    ''' </summary>
    Private Shared Function PointAlreadyExists(ByVal aPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal pList As List(Of SVCommon.Geometry.SIMPLE_2D_POINT_D)) As Boolean
        Dim i As Integer
        For i = 0 To pList.Count - 1
            If Math.Abs(pList(i).X - aPoint.X) < Constant.ConvergenceTolerance AndAlso _
            Math.Abs(pList(i).Y - aPoint.Y) < Constant.ConvergenceTolerance Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Gives the points in order along pb-pt where it crosses inner edges, with pb first and pt
    ''' last. lengthList gets the length of each piece between neighbouring points, so it holds one
    ''' entry fewer than the point list. Example: pb=(0,0), pt=(0,10) and one inner-edge crossing at
    ''' (0,4) give the points pb, (0,4), pt and the lengths 4 and 6.
    ''' </summary>
    Public Shared Function IntersectedPointsWithInnerEdges(ByVal edgeList As List(Of GeneralDEF.Edge), ByVal pb As SVCommon.Geometry.SIMPLE_2D_POINT_D, _
                                                        ByVal pt As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByRef lengthList As List(Of Double)) As List(Of SVCommon.Geometry.SIMPLE_2D_POINT_D)
        '************************************************************************************************************
        '* Purpose: Find the intersect points within the catchment region and its length.
        '* Inputs:
        '       edgeList: All the edge list
        '       pb: left ground surface
        '       pt: right ground surface
        '* Outputs:
        '       function-> IntersectedPointsWithInnerEdges: All the Intersected Points With Inner Edges List
        '       lengthList: All the Intersected Points's length List
        '************************************************************************************************************
        Dim i As Integer
        Dim anEdge As GeneralDEF.Edge
        Dim ep As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim IntersectedPoints As List(Of SVCommon.Geometry.SIMPLE_2D_POINT_D) = New List(Of SVCommon.Geometry.SIMPLE_2D_POINT_D)
        'now we have clear boundaries on the left and right, we can add a limit whether pb = pt
        If (Math.Abs(pt.X - pb.X) > ConvergenceTolerance OrElse Math.Abs(pt.Y - pb.Y) > ConvergenceTolerance) Then
            For i = 0 To edgeList.Count - 1
                anEdge = edgeList.Item(i)
                If anEdge.blnInner AndAlso twoLineSegmentsIntersect(anEdge.Point1, anEdge.Point2, pb, pt, ep) AndAlso Not PointAlreadyExists(ep, IntersectedPoints) Then
                    ' Crossings are kept in ascending Y by appending, prepending, or inserting
                    ' between the first neighbours that bracket ep.Y.
                    If IntersectedPoints.Count = 0 Then
                        IntersectedPoints.Add(ep)
                    Else
                        If ep.Y > IntersectedPoints(IntersectedPoints.Count - 1).Y Then
                            IntersectedPoints.Add(ep)
                        ElseIf ep.Y < IntersectedPoints(0).Y Then
                            IntersectedPoints.Insert(0, ep)
                        Else
                            Dim j As Integer
                            ' After an insert at j, the next comparison sees ep itself at j and
                            ' fails because ep.Y is not below itself, so ep is inserted once.
                            For j = 1 To IntersectedPoints.Count - 1
                                If IntersectedPoints(j - 1).Y < ep.Y AndAlso IntersectedPoints(j).Y > ep.Y Then
                                    IntersectedPoints.Insert(j, ep)
                                End If
                            Next j
                        End If
                    End If
                End If
            Next i
        End If

        ' pt is appended after the sorted crossings and pb is placed first, whatever their Y, so
        ' the sequence runs monotonically from pb to pt when pb is the lower end.
        If Not PointAlreadyExists(pt, IntersectedPoints) Then
            IntersectedPoints.Add(pt)
        End If

        If IntersectedPoints.Count = 1 OrElse Not PointAlreadyExists(pb, IntersectedPoints) Then IntersectedPoints.Insert(0, pb)
        lengthList = New List(Of Double)
        For i = 0 To IntersectedPoints.Count - 2
            Dim Lenthh As Double = Math.Sqrt((IntersectedPoints(i).X - IntersectedPoints(i + 1).X) * (IntersectedPoints(i).X - IntersectedPoints(i + 1).X) + (IntersectedPoints(i).Y - IntersectedPoints(i + 1).Y) * (IntersectedPoints(i).Y - IntersectedPoints(i + 1).Y))
            lengthList.Add(Lenthh)
        Next
        Return IntersectedPoints
    End Function

    ''' <summary>
    ''' An edge counts when p0.X lies in (min X, max X], so a vertex shared by two edges is taken
    ''' from the edge that ends there and not twice. Edges narrower than calculate_error but with
    ''' some width contribute each endpoint above p0.Y; a zero-width edge fails the open lower bound
    ''' and contributes nothing. Example: p0=(5,0), inner edge (0,2)-(10,4) and Upper ground edge
    ''' (0,10)-(10,10) give 0, 3 and 10.
    ''' </summary>
    Public Shared Function IntersectedPointsWithInnerEdges(ByVal edgeList As List(Of GeneralDEF.Edge), ByVal groundEdgeList As List(Of Integer), ByVal p0 As SVCommon.Geometry.SIMPLE_2D_POINT_D) As List(Of Double)
        '************************************************************************************************************
        '* Purpose: Find the intersect points within the projX with line X=p0.X and Vertical edge and top ground surface edge
        '*          and sort them from bottom to top
        '* Inputs:
        '       edgeList: All the edge list
        '       groundEdgeList: ground surface edge list
        '       p0: the intersect point should be above p0
        '* Outputs:
        '       function-> IntersectedPointsWithInnerEdges: All the Intersected Points With Inner Edges List
        '************************************************************************************************************
        Dim i As Integer
        Dim anEdge As GeneralDEF.Edge
        Dim temp_y_coord As Double
        Dim IntersectedPoints As List(Of Double) = New List(Of Double)


        ' p0.Y is always the first value, so the list is never empty and its lowest value is the
        ' probe point itself.
        IntersectedPoints.Add(p0.Y)

        For i = 0 To edgeList.Count - 1
            anEdge = edgeList.Item(i)
            If anEdge.blnInner Then
                If p0.X > Math.Min(anEdge.Point1.X, anEdge.Point2.X) AndAlso p0.X <= Math.Max(anEdge.Point1.X, anEdge.Point2.X) Then
                    If (Math.Abs(anEdge.Point1.X - anEdge.Point2.X) > calculate_error) Then
                        temp_y_coord = (p0.X - anEdge.Point1.X) * (anEdge.Point2.Y - anEdge.Point1.Y) / (anEdge.Point2.X - anEdge.Point1.X) + anEdge.Point1.Y
                        If temp_y_coord > p0.Y Then
                            IntersectedPoints.Add(temp_y_coord)
                        End If
                    Else
                        If anEdge.Point1.Y > p0.Y Then
                            IntersectedPoints.Add(anEdge.Point1.Y)
                        End If
                        If anEdge.Point2.Y > p0.Y Then
                            IntersectedPoints.Add(anEdge.Point2.Y)
                        End If
                    End If
                End If
            End If
        Next i
        For i = 0 To groundEdgeList.Count - 1
            anEdge = edgeList.Item(groundEdgeList.Item(i) - 1)
            If anEdge.Position = EDGE_POSITION.Upper Then
                If p0.X > Math.Min(anEdge.Point1.X, anEdge.Point2.X) AndAlso p0.X <= Math.Max(anEdge.Point1.X, anEdge.Point2.X) Then
                    If (Math.Abs(anEdge.Point1.X - anEdge.Point2.X) > calculate_error) Then
                        temp_y_coord = (p0.X - anEdge.Point1.X) * (anEdge.Point2.Y - anEdge.Point1.Y) / (anEdge.Point2.X - anEdge.Point1.X) + anEdge.Point1.Y
                        If temp_y_coord > p0.Y Then
                            IntersectedPoints.Add(temp_y_coord)
                        End If
                    Else
                        If anEdge.Point1.Y > p0.Y Then
                            IntersectedPoints.Add(anEdge.Point1.Y)
                        End If
                        If anEdge.Point2.Y > p0.Y Then
                            IntersectedPoints.Add(anEdge.Point2.Y)
                        End If
                    End If
                End If
            End If
        Next i
        ' RemoveRedundant_not_sorted runs first, then the ascending sort.
        If IntersectedPoints.Count > 1 Then SlopeUtils.RemoveRedundant_not_sorted(IntersectedPoints)
        If IntersectedPoints.Count > 1 Then IntersectedPoints.Sort() 'from bottom to up
        Return IntersectedPoints
    End Function


    ''' <summary>
    ''' Walks the closed polygon edge by edge, with j Mod nv wrapping the last edge back to vertex
    ''' 0. It collects the Y values where the vertical line through p meets an edge above p.Y,
    ''' sorted ascending. The X test is inclusive at both ends, so a vertex can be reported by both
    ''' of its edges, and exactly vertical edges reach the endpoint branch. Example: square
    ''' (0,0),(4,0),(4,4),(0,4) with p=(2,1) gives [4]; p=(0,1) gets 4 from the top edge and 4 from
    ''' the left edge's upper end before the redundancy pass.
    ''' </summary>
    Public Shared Function IntersectPointsInPolygon(ByVal aPolygon As OneRegionPolygon, ByVal p As SVCommon.Geometry.SIMPLE_2D_POINT_D) As List(Of Double)
        Dim temp_y_coord As Double
        Dim j As Integer
        Dim nv As Integer
        Dim pList As List(Of Double) = New List(Of Double)
        nv = aPolygon.nVertex
        Dim p0 As OneRegionPoint = aPolygon.pVertex(0)
        Dim p1 As OneRegionPoint
        For j = 1 To nv
            p1 = aPolygon.pVertex(j Mod nv)
            If p.X >= Math.Min(p0.X, p1.X) AndAlso p.X <= Math.Max(p0.X, p1.X) Then
                If (Math.Abs(p1.X - p0.X) > calculate_error) Then
                    temp_y_coord = (p.X - p0.X) * (p1.Y - p0.Y) / (p1.X - p0.X) + p0.Y
                    If temp_y_coord > p.Y Then
                        pList.Add(temp_y_coord)
                    End If
                Else
                    If p0.Y > p.Y Then pList.Add(p0.Y)
                    If p1.Y > p.Y Then pList.Add(p1.Y)
                End If
            End If
            p0 = p1
        Next j
        If pList.Count > 1 Then SlopeUtils.RemoveRedundant_not_sorted(pList)
        If pList.Count > 1 Then pList.Sort()
        Return pList
    End Function

    ''' <summary>
    ''' True when ap lies in the axis-aligned box of p1-p2 and the triangle ap, p1, p2 has an
    ''' absolute area of at most 0.005. Because the area tolerance is fixed, the allowed offset from
    ''' the line shrinks as the segment gets longer. For a horizontal or vertical segment the box
    ''' has zero height or width, so ap must match that coordinate exactly.
    ''' </summary>
    Public Shared Function aLinePoint_isOn_segmentPoint2D(ByVal ap As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal p1 As SVCommon.Geometry.SIMPLE_2D_POINT_D, _
                                              ByVal p2 As SVCommon.Geometry.SIMPLE_2D_POINT_D) As Boolean
        '************************************************************************************************************
        '* Purpose: Find if a point is on an segment line
        '* Inputs:
        '       ap: the tested point
        '       p1,p2: the segment point
        '* Outputs:
        '       function-> aLinePoint_isOn_segmentPoint2D: true or false show this point is on this segment line or not
        '************************************************************************************************************
        Dim Area As Double

        If (ap.X >= Math.Min(p1.X, p2.X) AndAlso ap.X <= Math.Max(p1.X, p2.X)) _
           AndAlso (ap.Y >= Math.Min(p1.Y, p2.Y) AndAlso ap.Y <= Math.Max(p1.Y, p2.Y)) Then
            Area = SYMENIAUtilities.Geometry.TriangleArea(ap.X, ap.Y, p1.X, p1.Y, p2.X, p2.Y)
            If Math.Abs(Area) <= 0.005 Then
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Tries the crossing with a and b in both orders. twoLineSegmentsIntersect accepts the a-b
    ''' parameter from 0 up to 1+EqualLimit, so the second call, which starts at b, extends the same
    ''' slack past a; together they accept crossings slightly beyond either end of a-b. e comes from
    ''' whichever call succeeded.
    ''' </summary>
    Public Shared Function isLineSegmentsPinchOut(ByVal ap As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal bp As SVCommon.Geometry.SIMPLE_2D_POINT_D, _
                                     ByVal cp As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal dp As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByRef e As SVCommon.Geometry.SIMPLE_2D_POINT_D) As Boolean
        If twoLineSegmentsIntersect(ap, bp, cp, dp, e) Then
            Return True
        ElseIf twoLineSegmentsIntersect(bp, ap, cp, dp, e) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same two-order scheme built on twoLineSegmentsIntersect_LinePiont, which has no vertical
    ''' shared-endpoint shortcut and accepts a crossing exactly at c.
    ''' </summary>
    Public Shared Function isLineSegmentsPinchOut_LinePoint(ByVal ap As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal bp As SVCommon.Geometry.SIMPLE_2D_POINT_D, _
                                   ByVal cp As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal dp As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByRef e As SVCommon.Geometry.SIMPLE_2D_POINT_D) As Boolean

        Dim ret As Boolean = False
        If twoLineSegmentsIntersect_LinePiont(ap, bp, cp, dp, e) Then
            Return True
        ElseIf twoLineSegmentsIntersect_LinePiont(bp, ap, cp, dp, e) Then
            Return True
        Else
            Return ret
        End If
    End Function
    ''' <summary>
    ''' Same two-order scheme built on TwoLineSegmentsIntersect_LinePiontOnly, which rejects a
    ''' crossing exactly at c.
    ''' </summary>
    Public Shared Function IsLineSegmentsPinchOut_LinePointOnly(ByVal ap As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal bp As SVCommon.Geometry.SIMPLE_2D_POINT_D, _
                                   ByVal cp As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal dp As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByRef e As SVCommon.Geometry.SIMPLE_2D_POINT_D) As Boolean
        Dim ret As Boolean = False
        If TwoLineSegmentsIntersect_LinePiontOnly(ap, bp, cp, dp, e) Then
            Return True
        ElseIf TwoLineSegmentsIntersect_LinePiontOnly(bp, ap, cp, dp, e) Then
            Return True
        Else
            Return ret
        End If
    End Function
    ''' <summary>
    ''' Crossing of segments a-b and c-d from cross products. S3 is the determinant of (b-a) and
    ''' (c-d); t = S1/S3 is the position along a-b and u = S2/S3 the position along c-d. The
    ''' crossing is accepted for t in [0, 1+EqualLimit] and u in (0, 1+EqualLimit], and its X and Y
    ''' are returned in lamda and FOS. Example a=(0,0), b=(2,2), c=(0,2), d=(2,0): S1=4, S2=4, S3=8,
    ''' so t=u=0.5 and the crossing is (1,1).
    ''' </summary>
    Public Shared Function twoLineSegmentsIntersect(ByVal ax As Double, ByVal ay As Double, _
                                         ByVal bx As Double, ByVal by As Double, ByVal cx As Double, ByVal cy As Double, _
                                         ByVal dx As Double, ByVal dy As Double, ByRef lamda As Double, ByRef FOS As Double) As Boolean
        Dim S1 As Double, S2 As Double, S3 As Double
        ' A vertical segment that shares an endpoint with the other is handled first, because the
        ' general test rejects it there: with c at a, u is 0 and fails the strict lower bound.
        If TwoLineSegmentsIntersect_VerticalLine(ax, ay, bx, by, cx, cy, dx, dy, lamda, FOS) Then
            Return True
        End If

        S1 = (cx - ax) * (cy - dy) - (cx - dx) * (cy - ay)
        S2 = (bx - ax) * (cy - ay) - (cx - ax) * (by - ay)
        S3 = (bx - ax) * (cy - dy) - (cx - dx) * (by - ay)
        ' S3 of zero means the lines are parallel or collinear, so there is no single crossing to
        ' return.
        If S3 = 0 Then
            Return False
        ElseIf S1 / S3 >= 0 AndAlso S1 / S3 <= 1 + EqualLimit AndAlso S2 / S3 > 0 AndAlso S2 / S3 <= 1 + EqualLimit Then
            lamda = ax + (bx - ax) * S1 / S3
            FOS = ay + (by - ay) * S1 / S3
            Return True
        End If
        Return False
    End Function



    ''' <summary>
    ''' Shared-endpoint shortcut when a segment is vertical (X within ConvergenceTolerance, height
    ''' above it). If a-b is vertical and c or d coincides with a, or c-d is vertical and a or b
    ''' coincides with c, the point is returned as averages of the nearly equal coordinates. Only
    ''' those endpoint pairs are compared, so a vertical a-b whose b touches c goes on to the
    ''' general test.
    ''' </summary>
    Public Shared Function TwoLineSegmentsIntersect_VerticalLine(ByVal ax As Double, ByVal ay As Double, _
                                         ByVal bx As Double, ByVal by As Double, ByVal cx As Double, ByVal cy As Double, _
                                         ByVal dx As Double, ByVal dy As Double, ByRef lamda As Double, ByRef FOS As Double) As Boolean
        If Math.Abs(ax - bx) < ConvergenceTolerance AndAlso Math.Abs(ay - by) > ConvergenceTolerance Then
            If Math.Abs(cx - ax) < ConvergenceTolerance AndAlso Math.Abs(cy - ay) < ConvergenceTolerance Then
                lamda = (ax + bx) / 2
                FOS = (cy + ay) / 2
                Return True
            ElseIf Math.Abs(dx - ax) < ConvergenceTolerance AndAlso Math.Abs(dy - ay) < ConvergenceTolerance Then
                lamda = (ax + bx) / 2
                FOS = (dy + ay) / 2
                Return True
            End If
        End If

        If Math.Abs(cx - dx) < ConvergenceTolerance AndAlso Math.Abs(cy - dy) > ConvergenceTolerance Then
            If Math.Abs(ax - cx) < ConvergenceTolerance AndAlso Math.Abs(ay - cy) < ConvergenceTolerance Then
                lamda = (cx + dx) / 2
                FOS = (cy + ay) / 2
                Return True
            ElseIf Math.Abs(bx - cx) < ConvergenceTolerance AndAlso Math.Abs(by - cy) < ConvergenceTolerance Then
                lamda = (cx + dx) / 2
                FOS = (by + cy) / 2
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Point-based form of the general test; unlike the coordinate overload it also accepts u = 0,
    ''' a crossing exactly at c.
    ''' </summary>
    Public Shared Function twoLineSegmentsIntersect(ByVal a As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal b As SVCommon.Geometry.SIMPLE_2D_POINT_D, _
    ByVal c As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal d As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByRef e As SVCommon.Geometry.SIMPLE_2D_POINT_D) As Boolean
        Dim S1 As Double, S2 As Double, S3 As Double
        ' The point shortcut returns the coinciding endpoint itself as e.
        If TwoLineSegmentsIntersect_VerticalLine(a, b, c, d, e) Then
            Return True
        End If
        S1 = (c.X - a.X) * (c.Y - d.Y) - (c.X - d.X) * (c.Y - a.Y)
        S2 = (b.X - a.X) * (c.Y - a.Y) - (c.X - a.X) * (b.Y - a.Y)
        S3 = (b.X - a.X) * (c.Y - d.Y) - (c.X - d.X) * (b.Y - a.Y)
        If S3 = 0 Then
            Return False
        ElseIf S1 / S3 >= 0 AndAlso S1 / S3 <= 1 + EqualLimit AndAlso S2 / S3 >= 0 AndAlso S2 / S3 <= 1 + EqualLimit Then
            e.X = a.X + (b.X - a.X) * S1 / S3
            e.Y = a.Y + (b.Y - a.Y) * S1 / S3
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' For a vertical a-b touching c or d at a, or a vertical c-d touching a or b at c, e is set to
    ''' that coinciding point.
    ''' </summary>
    Public Shared Function TwoLineSegmentsIntersect_VerticalLine(ByVal a As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal b As SVCommon.Geometry.SIMPLE_2D_POINT_D, _
    ByVal c As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal d As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByRef e As SVCommon.Geometry.SIMPLE_2D_POINT_D) As Boolean
        If Math.Abs(a.X - b.X) < ConvergenceTolerance AndAlso Math.Abs(a.Y - b.Y) > ConvergenceTolerance Then
            If Math.Abs(c.X - a.X) < ConvergenceTolerance AndAlso Math.Abs(c.Y - a.Y) < ConvergenceTolerance Then
                e = c
                Return True
            ElseIf Math.Abs(d.X - a.X) < ConvergenceTolerance AndAlso Math.Abs(d.Y - a.Y) < ConvergenceTolerance Then
                e = d
                Return True
            End If
        End If

        If Math.Abs(c.X - d.X) < ConvergenceTolerance AndAlso Math.Abs(c.Y - d.Y) > ConvergenceTolerance Then
            If Math.Abs(a.X - c.X) < ConvergenceTolerance AndAlso Math.Abs(a.Y - c.Y) < ConvergenceTolerance Then
                e = a
                Return True
            ElseIf Math.Abs(b.X - c.X) < ConvergenceTolerance AndAlso Math.Abs(b.Y - c.Y) < ConvergenceTolerance Then
                e = b
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' General cross-product test without the vertical shortcut, accepting t and u in [0,
    ''' 1+EqualLimit].
    ''' </summary>
    Public Shared Function twoLineSegmentsIntersect_LinePiont(ByVal a As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal b As SVCommon.Geometry.SIMPLE_2D_POINT_D, _
          ByVal c As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal d As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByRef e As SVCommon.Geometry.SIMPLE_2D_POINT_D) As Boolean
        Dim S1 As Double, S2 As Double, S3 As Double
        S1 = (c.X - a.X) * (c.Y - d.Y) - (c.X - d.X) * (c.Y - a.Y)
        S2 = (b.X - a.X) * (c.Y - a.Y) - (c.X - a.X) * (b.Y - a.Y)
        S3 = (b.X - a.X) * (c.Y - d.Y) - (c.X - d.X) * (b.Y - a.Y)
        If S3 = 0 Then
            Return False
        ElseIf S1 / S3 >= 0 AndAlso S1 / S3 <= 1 + EqualLimit AndAlso S2 / S3 >= 0 AndAlso S2 / S3 <= 1 + EqualLimit Then
            e.X = a.X + (b.X - a.X) * S1 / S3
            e.Y = a.Y + (b.Y - a.Y) * S1 / S3
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same test with c-d given as OneRegionPoint; this class uses it for water-table and
    ''' piezometric segments. u must be above 0, so a crossing exactly at c is rejected.
    ''' </summary>
    Public Shared Function twoLineSegmentsIntersect_oneREgionPiont(ByVal a As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal b As SVCommon.Geometry.SIMPLE_2D_POINT_D, _
          ByVal c As OneRegionPoint, ByVal d As OneRegionPoint, ByRef e As SVCommon.Geometry.SIMPLE_2D_POINT_D) As Boolean
        Dim S1 As Double, S2 As Double, S3 As Double
        S1 = (c.X - a.X) * (c.Y - d.Y) - (c.X - d.X) * (c.Y - a.Y)
        S2 = (b.X - a.X) * (c.Y - a.Y) - (c.X - a.X) * (b.Y - a.Y)
        S3 = (b.X - a.X) * (c.Y - d.Y) - (c.X - d.X) * (b.Y - a.Y)
        If S3 = 0 Then
            Return False
        ElseIf S1 / S3 >= 0 AndAlso S1 / S3 <= 1 + EqualLimit AndAlso S2 / S3 > 0 AndAlso S2 / S3 <= 1 + EqualLimit Then
            e.X = a.X + (b.X - a.X) * S1 / S3
            e.Y = a.Y + (b.Y - a.Y) * S1 / S3
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same acceptance rule as the OneRegionPoint test above, but the crossing is written into a
    ''' OneRegionPoint; only X and Y of e are set.
    ''' </summary>
    Public Shared Function twoLineSegmentsIntersect_oneREgionPiont_RP(ByVal a As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal b As SVCommon.Geometry.SIMPLE_2D_POINT_D, _
         ByVal c As OneRegionPoint, ByVal d As OneRegionPoint, ByRef e As OneRegionPoint) As Boolean
        Dim S1 As Double, S2 As Double, S3 As Double
        S1 = (c.X - a.X) * (c.Y - d.Y) - (c.X - d.X) * (c.Y - a.Y)
        S2 = (b.X - a.X) * (c.Y - a.Y) - (c.X - a.X) * (b.Y - a.Y)
        S3 = (b.X - a.X) * (c.Y - d.Y) - (c.X - d.X) * (b.Y - a.Y)
        If S3 = 0 Then
            Return False
        ElseIf S1 / S3 >= 0 AndAlso S1 / S3 <= 1 + EqualLimit AndAlso S2 / S3 > 0 AndAlso S2 / S3 <= 1 + EqualLimit Then
            e.X = a.X + (b.X - a.X) * S1 / S3
            e.Y = a.Y + (b.Y - a.Y) * S1 / S3
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Like twoLineSegmentsIntersect_LinePiont, except that u must be above 0, so touching c-d
    ''' exactly at c does not count.
    ''' </summary>
    Public Shared Function TwoLineSegmentsIntersect_LinePiontOnly(ByVal a As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal b As SVCommon.Geometry.SIMPLE_2D_POINT_D, _
                ByVal c As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal d As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByRef e As SVCommon.Geometry.SIMPLE_2D_POINT_D) As Boolean
        Dim S1 As Double, S2 As Double, S3 As Double
        S1 = (c.X - a.X) * (c.Y - d.Y) - (c.X - d.X) * (c.Y - a.Y)
        S2 = (b.X - a.X) * (c.Y - a.Y) - (c.X - a.X) * (b.Y - a.Y)
        S3 = (b.X - a.X) * (c.Y - d.Y) - (c.X - d.X) * (b.Y - a.Y)
        If S3 = 0 Then
            Return False
        ElseIf S1 / S3 >= 0 AndAlso S1 / S3 <= 1 + EqualLimit AndAlso S2 / S3 > 0 AndAlso S2 / S3 <= 1 + EqualLimit Then
            e.X = a.X + (b.X - a.X) * S1 / S3
            e.Y = a.Y + (b.Y - a.Y) * S1 / S3
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Evaluates the line through (x1,y1) and (x2,y2) at pt.X, extrapolating past the endpoints,
    ''' and returns True when pt is below that value or within EqualLimit of it. Example with
    ''' (0,0)-(4,4): pt=(2,1) gives yt=2 and True, and pt=(2,2.5) gives False. When x1 equals x2 the
    ''' division makes yt non-finite.
    ''' </summary>
    Public Shared Function PointIsOnOrBelowLineSegment(ByVal pt As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal x1 As Double, ByVal y1 As Double, _
                                             ByVal x2 As Double, ByVal y2 As Double) As Boolean
        Dim yt As Double
        yt = y1 + (y2 - y1) * (pt.X - x1) / (x2 - x1)
        If Math.Abs(yt - pt.Y) <= EqualLimit OrElse pt.Y < yt Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Strict counterpart with no tolerance: a point less than EqualLimit above the line is "above"
    ''' here and also "on or below" in PointIsOnOrBelowLineSegment.
    ''' </summary>
    Public Shared Function PointIsAboveLineSegment(ByVal pt As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal x1 As Double, ByVal y1 As Double, _
                                             ByVal x2 As Double, ByVal y2 As Double) As Boolean
        Dim yt As Double
        yt = y1 + (y2 - y1) * (pt.X - x1) / (x2 - x1)
        If pt.Y > yt Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Bottom-left Y on a circular slip surface is the lower intersection of x = leftX with the
    ''' circle. Example: center (5,10), radius 5, leftX=2 gives dst=-3, sqrt(25-9)=4 and
    ''' bottomLeftY=6. When leftX is at or beyond one radius from the center, the center's Y is
    ''' used.
    ''' </summary>
    Public Shared Sub Slice_BottomeLeft_Y_Circle(ByVal sli As Slice2D, ByVal mas As SlidingMass2D, ByVal svFEDataSource As SYMENIAFrontEndModelSource)
        Dim dst As Double
        dst = sli.leftX - mas.RotationCenter.X
        If Math.Abs(dst) < mas.SlipRadius Then
            sli.bottomLeftY = mas.RotationCenter.Y - Math.Sqrt(mas.SlipRadius * mas.SlipRadius - dst * dst)
        Else
            sli.bottomLeftY = mas.RotationCenter.Y
        End If
        ' With composite surfaces enabled, a circle point below the model's lower boundary at
        ' leftX is raised to that boundary, and blnBasecomposite marks the slice.
        If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnCompositeIncluded Then
            Dim tempy As Double
            tempy = BottomY_FromBoundary_X(sli.leftX, svFEDataSource.GroundSurfaceEdgeList, svFEDataSource.EdgeList)
            If sli.bottomLeftY < tempy Then
                sli.bottomLeftY = tempy
                sli.blnBasecomposite = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Bottom-left Y from the first slip-surface segment whose X range (min, max] holds leftX, by
    ''' linear interpolation; a segment narrower than calculate_error gives its lower endpoint's Y.
    ''' A leftX equal to the smallest vertex X lies in no range, so bottomLeftY is left unchanged.
    ''' </summary>
    Public Shared Sub Slice_BottomeLeft_Y_NonCircle(ByVal sli As Slice2D, ByVal mas As SlidingMass2D, ByVal svFEDataSource As SYMENIAFrontEndModelSource)
        Dim i As Integer
        Dim FullySpecificSurface As Slope_DEF.FullySpecified_Surface
        Dim pt1 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt2 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        FullySpecificSurface = mas.aFullySpecifiedSurface
        For i = 0 To FullySpecificSurface.nVertex - 2
            pt1 = FullySpecificSurface.pVertex(i)
            pt2 = FullySpecificSurface.pVertex(i + 1)
            If sli.leftX > Math.Min(pt1.X, pt2.X) AndAlso sli.leftX <= Math.Max(pt1.X, pt2.X) Then
                If Math.Abs(pt1.X - pt2.X) > calculate_error Then
                    sli.bottomLeftY = (pt2.Y - pt1.Y) / (pt2.X - pt1.X) * (sli.leftX - pt1.X) + pt1.Y
                    Exit Sub
                Else
                    sli.bottomLeftY = Math.Min(pt2.Y, pt1.Y)
                    Exit Sub
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Top-left point for a slice side inclined at slope k.
    ''' TopLeftPoint_From_GroundSurface_NonVertical sets Sarma_Slice.topLeftXi and topLeftY from the
    ''' ground, then the fluid layer and water line are probed at that X. A fluid layer above the
    ''' ground only records topLeftNoStrengthY and the region index, while a higher water line
    ''' raises topLeftY itself.
    ''' </summary>
    Public Shared Sub Slice_TopLeft_Point_NonVertical(ByVal s As Slice2D, ByVal RapidDrawdownStage As RAPID_DRAWDOWN_STAGES, ByVal svFEDataSource As SYMENIAFrontEndModelSource, ByVal k As Double)
        Dim x As Double
        Dim tempy As Double, TempY1 As Double
        Dim RegionIndex As Integer

        TopLeftPoint_From_GroundSurface_NonVertical(s, svFEDataSource.GroundSurfaceEdgeList, svFEDataSource.EdgeList, k)


        x = s.Sarma_Slice.topLeftXi


        ' -1 marks that no fluid region lies above the slice top, the same marker
        ' TopY_From_NoStrengthRegion uses.
        s.noStrengthLayerRegionIndex = -1

        ' TopY_From_NoStrengthRegion loops over FluidLayerRegionIndexes without a Nothing check,
        ' so this guard must come before the call.
        If svFEDataSource.slpSlope2D.FluidLayerRegionIndexes IsNot Nothing AndAlso svFEDataSource.slpSlope2D.FluidLayerRegionIndexes.Count > 0 Then
            If TopY_From_NoStrengthRegion(x, TempY1, RegionIndex, svFEDataSource) Then
                If s.topLeftY < TempY1 Then
                    s.topLeftNoStrengthY = TempY1
                    s.noStrengthLayerRegionIndex = RegionIndex
                End If
            End If
        End If

        If TopY_From_WaterLine(x, tempy, RapidDrawdownStage, svFEDataSource) Then
            If s.topLeftY < tempy Then
                s.topLeftY = tempy
            End If
        End If
    End Sub
    ''' <summary>
    ''' Vertical-side top-left: x is the Sarma top X when that method is selected, so that value
    ''' must already be computed, and leftX otherwise. The ground Y seeds all three top values; the
    ''' fluid test then compares against that ground value, before any water raise, and the water
    ''' line can only lift topLeftY. Example: ground 10, fluid top 12 and water 11 give
    ''' topLeftNoStrengthY=12 with the index set, and topLeftY=11.
    ''' </summary>
    Public Shared Sub Slice_TopLeft_Y(ByVal s As Slice2D, ByVal RapidDrawdownStage As RAPID_DRAWDOWN_STAGES, ByVal svFEDataSource As SYMENIAFrontEndModelSource)
        Dim x As Double
        Dim tempy As Double, TempY1 As Double
        Dim RegionIndex As Integer

        If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(Constant.METHOD_INDEX.Sarma) Then
            x = s.Sarma_Slice.topLeftXi
        Else
            x = s.leftX
        End If
        s.topleftGroundY = TopLeftY_From_GroundSurface(x, svFEDataSource.GroundSurfaceEdgeList, svFEDataSource.EdgeList)
        s.topLeftY = s.topleftGroundY
        s.topLeftNoStrengthY = s.topleftGroundY
        s.noStrengthLayerRegionIndex = -1

        If svFEDataSource.slpSlope2D.FluidLayerRegionIndexes IsNot Nothing AndAlso svFEDataSource.slpSlope2D.FluidLayerRegionIndexes.Count > 0 Then
            If TopY_From_NoStrengthRegion(x, TempY1, RegionIndex, svFEDataSource) Then
                If s.topLeftY < TempY1 Then
                    s.topLeftNoStrengthY = TempY1
                    s.noStrengthLayerRegionIndex = RegionIndex
                End If
            End If
        End If

        If TopY_From_WaterLine(x, tempy, RapidDrawdownStage, svFEDataSource) Then
            If s.topLeftY < tempy Then
                s.topLeftY = tempy
            End If
        End If

    End Sub

    ''' <summary>
    ''' Lifts a bottom Y to the top of a bedrock polygon that contains (x,y). In each bedrock region
    ''' the polygons are scanned from the last, and only the first one containing the point is used.
    ''' That polygon gives its highest crossing above y plus calculate_error, or y plus
    ''' calculate_error when there is none, and newY takes it if it is higher. newY carries across
    ''' regions, so the largest lift wins. Returns True when newY was raised; otherwise the default
    ''' False, with newY equal to y.
    ''' </summary>
    Public Shared Function Slice_Bottom_Y_BedRock(ByVal svFEDataSource As SYMENIAFrontEndModelSource, ByVal x As Double, ByVal y As Double, ByRef newY As Double) As Boolean
        Dim aRegion As OneRegion
        Dim aPolygon As OneRegionPolygon
        Dim IntersectPoints As List(Of Double)
        Dim i As Integer, k As Integer
        Dim p As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim tempdy As Double

        p.X = x : p.Y = y
        newY = y
        ' Without bedrock regions the input Y comes back unchanged.
        If svFEDataSource.slpSlope2D.bedRockLayerRegionIndexes Is Nothing Then Exit Function
        For i = 0 To svFEDataSource.slpSlope2D.bedRockLayerRegionIndexes.Count - 1
            aRegion = svFEDataSource.RegionInfoList(svFEDataSource.slpSlope2D.bedRockLayerRegionIndexes(i))
            ' Exit For below leaves only this polygon loop; the next bedrock region is still
            ' checked.
            For k = aRegion.PolygonList.Count - 1 To 0 Step -1
                aPolygon = aRegion.PolygonList(k)

                If SYMENIAUtilities.Geometry.PointInsidePolygonIncludeBoundary(aPolygon.pVertex, aPolygon.nVertex, p.X, p.Y, False, False, -1) Then
                    IntersectPoints = IntersectPointsInPolygon(aPolygon, p)
                    If Not IntersectPoints Is Nothing AndAlso IntersectPoints.Count > 0 Then
                        ' IntersectPointsInPolygon returns ascending Y, so the last entry is the
                        ' highest crossing; calculate_error puts the new Y just above it. Example:
                        ' y=3 inside a polygon whose top at x is 8 gives newY = 8 +
                        ' calculate_error.
                        tempdy = calculate_error + IntersectPoints(IntersectPoints.Count - 1)
                        If tempdy <= newY Then
                            Exit For
                        Else
                            newY = tempdy
                            Slice_Bottom_Y_BedRock = True
                            Exit For
                        End If
                    Else
                        tempdy = calculate_error + y
                        If tempdy <= newY Then
                            Exit For
                        Else
                            newY = tempdy
                            Slice_Bottom_Y_BedRock = True
                            Exit For
                        End If

                    End If
                End If
            Next k
        Next i
    End Function

    ''' <summary>
    ''' Water-line Y at x for a rapid-drawdown stage: the first stage reads the first entry of
    ''' WaterTable2DInfoList, the second and third stages read the first entry of
    ''' WaterTable2DInfoList_Final, and any other stage has no line. Only that one water table is
    ''' consulted. Returns False when Has_WaterTableLine reports none or the chosen line does not
    ''' cover x.
    ''' </summary>
    Public Shared Function TopY_From_WaterLine(ByVal x As Double, ByRef topY As Double, ByVal RapidDrawdownStage As RAPID_DRAWDOWN_STAGES, ByVal svFEDataSource As SYMENIAFrontEndModelSource) As Boolean
        TopY_From_WaterLine = Nothing
        If Not svFEDataSource.Has_WaterTableLine() Then
            Return False
        End If

        Dim aWatertable As OneFeature = Nothing
        If RapidDrawdownStage = Constant.RAPID_DRAWDOWN_STAGES.First_Stage Then
            If svFEDataSource.WaterTable2DInfoList.Count > 0 Then aWatertable = svFEDataSource.WaterTable2DInfoList(0)

        ElseIf RapidDrawdownStage = Constant.RAPID_DRAWDOWN_STAGES.Second_Stage OrElse RapidDrawdownStage = Constant.RAPID_DRAWDOWN_STAGES.Third_Stage Then
            If svFEDataSource.WaterTable2DInfoList_Final.Count > 0 Then aWatertable = svFEDataSource.WaterTable2DInfoList_Final(0)
        Else
            aWatertable = Nothing
        End If


        If aWatertable IsNot Nothing Then
            If TopLeftY_From_oneFeature(x, aWatertable, topY) Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Highest Y at x over all edges of all fluid-layer polygons, with edges wrapping from the last
    ''' vertex to the first, plus the index of the region that supplied it. An edge counts when x is
    ''' in (min X, max X], so edges with equal end X never match, and edges narrower than
    ''' calculate_error offer their endpoints. Example: a top edge (0,5)-(10,7) at x=5 gives 6. With
    ''' no edge covering x, it returns False, with topY at Double.MinValue and the index at -1.
    ''' </summary>
    Public Shared Function TopY_From_NoStrengthRegion(ByVal x As Double, ByRef topY As Double, ByRef noStrengthLayerRegionIndex As Integer, ByVal svFEDataSource As SYMENIAFrontEndModelSource) As Boolean
        Dim tempy As Double
        Dim aRap As OneRegionPoint
        Dim aRap1 As OneRegionPoint
        Dim aPolygon As OneRegionPolygon
        Dim aRegion As OneRegion
        Dim i As Integer, j As Integer, k As Integer

        topY = System.Double.MinValue
        noStrengthLayerRegionIndex = -1
        For i = 0 To svFEDataSource.slpSlope2D.FluidLayerRegionIndexes.Count - 1
            aRegion = svFEDataSource.RegionInfoList(svFEDataSource.slpSlope2D.FluidLayerRegionIndexes(i))
            For j = 0 To aRegion.PolygonList.Count - 1
                aPolygon = aRegion.PolygonList(j)
                For k = 0 To aPolygon.nVertex - 1
                    aRap = aPolygon.pVertex(k)
                    aRap1 = aPolygon.pVertex((k + 1) Mod aPolygon.nVertex)
                    If x > Math.Min(aRap.X, aRap1.X) AndAlso x <= Math.Max(aRap.X, aRap1.X) Then
                        If Math.Abs(aRap.X - aRap1.X) > calculate_error Then
                            tempy = (x - aRap.X) * (aRap1.Y - aRap.Y) / (aRap1.X - aRap.X) + aRap.Y
                            If tempy > topY Then
                                topY = tempy
                                noStrengthLayerRegionIndex = svFEDataSource.slpSlope2D.FluidLayerRegionIndexes(i)
                            End If
                        Else
                            If aRap.Y > topY Then
                                topY = aRap.Y
                                noStrengthLayerRegionIndex = svFEDataSource.slpSlope2D.FluidLayerRegionIndexes(i)
                            End If
                            If aRap1.Y > topY Then
                                topY = aRap1.Y
                                noStrengthLayerRegionIndex = svFEDataSource.slpSlope2D.FluidLayerRegionIndexes(i)
                            End If
                        End If
                    End If
                Next k
            Next j
        Next i

        If noStrengthLayerRegionIndex = -1 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Finds where a line of slope k from the slice's bottom-left point meets the Upper ground
    ''' surface. It keeps the nearest crossing that is at or above bottomLeftY and stores it as the
    ''' Sarma top-left point and in all three top Y values. Each ground edge is first ordered left
    ''' to right. A far point on the line is put at the height of the edge's higher endpoint, or for
    ''' k = 0 at the edge's left X on the horizontal, and the segment from it to the bottom-left
    ''' point is intersected with the edge. Example: bottom-left (0,0), k=2, edge (1,4)-(3,4): the
    ''' far point is (2,4) and the crossing (2,4) has squared distance 20.
    ''' </summary>
    Public Shared Sub TopLeftPoint_From_GroundSurface_NonVertical(ByVal s As Slice2D, ByVal GroundSurfaceEdgeList As List(Of Integer), ByVal EdgeList As List(Of GeneralDEF.Edge), ByVal k As Double)
        Dim x As Double, y As Double
        Dim i, n As Integer
        Dim faceEdge As GeneralDEF.Edge
        Dim a2, b2 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim cp As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim c0 As Double
        Dim minDistance As Double, distance As Double
        Dim ret_point As SVCommon.Geometry.SIMPLE_2D_POINT_D

        n = GroundSurfaceEdgeList.Count

        ' c0 is the intercept of y = k*x + c0 through (leftX, bottomLeftY), so the far point's x
        ' is solved as (y - c0)/k.
        c0 = s.bottomLeftY - k * s.leftX
        minDistance = System.Double.MaxValue

        For i = 0 To n - 1
            faceEdge = EdgeList(GroundSurfaceEdgeList(i) - 1)
            If faceEdge.Position = EDGE_POSITION.Upper Then
                a2 = faceEdge.Point1
                b2 = faceEdge.Point2
                If a2.X > b2.X Then
                    Dim swapPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D = a2
                    a2 = b2 : b2 = swapPoint
                End If
                If k = 0 Then
                    x = a2.X
                    y = s.bottomLeftY

                ElseIf a2.Y > b2.Y Then
                    y = a2.Y
                    x = (y - c0) / k
                Else
                    y = b2.Y
                    x = (y - c0) / k
                End If
                If twoLineSegmentsIntersect(a2, b2, New SVCommon.Geometry.SIMPLE_2D_POINT_D(x, y), New SVCommon.Geometry.SIMPLE_2D_POINT_D(s.leftX, s.bottomLeftY), ret_point) Then
                    x = ret_point.X
                    ' The crossing must lie within the edge's X span and not below the slice
                    ' bottom; squared distance is enough to pick the nearest.
                    If x >= a2.X AndAlso x <= b2.X AndAlso ret_point.Y >= s.bottomLeftY Then
                        distance = (s.leftX - ret_point.X) * (s.leftX - ret_point.X) + (s.bottomLeftY - ret_point.Y) * (s.bottomLeftY - ret_point.Y)
                        If minDistance > distance Then
                            minDistance = distance
                            cp = ret_point
                        End If
                    End If
                End If
            End If
        Next i
        ' When no edge produced a crossing, cp keeps its default value, and that is what is
        ' written to the slice.
        s.Sarma_Slice.topLeftXi = cp.X : s.topLeftY = cp.Y
        s.topLeftNoStrengthY = s.topLeftY : s.topleftGroundY = s.topLeftY
    End Sub

    ''' <summary>
    ''' Each Upper edge is ordered left to right and tested with inclusive X bounds. A topX equal to
    ''' the left X takes that endpoint's Y, even on a vertical edge. Other edges narrower than
    ''' EqualLimit give the midpoint of their ends, and the rest are interpolated; the highest value
    ''' wins. Returns Double.MinValue when no Upper edge covers topX. Example: edges (0,10)-(5,10)
    ''' and (5,10)-(10,5) at topX=7.5 give 7.5.
    ''' </summary>
    Public Shared Function TopLeftY_From_GroundSurface(ByVal topX As Double, ByVal GroundSurfaceEdgeList As List(Of Integer), ByVal EdgeList As List(Of GeneralDEF.Edge)) As Double
        '************************************************************************************************************
        '* Purpose: find the y coordinate of the ground surface (ground surface edges) given x coordinate
        '* Outputs:
        '       function-> TopLeftY_From_GroundSurface: y coordinate of the ground surface (ground surface edges) given x coordinate
        '************************************************************************************************************
        Dim temp_y_coord As Double
        Dim i, n As Integer
        Dim a1 As SVCommon.Geometry.SIMPLE_2D_POINT_D, b1 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim faceEdge As GeneralDEF.Edge

        TopLeftY_From_GroundSurface = System.Double.MinValue
        n = GroundSurfaceEdgeList.Count
        For i = 0 To n - 1
            faceEdge = EdgeList(GroundSurfaceEdgeList(i) - 1)
            If faceEdge.Position = EDGE_POSITION.Upper Then
                a1 = faceEdge.Point1
                b1 = faceEdge.Point2
                If a1.X > b1.X Then
                    Dim Temp_a As SVCommon.Geometry.SIMPLE_2D_POINT_D
                    Temp_a = a1
                    a1 = b1
                    b1 = Temp_a
                End If
                If topX >= a1.X AndAlso topX <= b1.X Then
                    If topX = a1.X Then
                        If a1.Y > TopLeftY_From_GroundSurface Then
                            TopLeftY_From_GroundSurface = a1.Y
                        End If
                    ElseIf Math.Abs(b1.X - a1.X) < Constant.EqualLimit Then
                        If (a1.Y + b1.Y) / 2 > TopLeftY_From_GroundSurface Then TopLeftY_From_GroundSurface = (a1.Y + b1.Y) / 2
                    Else
                        temp_y_coord = a1.Y + (topX - a1.X) * (b1.Y - a1.Y) / (b1.X - a1.X)
                        If temp_y_coord > TopLeftY_From_GroundSurface Then TopLeftY_From_GroundSurface = temp_y_coord
                    End If
                End If
            End If
        Next i
    End Function

    ''' <summary>
    ''' Lowest Y of the Lower ground edges covering x (inclusive), with edges narrower than
    ''' EqualLimit giving their lower end. When no Lower edge covers x, the smallest endpoint Y over
    ''' all ground edges is returned, and Double.MaxValue if the list is empty. Example: a Lower
    ''' edge (0,-5)-(10,-5) probed at x=20 falls back to the lowest endpoint, -5 if nothing is
    ''' lower.
    ''' </summary>
    Public Shared Function BottomY_FromBoundary_X(ByVal x As Double, ByVal GroundSurfaceEdgeList As List(Of Integer), ByVal EdgeList As List(Of GeneralDEF.Edge)) As Double
        Dim temp_y_coord As Double
        Dim i As Integer
        Dim theEdge As GeneralDEF.Edge
        Dim a1 As SVCommon.Geometry.SIMPLE_2D_POINT_D, b1 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        BottomY_FromBoundary_X = System.Double.MaxValue
        Const max = System.Double.MaxValue
        Dim lowY As Double = System.Double.MaxValue
        'find y of lower edges at x
        For i = 0 To GroundSurfaceEdgeList.Count - 1
            theEdge = EdgeList(GroundSurfaceEdgeList(i) - 1)
            ' lowY tracks the lowest endpoint of every ground edge, whatever its Position, for the
            ' fallback below.
            If lowY > Math.Min(theEdge.Point1.Y, theEdge.Point2.Y) Then
                lowY = Math.Min(theEdge.Point1.Y, theEdge.Point2.Y)
            End If
            If (theEdge.Position = EDGE_POSITION.Lower) Then
                a1 = theEdge.Point1
                b1 = theEdge.Point2
                If x >= Math.Min(a1.X, b1.X) AndAlso x <= Math.Max(a1.X, b1.X) Then
                    If Math.Abs(b1.X - a1.X) < Constant.EqualLimit Then
                        temp_y_coord = Math.Min(a1.Y, b1.Y)
                    Else
                        temp_y_coord = a1.Y + (x - a1.X) * (b1.Y - a1.Y) / (b1.X - a1.X)
                    End If
                    If temp_y_coord < BottomY_FromBoundary_X Then BottomY_FromBoundary_X = temp_y_coord
                End If
            End If
        Next i
        If BottomY_FromBoundary_X = max Then
            BottomY_FromBoundary_X = lowY
        End If

    End Function
    ''' <summary>
    ''' Y of the polyline at x from the first segment whose inclusive X range holds x, so at a
    ''' shared vertex the earlier segment answers; a segment narrower than EqualLimit gives its
    ''' upper end. Returns False and leaves TopY untouched when x lies outside the polyline.
    ''' </summary>
    Public Shared Function TopLeftY_From_oneFeature(ByVal x As Double, ByVal aWatertable As OneFeature, ByRef TopY As Double) As Boolean
        Dim j As Integer
        Dim a1 As OneRegionPoint, b1 As OneRegionPoint

        For j = 0 To aWatertable.Polyline.nVertex - 2
            a1 = aWatertable.Polyline.pVertex(j)
            b1 = aWatertable.Polyline.pVertex(j + 1)
            If x >= Math.Min(a1.X, b1.X) AndAlso x <= Math.Max(a1.X, b1.X) Then
                If Math.Abs(b1.X - a1.X) < Constant.EqualLimit Then
                    TopY = Math.Max(b1.Y, a1.Y)

                Else
                    TopY = a1.Y + (x - a1.X) * (b1.Y - a1.Y) / (b1.X - a1.X)
                End If
                Return True
            End If
        Next j
        Return False
    End Function

    ''' <summary>
    ''' Highest Upper ground Y at x, also reporting whether a nearly vertical Upper edge sits at x
    ''' and the lowest Y among such edges. Example at x=5: a vertical edge (5,2)-(5,8) and a sloping
    ''' edge reaching 8 give 8, blnHasVerticalY True and VerticalYLower 2. Returns Double.MinValue
    ''' when no Upper edge covers x.
    ''' </summary>
    Public Shared Function TopY_From_GroundSurfaceX_blnVerticalYLower(ByVal x As Double, ByVal GroundSurfaceEdgeList As List(Of Integer), _
          ByVal EdgeList As List(Of GeneralDEF.Edge), ByRef blnHasVerticalY As Boolean, ByRef VerticalYLower As Double) As Double
        Dim temp_y_coord As Double, i, n As Integer
        Dim faceEdge As GeneralDEF.Edge
        n = GroundSurfaceEdgeList.Count
        Dim ymax As Double, temp_y_coordV As Double
        Dim a1 As SVCommon.Geometry.SIMPLE_2D_POINT_D, b1 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        blnHasVerticalY = False
        VerticalYLower = System.Double.MaxValue
        TopY_From_GroundSurfaceX_blnVerticalYLower = System.Double.MinValue
        ymax = System.Double.MinValue
        temp_y_coordV = Double.MaxValue

        temp_y_coord = Double.MaxValue
        For i = 0 To n - 1
            faceEdge = EdgeList(GroundSurfaceEdgeList(i) - 1)
            If faceEdge.Position = EDGE_POSITION.Upper Then
                a1 = faceEdge.Point1
                b1 = faceEdge.Point2
                If x >= Math.Min(a1.X, b1.X) AndAlso x <= Math.Max(a1.X, b1.X) Then
                    If Math.Abs(b1.X - a1.X) < Constant.EqualLimit Then
                        temp_y_coord = Math.Max(a1.Y, b1.Y)
                        temp_y_coordV = Math.Min(a1.Y, b1.Y)
                        blnHasVerticalY = True
                        If temp_y_coord > ymax Then ymax = temp_y_coord
                        If temp_y_coordV < VerticalYLower Then VerticalYLower = temp_y_coordV
                    Else
                        temp_y_coord = a1.Y + (x - a1.X) * (b1.Y - a1.Y) / (b1.X - a1.X)
                        If temp_y_coord > ymax Then ymax = temp_y_coord
                    End If
                End If
            End If
        Next i
        Return ymax
    End Function


    ''' <summary>
    ''' Top ground Y above thePoint over all ground edges, whatever their Position, with
    ''' blnVerticalTop set when a nearly vertical edge supplies it. A point strictly inside a
    ''' vertical edge's Y span returns its own Y. blnVerticalTop is not reset here, so its starting
    ''' value comes from the caller. A sloping edge replaces the result only when strictly higher,
    ''' while a vertical edge's top also wins ties.
    ''' </summary>
    Private Shared Function TopY_From_GroundSurfaceX_blnVerticalTop(ByVal thePoint As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal GroundSurfaceEdgeList As List(Of Integer), _
             ByVal EdgeList As List(Of GeneralDEF.Edge), ByRef blnVerticalTop As Boolean) As Double
        Dim temp_y_coord As Double
        Dim i, n As Integer
        Dim faceEdge As GeneralDEF.Edge
        Dim a1 As SVCommon.Geometry.SIMPLE_2D_POINT_D, b1 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim blnProcessed As Boolean
        Dim temp_ymax As Double
        blnProcessed = False
        n = GroundSurfaceEdgeList.Count
        temp_ymax = System.Double.MinValue
        Dim ret_y As Double
        TopY_From_GroundSurfaceX_blnVerticalTop = System.Double.MinValue
        ret_y = System.Double.MinValue
        temp_y_coord = System.Double.MinValue

        For i = 0 To n - 1
            faceEdge = EdgeList(GroundSurfaceEdgeList(i) - 1)
            a1 = faceEdge.Point1
            b1 = faceEdge.Point2
            If a1.X > b1.X Then
                Dim temp_a As SVCommon.Geometry.SIMPLE_2D_POINT_D
                temp_a = a1
                a1 = b1
                b1 = temp_a
            End If
            ' Until the point has been found inside a vertical edge, any edge covering thePoint.X
            ' is considered; after that, only edges vertical at thePoint.X are, so later sloping
            ' edges cannot replace the point's own Y.
            If (Not blnProcessed AndAlso thePoint.X >= a1.X AndAlso thePoint.X <= b1.X) OrElse (Math.Abs(thePoint.X - a1.X) <= Constant.EqualLimit AndAlso Math.Abs(thePoint.X - b1.X) <= Constant.EqualLimit) Then
                If Math.Abs(b1.X - a1.X) < Constant.EqualLimit Then
                    If thePoint.X >= a1.X AndAlso thePoint.X <= b1.X AndAlso thePoint.Y < Math.Max(a1.Y, b1.Y) AndAlso thePoint.Y > Math.Min(a1.Y, b1.Y) Then
                        blnVerticalTop = True
                        ret_y = thePoint.Y
                        blnProcessed = True
                    Else
                        temp_y_coord = Math.Max(a1.Y, b1.Y)
                        If temp_y_coord >= ret_y Then
                            ret_y = temp_y_coord
                            blnVerticalTop = True
                        End If
                    End If
                Else
                    temp_y_coord = a1.Y + (thePoint.X - a1.X) * (b1.Y - a1.Y) / (b1.X - a1.X)
                    If temp_y_coord > ret_y Then
                        ret_y = temp_y_coord
                        blnVerticalTop = False
                    End If
                End If
            End If
        Next i
        Return ret_y
    End Function

    ''' <summary>
    ''' Linear interpolation at x on the line through the two points, extrapolating outside them; a
    ''' width below calculate_error returns y1. Example: x=3 on (0,0)-(6,12) gives 6.
    ''' </summary>
    Public Shared Function Y_From_TwoPoints(ByVal x As Double, ByVal x1 As Double, ByVal y1 As Double, _
        ByVal x2 As Double, ByVal y2 As Double) As Double
        If Math.Abs(x2 - x1) < Constant.calculate_error Then
            Y_From_TwoPoints = y1
        Else
            Y_From_TwoPoints = (y2 - y1) * (x - x1) / (x2 - x1) + y1
        End If
    End Function

    ''' <summary>
    ''' Y of the fully specified slip surface at x from the first segment covering x (inclusive).
    ''' When x lies outside every segment, a message box is shown and 0, the function default, is
    ''' returned.
    ''' </summary>
    Public Shared Function Y_From_FullySlipsurface(ByVal x As Double, ByVal aFullySlipSurface As FullySpecified_Surface) As Double
        Dim i As Integer
        For i = 0 To aFullySlipSurface.nVertex - 2
            If x >= Math.Min(aFullySlipSurface.pVertex(i).X, aFullySlipSurface.pVertex(i + 1).X) AndAlso _
                    x <= Math.Max(aFullySlipSurface.pVertex(i).X, aFullySlipSurface.pVertex(i + 1).X) Then
                Return Y_From_TwoPoints(x, aFullySlipSurface.pVertex(i).X, aFullySlipSurface.pVertex(i).Y, aFullySlipSurface.pVertex(i + 1).X, aFullySlipSurface.pVertex(i + 1).Y)
            End If
        Next i
        MessageBox.Show(GlobalSettings.Language.Translate("YCouldNotFoundInAFullySlipSurfaceSurface"), GlobalSettings.Language.Translate("Geometry/Y_From_FullySlipsurface"), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Function

    ''' <summary>
    ''' TopPoint gets aPoint.X and the top Y found above aPoint. The flag starts False through its
    ''' local default, so the result is True only when a vertical ground edge supplied that Y.
    ''' </summary>
    Public Shared Function aPointHasVerticalSlopeTop(ByVal aPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal GroundSurfaceEdgeList As List(Of Integer), ByVal EdgeList As List(Of GeneralDEF.Edge), ByRef TopPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D) As Boolean
        Dim blnHasVerticalTop As Boolean
        TopPoint.Y = TopY_From_GroundSurfaceX_blnVerticalTop(aPoint, GroundSurfaceEdgeList, EdgeList, blnHasVerticalTop)
        TopPoint.X = aPoint.X
        Return blnHasVerticalTop
    End Function


    ''' <summary>
    ''' Intersects the circle (cx, cy, r) with the ground surface. Crossings with Upper edges give
    ''' leftPoint and rightPoint; crossings with Lower edges give midPoint1 and midPoint2 and set
    ''' blnHasMid. Each list is sorted with QuickSortIncreasing_Point2D: with exactly two entries
    ''' both are used, with more the first two for Left_To_Right and the last two otherwise. Returns
    ''' True only when there are at least two Upper crossings, otherwise leaving leftPoint and
    ''' rightPoint as passed in; a Nothing edge list gives False.
    ''' </summary>
    Public Shared Function SlopeCircleCutOff(ByVal SlipSurfaceDirection As Constant.SLOPE_DIRECTION, _
                                      ByVal GroundSurfaceEdgeList As List(Of Integer), ByVal EdgeList As List(Of GeneralDEF.Edge), _
                                      ByVal cx As Double, ByVal cy As Double, ByVal r As Double _
                                     , ByRef leftPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByRef rightPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D _
                                     , ByRef midPoint1 As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByRef midPoint2 As SVCommon.Geometry.SIMPLE_2D_POINT_D _
                                     , ByRef blnHasMid As Boolean) As Boolean
        Dim i, count As Integer
        Dim anEdge As GeneralDEF.Edge
        Dim pt1 As SVCommon.Geometry.SIMPLE_2D_POINT_D, pt2 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt3 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim x1, y1, x2, y2 As Double
        Dim temp As New List(Of SVCommon.Geometry.SIMPLE_2D_POINT_D), temp2 As New List(Of SVCommon.Geometry.SIMPLE_2D_POINT_D)
        blnHasMid = False
        If GroundSurfaceEdgeList Is Nothing Then Return False
        For i = 0 To GroundSurfaceEdgeList.Count - 1
            anEdge = EdgeList(GroundSurfaceEdgeList(i) - 1)
            If anEdge.Position = EDGE_POSITION.Upper Then
                pt1 = anEdge.Point1
                pt2 = anEdge.Point2
                If SYMENIAUtilities.Geometry.LineSegmentCircleIntersected(pt1.X, pt1.Y, pt2.X, pt2.Y, cx, cy, r, x1, y1, x2, y2, count) Then
                    pt3.X = x1
                    pt3.Y = y1
                    If Not temp.Contains(pt3) Then temp.Add(pt3)
                    ' The second crossing is stored only when it differs from the first by at
                    ' least 0.001 in X or Y, so two crossings closer than that on both axes count
                    ' once.
                    If Math.Abs(x1 - x2) >= 0.001 OrElse Math.Abs(y1 - y2) >= 0.001 Then
                        pt3.X = x2
                        pt3.Y = y2
                        If Not temp.Contains(pt3) Then temp.Add(pt3)
                    End If
                End If
            End If
            If anEdge.Position = EDGE_POSITION.Lower Then
                pt1 = anEdge.Point1
                pt2 = anEdge.Point2
                If SYMENIAUtilities.Geometry.LineSegmentCircleIntersected(pt1.X, pt1.Y, pt2.X, pt2.Y, cx, cy, r, x1, y1, x2, y2, count) Then
                    pt3.X = x1
                    pt3.Y = y1
                    If Not temp2.Contains(pt3) Then temp2.Add(pt3)
                    If Math.Abs(x1 - x2) >= 0.001 OrElse Math.Abs(y1 - y2) >= 0.001 Then
                        pt3.X = x2
                        pt3.Y = y2
                        If Not temp2.Contains(pt3) Then temp2.Add(pt3)
                    End If
                End If
            End If
        Next i

        If temp2.Count >= 2 Then
            SYMENIAUtilities.Algorithms.QuickSortIncreasing_Point2D(temp2, 0, temp2.Count - 1)
            If temp2.Count = 2 Then
                midPoint1.X = temp2(0).X : midPoint1.Y = temp2(0).Y
                midPoint2.X = temp2(1).X : midPoint2.Y = temp2(1).Y
            ElseIf SlipSurfaceDirection = SLOPE_DIRECTION.Left_To_Right Then
                midPoint1.X = temp2(0).X : midPoint1.Y = temp2(0).Y
                midPoint2.X = temp2(1).X : midPoint2.Y = temp2(1).Y
            Else
                midPoint1.X = temp2(temp2.Count - 2).X : midPoint1.Y = temp2(temp2.Count - 2).Y
                midPoint2.X = temp2(temp2.Count - 1).X : midPoint2.Y = temp2(temp2.Count - 1).Y
            End If
            blnHasMid = True
        End If
        If temp.Count >= 2 Then
            SYMENIAUtilities.Algorithms.QuickSortIncreasing_Point2D(temp, 0, temp.Count - 1)
            If temp.Count = 2 Then
                leftPoint.X = temp(0).X : leftPoint.Y = temp(0).Y
                rightPoint.X = temp(1).X : rightPoint.Y = temp(1).Y
            ElseIf SlipSurfaceDirection = SLOPE_DIRECTION.Left_To_Right Then
                leftPoint.X = temp(0).X : leftPoint.Y = temp(0).Y
                rightPoint.X = temp(1).X : rightPoint.Y = temp(1).Y
            Else
                leftPoint.X = temp(temp.Count - 2).X : leftPoint.Y = temp(temp.Count - 2).Y
                rightPoint.X = temp(temp.Count - 1).X : rightPoint.Y = temp(temp.Count - 1).Y
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Chains the Upper ground edges into one ordered polyline and stores it as
    ''' slpSlope2D.OrderedGroundSurfacePointList. The first Upper edge found seeds the chain left to
    ''' right. Later passes attach any unused Upper edge whose endpoint matches the head or tail
    ''' within 0.0001, adding its other endpoint there. Passes repeat until one attaches nothing, so
    ''' the edges may be listed in any order, but an edge that never touches the chain is left out.
    ''' At least one Upper edge must exist, since the chain's first point is read afterwards.
    ''' </summary>
    Public Shared Sub GenerateOrderedTopGroundSurfaceEdges(ByVal svDataSource As SYMENIAFrontEndModelSource)
        Dim pt1 As SVCommon.Geometry.SIMPLE_2D_POINT_D, pt2 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim pt3 As SVCommon.Geometry.SIMPLE_2D_POINT_D, pt4 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim anEdge As GeneralDEF.Edge
        Dim fList As List(Of Integer) = New List(Of Integer)
        Dim i As Integer, b As Boolean = True
        Dim GroundSurfacePoints As List(Of SVCommon.Geometry.SIMPLE_2D_POINT_D) = New List(Of SVCommon.Geometry.SIMPLE_2D_POINT_D)

        ' b records whether the pass attached an edge, and a pass with no attachment ends the
        ' loop. fList holds positions in GroundSurfaceEdgeList, not edge numbers, of edges already
        ' used.
        While b
            b = False
            For i = 0 To svDataSource.GroundSurfaceEdgeList.Count - 1
                If Not fList.Contains(i) Then
                    anEdge = svDataSource.EdgeList(svDataSource.GroundSurfaceEdgeList(i) - 1)
                    If anEdge.Position = EDGE_POSITION.Upper Then
                        pt1 = anEdge.Point1
                        pt2 = anEdge.Point2
                        If GroundSurfacePoints.Count = 0 Then
                            b = True
                            fList.Add(i)
                            If pt1.X <= pt2.X Then
                                GroundSurfacePoints.Add(pt1)
                                GroundSurfacePoints.Add(pt2)
                            ElseIf pt1.X > pt2.X Then
                                GroundSurfacePoints.Add(pt2)
                                GroundSurfacePoints.Add(pt1)
                            End If
                        Else
                            pt3 = GroundSurfacePoints(0)
                            pt4 = GroundSurfacePoints(GroundSurfacePoints.Count - 1)
                            ' A head match prepends the edge's far end and a tail match appends
                            ' it; the head is tested first, so an edge touching both ends goes to
                            ' the head. Example: chain (0,5)...(10,2) and edge (10,2)-(15,2)
                            ' appends (15,2).
                            If Math.Abs(pt3.X - pt1.X) <= 0.0001 AndAlso Math.Abs(pt3.Y - pt1.Y) <= 0.0001 Then
                                GroundSurfacePoints.Insert(0, pt2)
                                b = True
                                fList.Add(i)
                            ElseIf Math.Abs(pt3.X - pt2.X) <= 0.0001 AndAlso Math.Abs(pt3.Y - pt2.Y) <= 0.0001 Then
                                GroundSurfacePoints.Insert(0, pt1)
                                b = True
                                fList.Add(i)
                            ElseIf Math.Abs(pt4.X - pt2.X) <= 0.0001 AndAlso Math.Abs(pt4.Y - pt2.Y) <= 0.0001 Then
                                GroundSurfacePoints.Add(pt1)
                                b = True
                                fList.Add(i)
                            ElseIf Math.Abs(pt4.X - pt1.X) <= 0.0001 AndAlso Math.Abs(pt4.Y - pt1.Y) <= 0.0001 Then
                                GroundSurfacePoints.Add(pt2)
                                b = True
                                fList.Add(i)
                            End If
                        End If

                    End If
                End If
            Next i
        End While

        pt3 = GroundSurfacePoints(0)
        pt4 = GroundSurfacePoints(GroundSurfacePoints.Count - 1)
        ' The chain can grow in either direction, so it is reversed when its first point lies
        ' right of its last, leaving it running from smaller to larger X.
        If pt3.X > pt4.X Then
            GroundSurfacePoints.Reverse()
        End If
        svDataSource.slpSlope2D.OrderedGroundSurfacePointList = GroundSurfacePoints


    End Sub

End Class
End Namespace
