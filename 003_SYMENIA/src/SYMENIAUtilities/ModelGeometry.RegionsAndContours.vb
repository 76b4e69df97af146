Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Algorithms.Clipper

Namespace SYMENIAUtilities
    ''' <summary>
    ''' The region edge list, the clipped region outlines and the line/region crossings that the
    ''' model sources and SOLROTOR ask ModelGeometry for (written from those callers).
    ''' </summary>
    Partial Public Module ModelGeometry

        ''' <summary>
        ''' All region edges (FindAllTheEdges) and the ordered 1-based numbers of the outer ones,
        ''' the ground surface (Extract_Boundary_Edges).
        ''' </summary>
        Public Sub BuildEdgeList(dataSrc As SVSFEModels.SYMENIAFrontEndModelSource, ByRef edgeList As List(Of Edge), ByRef groundSurfaceEdgeList As List(Of Integer))
            edgeList = Geometry.FindAllTheEdges(dataSrc.SystemType, dataSrc.RegionInfoList)
            groundSurfaceEdgeList = New List(Of Integer)
            Geometry.Extract_Boundary_Edges(dataSrc.BoundingBox.MinX, dataSrc.BoundingBox.MaxX, edgeList, groundSurfaceEdgeList)
        End Sub

        ''' <summary>
        ''' One list per region entity, in entity order: the part of its outline that no later
        ''' region covers (a later region lies on top of the earlier ones), as outer outlines with
        ''' their holes.
        ''' </summary>
        Public Function BuildClippedRegions(regionEntities As IEnumerable(Of EntityBase), regionInfoList As ArrayList) As List(Of List(Of Polygons.SimplePolygon3D))
            Dim outlines As List(Of Polygon3d) = regionEntities.Select(Function(e) DirectCast(e, GeometryNode).Points).ToList()
            Dim result As New List(Of List(Of Polygons.SimplePolygon3D))
            For i As Integer = 0 To outlines.Count - 1
                If outlines(i) Is Nothing OrElse outlines(i).Count < 3 Then
                    result.Add(New List(Of Polygons.SimplePolygon3D))
                    Continue For
                End If
                Dim clipper As New Clipper3D()
                clipper.Subjects.Add(outlines(i))
                For j As Integer = i + 1 To outlines.Count - 1
                    If outlines(j) IsNot Nothing AndAlso outlines(j).Count >= 3 Then clipper.Clips.Add(outlines(j))
                Next
                result.Add(clipper.TreeSetOperation(ClipType.ctDifference))
            Next
            Return result
        End Function

        ''' <summary>
        ''' Fills the volume's ClippedRegions from its region outlines, clipped as above: one entry
        ''' per piece, holding the volume region index, the piece number and the plan outline; the
        ''' same lists are returned.
        ''' </summary>
        Public Function BuildClippedRegions(volume As ModelVolume, regionInfoList As ArrayList) As List(Of List(Of Polygons.SimplePolygon3D))
            Dim nodes As New List(Of EntityBase)
            For Each r As GeometryNodeKeyData In volume.Regions
                nodes.Add(r.GeometryNode)
            Next
            Dim clipped As List(Of List(Of Polygons.SimplePolygon3D)) = BuildClippedRegions(nodes, regionInfoList)
            Dim pieces As New List(Of ModelVolumeClippedRegion)
            For i As Integer = 0 To clipped.Count - 1
                For k As Integer = 0 To clipped(i).Count - 1
                    pieces.Add(New ModelVolumeClippedRegion With {.VolumeRegionIndex = i, .EntityRegionIndex = i, .EntityRegionSubIndex = k, .Data = clipped(i)(k).polygon.ToPolygon2d()})
                Next
            Next
            volume.ClippedRegions = pieces
            Return clipped
        End Function

        ''' <summary>
        ''' The points where the segment crosses the region outlines, ordered from its start point.
        ''' </summary>
        Public Function IntersectLineWithRegions(regions As IEnumerable(Of GeometryNode), segment As LineSegment2d) As List(Of Vector2d)
            Dim hits As New List(Of Vector2d)
            For Each region As GeometryNode In regions
                Dim pts As Polygon3d = region.Points
                If pts Is Nothing Then Continue For
                For i As Integer = 0 To pts.Count - 1
                    Dim a As Vector3d = pts(i), b As Vector3d = pts((i + 1) Mod pts.Count)
                    Dim x, y As Double
                    If Geometry.LineLine2DIntersected(segment.StartPoint.X, segment.StartPoint.Y, segment.EndPoint.X, segment.EndPoint.Y, a.X, a.Y, b.X, b.Y, x, y) Then
                        hits.Add(New Vector2d(x, y))
                    End If
                Next
            Next
            Return hits.OrderBy(Function(p) p.DistanceTo(segment.StartPoint)).ToList()
        End Function

        ''' <summary>
        ''' Contour lines of the surface's triangle mesh at each elevation (one list per elevation,
        ''' in the given order), each line smoothed smoothingIterations times by moving every inner
        ''' vertex halfway toward the mean of its neighbours; end points stay.
        ''' </summary>
        Public Function SmoothedContourLines(surface As GeometryNode, elevations As IEnumerable(Of Double), smoothingIterations As Integer, dataSrc As SVSFEModels.SYMENIAFrontEndModelSource) As List(Of List(Of Polyline3d))
            Dim result As New List(Of List(Of Polyline3d))
            Dim pts As Polygon3d = surface.Points
            Dim tris As List(Of Integer) = surface.Mesh
            For Each e As Double In elevations
                ' Segments where each triangle crosses the level.
                Dim segments As New List(Of Vector3d())
                For t As Integer = 0 To tris.Count - 3 Step 3
                    Dim crossing As New List(Of Vector3d)
                    For k As Integer = 0 To 2
                        Dim a As Vector3d = pts(tris(t + k)), b As Vector3d = pts(tris(t + (k + 1) Mod 3))
                        If (a.Z - e) * (b.Z - e) < 0 OrElse (a.Z = e AndAlso b.Z <> e) Then
                            Dim f As Double = (e - a.Z) / (b.Z - a.Z)
                            crossing.Add(New Vector3d(a.X + f * (b.X - a.X), a.Y + f * (b.Y - a.Y), e))
                        End If
                    Next
                    If crossing.Count = 2 Then segments.Add(crossing.ToArray())
                Next
                ' Join segments that share end points into lines.
                Dim lines As New List(Of Polyline3d)
                Dim used(segments.Count - 1) As Boolean
                For s As Integer = 0 To segments.Count - 1
                    If used(s) Then Continue For
                    used(s) = True
                    Dim line As New Polyline3d
                    line.Add(segments(s)(0))
                    line.Add(segments(s)(1))
                    Dim grown As Boolean = True
                    While grown
                        grown = False
                        For o As Integer = 0 To segments.Count - 1
                            If used(o) Then Continue For
                            Dim p0 As Vector3d = segments(o)(0), p1 As Vector3d = segments(o)(1)
                            If SamePoint(line(line.Count - 1), p0) Then
                                line.Add(p1)
                            ElseIf SamePoint(line(line.Count - 1), p1) Then
                                line.Add(p0)
                            ElseIf SamePoint(line(0), p1) Then
                                line.Insert(0, p0)
                            ElseIf SamePoint(line(0), p0) Then
                                line.Insert(0, p1)
                            Else
                                Continue For
                            End If
                            used(o) = True
                            grown = True
                        Next
                    End While
                    For iteration As Integer = 1 To smoothingIterations
                        Dim smoothed As New List(Of Vector3d)(line)
                        For i As Integer = 1 To line.Count - 2
                            smoothed(i) = New Vector3d((line(i - 1).X + 2 * line(i).X + line(i + 1).X) / 4, (line(i - 1).Y + 2 * line(i).Y + line(i + 1).Y) / 4, e)
                        Next
                        line.Clear()
                        line.AddRange(smoothed)
                    Next
                    lines.Add(line)
                Next
                result.Add(lines)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Outer plan boundary of the surfaces: the largest outline of the union of each surface's
        ''' mesh triangles (MESH surfaces) or grid rectangle; Nothing when no surface has a plan extent.
        ''' </summary>
        Public Function SurfacesBoundary(surfaces As IEnumerable(Of SVSFEModels.OneSurface)) As Polygon3d
            Dim clipper As New Clipper3D(False, PolyFillType.pftNonZero, PolyFillType.pftNonZero)
            For Each s As SVSFEModels.OneSurface In surfaces
                If s.SurfaceOption = SURFACE_DEFINITION_OPTIONS.MESH AndAlso s.MeshNodes IsNot Nothing AndAlso s.MeshIndexes IsNot Nothing Then
                    For t As Integer = 0 To s.MeshIndexes.Count - 3 Step 3
                        clipper.Subjects.Add(New Polygon3d From {s.MeshNodes(s.MeshIndexes(t)), s.MeshNodes(s.MeshIndexes(t + 1)), s.MeshNodes(s.MeshIndexes(t + 2))})
                    Next
                ElseIf s.GridXs.Count > 1 AndAlso s.GridYs.Count > 1 Then
                    clipper.Subjects.Add(New Polygon3d From {New Vector3d(s.GridXs.Min, s.GridYs.Min, 0), New Vector3d(s.GridXs.Max, s.GridYs.Min, 0), New Vector3d(s.GridXs.Max, s.GridYs.Max, 0), New Vector3d(s.GridXs.Min, s.GridYs.Max, 0)})
                End If
            Next
            If clipper.Subjects.Count = 0 Then Return Nothing
            ' One orientation for all, so overlapping pieces add up under the non-zero fill
            For Each p As Polygon3d In clipper.Subjects
                If p.IsClockwisePolygon() Then p.Reverse()
            Next
            Return clipper.SetOperation(ClipType.ctUnion).OrderByDescending(Function(p) p.AreaXY()).FirstOrDefault()
        End Function

        Private Function SamePoint(a As Vector3d, b As Vector3d) As Boolean
            Return Math.Abs(a.X - b.X) < 0.000001 AndAlso Math.Abs(a.Y - b.Y) < 0.000001
        End Function
    End Module
End Namespace
