' Builds the plan-view geometry of a layered model and the volume between each pair of consecutive
' surfaces inside each region. RebuildStructure resets the volume caches and calls
' RecalculateIntermediateData. That step turns each region's first polygon and first circle into
' counterclockwise 2D rings and subtracts later regions' shapes from them with the Clipper
' routines. It then converts model surfaces into grids, grows a bounding box over both, records
' where region outlines cut each surface and fills the volume tables. Region triangles and
' elevations are prepared lazily on first volume request, and parallel flag tables let the fast
' and accurate calculations reuse earlier results.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions

Namespace Model
Public Class GeometricStructure

    ''' <summary>
    ''' Source of region, surface, soil and bounding-box data; this class only reads from it, and
    ''' the constructor sets it once.
    ''' </summary>
    Private _model As SYMENIA.Model.LanroRenModel = Nothing

    ''' <summary>
    ''' Holds one entry per RegionInfoList item, in the same order, so a region index means the same
    ''' thing here as in the model.
    ''' </summary>
    Private _regionData As New List(Of RegionData)
    Private _surfaces As New Geometry.GriddCollection
    ''' <summary>
    ''' Indexed [region][k]: the volume between surface k and surface k + 1 inside that region, so
    ''' each row has one entry fewer than the surface count.
    ''' </summary>
    Private _volumes As New List(Of List(Of Double))

    ''' <summary>
    ''' Parallel to _volumes; a True entry makes the matching calculation return the stored volume
    ''' instead of recomputing it. Both tables are public, so outside code can clear entries to
    ''' force recomputation.
    ''' </summary>
    Public FAST_VOLUME_CALCULATED As List(Of List(Of Boolean))
    Public ACCURATE_VOLUME_CALCULATED As List(Of List(Of Boolean))

    ''' <summary>
    ''' The mode arguments of CalculateAllVolumes and ReCalculateSelectedRegions are compared with
    ''' this value, so True selects the accurate calculation and False the fast one.
    ''' </summary>
    Private Shared _ACCURATE As Boolean = True

    ''' <summary>
    ''' CalculateAllVolumes appends rows rather than replacing them, so the three tables must be
    ''' emptied here before RecalculateIntermediateData reaches it; otherwise rows from the previous
    ''' build would come first.
    ''' </summary>
    Public Function RebuildStructure() As Geometry.BoundingBox3d


        FAST_VOLUME_CALCULATED = New List(Of List(Of Boolean))

        ACCURATE_VOLUME_CALCULATED = New List(Of List(Of Boolean))

        _volumes = New List(Of List(Of Double))
        Return RecalculateIntermediateData()

    End Function

    Public Sub New(ByRef model As SYMENIA.Model.LanroRenModel)
        _model = model
    End Sub

    ''' <summary>
    ''' Produces an open counterclockwise ring. Repeated neighbours are dropped, clockwise input is
    ''' reversed and a closing vertex equal to the first is removed; for example A, B, B, C, A
    ''' becomes A, B, C.
    ''' </summary>
    Private Function GetPolygon(ByVal sourceRegionPolygon As SYMENIA.SVSFEModels.OneRegionPolygon) As Geometry.Polygon2d
        Dim gPoly As New Geometry.Polygon2d
        Dim i As Integer

        For i = 0 To sourceRegionPolygon.nVertex - 1
            gPoly.Add(New Geometry.Vector2d(sourceRegionPolygon.pVertex(i).X,
                                            sourceRegionPolygon.pVertex(i).Y))
        Next
        ' Walks backwards so that RemoveAt never shifts vertices still waiting to be compared;
        ' each run of equal neighbours collapses to one vertex.
        For i = gPoly.Count - 1 To 1 Step -1
            If (gPoly(i).X = gPoly(i - 1).X And gPoly(i).Y = gPoly(i - 1).Y) Then gPoly.RemoveAt(i)
        Next
        If (gPoly.IsClockwisePolygon) Then gPoly.Reverse()
        If (gPoly(gPoly.Count - 1).X = gPoly(0).X And gPoly(gPoly.Count - 1).Y = gPoly(0).Y) Then gPoly.RemoveAt(gPoly.Count - 1)

        Return gPoly
    End Function

    ''' <summary>
    ''' Approximates the circle with 72 vertices 5 degrees (PI/36) apart, starting at angle 0 on the
    ''' positive X side and running counterclockwise, the same orientation given to polygons. The
    ''' last vertex sits at 355 degrees, so the ring is left open.
    ''' </summary>
    Private Function GetPolygon(ByVal sourceRegionCircle As SYMENIA.SVSFEModels.OneRegionCircle) As Geometry.Polygon2d
        Dim gPoly As New Geometry.Polygon2d
        Dim i As Integer
        Dim dAngle As Double

        dAngle = 0
        For i = 0 To 71
            Dim cosAngle As Double = Math.Cos(dAngle)
            Dim sinAngle As Double = Math.Sin(dAngle)
            gPoly.Add(New Geometry.Vector2d(sourceRegionCircle.point0.X + cosAngle * sourceRegionCircle.radius,
                                            sourceRegionCircle.point0.Y + sinAngle * sourceRegionCircle.radius))
            dAngle += Math.PI / 36
        Next

        Return gPoly
    End Function

    ''' <summary>
    ''' Replaces _regionData and _surfaces, refreshes surface intersections, then fills the volume
    ''' tables, in that order, because each step reads what the previous one built. Returns the box
    ''' enclosing all surfaces and all clipped region outlines.
    ''' </summary>
    Private Function RecalculateIntermediateData() As Geometry.BoundingBox3d
        Dim modelExtents As Geometry.BoundingBox3d

        Dim rCount As Integer

        Dim i As Integer

        ' Extract clipping polygon for each region
        _regionData.Clear()

        For rCount = 0 To _model.svFEModelDataSource.RegionInfoList.Count - 1
            Dim rData As RegionData = New RegionData

            Dim ri As SYMENIA.SVSFEModels.OneRegion = _model.svFEModelDataSource.RegionInfoList(rCount)

            ' Only the first polygon and the first circle of a region are read; when both exist
            ' they become two separate pieces of the same region.
            If ri.PolygonList.Count > 0 OrElse ri.CircleList.Count > 0 Then

                ' Extract clipping polygon for current region
                If ri.PolygonList.Count > 0 Then
                    Dim sourceRegionPolygon As SVSFEModels.OneRegionPolygon = ri.PolygonList(0)
                    If sourceRegionPolygon.nVertex > 0 Then
                        rData.Polygons.Add(GetPolygon(sourceRegionPolygon))
                    End If
                End If

                If ri.CircleList.Count > 0 Then
                    Dim sourceRegionCircle As SVSFEModels.OneRegionCircle = ri.CircleList(0)
                    rData.Polygons.Add(GetPolygon(sourceRegionCircle))
                End If

                ' Later regions take precedence: every shape of every later region is subtracted
                ' from all current pieces, so overlapping area ends up in the later region. A
                ' subtraction can split a piece into several or remove it, which can leave
                ' Polygons empty.
                If rData.Polygons.Count > 0 Then
                    ' Exclude following regions from current(if iy intersects with current)
                    If rCount < _model.svFEModelDataSource.RegionInfoList.Count - 1 Then
                        For i = rCount + 1 To _model.svFEModelDataSource.RegionInfoList.Count - 1
                            Dim isrc As SYMENIA.SVSFEModels.OneRegion = _model.svFEModelDataSource.RegionInfoList(i)

                            If isrc.PolygonList.Count > 0 OrElse isrc.CircleList.Count > 0 Then
                                Dim excludes As New List(Of Geometry.Polygon2d)

                                ' Extract clipping polygon for exclude region
                                If isrc.PolygonList.Count > 0 Then
                                    Dim sourceRegionPolygon As SVSFEModels.OneRegionPolygon = isrc.PolygonList(0)
                                    If sourceRegionPolygon.nVertex > 0 Then
                                        excludes.Add(GetPolygon(sourceRegionPolygon))
                                    End If
                                End If

                                ' When a region has both a polygon and a circle, both are
                                ' used as exclusion shapes.
                                If isrc.CircleList.Count > 0 Then
                                    Dim sourceRegionCircle As SVSFEModels.OneRegionCircle = isrc.CircleList(0)
                                    excludes.Add(GetPolygon(sourceRegionCircle))
                                End If


                                ' Each exclusion shape is applied to the output of the previous
                                ' one, so after this loop the pieces are free of all of them.
                                For Each exclude As Geometry.Polygon2d In excludes
                                    Dim resultPolygon As New List(Of Geometry.Polygon2d)

                                    ' for every child of current polygon
                                    For Each one As Geometry.Polygon2d In rData.Polygons
                                        ' remove and put results into result list
                                        For Each cut As Geometry.Polygon2d In RunClipperOperation(Algorithms.Clipper.ClipType.ctDifference, one, exclude)
                                            resultPolygon.Add(cut)
                                        Next
                                    Next

                                    ' Save min poly into result poly
                                    rData.Polygons = resultPolygon
                                Next
                            End If
                        Next
                    End If

                    ' Extract layer colors for current region
                    For Each i In ri.RegionLayerSoilIndex
                        ' Colors follow the order of RegionLayerSoilIndex; a key with no matching
                        ' soil gives Color.Empty, so the list keeps one entry per layer.
                        Dim os As SVSFEModels.Materials.OneSoil = _model.svFEModelDataSource.SoilByKey(i)
                        If os Is Nothing Then
                            rData.LayerColors.Add(Drawing.Color.Empty)
                        Else
                            rData.LayerColors.Add(os.ColorUsedForFill)
                        End If
                    Next

                    ' Extract LimitedLayers info
                    For Each imd As Boolean In ri.LimitedLayers
                        rData.LayerIsLimited.Add(imd)
                    Next

                End If

            End If


            ' A region with no usable shape is still added; it later gets a volume row in which
            ' every value is 0.
            _regionData.Add(rData)
        Next


        ' Extract surface CoordinateSystem for each region
        _surfaces.Clear()

        For i = 0 To _model.svFEModelDataSource.SurfaceInfoList.Count - 1
            Dim symeniaOneSurface As SYMENIA.SVSFEModels.OneSurface = _model.svFEModelDataSource.SurfaceInfoList(i)
            Dim surface As New SVCommon.Geometry.Gridd
            Dim dRefHor As Double = 0
            Algorithms.Miscellaneous.CopyOneSurfaceToGrid(symeniaOneSurface, surface, dRefHor)

            _surfaces.Add(surface)
        Next

        _surfaces.Validate()

        ' Extract model extents

        modelExtents = New Geometry.BoundingBox3d(_surfaces)

        ' Outline points get the lowest surface elevation as Z in 3D models, so they widen the box
        ' only in X and Y; otherwise Z is 0, which can also stretch the box vertically.
        Dim dZ As Double = modelExtents.MinZ
        If _model.svFEModelDataSource.SystemType <> SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then dZ = 0

        ' Add to model extents region polygons
        For Each rData As RegionData In _regionData
            For Each poly As Geometry.Polygon2d In rData.Polygons
                For Each p As Geometry.Vector2d In poly
                    modelExtents.combine(New Geometry.Vector3d(p.X, p.Y, dZ))
                Next
            Next
        Next

        ' Calculate Surfaces <-> Region intersection
        RecalculateIntersections(modelExtents)

        ' Calculate intermediate volume data
        Call CalculateAllVolumes()

        Return modelExtents
    End Function

    ''' <summary>
    ''' Intersections from the previous build are cleared first. Each region piece then gets one
    ''' VerticalStripd built against all surfaces, and every surface is given each piece together
    ''' with that strip's polygon for the surface's ID. Sidewalls are matched to Polygons by index,
    ''' so both lists must be filled in the same order.
    ''' </summary>
    Private Sub RecalculateIntersections(modelExtents As Geometry.BoundingBox3d)

        For Each symeniaFESurface As Geometry.Gridd In _surfaces
            symeniaFESurface.ClearPolygonIntersections()
        Next

        For Each rData As RegionData In _regionData
            rData.Sidewalls.Clear()

            For Each regionPolygon As Geometry.Polygon2d In rData.Polygons
                Dim sw As New Geometry.VerticalStripd(regionPolygon, _surfaces)

                rData.Sidewalls.Add(sw)
            Next

            For Each symeniaFESurface As Geometry.Gridd In _surfaces
                For i As Integer = 0 To rData.Polygons.Count - 1
                    symeniaFESurface.AddPolygonIntersection(rData.Polygons(i),
                                                        rData.Sidewalls(i).Polygon(symeniaFESurface.ID),
                                                        GEODECIMALS,
                                                        Nothing)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Both paths are converted to Clipper integer coordinates and combined with even-odd filling.
    ''' The PolyTree is read two levels deep: top-level nodes as outer contours and their children
    ''' as holes. Each hole is spliced into its contour, so every returned polygon is a single ring;
    ''' deeper tree levels are not read.
    ''' </summary>
    Private Function RunClipperOperation(ByVal clipType As Algorithms.Clipper.ClipType,
                                         ByVal subject As Geometry.Polygon2d,
                                         ByVal clip As Geometry.Polygon2d) As List(Of Geometry.Polygon2d)
        Dim symeniaPath1 As New List(Of Algorithms.Clipper.IntPoint)
        For Each p As Geometry.Vector2d In subject
            symeniaPath1.Add(Vector2dToIntPoint(p))
        Next

        Dim symeniaPath2 As New List(Of List(Of Algorithms.Clipper.IntPoint))
        Dim symeniaPoly2 As New List(Of Algorithms.Clipper.IntPoint)

        For Each p As Geometry.Vector2d In clip
            ' Points scaled from SI to 1000 * mm
            symeniaPoly2.Add(Vector2dToIntPoint(p))
        Next

        symeniaPath2.Add(symeniaPoly2)

        Dim cl As New Algorithms.Clipper.Clipper
        cl.AddPath(symeniaPath1, Algorithms.Clipper.PolyType.ptSubject, True)
        cl.AddPaths(symeniaPath2, Algorithms.Clipper.PolyType.ptClip, True)

        Dim PT As New Algorithms.Clipper.PolyTree


        Dim resultPolygon As New List(Of Geometry.Polygon2d)

        ' If Execute returns False the list stays empty, and the caller then treats the piece as
        ' removed entirely.
        If cl.Execute(clipType, PT, Algorithms.Clipper.PolyFillType.pftEvenOdd, Algorithms.Clipper.PolyFillType.pftEvenOdd) Then
            Dim i, j As Integer

            For i = 0 To PT.ChildCount - 1
                ' add contour poly to result list
                Dim contourPolygon As New Geometry.Polygon2d

                For Each cont As Algorithms.Clipper.IntPoint In PT.Childs(i).Contour
                    contourPolygon.Add(IntPointToVector2d(cont))
                Next

                For j = 0 To PT.Childs(i).ChildCount - 1
                    Dim holePolygon As New Geometry.Polygon2d
                    For Each hole As Algorithms.Clipper.IntPoint In PT.Childs(i).Childs(j).Contour
                        holePolygon.Add(IntPointToVector2d(hole))
                    Next

                    ' Found distance between polygons
                    Dim dMinDistance As Double = Double.MaxValue
                    Dim minIndex1 As Integer = -1
                    Dim minIndex2 As Integer = -1

                    For index1 As Integer = 0 To contourPolygon.Count - 1
                        For index2 As Integer = 0 To holePolygon.Count - 1
                            If dMinDistance > contourPolygon(index1).DistanceTo(holePolygon(index2)) Then
                                dMinDistance = contourPolygon(index1).DistanceTo(holePolygon(index2))
                                minIndex1 = index1
                                minIndex2 = index2
                            End If
                        Next
                    Next

                    Dim b1 As Boolean = contourPolygon.IsClockwisePolygon
                    Dim b2 As Boolean = holePolygon.IsClockwisePolygon

                    ' If both rings run the same way the hole is walked backwards, otherwise
                    ' forwards, so it runs opposite to the contour. Count + 1 points are inserted
                    ' to repeat the hole's start, then a copy of the contour vertex returns across
                    ' the bridge. Example: 4-vertex contour, 3-vertex hole, minIndex1 = 1: hole
                    ' points go to positions 2 to 5, the copy to 6, 9 vertices in all.
                    If b1 = b2 Then
                        For k As Integer = 0 To holePolygon.Count
                            contourPolygon.Insert(minIndex1 + 1 + k, holePolygon((minIndex2 - k + holePolygon.Count) Mod holePolygon.Count))
                        Next
                    Else
                        For k As Integer = 0 To holePolygon.Count
                            contourPolygon.Insert(minIndex1 + 1 + k, holePolygon((minIndex2 + k) Mod holePolygon.Count))
                        Next
                    End If
                    contourPolygon.Insert(minIndex1 + 2 + holePolygon.Count, New Geometry.Vector2d(contourPolygon(minIndex1)))

                Next
                resultPolygon.Add(contourPolygon)
            Next

        End If

        Return resultPolygon
    End Function

    ''' <summary>
    ''' Subtracts the model bounding box minimum before scaling, which keeps the integers small;
    ''' CLng rounds, so precision is 0.001 model units. Example: X = MinX + 12.3456 becomes 12346.
    ''' </summary>
    Private Function Vector2dToIntPoint(ByVal p As Geometry.Vector2d) As Algorithms.Clipper.IntPoint
        ' Points scaled from SI to 1000 * mm
        Return New Algorithms.Clipper.IntPoint(CLng((p.X - _model.svFEModelDataSource.BoundingBox.MinX) * 1000),
                                               CLng((p.Y - _model.svFEModelDataSource.BoundingBox.MinY) * 1000))
    End Function

    ''' <summary>
    ''' Inverse of Vector2dToIntPoint, so 12346 returns as MinX + 12.346; only the rounding done
    ''' there is lost.
    ''' </summary>
    Private Function IntPointToVector2d(ByVal p As Algorithms.Clipper.IntPoint) As Geometry.Vector2d
        ' Points scaled from SI to 1000 * mm
        Return New Geometry.Vector2d(p.X / 1000 + _model.svFEModelDataSource.BoundingBox.MinX,
                                     p.Y / 1000 + _model.svFEModelDataSource.BoundingBox.MinY)
    End Function

    Public Function SurfaceCount() As Integer
        Return _surfaces.Count
    End Function

    Public Function RegionCount() As Integer
        Return _regionData.Count
    End Function

    Public Function Region(ByVal index As Integer) As RegionData
        Return _regionData(index)
    End Function

    Public Function Surface(ByVal index As Integer) As Geometry.Gridd
        Return _surfaces(index)
    End Function

    ''' <summary>
    ''' For each triangle, takes the prism between the highest corner on surface surfaceIndex and
    ''' the lowest corner on surface surfaceIndex + 1, counted only when that gap is positive.
    ''' Returns the cached value once its flag is set; the caller, not this method, stores the
    ''' result in _volumes.
    ''' </summary>
    Private Function CalculateUnitVolumeFast(ByVal regionIndex As Integer, ByVal surfaceIndex As Integer) As Double
        If FAST_VOLUME_CALCULATED(regionIndex)(surfaceIndex) Then
            Return _volumes(regionIndex)(surfaceIndex)
        End If

        ' A region without pieces is marked done and yields 0; the Try only prints the stack trace
        ' if the flag table has no entry for this pair.
        If _regionData(regionIndex).Polygons.Count < 1 Then
            Try

                FAST_VOLUME_CALCULATED(regionIndex)(surfaceIndex) = True

            Catch ex As Exception
                Console.Out.WriteLine("\n" & ex.StackTrace)
            End Try
            Return 0.0
        End If

        Dim nRegions As Integer = RegionCount()
        Dim nSurfaces As Integer = SurfaceCount()
        Dim bottomIndex As Integer = surfaceIndex + 1

        If regionIndex < 0 Or regionIndex > nRegions Or surfaceIndex < 0 Or surfaceIndex >= nSurfaces Then
            Throw New IndexOutOfRangeException("Problem with regionIndex and/or surfaceIndex")
        End If

        ' Preparation runs once per region in dependency order: polygons, then triangles, then
        ' each triangle vertex's elevation on every surface. A new triangulation clears
        ' ELEVATIONSFOUND, so elevations from an older one are never read.
        If Not _regionData(regionIndex).POLYGONS_EXTRACTED Then _regionData(regionIndex).ExtractPolygons()

        If Not _regionData(regionIndex).TRIANGLED Then
            _regionData(regionIndex).GetTriangles(_surfaces)
            _regionData(regionIndex).ELEVATIONSFOUND = False
        End If

        If Not _regionData(regionIndex).ELEVATIONSFOUND Then _regionData(regionIndex).GetTriangleElevations(_surfaces)

        Dim p0 As Double
        Dim p1 As Double
        Dim p2 As Double
        Dim maxP As Double, minP As Double

        Dim oneTriangle As Geometry.Polygon2d
        Dim oneVolume As Double = 0.0
        ' Triangles holds three consecutive vertices per triangle and Elevations one row per
        ' vertex, so i += 2 plus the loop step reaches the next triangle. A NaN corner on either
        ' surface skips the triangle. Example: area 2, top corners 1, 2, 3 and bottom corners 5,
        ' 6, 4 give maxP 3, minP 4, volume 2 * (4 - 3) = 2.
        For i As Integer = 0 To _regionData(regionIndex).Triangles.Count - 1
            p0 = _regionData(regionIndex).Elevations(i)(surfaceIndex)
            p1 = _regionData(regionIndex).Elevations(i + 1)(surfaceIndex)
            p2 = _regionData(regionIndex).Elevations(i + 2)(surfaceIndex)

            maxP = Math.Max(p0, Math.Max(p1, p2))

            If p0.IsNaN OrElse p1.IsNaN OrElse p2.IsNaN Then
                i += 2
                Continue For
            End If

            p0 = _regionData(regionIndex).Elevations(i)(bottomIndex)
            p1 = _regionData(regionIndex).Elevations(i + 1)(bottomIndex)
            p2 = _regionData(regionIndex).Elevations(i + 2)(bottomIndex)

            If p0.IsNaN OrElse p1.IsNaN OrElse p2.IsNaN Then
                i += 2
                Continue For
            End If

            minP = Math.Min(p0, Math.Min(p1, p2))

            oneTriangle = New Geometry.Polygon2d
            oneTriangle.Add(_regionData(regionIndex).Triangles(i))
            oneTriangle.Add(_regionData(regionIndex).Triangles(i + 1))
            oneTriangle.Add(_regionData(regionIndex).Triangles(i + 2))

            If maxP < minP Then
                oneVolume += oneTriangle.Area * (minP - maxP)
            End If
            i += 2

        Next
        Try

            FAST_VOLUME_CALCULATED(regionIndex)(surfaceIndex) = True

        Catch ex As Exception
            Console.Out.WriteLine("\n" & ex.StackTrace)
        End Try

        Return oneVolume
    End Function

    ''' <summary>
    ''' Starts from the fast prism volume and adds two pyramids per triangle. One lies between the
    ''' bottom surface's triangle and the horizontal plane at its lowest corner, the other between
    ''' the top surface's triangle and the plane at its highest corner. Each uses the extreme corner
    ''' as apex, a vertical trapezoid on the opposite edge as base (v) and that corner's distance to
    ''' the edge as height (w).
    ''' </summary>
    Private Function CalculateUnitVolumeAccurate(ByVal regionIndex As Integer, ByVal surfaceIndex As Integer) As Double

        Dim nRegions As Integer = RegionCount()
        Dim nSurfaces As Integer = SurfaceCount()
        Dim bottomIndex As Integer = surfaceIndex + 1

        If ACCURATE_VOLUME_CALCULATED(regionIndex)(surfaceIndex) Then
            Return _volumes(regionIndex)(surfaceIndex)
        End If

        Dim oneVolume As Double

        ' A stored fast value is reused; otherwise the fast calculation runs now and sets its own
        ' flag as well.
        If FAST_VOLUME_CALCULATED(regionIndex)(surfaceIndex) Then
            oneVolume = _volumes(regionIndex)(surfaceIndex)
        Else
            oneVolume = CalculateUnitVolumeFast(regionIndex, surfaceIndex)

        End If


        If regionIndex < 0 Or regionIndex > nRegions Or surfaceIndex < 0 Or surfaceIndex >= nSurfaces Then
            Throw New IndexOutOfRangeException("Problem with regionIndex and/or surfaceIndex")
        End If

        If _regionData(regionIndex).Polygons.Count < 1 Then Return oneVolume

        If Not _regionData(regionIndex).POLYGONS_EXTRACTED Then _regionData(regionIndex).ExtractPolygons()

        If Not _regionData(regionIndex).TRIANGLED Then
            _regionData(regionIndex).GetTriangles(_surfaces)
            _regionData(regionIndex).ELEVATIONSFOUND = False
        End If

        If Not _regionData(regionIndex).ELEVATIONSFOUND Then _regionData(regionIndex).GetTriangleElevations(_surfaces)

        Dim p0, p1, p2 As Geometry.Vector2d
        Dim z0, z1, z2 As Double
        Dim maxZ, minZ As Double

        Dim t3 As Double = 1.0 / 3.0
        Dim u, w, v As Double
        For i As Integer = 0 To _regionData(regionIndex).Triangles.Count - 1 Step 1

            p0 = _regionData(regionIndex).Triangles(i)
            p1 = _regionData(regionIndex).Triangles(i + 1)
            p2 = _regionData(regionIndex).Triangles(i + 2)

            z0 = _regionData(regionIndex).Elevations(i)(bottomIndex)
            z1 = _regionData(regionIndex).Elevations(i + 1)(bottomIndex)
            z2 = _regionData(regionIndex).Elevations(i + 2)(bottomIndex)

            If Not Double.IsNaN(z0) AndAlso Not Double.IsNaN(z1) AndAlso Not Double.IsNaN(z2) Then

                ' Example: corners (0,0), (2,0), (0,2) at bottom elevations 0, 3, 3 make z0 the
                ' minimum; u = 2.828, v = 0.5 * 2.828 * 6 = 8.485, w = 1.414, so the pyramid adds
                ' 8.485 * 1.414 / 3 = 4.
                minZ = Math.Min(Math.Min(z0, z1), z2)
                If minZ = z0 Then
                    u = p1.DistanceTo(p2)
                    v = 0.5 * u * (z1 - z0 + (z2 - z0))
                    w = p0.DistanceToLine(p1, p2)
                ElseIf minZ = z1 Then
                    u = p0.DistanceTo(p2)
                    v = 0.5 * u * (z0 - z1 + (z2 - z1))
                    w = p1.DistanceToLine(p0, p2)
                Else
                    u = p0.DistanceTo(p1)
                    v = 0.5 * u * (z0 - z2 + (z1 - z2))
                    w = p2.DistanceToLine(p0, p1)
                End If
                oneVolume += t3 * v * w

            End If

            z0 = _regionData(regionIndex).Elevations(i)(surfaceIndex)
            z1 = _regionData(regionIndex).Elevations(i + 1)(surfaceIndex)
            z2 = _regionData(regionIndex).Elevations(i + 2)(surfaceIndex)

            If Not Double.IsNaN(z0) AndAlso Not Double.IsNaN(z1) AndAlso Not Double.IsNaN(z2) Then

                ' Mirror of the bottom case: the highest corner is the apex and heights are
                ' measured downwards from it, so v stays non-negative.
                maxZ = Math.Max(Math.Max(z0, z1), z2)
                If maxZ = z0 Then
                    u = p1.DistanceTo(p2)
                    v = 0.5 * u * (z0 - z1 + (z0 - z2))
                    w = p0.DistanceToLine(p1, p2)
                ElseIf maxZ = z1 Then
                    u = p0.DistanceTo(p2)
                    v = 0.5 * u * (z1 - z0 + (z1 - z2))
                    w = p1.DistanceToLine(p0, p2)
                Else
                    u = p0.DistanceTo(p1)
                    v = 0.5 * u * (z2 - z0 + (z2 - z1))
                    w = p2.DistanceToLine(p0, p1)
                End If
                oneVolume += t3 * v * w

            End If
            ' Moves to the next vertex triple together with the loop step. Unlike the fast
            ' calculation, a NaN on one surface skips only that surface's pyramid.
            i += 2

        Next


        Try

            ACCURATE_VOLUME_CALCULATED(regionIndex)(surfaceIndex) = True

        Catch ex As Exception
            Console.Out.WriteLine("\n" & ex.StackTrace)
        End Try

        Return oneVolume
    End Function

    ''' <summary>
    ''' Appends one row per region with SurfaceCount - 1 entries, one per pair of consecutive
    ''' surfaces, plus matching rows of False flags, then fills every entry. With fewer than two
    ''' surfaces the rows stay empty and nothing is calculated. The default mode False selects the
    ''' fast calculation.
    ''' </summary>
    Public Sub CalculateAllVolumes(Optional ByVal mode As Boolean = False)

        Dim nRegions As Integer = RegionCount()
        Dim nSurfaces As Integer = SurfaceCount()

        For i As Integer = 0 To nRegions - 1
            Dim volume As New List(Of Double)
            Dim fast_calculated As New List(Of Boolean)

            For k As Integer = 0 To nSurfaces - 2
                volume.Add(0)
                fast_calculated.Add(False)
            Next

            _volumes.Add(volume)
            FAST_VOLUME_CALCULATED.Add(fast_calculated)

            ' A new list is created so the two flag tables never share a row object.
            fast_calculated = New List(Of Boolean)
            For k As Integer = 0 To nSurfaces - 2
                fast_calculated.Add(False)
            Next
            ACCURATE_VOLUME_CALCULATED.Add(fast_calculated)

        Next

        For i As Integer = 0 To nRegions - 1
            For k As Integer = 0 To nSurfaces - 2
                If mode = _ACCURATE Then
                    _volumes(i)(k) = CalculateUnitVolumeAccurate(i, k)
                Else
                    _volumes(i)(k) = CalculateUnitVolumeFast(i, k)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Recalculates every surface pair of the listed regions in the chosen mode. Pairs whose flag
    ''' for that mode is already True come back from the cache, so new values appear only where the
    ''' flags were cleared beforehand. Each index must be a valid row of the tables.
    ''' </summary>
    Public Sub ReCalculateSelectedRegions(regionIndices As List(Of Integer), mode As Boolean)

        Dim nSurfaces As Integer = SurfaceCount()

        For Each item As Integer In regionIndices

            For k As Integer = 0 To nSurfaces - 2
                If mode = _ACCURATE Then
                    _volumes(item)(k) = CalculateUnitVolumeAccurate(item, k)
                Else
                    _volumes(item)(k) = CalculateUnitVolumeFast(item, k)
                End If
            Next
        Next

    End Sub

End Class
End Namespace
