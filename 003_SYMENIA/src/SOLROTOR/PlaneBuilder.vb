' Builds planes spaced evenly along a horizontal path, each set on the composite top surface and
' facing along the path. FromPolyline walks a copy of the polyline flattened to Z = 0, samples a
' point every intervalDistance, carries leftover distance over vertices, and skips points whose
' surface elevation is NaN. FromElevationContour finds the contour vertex nearest a given point at
' that point's elevation, splits the contour there, samples both halves outward and joins them in
' contour order. Both results keep only planes whose point lies inside the data source's regions.
Imports CoreUtilities
Imports Drawing
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.BitHelpers
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.SVNetworks
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels

Namespace SOLROTOR
  Public Class PlaneBuilder

    Dim dataSource As SYMENIAFrontEndModelSource
    Public Sub New(dataSource As SYMENIAFrontEndModelSource)
      Me.dataSource = dataSource
    End Sub

    Public Function FromPolyline(polyLine As Polyline3d, intervalDistance As Double, Optional maxLength As Double = Double.MaxValue) As List(Of Plane3d)
      Dim planes As New List(Of Plane3d)

      Dim workPath As New Polyline3d(polyLine)

      Dim actualLength As Double = 0
      Dim currentDistance As Double = 0
      For nPoint = 0 To workPath.Count - 2
        If actualLength > maxLength Then
          Exit For
        End If
        'first vertex
        Dim v0 = workPath(nPoint)
        ' Z is cleared so segment lengths and directions are horizontal; the height comes from the
        ' surface later.
        v0.Z = 0

        Dim v1 = workPath(nPoint + 1)
        v1.Z = 0

        'vector from first to second vertex
        Dim v = v1 - v0
        Dim segmentLength As Double = v.Length

        v = v.Normalize
        ' actualLength also counts samples dropped for NaN elevation, so maxLength limits path
        ' distance, not the number of planes kept.
        While currentDistance <= segmentLength AndAlso actualLength <= maxLength

          Dim pointOnLine = v0 + v * currentDistance
          pointOnLine.Z = dataSource.CompositeTopSurface.GetInterpolatedElevation(pointOnLine.ToVector2d)

          If Not (Double.IsNaN(pointOnLine.Z)) Then
            Dim plane As New Plane3d(pointOnLine, v)
            planes.Add(plane)
          End If

          currentDistance += intervalDistance
          actualLength += intervalDistance
        End While
        ' Carries the overshoot into the next segment, e.g. length 10 and interval 4 give samples
        ' at 0, 4 and 8, then start the next segment at 12 - 10 = 2.
        currentDistance -= segmentLength
      Next


      Return GetPlanesInRegions(planes).ToList
    End Function

    Public Function FromElevationContour(point As Vector3d, intervalDistance As Double, maxLength As Double, Optional smoothingIterations As Integer = 4) As List(Of Plane3d)
      Dim planes As New List(Of Plane3d)

      'find closest contour
      Dim closestContour As Polyline3d = Nothing

      Dim contourResults = SYMENIAUtilities.ModelGeometry.SmoothedContourLines(dataSource.CompositeTopSurface, {point.Z}, smoothingIterations, dataSource)
      ' Only one elevation is requested, so the first result holds every contour at point.Z.
      Dim contours = contourResults(0)

      If contours Is Nothing OrElse contours.Count = 0 Then
        Return New List(Of Plane3d)
      End If
      Dim minDistance As Double = Double.MaxValue
      Dim closestIndex As Integer = -1
      For nContour = 0 To contours.Count - 1
        Dim contour = contours(nContour)

        For nVertex = 0 To contour.Count - 1
          Dim vertex = contour(nVertex)

          Dim distance = (point - vertex).Length
          ' Strict comparison keeps the first vertex found when distances tie.
          If distance < minDistance Then
            closestIndex = nVertex
            closestContour = contour
            minDistance = distance
          End If
        Next

      Next

      ' The left half is vertices 0..closestIndex, reversed below so sampling starts at the
      ' nearest vertex and runs outward.
      Dim contourLeft As Polyline3d = New Polyline3d(closestContour, 0, closestIndex + 1)

      contourLeft.Reverse()
      Dim contourRight As Polyline3d = New Polyline3d(closestContour, closestIndex, closestContour.Count - closestIndex)

      Dim leftPlanes = FromPolyline(contourLeft, intervalDistance, maxLength)
      ' Negating normals and reversing order turns the left samples back into contour direction,
      ' so the joined list runs start to end with one facing.
      planes.AddRange(leftPlanes.Select(Function(p) New Plane3d(p.Point, -p.Normal)).Reverse)
      ' When the left half has segments, Skip(1) drops the right half's first plane, since the
      ' left half already starts at the shared vertex.
      planes.AddRange(FromPolyline(contourRight, intervalDistance, maxLength).Skip(If(closestIndex > 0, 1, 0)))

      Return GetPlanesInRegions(planes).ToList
    End Function

    Private Function GetPlanesInRegions(planes As IEnumerable(Of Plane3d)) As IEnumerable(Of Plane3d)
      Return planes.Where(Function(plane) dataSource.PointInsideRegions(plane.Point.X, plane.Point.Y))
    End Function
  End Class
End Namespace
