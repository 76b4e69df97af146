' Geometry helpers that relate a SlipPlane to the model's top surface. IntersectWithSurface
' projects the plane's width line onto the surface as a left-to-right polyline, and
' DetectSlopeDirection builds on it by sampling surface heights on either side of the plane point.
' ProjectGapOnSurface projects a caller-given width range the same way and lifts it slightly.
' FitToSlope realigns plane normals to contour lines drawn at the planes' own elevations.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SYMENIAUtilities

Namespace SOLROTOR
Public Module PlaneActions

    Public Function DetectSlopeDirection(ByVal planeEnt As SlipPlane, ByVal dataSrc As SYMENIAFrontEndModelSource) As SLOPE_DIRECTION?
        Dim plane = planeEnt.Plane
        Dim surface = dataSrc.CompositeTopSurface

        ' See if the plane intersects the model surface
        Dim pgyIntersection = IntersectWithSurface(planeEnt, -1, surface)
        If pgyIntersection.Count < 2 Then
            ' Too few surface points to compare heights, so left-to-right is the default.
            Return SLOPE_DIRECTION.Left_To_Right
        End If

        Dim topIntersection = pgyIntersection(0)
        ' IntersectWithSurface orders the polyline from the left end, so stepVec below points from
        ' the left end toward the right.
        Dim bottomIntersection = pgyIntersection(pgyIntersection.Count - 1)

        ' Compare slope heights; step the smaller distance of the plane's intersections
        ' Use 1/4 model width as max distance, in case of very rounded model
        Dim maxPlaneDist = Math.Min((topIntersection - plane.Point).LengthXY(), (bottomIntersection - plane.Point).LengthXY())
        ' Example: ends 40 and 30 away horizontally with a 100 bounding-box diagonal give min(30,
        ' 25) = 25, so each of the 6 steps is about 4.17.
        maxPlaneDist = Math.Min(maxPlaneDist, dataSrc.ModelVolume.BoundingBox.DeltaXY.Length() / 4)

        Dim sampleCount = 6
        Dim stepVec = (bottomIntersection - topIntersection).Normalize() * (maxPlaneDist / sampleCount)

        Dim leftSampleList = New List(Of Double)
        Dim rightSampleList = New List(Of Double)
        Dim sampleAtStepDist = Sub(sampleList As List(Of Double), ByVal i As Integer, ByVal vec As SVCommon.Geometry.Vector3d)
                                   ' Try to determine surface height at major intersections
                                   Dim samplePt = plane.Point + i * vec
                                   ' Points that fall off the surface return NaN and are skipped,
                                   ' so a side can end with fewer samples.
                                   Dim sampleZ = surface.GetInterpolatedElevation(samplePt.ToVector2d())
                                   If Not Double.IsNaN(sampleZ) Then
                                       sampleList.Add(sampleZ)
                                       ' Manually add the samples with higher weight
                                       If i <= 2 Then sampleList.Add(sampleZ)
                                   End If
                               End Sub

        For i = 1 To sampleCount
            sampleAtStepDist(leftSampleList, i, -stepVec)
            sampleAtStepDist(rightSampleList, i, stepVec)
        Next

        If leftSampleList.Count = 0 OrElse rightSampleList.Count = 0 Then Return Nothing
        ' The side with the higher average height is the start of the slope; equal averages give
        ' left-to-right.
        Return If(leftSampleList.Average() >= rightSampleList.Average(), SLOPE_DIRECTION.Left_To_Right, SLOPE_DIRECTION.Right_To_Left)
    End Function

    Public Function IntersectWithSurface(ByVal ent As SlipPlane, ByVal rotationIndex As Integer, ByVal surface As SYMENIAEntities.GeometryNode) As SVCommon.Geometry.Polygon3d
        Dim plane = If(rotationIndex < 0, ent.Plane, ent.GetRotatedPlanes()(rotationIndex))
        Dim fromWidth, toWidth As SVCommon.Geometry.Vector3d
        fromWidth = plane.Right
        toWidth = plane.Right
        ' The left and right widths come from the limits for the same rotation index that picked
        ' the plane.
        Dim fromPt = plane.Point - fromWidth * ent.LimitsForRotation(rotationIndex).LeftWidth
        Dim toPt = plane.Point + toWidth * ent.LimitsForRotation(rotationIndex).RightWidth
        Dim projPgy = ModelGeometry.ProjectLineOnSurface(surface, fromPt.ToVector2d, toPt.ToVector2d)
        If projPgy Is Nothing OrElse projPgy.Count = 0 Then Return New SVCommon.Geometry.Polygon3d
        ' Projected polygon should start on left side (relative to plane normal)
        If (projPgy(0) - plane.Point).Dot(plane.Right) > 0 Then projPgy.Reverse()
        Return projPgy
    End Function

    Public Function ProjectGapOnSurface(ByVal ent As SlipPlane, ByVal surface As SYMENIAEntities.GeometryNode, ByVal gapLeft As Double, ByVal gapRight As Double) As SVCommon.Geometry.Polygon3d
        Dim plane = ent.Plane
        Dim leftGapWidth, rightGapWidth As SVCommon.Geometry.Vector3d
        leftGapWidth = plane.Right * gapLeft
        rightGapWidth = plane.Right * gapRight
        Dim fromPt = plane.Point - leftGapWidth
        Dim toPt = plane.Point + rightGapWidth
        ' The segment runs gapLeft to the left and gapRight to the right of the plane point along
        ' Right.
        Dim projPgy = ModelGeometry.ProjectLineOnSurface(surface, fromPt.ToVector2d, toPt.ToVector2d)
        If projPgy Is Nothing OrElse projPgy.Count = 0 Then Return New SVCommon.Geometry.Polygon3d
        For i = 0 To projPgy.Count - 1
            ' Each projected point is raised by 0.015, so the returned line lies just above the
            ' surface it was projected onto.
            projPgy(i).Z += 0.015
        Next

        Return projPgy
    End Function
    Public Function FitToSlope(ByVal planes As IEnumerable(Of SVCommon.Geometry.Plane3d), ByVal smoothingIterations As Integer, ByVal dataSource As SYMENIAFrontEndModelSource) As List(Of SVCommon.Geometry.Plane3d)
        Dim surface = dataSource.CompositeTopSurface
        ' Elevations are rounded to two decimals and deduplicated, so 10.004 and 9.996 share one
        ' contour at 10.00.
        Dim sampleElevs = planes.Select(Function(s) Math.Round(s.Point.Z, 2)).Distinct().ToList()
        Dim contourList = ModelGeometry.SmoothedContourLines(surface, sampleElevs, smoothingIterations, dataSource)
        Dim fittedPlanes = New List(Of SVCommon.Geometry.Plane3d)
        For Each pl In planes
            Dim elev = pl.Point.Z
            ' A contour group matches when its first point's Z is within 0.02 of the plane's
            ' unrounded elevation.
            Dim matchingGroup = contourList.FirstOrDefault(Function(cl) cl.Count > 0 AndAlso cl(0).Count > 0 AndAlso cl(0)(0).Z.IsWithinTolerance(elev, 0.02))
            If matchingGroup Is Nothing OrElse matchingGroup.Count = 0 Then
                ' Planes with no matching contour are dropped, so the result can be shorter than
                ' the input.
                Continue For
            End If

            ' Correct the normal direction
            Dim startPt = pl.Point
            Dim nearest_seg = startPt.NearestSegmentFromLines(matchingGroup, Nothing, 0, 0.000001)
            If nearest_seg.HasValue Then
                ' The new normal is the direction of the nearest contour segment, which runs along
                ' the contour.
                Dim new_normal = nearest_seg.Value.EndPoint - nearest_seg.Value.StartPoint
                ' Normal should point in same general direction as original normal
                Dim is_same_direction = new_normal.Dot(pl.Normal) >= 0
                ' Flipping keeps the new normal within 90 degrees of the original, so the plane
                ' keeps its facing side.
                pl.Normal = If(is_same_direction, new_normal, -new_normal)
            End If

            fittedPlanes.Add(pl)
        Next
        Return fittedPlanes
    End Function

End Module
End Namespace
