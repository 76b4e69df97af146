Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Extensions.ConversionExtensions
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels.EvneRa.GM2012

Namespace SVSFEModels.EvneRa.S2D
    Public Module BeddingGeometry
        ''' <summary>
        ''' Given a point defined by a set of materials, find the bedding angle by using polyline interpolation
        ''' </summary>
        ''' <param name="x">x coordinate of the point</param>
        ''' <param name="y">y coordinate of the point</param>
        ''' <param name="beds">set of materials with Bedding present</param>
        ''' <returns>the interpolated angle. Conditions for it's characteristics:
        ''' There are atleast three materials that contain polylines that have the x coordinate within the first and last point of the polyline/
        ''' If the point lies above the first polyline or below the last polyline or both (this may happen because of thickness), the angle shall be equal to 
        ''' the angle of the last or the first polyline depending on the condition (upper or lower polylines)
        ''' If the point does not lie in between two polylines, the angle is NaN.</returns>
        Public Function InterpolateBeddingAngle(ByVal x As Double, ByVal y As Double, ByVal beds As EntityCollection) As Double
            ' Collection order matters: the checks below treat the first polyline as the lowest at
            ' x and the last as the highest. Each entry must be a GeometryNode or the cast throws.
            Dim materialPolylines As Polygon2d() = beds.Select(Function(e) CType(e, GeometryNode).PointsCurrent.ToPolygon2d()).ToArray()
            Dim result As Double
            Dim curEle As Double = 0
            Dim curAngle As Double = 0

            If materialPolylines.Count = 0 Then Return Double.NaN

            ' With a single polyline, y is ignored and that polyline's angle at x is returned.
            If materialPolylines.Count = 1 Then
                If GetElevationAndAngleOnPolylineGivenX(materialPolylines(0), x, 0, curAngle) = True Then
                    Return ToDegreesFromRadians(Math.Atan(curAngle))
                    ' return the angle from the actual polyline
                Else
                    Return Double.NaN
                End If
            End If

            'Start with the first and the last polyline. If the point is on top of the top polyline or at the bottom of the bottom one return the angle of those polylines
            If GetElevationAndAngleOnPolylineGivenX(materialPolylines.First(), x, curEle, curAngle) = True AndAlso y <= curEle Then
                'The angle shall be return for all lines with the same X
                result = CDbl(ToDegreesFromRadians(Math.Atan(curAngle)))
            ElseIf GetElevationAndAngleOnPolylineGivenX(materialPolylines.Last(), x, curEle, curAngle) = True AndAlso y >= curEle Then
                ' A point at or below the first polyline takes the first polyline's angle, and a
                ' point at or above the last polyline takes the last one's. If the first polyline
                ' does not cover x, only the last check can apply.
                result = CDbl(ToDegreesFromRadians(Math.Atan(curAngle)))
            Else
                'Now the point lies inside of the layers or the x coordinate does not intersect all the polylines. Start stepping from the top.
                Dim i As Integer
                ' Finds the first polyline that covers x and lies above the point, and pairs it
                ' with the previous polyline. Polylines that do not cover x are skipped. If the
                ' previous polyline does not cover x, the result is NaN and no lower polyline is
                ' tried.
                For i = 1 To materialPolylines.Count - 1
                    Dim tempY = 0.0
                    ' The literal 0 fills the ByRef angle argument, and the value written back is
                    ' discarded.
                    If GetElevationAndAngleOnPolylineGivenX(materialPolylines(i), x, tempY, 0) = True AndAlso y < tempY Then
                        'if we have found an lower line to the point, then interpolate and break
                        result = InterpolateAngleBetweenPolylines2D(materialPolylines(i - 1), materialPolylines(i), x, y)
                        Return result
                    End If
                Next
                result = Double.NaN
            End If

            'This is the case if:
            ' a) the point x is outside of all polylines
            ' b) the point is inside of a layer, do the interpolation between the layers            
            Return result
        End Function

        ''' <summary>
        ''' Used to find an angle of a point (x,y) that belong to the layer defined by two polylines
        ''' </summary>
        ''' <param name="line1">The top polyline that defines the layer</param>
        ''' <param name="line2">The bottom polyline that defines the layer</param>
        ''' <param name="x">The x coordinate of the point</param>
        ''' <param name="y">The y coordinate of the point</param>
        ''' <returns>Interpolated angle if both polylines have the same x coordinate for the point. Otherwise NaN.</returns>
        Private Function InterpolateAngleBetweenPolylines2D(line1 As Polygon2d, line2 As Polygon2d, x As Double, y As Double) As Double
            Dim angle1 As Double
            Dim angle2 As Double
            Dim height1 As Double
            Dim height2 As Double


            If line1.Count < 2 OrElse line2.Count < 2 Then Return Double.NaN ' Invalid line

            Dim result = Double.NaN

            ' Both polylines must cover x or the result stays NaN.
            Dim bLine1 As Boolean = GetElevationAndAngleOnPolylineGivenX(line1, x, height1, angle1)
            Dim bLine2 As Boolean = GetElevationAndAngleOnPolylineGivenX(line2, x, height2, angle2)
            If bLine1 = False OrElse bLine2 = False Then Return result      'Not inside either line

            If height1 = height2 Then Return angle1         'Horizontal line -> no angle changes

            Return GetLinearInterpolatedAngle(height1, height2, angle1, angle2, y)
        End Function

        ''' <summary>
        ''' Interpolates elevation inside linear material based on x coordinate
        ''' </summary>
        ''' <param name="line">linear material polyline</param>
        ''' <param name="x">x coordinate inside the linear material</param>
        ''' <param name="elevation">is set to the elevation of the x coordinate of the polyline</param>
        ''' <param name="angle">is set to the slope of the material above the point. In case of vertical, Double.NaN</param>
        ''' <returns></returns>
        Private Function GetElevationAndAngleOnPolylineGivenX(line As Polygon2d, x As Double, ByRef elevation As Double, ByRef angle As Double) As Boolean
            ' "angle" here is the slope dy/dx, not an angle; callers convert it to degrees through
            ' Atan.
            Dim bFound As Boolean = False

            If x = line(0).X Then
                angle = (line(1).Y - line(0).Y) / (line(1).X - line(0).X)
                elevation = line(0).Y
                bFound = True
            ElseIf x = line(line.Count - 1).X Then
                angle = (line(line.Count - 1).Y - line(line.Count - 2).Y) / (line(line.Count - 1).X - line(line.Count - 2).X)
                elevation = line(line.Count - 1).Y
                bFound = True
            Else
                ' An interior match needs x strictly after the segment start and at or before its
                ' end, on a segment whose X increases. The first match wins. A polyline listed
                ' right to left matches only at its endpoints. Example: segment (0,0)-(4,2) at x=1
                ' gives slope 0.5 and elevation 0.5.
                For j = 0 To line.Count - 2
                    If x > line(j).X AndAlso x <= line(j + 1).X AndAlso line(j).X <> line(j + 1).X Then
                        angle = (line(j + 1).Y - line(j).Y) / (line(j + 1).X - line(j).X)
                        bFound = True
                        'find values on the line            
                        elevation = line(j).Y + (x - line(j).X) * angle
                        Exit For
                    End If
                Next
            End If

            Return bFound
        End Function

        ''' <summary>
        ''' Helper method to calculate the interpolated angle between two polylines that have the same X coordinate for the point in between.
        ''' </summary>
        ''' <param name="height1">Distance between the X line and Y of the point</param>
        ''' <param name="height2">Distance between the X line and the Y of the point intersected by the bottom.</param>
        ''' <param name="angle1">The angle that corresponds to the interesection of X and Y and the top line</param>
        ''' <param name="angle2">The angle that corresponds to the interesection of X and Y and the bottom line</param>
        ''' <param name="y">The y coordinate of the query point.</param>
        ''' <returns>Interpolated angle between two polylines</returns>
        Private Function GetLinearInterpolatedAngle(height1 As Double, height2 As Double, angle1 As Double, angle2 As Double, y As Double) As Double
            ' The slope, not the angle, is interpolated linearly in y, and a y outside the two
            ' heights extrapolates. Example: slope 0 at height 0 and slope 1 at height 10, with
            ' y=5, give slope 0.5, i.e. 26.57 degrees rather than 22.5.
            Return ToDegreesFromRadians(Math.Atan(angle1 + (y - height1) * ((angle2 - angle1) / (height2 - height1))))
        End Function

    End Module


End Namespace
