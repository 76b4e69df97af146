' Computes volumes, projected areas and sloped surface areas of the space between gridded surfaces
' and flat elevations, limited to a two-dimensional outline polygon. Initialize must run first: it
' stores the surface collection, merges the grid lines of every DATA surface so they share one
' layout, and fixes the decimal places that scale coordinates into the integer space used for
' Clipper polygon clipping. TwoSurfaces, ElevationToSurface and SurfaceToElevation walk the grid
' cell by cell and split each cell into two triangles. They add whole columns through Calculate,
' or, where the surfaces cross, cut the triangles with LinePlaneIntersected and measure the
' clipped pieces with the ClippedArea helpers. Crossing lines are gathered as segments and, on
' request, turned into outline polygons clipped to the input polygon.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels

Namespace CalroTec.Algorithms
    ''' <summary>
    ''' Utility class to calculate volumes between 
    ''' </summary>
    <Serializable>
    Public Class Volumesf
        ''' <summary>
        ''' Volume related output information
        ''' </summary>
        Public Structure RESULT
            ''' <summary>
            ''' Volume
            ''' </summary>
            Public Volume As Single
            ''' <summary>
            ''' Top area
            ''' </summary>
            Public TopArea As Single
            ''' <summary>
            ''' Top surface area
            ''' </summary>
            Public TopSurfaceArea As Single
            ''' <summary>
            ''' Bottom area
            ''' </summary>
            Public BottomArea As Single
            ''' <summary>
            ''' Bottom surface area
            ''' </summary>
            Public BottomSurfaceArea As Single
        End Structure

        ''' <summary>
        ''' Volumes valid flag
        ''' </summary>
        Private _isValid As Boolean = False

        ''' <summary>
        ''' Surfaces that the volumes will be created between
        ''' </summary>
        Private _surfaces As New Geometry.GridfCollection

        ''' <summary>
        ''' Number of decimal places used in calculations
        ''' </summary>
        Private _decimalPlaces As Integer = 0

        ''' <summary>
        ''' Leaves the instance with an empty surface collection. Until Initialize runs, every
        ''' public calculation fails its index check with an ArgumentException, because any
        ''' non-negative index is at least the count of zero.
        ''' </summary>
        Sub New()

        End Sub

        ''' <summary>
        ''' Prepares the instance for volume queries. The flag is cleared first and set again only
        ''' at the end, so an exception thrown while merging grid lines leaves it false. The merge
        ''' gives every DATA surface the same sorted set of X and Y grid lines. TwoSurfaces relies
        ''' on this when it compares grid sizes and corner coordinates of two DATA surfaces.
        ''' Surfaces of type CONSTANT keep no grid and are skipped by both passes.
        ''' </summary>
        Public Sub Initialize(surfaces As Geometry.GridfCollection, decimalPlaces As Integer)
            _isValid = False

            ' The working collection is built from the argument. All later grid-line insertions
            ' and every lookup by index go through _surfaces, including the coordinate origin
            ' taken from item 0 by the integer-point conversions.
            _surfaces = New Geometry.GridfCollection(surfaces)

            'Build node point vectors for each of the surfaces
            Dim surfaceNodesX As New List(Of Single)
            ' These two lists gather the union of grid coordinates; they live only for the
            ' duration of this call.
            Dim surfaceNodesY As New List(Of Single)

            ' Collects the distinct X and Y coordinates of every DATA surface that has at least
            ' one column and one row. Distinctness uses exact Single equality through
            ' List.Contains, so two values that differ only by rounding both stay in the set. Each
            ' check is linear, so the gathering cost grows with the square of the node count. For
            ' example, surfaces with X {0, 10, 20} and {10, 15, 30} yield {0, 10, 20, 15, 30}
            ' before sorting.
            For Each surface As Geometry.Gridf In surfaces
                If surface.SurfaceOption = SURFACE_DEFINITION_OPTIONS.DATA AndAlso surface.NX > 0 AndAlso surface.NY > 0 Then
                    For Each xPoint As Single In surface.X
                        If Not surfaceNodesX.Contains(xPoint) Then
                            surfaceNodesX.Add(xPoint)
                        End If
                    Next
                    For Each yPoint As Single In surface.Y
                        If Not surfaceNodesY.Contains(yPoint) Then
                            surfaceNodesY.Add(yPoint)
                        End If
                    Next
                End If
            Next

            ' Sorting gives ascending order, {0, 10, 15, 20, 30} in the example above. Each
            ' surface therefore receives its new grid lines in increasing order, and the borrow
            ' loops below can stop with an exception as soon as a source coordinate passes the
            ' target.
            surfaceNodesX.Sort()
            surfaceNodesY.Sort()

            'Now assure that we have the same grid line arrangement on all surfaces
            For Each surface As Geometry.Gridf In _surfaces
                ' Only DATA surfaces receive grid lines. Each one gets the complete merged X set
                ' first and the complete merged Y set afterwards.
                If surface.SurfaceOption = SURFACE_DEFINITION_OPTIONS.DATA Then
                    For Each x As Single In surfaceNodesX
                        Dim zx As Single() = Nothing
                        ' A column is borrowed when x lies left of the surface's first column, or
                        ' right of its last column for a surface whose ID is above zero. The
                        ' source is the item at index ID - 1, so this relies on IDs matching
                        ' positions in _surfaces. When x falls inside the surface's own range, zx
                        ' stays Nothing and the values for the new line are left to
                        ' InsertGridLineX.
                        If x < surface.X(0) OrElse (x > surface.X(surface.NX - 1) AndAlso surface.ID > 0) Then
                            'outside the current surface definition, try to borrow a section from the prior surfaces
                            Dim inputSurface As Geometry.Gridf = _surfaces(surface.ID - 1)
                            ' The source surface decides how the borrowed column is filled. A DATA
                            ' source supplies its matching column and a CONSTANT source a column
                            ' of its constant; any other option leaves zx as Nothing.
                            Select Case inputSurface.SurfaceOption
                                Case SURFACE_DEFINITION_OPTIONS.DATA
                                    'try to match up the column
                                    For ix As Integer = 0 To inputSurface.NX - 1
                                        ' The source's X values are scanned in ascending order.
                                        ' Meeting a value greater than x before an exact match
                                        ' means the source has no column at x, and this is raised
                                        ' as InvalidDataException instead of interpolating.
                                        If inputSurface.X(ix) > x Then
                                            Throw New IO.InvalidDataException("This should not happen!")
                                        End If
                                        If inputSurface.X(ix) = x Then
                                            ' The borrowed column holds one value per row of the
                                            ' source surface, taken from its Z at column ix. Its
                                            ' length therefore follows the source's row count, not
                                            ' the target's.
                                            zx = New Single(0 To inputSurface.NY - 1) {}
                                            For iy As Integer = 0 To zx.Length - 1
                                                zx(iy) = inputSurface.Z(ix, iy)
                                            Next
                                            ' Stops at the first exact match, so later source
                                            ' columns are not compared with x.
                                            Exit For
                                        End If
                                    Next
                                Case SURFACE_DEFINITION_OPTIONS.CONSTANT
                                    ' A CONSTANT source provides a flat column sized by its own
                                    ' NY, with every entry equal to SurfaceConstant.
                                    zx = New Single(0 To inputSurface.NY - 1) {}
                                    For iy As Integer = 0 To zx.Length - 1
                                        zx(iy) = inputSurface.SurfaceConstant
                                    Next
                            End Select
                        End If
                        ' Every merged x value is inserted, including values the surface already
                        ' has; how an existing line or a Nothing column is treated is decided
                        ' inside InsertGridLineX. The X pass completes before the Y pass, so a
                        ' borrowed column spans the source's rows as they stand at this moment.
                        surface.InsertGridLineX(x, zx)
                    Next

                    ' Rows use the same procedure. A row is borrowed from the surface at index ID
                    ' - 1 when y lies below the first row, or above the last row for IDs above
                    ' zero. A borrowed row has one value per column of the source, so once the
                    ' source has passed through this loop its row spans the full merged X set.
                    For Each y As Single In surfaceNodesY
                        Dim zy As Single() = Nothing
                        If y < surface.Y(0) OrElse (y > surface.Y(surface.NY - 1) AndAlso surface.ID > 0) Then
                            'outside the current surface definition, try to borrow a section from the prior surfaces
                            Dim inputSurface As Geometry.Gridf = _surfaces(surface.ID - 1)
                            Select Case inputSurface.SurfaceOption
                                Case SURFACE_DEFINITION_OPTIONS.DATA
                                    'try to match up the row
                                    For iy As Integer = 0 To inputSurface.NY - 1
                                        ' As with columns, meeting a source Y greater than y
                                        ' before an exact match raises InvalidDataException.
                                        If inputSurface.Y(iy) > y Then
                                            Throw New IO.InvalidDataException("This should not happen!")
                                        End If
                                        If inputSurface.Y(iy) = y Then
                                            ' Copies the source's Z values along row iy, one per
                                            ' source column.
                                            zy = New Single(0 To inputSurface.NX - 1) {}
                                            For ix As Integer = 0 To zy.Length - 1
                                                zy(ix) = inputSurface.Z(ix, iy)
                                            Next
                                            Exit For
                                        End If
                                    Next
                                Case SURFACE_DEFINITION_OPTIONS.CONSTANT
                                    ' A CONSTANT source gives a flat row of length NX, filled with
                                    ' its SurfaceConstant.
                                    zy = New Single(0 To inputSurface.NX - 1) {}
                                    For ix As Integer = 0 To zy.Length - 1
                                        zy(ix) = inputSurface.SurfaceConstant
                                    Next
                            End Select
                        End If
                        ' The X lines inserted above have already widened this surface, so
                        ' InsertGridLineY sees the merged column layout.
                        surface.InsertGridLineY(y, zy)
                    Next
                End If
            Next

            ' The decimal places set the scale 10^decimalPlaces used by every conversion to
            ' Clipper integer points; with 2, one integer step is 0.01 data units. The flag
            ' becomes true only after the merge has finished without an exception.
            _decimalPlaces = decimalPlaces
            _isValid = True
        End Sub

        ''' <summary>
        ''' Converts a data coordinate to a Clipper integer point. The first X and first Y of
        ''' surface 0 act as the origin, and the offset from it is multiplied by 10^_decimalPlaces
        ''' before conversion to an integer. For origin (1000, 500) and 2 decimal places, (1012.34,
        ''' 503.5) becomes about (1234, 350). Detail finer than one scaled unit is lost. Surface 0
        ''' must have at least one X and one Y value.
        ''' </summary>
        Private Function DataToIntPoint(x As Single, y As Single) As Clipper.IntPoint
            Return New Clipper.IntPoint((x - _surfaces(0).X(0)) * 10 ^ _decimalPlaces, (y - _surfaces(0).Y(0)) * 10 ^ _decimalPlaces)
        End Function

        ''' <summary>
        ''' Same transform as DataToIntPoint for a 2D vertex. It is used for the outline polygon so
        ''' that the outline shares the integer space of the grid triangles.
        ''' </summary>
        Private Function Vector2fToIntPoint(p As Vector2f) As Clipper.IntPoint
            Return New Clipper.IntPoint((p.X - _surfaces(0).X(0)) * 10 ^ _decimalPlaces, (p.Y - _surfaces(0).Y(0)) * 10 ^ _decimalPlaces)
        End Function

        ''' <summary>
        ''' Same transform for a 3D point. Z is dropped because Clipper works in the plane;
        ''' Intersection restores it afterwards by matching vertices.
        ''' </summary>
        Private Function Vector3fToIntPoint(p As Vector3f) As Clipper.IntPoint
            Return New Clipper.IntPoint((p.X - _surfaces(0).X(0)) * 10 ^ _decimalPlaces, (p.Y - _surfaces(0).Y(0)) * 10 ^ _decimalPlaces)
        End Function

        ''' <summary>
        ''' Inverse of the conversions above: divides by 10^_decimalPlaces and adds the origin back.
        ''' Continuing the example, (1234, 350) returns to (1012.34, 503.5) up to Single precision.
        ''' </summary>
        Private Function IntPointToVector2f(p As Clipper.IntPoint) As Vector2f
            Return New Vector2f(CSng(p.X / 10 ^ _decimalPlaces) + _surfaces(0).X(0), CSng(p.Y / 10 ^ _decimalPlaces) + _surfaces(0).Y(0))
        End Function

        ''' <summary>
        ''' Returns the point with a NaN Z, marking it as having no elevation yet. SquareClippedArea
        ''' and the two ClippedArea helpers fill Z from a plane equation, and Intersection copies Z
        ''' from a matching input vertex.
        ''' </summary>
        Private Function IntPointToVector3f(p As Clipper.IntPoint) As Vector3f
            Return New Vector3f(CSng(p.X / 10 ^ _decimalPlaces) + _surfaces(0).X(0), CSng(p.Y / 10 ^ _decimalPlaces) + _surfaces(0).Y(0), Single.NaN)
        End Function

        ''' <summary>
        ''' Calculate a volume between two surfaces
        ''' </summary>
        ''' <param name="offset">An offset applied to the calculated volume perpendicular to the surface</param>
        ''' <param name="intersectionPolygons">An optional list of polygons showing the outline of the resulting patches between the supplied surfaces</param>
        Public Function TwoSurfaces(topSurface As Integer,
                                    bottomSurface As Integer,
                                    polygon As Geometry.Polygon2f,
                                    offset As Single,
                                    Optional ByRef intersectionPolygons As List(Of Polygon3f) = Nothing) As RESULT

            ' Both arguments are indexes into _surfaces. The method chooses by the pair of surface
            ' options. Two constants use a closed form. A DATA surface paired with a constant is
            ' handed to SurfaceToElevation or ElevationToSurface, and two DATA surfaces are
            ' processed cell by cell below. The returned RESULT sums volume and areas over all
            ' cells. When intersectionPolygons is not Nothing, it also receives the outlines where
            ' the surfaces meet, clipped to polygon.
            If topSurface >= _surfaces.Count OrElse topSurface < 0 Then
                Throw New ArgumentException("Invalid top surface ID {" & topSurface & "}", "Volumes")
            End If
            ' Both index checks happen before any surface is read, so an index outside 0 to Count
            ' - 1 throws ArgumentException naming the offending value.
            If bottomSurface >= _surfaces.Count OrElse bottomSurface < 0 Then
                Throw New ArgumentException("Invalid bottom surface ID {" & bottomSurface & "}", "Volumes")
            End If

            Dim TopSurfaceObject As Geometry.Gridf = _surfaces(topSurface)
            Dim BottomSurfaceObject As Geometry.Gridf = _surfaces(bottomSurface)
            ' RESULT is a structure, so a new one starts with every field at zero and the +=
            ' updates below accumulate from zero.
            Dim result As New Volumesf.RESULT

            If TopSurfaceObject.SurfaceOption = SURFACE_DEFINITION_OPTIONS.CONSTANT AndAlso BottomSurfaceObject.SurfaceOption = SURFACE_DEFINITION_OPTIONS.CONSTANT Then
                ' Two flat surfaces form a prism: polygon area times the height difference plus
                ' offset. With an area of 50, top 12, bottom 10 and offset 0.5, the volume is 50 *
                ' 2.5 = 125. Nothing checks that the top lies above the bottom, so a reversed pair
                ' yields a negative volume.
                result.Volume += polygon.Area * (TopSurfaceObject.SurfaceConstant - BottomSurfaceObject.SurfaceConstant + offset)

                ' Flat surfaces have no slope, so projected and sloped areas on both sides all
                ' equal the polygon area.
                result.TopArea = polygon.Area
                result.TopSurfaceArea = polygon.Area
                result.BottomArea = polygon.Area
                result.BottomSurfaceArea = polygon.Area

                ' No outlines are produced for two flat surfaces, and the caller's list is emptied
                ' instead.
                If intersectionPolygons IsNot Nothing Then
                    intersectionPolygons.Clear()
                End If
            ElseIf TopSurfaceObject.SurfaceOption = SURFACE_DEFINITION_OPTIONS.DATA AndAlso
                BottomSurfaceObject.SurfaceOption = SURFACE_DEFINITION_OPTIONS.CONSTANT Then
                ' The bottom's constant becomes a flat base. The returned RESULT and any outline
                ' polygons come entirely from SurfaceToElevation.
                Return SurfaceToElevation(topSurface, BottomSurfaceObject.SurfaceConstant, polygon, offset, intersectionPolygons)
            ElseIf TopSurfaceObject.SurfaceOption = SURFACE_DEFINITION_OPTIONS.CONSTANT AndAlso
                BottomSurfaceObject.SurfaceOption = SURFACE_DEFINITION_OPTIONS.DATA Then
                ' The top's constant becomes a flat ceiling over the DATA bottom. The result and
                ' outlines come entirely from ElevationToSurface.
                Return ElevationToSurface(TopSurfaceObject.SurfaceConstant, bottomSurface, polygon, offset, intersectionPolygons)
            ElseIf TopSurfaceObject.SurfaceOption = SURFACE_DEFINITION_OPTIONS.DATA AndAlso
               BottomSurfaceObject.SurfaceOption = SURFACE_DEFINITION_OPTIONS.DATA Then

                ' Cell-by-cell processing reads the same (i, j) on both grids, so their column and
                ' row counts must agree. After Initialize every DATA surface carries the merged
                ' grid lines, which normally makes the counts equal.
                If BottomSurfaceObject.NX <> TopSurfaceObject.NX OrElse BottomSurfaceObject.NY <> TopSurfaceObject.NY Then
                    Throw New ArgumentException("Surface top/bottom combination {" & System.Enum.GetName(GetType(SURFACE_DEFINITION_OPTIONS), TopSurfaceObject.SurfaceOption) _
                                                    & ", " & System.Enum.GetName(GetType(SURFACE_DEFINITION_OPTIONS), BottomSurfaceObject.SurfaceOption) _
                                                    & "} must have identical grids", "Volumes")
                End If

                ' Collects every segment along which the top and bottom surfaces meet: a cell
                ' edge, a cell diagonal or a computed crossing line. The collection is read only
                ' when outlines are requested.
                Dim tempPolygonLineSegmentsf As New PolygonLineSegmentsf()
                'Top surface is buggy in surface manager view, lines along the edges of the 
                'subdomains appear
                For j = 0 To BottomSurfaceObject.NY - 2
                    ' Cells run over columns 0 to NX - 2 and rows 0 to NY - 2. A grid with fewer
                    ' than two columns or rows therefore yields no cells and a zero result.
                    For i = 0 To BottomSurfaceObject.NX - 2
                        ' Corners of the cell: p0 at (i, j), p1 in the next column, p2 in the next
                        ' row, and p3 diagonally opposite p0. The cell is treated as two
                        ' triangles, p0-p1-p2 and p1-p2-p3, which share the diagonal p1-p2.
                        Dim p0 As Vector3f = BottomSurfaceObject.Point(i, j)
                        Dim p1 As Vector3f = BottomSurfaceObject.Point(i + 1, j)
                        Dim p2 As Vector3f = BottomSurfaceObject.Point(i, j + 1)
                        Dim p3 As Vector3f = BottomSurfaceObject.Point(i + 1, j + 1)
                        ' dp1 is the point two rows along from p0 at (i, j + 2), and dp2 the point
                        ' two columns along at (i + 2, j). They supply the third point of the
                        ' planes used by the b5 and b4 tests. On the last row or column they fall
                        ' back to p1 and p2, which turns those planes into the plane of triangle
                        ' p1-p2-p3.
                        Dim dp1 As Vector3f = p1
                        If j < BottomSurfaceObject.NY - 2 Then
                            dp1 = BottomSurfaceObject.Point(i, j + 2)
                        End If
                        Dim dp2 As Vector3f = p2
                        If i < BottomSurfaceObject.NX - 2 Then
                            dp2 = BottomSurfaceObject.Point(i + 2, j)
                        End If

                        ' The same corners and look-ahead points taken from the top surface; the P
                        ' suffix marks top-surface values.
                        Dim p0P As Vector3f = TopSurfaceObject.Point(i, j)
                        Dim p1P As Vector3f = TopSurfaceObject.Point(i + 1, j)
                        Dim p2P As Vector3f = TopSurfaceObject.Point(i, j + 1)
                        Dim p3P As Vector3f = TopSurfaceObject.Point(i + 1, j + 1)
                        Dim dp1P As Vector3f = p1P
                        If j < TopSurfaceObject.NY - 2 Then
                            dp1P = TopSurfaceObject.Point(i, j + 2)
                        End If
                        Dim dp2P As Vector3f = p2P
                        If i < TopSurfaceObject.NX - 2 Then
                            dp2P = TopSurfaceObject.Point(i + 2, j)
                        End If

                        'Verify the surface planes are identical
                        If p0.X <> p0P.X OrElse p0.Y <> p0P.Y OrElse
                           p3.X <> p3P.X OrElse p3.Y <> p3P.Y Then
                            ' Only p0 and p3 are compared in X and Y, so the opposite corners of
                            ' each cell must sit at identical positions on both grids. A mismatch
                            ' throws the same ArgumentException as unequal grid sizes.
                            Throw New ArgumentException("Surface top/bottom combination {" & System.Enum.GetName(GetType(SURFACE_DEFINITION_OPTIONS), TopSurfaceObject.SurfaceOption) _
                                                    & ", " & System.Enum.GetName(GetType(SURFACE_DEFINITION_OPTIONS), BottomSurfaceObject.SurfaceOption) _
                                                    & "} must have identical grids", "Volumes")
                        End If

                        ' A NaN elevation at any of the eight corners drops the whole cell: it
                        ' adds no volume, no area and no segments.
                        If Not Single.IsNaN(p0.Z) AndAlso Not Single.IsNaN(p1.Z) AndAlso Not Single.IsNaN(p2.Z) AndAlso Not Single.IsNaN(p3.Z) AndAlso
                           Not Single.IsNaN(p0P.Z) AndAlso Not Single.IsNaN(p1P.Z) AndAlso Not Single.IsNaN(p2P.Z) AndAlso Not Single.IsNaN(p3P.Z) Then
                            ' The top is at or above the bottom at all four corners. The column is
                            ' computed as the volume under the top surface down to a common datum,
                            ' minus the volume under the bottom surface down to the same datum.
                            If p0P.Z >= p0.Z AndAlso p1P.Z >= p1.Z AndAlso p2P.Z >= p2.Z AndAlso p3P.Z >= p3.Z Then
                                'Normal case the called element (child)'s surface is above
                                Dim zTop As Single = (Math.Min(Math.Min(Math.Min(p0.Z, p1.Z), p2.Z), p3.Z))
                                ' minZ is the lowest of all eight corner elevations, so neither
                                ' Calculate call meets a corner below its base.
                                Dim minTopZ As Single = Math.Min(Math.Min(Math.Min(p0P.Z, p1P.Z), p2P.Z), p3P.Z)
                                Dim minZ As Single = Math.Min(zTop, minTopZ)

                                ' The top column is measured down to minZ - offset, which adds
                                ' offset times the clipped area. Take a cell fully inside the
                                ' polygon with area 100, top flat at 5, bottom flat at 2 and
                                ' offset 1. minZ is 2, this call gives 100 * (5 - 1) = 400, the
                                ' bottom call gives 100 * (2 - 2) = 0, and the cell adds 400.
                                Dim upperVolume As Volumesf.RESULT = Calculate(p0P, p1P, p2P, p3P, minZ - offset, polygon)
                                ' The projected area and the sloped area of the top triangles come
                                ' from the top column.
                                result.Volume += upperVolume.Volume
                                result.TopArea += upperVolume.TopArea
                                result.TopSurfaceArea += upperVolume.TopSurfaceArea

                                ' This uses the same datum. minZ is never above a bottom corner,
                                ' so this call cannot throw. Here the bottom surface is the one
                                ' passed, so its slope area comes back as TopSurfaceArea.
                                Dim LowerVolume As Volumesf.RESULT = Calculate(p0, p1, p2, p3, minZ, polygon)
                                ' Subtracting the bottom column leaves only the space between the
                                ' surfaces. Its projected area is added to BottomArea.
                                result.Volume -= LowerVolume.Volume
                                result.BottomArea += LowerVolume.BottomArea
                                result.BottomSurfaceArea += LowerVolume.TopSurfaceArea

                                ' Where the surfaces coincide along a cell edge, that edge joins
                                ' the outline. Two neighbouring corners equal on both surfaces,
                                ' with the other two different, add their shared edge. With p0 and
                                ' p1 equal and p2 and p3 different, segment p0P-p1P is recorded.
                                If p0P.Z = p0.Z AndAlso p1P.Z = p1.Z AndAlso p2P.Z <> p2.Z AndAlso p3P.Z <> p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0P, p1P)
                                End If
                                If p0P.Z = p0.Z AndAlso p2P.Z = p2.Z AndAlso p1P.Z <> p1.Z AndAlso p3P.Z <> p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0P, p2P)
                                End If
                                If p1P.Z = p1.Z AndAlso p3P.Z = p3.Z AndAlso p0P.Z <> p0.Z AndAlso p2P.Z <> p2.Z Then
                                    tempPolygonLineSegmentsf.Add(p1P, p3P)
                                End If
                                If p2P.Z = p2.Z AndAlso p3P.Z = p3.Z AndAlso p0P.Z <> p0.Z AndAlso p1P.Z <> p1.Z Then
                                    tempPolygonLineSegmentsf.Add(p2P, p3P)
                                End If

                                ' Three equal corners add a line across the cell. p0, p1 and p2
                                ' equal add the diagonal p1P-p2P. p0, p1 and p3 equal, or p0, p2
                                ' and p3 equal, add p0P-p3P. p1, p2 and p3 equal add p1P-p2P. When
                                ' all four corners are equal, or only two opposite ones, nothing
                                ' is recorded.
                                If p0P.Z = p0.Z AndAlso p1P.Z = p1.Z AndAlso p2P.Z = p2.Z AndAlso p3P.Z <> p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p1P, p2P)
                                End If

                                If p0P.Z = p0.Z AndAlso p1P.Z = p1.Z AndAlso p2P.Z <> p2.Z AndAlso p3P.Z = p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0P, p3P)
                                End If
                                If p0P.Z = p0.Z AndAlso p1P.Z <> p1.Z AndAlso p2P.Z = p2.Z AndAlso p3P.Z = p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0P, p3P)
                                End If
                                If p0P.Z <> p0.Z AndAlso p1P.Z = p1.Z AndAlso p2P.Z = p2.Z AndAlso p3P.Z = p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p1P, p2P)
                                End If
                            ElseIf p0P.Z <= p0.Z AndAlso p1P.Z <= p1.Z AndAlso p2P.Z <= p2.Z AndAlso p3P.Z <= p3.Z Then
                                'Called element (child)'s surface is below the parent's surface, return no volume
                                If p0P.Z = p0.Z AndAlso p1P.Z = p1.Z AndAlso p2P.Z <> p2.Z AndAlso p3P.Z <> p3.Z Then
                                    ' The top is at or below the bottom at every corner. The cell
                                    ' adds no volume or area, but edges and diagonals where the
                                    ' surfaces coincide are still recorded by the same rules as
                                    ' above.
                                    tempPolygonLineSegmentsf.Add(p0P, p1P)
                                End If
                                If p0P.Z = p0.Z AndAlso p2P.Z = p2.Z AndAlso p1P.Z <> p1.Z AndAlso p3P.Z <> p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0P, p2P)
                                End If
                                If p1P.Z = p1.Z AndAlso p3P.Z = p3.Z AndAlso p0P.Z <> p0.Z AndAlso p2P.Z <> p2.Z Then
                                    tempPolygonLineSegmentsf.Add(p1P, p3P)
                                End If
                                If p2P.Z = p2.Z AndAlso p3P.Z = p3.Z AndAlso p0P.Z <> p0.Z AndAlso p1P.Z <> p1.Z Then
                                    tempPolygonLineSegmentsf.Add(p2P, p3P)
                                End If

                                If p0P.Z = p0.Z AndAlso p1P.Z = p1.Z AndAlso p2P.Z = p2.Z AndAlso p3P.Z <> p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p1P, p2P)
                                End If

                                If p0P.Z = p0.Z AndAlso p1P.Z = p1.Z AndAlso p2P.Z <> p2.Z AndAlso p3P.Z = p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0P, p3P)
                                End If
                                If p0P.Z = p0.Z AndAlso p1P.Z <> p1.Z AndAlso p2P.Z = p2.Z AndAlso p3P.Z = p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0P, p3P)
                                End If
                                If p0P.Z <> p0.Z AndAlso p1P.Z = p1.Z AndAlso p2P.Z = p2.Z AndAlso p3P.Z = p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p1P, p2P)
                                End If
                            Else
                                'Volume terminates at a triangle with three vertices 
                                'determine which facet of the tetrahedral volume is being cut Each tetrahedron
                                'should result in the following intersections: 
                                '   1 - triangle to triangle    (one point on one surface, three on other)
                                '   3 - facet to facet          (two points on one surface, two on other)
                                '   4 - triangle to quad        (three points on one surface, one on the other)
                                Dim vUpper1 As New Vector3f
                                Dim vUpper2 As New Vector3f
                                Dim vUpper3 As New Vector3f

                                Dim vFacet1 As New Vector3f
                                Dim vFacet2 As New Vector3f

                                ' Here the top and bottom cross inside the cell, so each
                                ' top-surface edge is tested against the bottom plane. b1, b2 and
                                ' b3 test the top edges p0P-p1P and p0P-p2P and the diagonal
                                ' p1P-p2P against the plane through p0, p1 and p2. A true result
                                ' also stores the crossing point in vUpper1, vUpper2 or vUpper3.
                                Dim b1 As Boolean = LinePlaneIntersected(p0, p1, p2, p0P, p1P, vUpper1)
                                Dim b2 As Boolean = LinePlaneIntersected(p0, p1, p2, p0P, p2P, vUpper2)
                                Dim b3 As Boolean = LinePlaneIntersected(p0, p1, p2, p1P, p2P, vUpper3)

                                ' b4 and b5 test the top edges p1P-p3P and p2P-p3P of the second
                                ' triangle. The planes are through p1, dp2 and p3, and through
                                ' dp1, p2 and p3, and the crossing points go to vFacet1 and
                                ' vFacet2. Two true tests on one triangle give the two ends of the
                                ' crossing line through it.
                                Dim b4 As Boolean = LinePlaneIntersected(p1, dp2, p3, p1P, p3P, vFacet1)
                                Dim b5 As Boolean = LinePlaneIntersected(dp1, p2, p3, p2P, p3P, vFacet2)

                                ' A crossing line from edge p0-p1 to edge p0-p2 cuts off corner p0
                                ' of the first triangle, and the segment is recorded for the
                                ' outline.
                                If b1 AndAlso b2 Then
                                    tempPolygonLineSegmentsf.Add(vUpper1, vUpper2)

                                    ' The top is above the bottom at p0, so the space between the
                                    ' surfaces is the small triangle p0, vUpper1, vUpper2. It is
                                    ' clipped twice, once with bottom elevations and once with top
                                    ' elevations, to get each surface's mean height over the
                                    ' clipped piece.
                                    If p0P.Z > p0.Z Then
                                        Dim maxZ3 As Single = Math.Max(Math.Max(p0.Z, vUpper1.Z), vUpper2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p0, vUpper1, vUpper2,
                                                         polygon,
                                                         area1, surfaceArea1, centroid1)

                                        Dim area2 As Single, surfaceArea2 As Single, centroid2 As Single
                                        TriangleClippedArea(p0P, vUpper1, vUpper2,
                                                            polygon,
                                                            area2, surfaceArea2, centroid2)

                                        ' The volume is the clipped area times offset plus the
                                        ' mean top height minus the mean bottom height; a negative
                                        ' difference counts as zero. With an area of 10, a top
                                        ' mean of 4.2, a bottom mean of 3.0 and offset 0, the
                                        ' piece adds 12. Projected areas use the top clipping, and
                                        ' sloped areas use each surface's own clipping.
                                        result.Volume += area2 * (offset + Math.Max(centroid2 - centroid1, 0))
                                        result.TopArea += area2
                                        result.TopSurfaceArea += surfaceArea2
                                        result.BottomArea += area2
                                        result.BottomSurfaceArea += surfaceArea1
                                    Else
                                        ' The top is at or below the bottom at p0, so the space
                                        ' lies in the quadrilateral p1, vUpper1, vUpper2, p2. Its
                                        ' boundary runs along p0-p1 to the crossing, across the
                                        ' crossing line, along p0-p2 to p2, and back over the
                                        ' diagonal.
                                        Dim maxZ4 As Single = Math.Max(Math.Max(Math.Max(p1.Z, vUpper1.Z), vUpper2.Z), p2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p1, vUpper1, vUpper2, p2,
                                                              polygon,
                                                              area1, surfaceArea1, centroid1)

                                        Dim surfaceArea2 As Single, centroid2 As Single
                                        ' Top and bottom corners share X and Y, so the footprint
                                        ' matches the bottom quadrilateral. The projected area is
                                        ' written to area1 again, and only the sloped area and
                                        ' mean height are new.
                                        Triangle4ClippedArea(p1P, vUpper1, vUpper2, p2P,
                                                              polygon,
                                                              area1, surfaceArea2, centroid2)

                                        ' Same volume rule as the triangle piece, using the
                                        ' quadrilateral's area: offset plus the positive part of
                                        ' the mean top height minus the mean bottom height.
                                        result.Volume += area1 * (offset + Math.Max(centroid2 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea2
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    End If
                                ElseIf b1 AndAlso b3 Then
                                    tempPolygonLineSegmentsf.Add(vUpper1, vUpper3)

                                    If p1P.Z > p1.Z Then
                                        Dim maxZ3 As Single = Math.Max(Math.Max(p1.Z, vUpper1.Z), vUpper3.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p1, vUpper1, vUpper3,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        Dim area2 As Single, surfaceArea2 As Single, centroid2 As Single
                                        TriangleClippedArea(p1P, vUpper1, vUpper3,
                                                               polygon,
                                                               area2, surfaceArea2, centroid2)

                                        ' The top clipping's projected area is used for both
                                        ' TopArea and BottomArea, as the two footprints coincide.
                                        result.Volume += area2 * (offset + Math.Max(centroid2 - centroid1, 0))
                                        result.TopArea += area2
                                        result.TopSurfaceArea += surfaceArea2
                                        result.BottomArea += area2
                                        result.BottomSurfaceArea += surfaceArea1
                                    Else
                                        Dim maxZ4 As Single = Math.Max(Math.Max(Math.Max(p0.Z, vUpper1.Z), vUpper3.Z), p2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p0, vUpper1, vUpper3, p2,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        Dim surfaceArea2 As Single, centroid2 As Single
                                        Triangle4ClippedArea(p0P, vUpper1, vUpper3, p2P,
                                                               polygon,
                                                               area1, surfaceArea2, centroid2)

                                        result.Volume += area1 * (offset + Math.Max(centroid2 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea2
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    End If
                                ElseIf b2 AndAlso b3 Then
                                    tempPolygonLineSegmentsf.Add(vUpper2, vUpper3)

                                    If p2P.Z > p2.Z Then
                                        Dim maxZ3 As Single = Math.Max(Math.Max(p2.Z, vUpper2.Z), vUpper3.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p2, vUpper2, vUpper3,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        Dim area2 As Single, surfaceArea2 As Single, centroid2 As Single
                                        TriangleClippedArea(p2P, vUpper2, vUpper3,
                                                               polygon,
                                                               area2, surfaceArea2, centroid2)

                                        result.Volume += area2 * (offset + Math.Max(centroid2 - centroid1, 0))
                                        result.TopArea += area2
                                        result.TopSurfaceArea += surfaceArea2
                                        result.BottomArea += area2
                                        result.BottomSurfaceArea += surfaceArea1
                                    Else
                                        Dim maxZ4 As Single = Math.Max(Math.Max(Math.Max(p0.Z, vUpper2.Z), vUpper3.Z), p1.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p0, vUpper2, vUpper3, p1,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        Dim surfaceArea2 As Single, centroid2 As Single
                                        Triangle4ClippedArea(p0P, vUpper2, vUpper3, p1P,
                                                               polygon,
                                                               area1, surfaceArea2, centroid2)

                                        result.Volume += area1 * (offset + Math.Max(centroid2 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea2
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    End If
                                ElseIf p0P.Z >= p0.Z AndAlso p1P.Z >= p1.Z AndAlso p2P.Z >= p2.Z Then
                                    Dim maxZ2 As Single = Math.Max(Math.Max(p0.Z, p1.Z), p2.Z)

                                    Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                    TriangleClippedArea(p0, p1, p2,
                                                       polygon,
                                                       area1, surfaceArea1, centroid1)

                                    Dim surfaceArea2 As Single, centroid2 As Single
                                    TriangleClippedArea(p0P, p1P, p2P,
                                                       polygon,
                                                       area1, surfaceArea2, centroid2)

                                    ' For a triangle fully inside the polygon with projected area
                                    ' 50, a top mean of 6, a bottom mean of 4 and offset 0.5, this
                                    ' adds 50 * (0.5 + 2) = 125.
                                    result.Volume += area1 * (offset + Math.Max(centroid2 - centroid1, 0))
                                    result.TopArea += area1
                                    result.TopSurfaceArea += surfaceArea2
                                    result.BottomArea += area1
                                    result.BottomSurfaceArea += surfaceArea1
                                End If

                                ' The second triangle p1-p2-p3 is handled independently, using the
                                ' diagonal test b3 and the edge tests b4 and b5, so one cell can
                                ' add pieces from both triangles. b3 with b4 cuts off corner p1:
                                ' the piece is the triangle p1, vUpper3, vFacet1 when the top is
                                ' above there, and otherwise the quadrilateral p2, vUpper3,
                                ' vFacet1, p3.
                                If b3 AndAlso b4 Then
                                    tempPolygonLineSegmentsf.Add(vUpper3, vFacet1)

                                    If p1P.Z > p1.Z Then
                                        Dim maxZ3 As Single = Math.Max(Math.Max(p1.Z, vUpper3.Z), vFacet1.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p1, vUpper3, vFacet1,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        Dim surfaceArea2 As Single, centroid2 As Single
                                        TriangleClippedArea(p1P, vUpper3, vFacet1,
                                                            polygon,
                                                            area1, surfaceArea2, centroid2)

                                        result.Volume += area1 * (offset + Math.Max(centroid2 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea2
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    Else
                                        Dim maxZ4 As Single = Math.Max(Math.Max(Math.Max(p2.Z, vUpper3.Z), vFacet1.Z), p3.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p2, vUpper3, vFacet1, p3,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        Dim surfaceArea2 As Single, centroid2 As Single
                                        Triangle4ClippedArea(p2P, vUpper3, vFacet1, p3P,
                                                              polygon,
                                                              area1, surfaceArea2, centroid2)

                                        result.Volume += area1 * (offset + Math.Max(centroid2 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea2
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    End If
                                ElseIf b3 AndAlso b5 Then
                                    tempPolygonLineSegmentsf.Add(vUpper3, vFacet2)

                                    If p2P.Z > p2.Z Then
                                        Dim maxZ3 As Single = Math.Max(Math.Max(p2.Z, vUpper3.Z), vFacet2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p2, vUpper3, vFacet2,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        Dim surfaceArea2 As Single, centroid2 As Single
                                        TriangleClippedArea(p2P, vUpper3, vFacet2,
                                                               polygon,
                                                               area1, surfaceArea2, centroid2)

                                        result.Volume += area1 * (offset + Math.Max(centroid2 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea2
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    Else
                                        Dim maxZ4 As Single = Math.Max(Math.Max(Math.Max(p1.Z, vUpper3.Z), vFacet2.Z), p3.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p1, vUpper3, vFacet2, p3,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        Dim surfaceArea2 As Single, centroid2 As Single
                                        Triangle4ClippedArea(p1P, vUpper3, vFacet2, p3P,
                                                               polygon,
                                                               area1, surfaceArea2, centroid2)

                                        result.Volume += area1 * (offset + Math.Max(centroid2 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea2
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    End If
                                ElseIf b4 AndAlso b5 Then
                                    tempPolygonLineSegmentsf.Add(vFacet1, vFacet2)

                                    If p3P.Z > p3.Z Then
                                        Dim maxZ3 As Single = Math.Max(Math.Max(p3.Z, vFacet1.Z), vFacet2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p3, vFacet1, vFacet2,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        Dim surfaceArea2 As Single, centroid2 As Single
                                        TriangleClippedArea(p3P, vFacet1, vFacet2,
                                                               polygon,
                                                               area1, surfaceArea2, centroid2)

                                        result.Volume += area1 * (offset + Math.Max(centroid2 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea2
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    Else
                                        Dim maxZ4 As Single = Math.Max(Math.Max(Math.Max(p1.Z, vFacet1.Z), vFacet2.Z), p2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p1, vFacet1, vFacet2, p2,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        Dim surfaceArea2 As Single, centroid2 As Single
                                        Triangle4ClippedArea(p1P, vFacet1, vFacet2, p2P,
                                                               polygon,
                                                               area1, surfaceArea2, centroid2)

                                        result.Volume += area1 * (offset + Math.Max(centroid2 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea2
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    End If
                                ElseIf p1P.Z >= p1.Z AndAlso p2P.Z >= p2.Z AndAlso p3P.Z >= p3.Z Then
                                    Dim maxZ2 As Single = Math.Max(Math.Max(p1.Z, p2.Z), p3.Z)

                                    Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                    TriangleClippedArea(p1, p2, p3,
                                                       polygon,
                                                       area1, surfaceArea1, centroid1)

                                    Dim surfaceArea2 As Single, centroid2 As Single
                                    TriangleClippedArea(p1P, p2P, p3P,
                                                       polygon,
                                                       area1, surfaceArea2, centroid2)

                                    result.Volume += area1 * (offset + Math.Max(centroid2 - centroid1, 0))
                                    result.TopArea += area1
                                    result.TopSurfaceArea += surfaceArea2
                                    result.BottomArea += area1
                                    result.BottomSurfaceArea += surfaceArea1
                                End If
                            End If
                        End If
                    Next
                Next

                ' Outlines are built only on request. This path appends to the caller's list
                ' without clearing it, unlike the constant-constant case.
                If intersectionPolygons IsNot Nothing Then
                    Dim tempPolygons As New List(Of Geometry.Polygon3f)
                    Dim remainders As New List(Of Geometry.Polygon3f)

                    ' The collected segments are joined into chains. tempPolygons are clipped as
                    ' they come, while remainders first get grid corner points appended below.
                    tempPolygonLineSegmentsf.SortLineSegmentsIntoPolygons(tempPolygons, remainders)

                    'Now determine whether the derived polygons are within 
                    For Each poly In tempPolygons
                        'iterate on the derived line segment polygons, 
                        ' first the intersecting ones
                        Dim tempList As List(Of Geometry.Polygon3f) = Intersection(polygon, poly)
                        ' Each outline is intersected with the input polygon, and the result may
                        ' split into several polygons, all of which are appended. Vertices created
                        ' by clipping carry a NaN Z unless they matched an outline vertex, and
                        ' such a NaN Z on the loop variable is set to 0.
                        For Each p3f In tempList
                            For Each vector As Geometry.Vector3f In p3f
                                If Single.IsNaN(vector.Z) Then
                                    vector.Z = 0
                                End If
                            Next
                            intersectionPolygons.Add(p3f)
                        Next
                    Next

                    ' then the external ones (likely need to be integrated into a shared surface)
                    For Each poly In remainders
                        'iterate on the derived line segment polygons, 
                        ' close them along the corners of the grid
                        Dim p00 As Vector3f = TopSurfaceObject.Point(0, 0)
                        Dim p01 As Vector3f = TopSurfaceObject.Point(0, TopSurfaceObject.NY - 1)
                        Dim p10 As Vector3f = TopSurfaceObject.Point(TopSurfaceObject.NX - 1, 0)
                        Dim p11 As Vector3f = TopSurfaceObject.Point(TopSurfaceObject.NX - 1, TopSurfaceObject.NY - 1)

                        ' Each flag is true where the top surface lies below the bottom surface at
                        ' that grid corner. The pattern of flags decides which corners are
                        ' appended.
                        Dim p02Above As Boolean = TopSurfaceObject.Z(0, 0) < BottomSurfaceObject.Z(0, 0)
                        Dim p012Above As Boolean = TopSurfaceObject.Z(0, TopSurfaceObject.NY - 1) < BottomSurfaceObject.Z(0, BottomSurfaceObject.NY - 1)
                        Dim p102Above As Boolean = TopSurfaceObject.Z(TopSurfaceObject.NX - 1, 0) < BottomSurfaceObject.Z(BottomSurfaceObject.NX - 1, 0)
                        Dim p112Above As Boolean = TopSurfaceObject.Z(TopSurfaceObject.NX - 1, TopSurfaceObject.NY - 1) < BottomSurfaceObject.Z(BottomSurfaceObject.NX - 1, BottomSurfaceObject.NY - 1)

                        ' Branches are tested in order and the first match wins. When p01, p10 and
                        ' p11 are all flagged, p00 is appended, whatever p00's own flag. The next
                        ' three branches each append the one corner missing from their flagged
                        ' set.
                        If p012Above AndAlso p102Above AndAlso p112Above Then
                            'add p0x
                            poly.Add(p00)
                        ElseIf p02Above AndAlso p102Above AndAlso p112Above Then
                            'add p1x
                            poly.Add(p01)
                        ElseIf p02Above AndAlso p012Above AndAlso p112Above Then
                            'add px1
                            poly.Add(p10)
                        ElseIf p02Above AndAlso p012Above AndAlso p102Above Then
                            'add px1
                            poly.Add(p11)
                        ElseIf p102Above AndAlso p112Above Then
                            'merge p0x and p1x where p01*-p00*-p0xShared is on one side and p11*-p10*-p1xShared is on the other
                            If poly(poly.Count - 1).Y = p01.Y Then
                                ' Both corners at column NX - 1 are flagged, so the chain is
                                ' closed through the two corners in column 0. If the chain ends on
                                ' the row of p01, p01 is appended before p00; otherwise p00 comes
                                ' first.
                                poly.Add(p01)
                                poly.Add(p00)
                            Else
                                poly.Add(p00)
                                poly.Add(p01)
                            End If
                        ElseIf p012Above AndAlso p112Above Then
                            'merge px0 and px1
                            If poly(poly.Count - 1).X = p10.X Then
                                ' Both corners in row NY - 1 are flagged, so the two row-0 corners
                                ' p10 and p00 are appended. p10 comes first when the chain ends in
                                ' the column of p10.
                                poly.Add(p10)
                                poly.Add(p00)
                            Else
                                poly.Add(p00)
                                poly.Add(p10)
                            End If
                        ElseIf p012Above AndAlso p102Above Then
                            'Special case we need to reconsider in the future
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p02Above AndAlso p112Above Then
                            'Special case we need to reconsider in the future
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p02Above AndAlso p102Above Then
                            'add p11 p1x and p0x
                            If poly(poly.Count - 1).X = p11.X Then
                                ' Both row-0 corners are flagged, so the corners of row NY - 1 are
                                ' appended. p11 comes first when the chain ends in the column of
                                ' p11.
                                poly.Add(p11)
                                poly.Add(p01)
                            Else
                                poly.Add(p01)
                                poly.Add(p11)
                            End If
                        ElseIf p02Above AndAlso p012Above Then
                            'add p10 px0 and p00
                            If poly(poly.Count - 1).Y = p11.Y Then
                                ' Both column-0 corners are flagged, so the corners at column NX -
                                ' 1 are appended. p11 comes first when the chain ends on the row
                                ' of p11.
                                poly.Add(p11)
                                poly.Add(p10)
                            Else
                                poly.Add(p10)
                                poly.Add(p11)
                            End If
                        ElseIf p112Above Then
                            'Special Case
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p102Above Then
                            'Special Case
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p012Above Then
                            'Special Case
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p02Above Then
                            'add p00 p0x and p1x
                            If poly(poly.Count - 1).Y = p10.Y Then
                                ' Only p00 is flagged, so the other three corners are appended
                                ' around the boundary, starting with p10 when the chain ends on
                                ' row 0. Diagonal flag pairs, and any single flag other than p00,
                                ' raise ArgumentException in the branches above. With no flags,
                                ' nothing is appended.
                                poly.Add(p10)
                                poly.Add(p11)
                                poly.Add(p01)
                            Else
                                poly.Add(p01)
                                poly.Add(p11)
                                poly.Add(p10)
                            End If
                        End If

                        ' The closed remainder is clipped to the input polygon, and its pieces are
                        ' appended with NaN elevations set to 0, as above.
                        Dim tempList As List(Of Geometry.Polygon3f) = Intersection(polygon, poly)
                        For Each p3f In tempList
                            For Each vector As Geometry.Vector3f In p3f
                                If Single.IsNaN(vector.Z) Then
                                    vector.Z = 0
                                End If
                            Next
                            intersectionPolygons.Add(p3f)
                        Next
                    Next
                End If
            Else
                ' Any option pair other than the four handled above is rejected with both option
                ' names in the message, for example an option value besides DATA and CONSTANT.
                Throw New ArgumentException("Surface top/bottom option combination {" & System.Enum.GetName(GetType(SURFACE_DEFINITION_OPTIONS), TopSurfaceObject.SurfaceOption) _
                                            & ", " & System.Enum.GetName(GetType(SURFACE_DEFINITION_OPTIONS), BottomSurfaceObject.SurfaceOption) _
                                            & "} not supported", "Volumes")
            End If

            ' Only the constant-constant and DATA-DATA paths reach this return; the mixed cases
            ' returned their delegated result earlier.
            Return result
        End Function

        Public Function ElevationToSurface(topElevation As Single,
                                         bottomSurface As Integer,
                                         polygon As Geometry.Polygon2f,
                                         offset As Single,
                                         Optional ByRef intersectionPolygons As List(Of Polygon3f) = Nothing) As RESULT

            ' Computes the space between a flat ceiling at topElevation and the surface at index
            ' bottomSurface, inside polygon. A CONSTANT bottom uses the prism formula. A DATA
            ' bottom is processed cell by cell like TwoSurfaces, with each top-surface edge
            ' replaced by a horizontal line at topElevation. An index outside 0 to Count - 1
            ' throws ArgumentException.
            If bottomSurface >= _surfaces.Count OrElse bottomSurface < 0 Then
                Throw New ArgumentException("Invalid bottom surface ID {" & bottomSurface & "}", "Volumes")
            End If

            Dim BottomSurfaceObject As Geometry.Gridf = _surfaces(bottomSurface)
            Dim result As New Volumesf.RESULT

            If BottomSurfaceObject.SurfaceOption = SURFACE_DEFINITION_OPTIONS.CONSTANT Then
                ' With an area of 40, topElevation 8, a bottom constant of 6.5 and offset 0, the
                ' volume is 40 * 1.5 = 60. A constant above topElevation gives a negative volume.
                result.Volume += polygon.Area * (topElevation - BottomSurfaceObject.SurfaceConstant + offset)

                result.TopArea = polygon.Area
                result.TopSurfaceArea = polygon.Area
                result.BottomArea = polygon.Area
                result.BottomSurfaceArea = polygon.Area

                ' Two flat levels produce no outlines, so the caller's list is emptied.
                If intersectionPolygons IsNot Nothing Then
                    intersectionPolygons.Clear()
                End If
            ElseIf BottomSurfaceObject.SurfaceOption = SURFACE_DEFINITION_OPTIONS.DATA Then
                ' Collects the segments where the bottom surface meets the level topElevation.
                Dim tempPolygonLineSegmentsf As New PolygonLineSegmentsf()
                'Top surface is buggy in surface manager view, lines along the edges of the 
                'subdomains appear
                For j = 0 To BottomSurfaceObject.NY - 2
                    ' Cells cover columns 0 to NX - 2 and rows 0 to NY - 2 of the bottom grid,
                    ' with corners p0 to p3 arranged as in TwoSurfaces.
                    For i = 0 To BottomSurfaceObject.NX - 2
                        Dim p0 As Vector3f = BottomSurfaceObject.Point(i, j)
                        Dim p1 As Vector3f = BottomSurfaceObject.Point(i + 1, j)
                        Dim p2 As Vector3f = BottomSurfaceObject.Point(i, j + 1)
                        Dim p3 As Vector3f = BottomSurfaceObject.Point(i + 1, j + 1)

                        ' The look-ahead points play the same role as in TwoSurfaces and fall back
                        ' to p1 and p2 on the last row or column.
                        Dim dp1 As Vector3f = p1
                        If j < BottomSurfaceObject.NY - 2 Then
                            dp1 = BottomSurfaceObject.Point(i, j + 2)
                        End If
                        Dim dp2 As Vector3f = p2
                        If i < BottomSurfaceObject.NX - 2 Then
                            dp2 = BottomSurfaceObject.Point(i + 2, j)
                        End If

                        ' Only the four bottom corners are tested for NaN, since the ceiling has
                        ' one fixed elevation.
                        If Not Single.IsNaN(p0.Z) AndAlso Not Single.IsNaN(p1.Z) AndAlso Not Single.IsNaN(p2.Z) AndAlso Not Single.IsNaN(p3.Z) Then
                            ' The ceiling is at or above all four corners, so Calculate with a
                            ' ceiling of topElevation + offset returns the whole column. A cell
                            ' fully inside the polygon with area 100, bottom flat at 3,
                            ' topElevation 5 and offset 0 adds 100 * (5 - 3) = 200.
                            If topElevation >= p0.Z AndAlso topElevation >= p1.Z AndAlso topElevation >= p2.Z AndAlso topElevation >= p3.Z Then
                                'Normal case the called element (child)'s surface is above
                                Dim lowerVolume As Volumesf.RESULT = Calculate(topElevation + offset, p0, p1, p2, p3, polygon)
                                ' All five fields come from the column. Calculate's ceiling
                                ' version reports the projected area as TopSurfaceArea and the
                                ' bottom's sloped area as BottomSurfaceArea.
                                result.Volume += lowerVolume.Volume
                                result.TopArea += lowerVolume.TopArea
                                result.TopSurfaceArea += lowerVolume.TopSurfaceArea
                                result.BottomArea += lowerVolume.BottomArea
                                result.BottomSurfaceArea += lowerVolume.BottomSurfaceArea

                                ' Edges and diagonals where the bottom touches topElevation are
                                ' recorded by the same two-corner and three-corner rules as in
                                ' TwoSurfaces.
                                If topElevation = p0.Z AndAlso topElevation = p1.Z AndAlso topElevation <> p2.Z AndAlso topElevation <> p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0, p1)
                                End If
                                If topElevation = p0.Z AndAlso topElevation = p2.Z AndAlso topElevation <> p1.Z AndAlso topElevation <> p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0, p2)
                                End If
                                If topElevation = p1.Z AndAlso topElevation = p3.Z AndAlso topElevation <> p0.Z AndAlso topElevation <> p2.Z Then
                                    tempPolygonLineSegmentsf.Add(p1, p3)
                                End If
                                If topElevation = p2.Z AndAlso topElevation = p3.Z AndAlso topElevation <> p0.Z AndAlso topElevation <> p1.Z Then
                                    tempPolygonLineSegmentsf.Add(p2, p3)
                                End If

                                ' Three corners at topElevation record a diagonal: p1-p2 when p3
                                ' differs or when p0 differs, and p0-p3 when p2 or p1 differs.
                                If topElevation = p0.Z AndAlso topElevation = p1.Z AndAlso topElevation = p2.Z AndAlso topElevation <> p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p1, p2)
                                End If

                                If topElevation = p0.Z AndAlso topElevation = p1.Z AndAlso topElevation <> p2.Z AndAlso topElevation = p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0, p3)
                                End If
                                If topElevation = p0.Z AndAlso topElevation <> p1.Z AndAlso topElevation = p2.Z AndAlso topElevation = p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0, p3)
                                End If
                                If topElevation <> p0.Z AndAlso topElevation = p1.Z AndAlso topElevation = p2.Z AndAlso topElevation = p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p1, p2)
                                End If
                            ElseIf topElevation <= p0.Z AndAlso topElevation <= p1.Z AndAlso topElevation <= p2.Z AndAlso topElevation <= p3.Z Then
                                'Called element (child)'s surface is below the parent's surface, return no volume
                                If topElevation = p0.Z AndAlso topElevation = p1.Z AndAlso topElevation <> p2.Z AndAlso topElevation <> p3.Z Then
                                    ' The bottom is at or above topElevation at every corner. No
                                    ' volume is added, but touching edges are still recorded.
                                    tempPolygonLineSegmentsf.Add(p0, p1)
                                End If
                                If topElevation = p0.Z AndAlso topElevation = p2.Z AndAlso topElevation <> p1.Z AndAlso topElevation <> p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0, p2)
                                End If
                                If topElevation = p1.Z AndAlso topElevation = p3.Z AndAlso topElevation <> p0.Z AndAlso topElevation <> p2.Z Then
                                    tempPolygonLineSegmentsf.Add(p1, p3)
                                End If
                                If topElevation = p2.Z AndAlso topElevation = p3.Z AndAlso topElevation <> p0.Z AndAlso topElevation <> p1.Z Then
                                    tempPolygonLineSegmentsf.Add(p2, p3)
                                End If

                                If topElevation = p0.Z AndAlso topElevation = p1.Z AndAlso topElevation = p2.Z AndAlso topElevation <> p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p1, p2)
                                End If

                                If topElevation = p0.Z AndAlso topElevation = p1.Z AndAlso topElevation <> p2.Z AndAlso topElevation = p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0, p3)
                                End If
                                If topElevation = p0.Z AndAlso topElevation <> p1.Z AndAlso topElevation = p2.Z AndAlso topElevation = p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p0, p3)
                                End If
                                If topElevation <> p0.Z AndAlso topElevation = p1.Z AndAlso topElevation = p2.Z AndAlso topElevation = p3.Z Then
                                    tempPolygonLineSegmentsf.Add(p1, p2)
                                End If
                            Else
                                'Volume terminates at a triangle with three vertices 
                                'determine which facet of the tetrahedral volume is being cut Each tetrahedron
                                'should result in the following intersections: 
                                '   1 - triangle to triangle    (one point on one surface, three on other)
                                '   3 - facet to facet          (two points on one surface, two on other)
                                '   4 - triangle to quad        (three points on one surface, one on the other)
                                Dim vUpper1 As New Vector3f
                                Dim vUpper2 As New Vector3f
                                Dim vUpper3 As New Vector3f

                                Dim vFacet1 As New Vector3f
                                Dim vFacet2 As New Vector3f

                                ' The top edges are horizontal lines at topElevation above the
                                ' cell's edges. b1 to b3 test the lines above p0-p1, p0-p2 and
                                ' p1-p2 against the bottom plane through p0, p1 and p2. A crossing
                                ' point lies on such a line, so its Z equals topElevation up to
                                ' rounding.
                                Dim b1 As Boolean = LinePlaneIntersected(p0, p1, p2, New Vector3f(p0.X, p0.Y, topElevation), New Vector3f(p1.X, p1.Y, topElevation), vUpper1)
                                Dim b2 As Boolean = LinePlaneIntersected(p0, p1, p2, New Vector3f(p0.X, p0.Y, topElevation), New Vector3f(p2.X, p2.Y, topElevation), vUpper2)
                                Dim b3 As Boolean = LinePlaneIntersected(p0, p1, p2, New Vector3f(p1.X, p1.Y, topElevation), New Vector3f(p2.X, p2.Y, topElevation), vUpper3)

                                ' b4 and b5 test the lines above p1-p3 and p2-p3 against the
                                ' planes through p1, dp2, p3 and through dp1, p2, p3.
                                Dim b4 As Boolean = LinePlaneIntersected(p1, dp2, p3, New Vector3f(p1.X, p1.Y, topElevation), New Vector3f(p3.X, p3.Y, topElevation), vFacet1)
                                Dim b5 As Boolean = LinePlaneIntersected(dp1, p2, p3, New Vector3f(p2.X, p2.Y, topElevation), New Vector3f(p3.X, p3.Y, topElevation), vFacet2)

                                ' The crossing from edge p0-p1 to edge p0-p2 cuts off corner p0
                                ' and is recorded for the outline.
                                If b1 AndAlso b2 Then
                                    tempPolygonLineSegmentsf.Add(vUpper1, vUpper2)

                                    ' The ceiling is above p0, so the space is the triangle p0,
                                    ' vUpper1, vUpper2. Its highest corner maxZ3 lies at the
                                    ' crossing, at about topElevation, so the height is
                                    ' topElevation minus the mean bottom elevation of the clipped
                                    ' piece.
                                    If topElevation > p0.Z Then
                                        Dim maxZ3 As Single = Math.Max(Math.Max(p0.Z, vUpper1.Z), vUpper2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p0, vUpper1, vUpper2,
                                                              polygon,
                                                              area1, surfaceArea1, centroid1)

                                        ' A flat ceiling has no slope, so TopSurfaceArea receives
                                        ' the projected area and BottomSurfaceArea receives the
                                        ' sloped bottom area. With an area of 6, maxZ3 at 5, a
                                        ' mean bottom of 4.5 and offset 0, the piece adds 3.
                                        result.Volume += area1 * (offset + Math.Max(maxZ3 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += area1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    Else
                                        ' The ceiling is at or below p0, so the space is the
                                        ' quadrilateral p1, vUpper1, vUpper2, p2. maxZ4, the
                                        ' highest of its corner elevations, is the level from
                                        ' which the mean bottom is measured.
                                        Dim maxZ4 As Single = Math.Max(Math.Max(Math.Max(p1.Z, vUpper1.Z), vUpper2.Z), p2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p1, vUpper1, vUpper2, p2,
                                                                    polygon,
                                                                    area1, surfaceArea1, centroid1)

                                        ' With p1 and p2 below the ceiling, maxZ4 is about
                                        ' topElevation, so the height is again ceiling minus mean
                                        ' bottom.
                                        result.Volume += area1 * (offset + Math.Max(maxZ4 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += area1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    End If
                                ElseIf b1 AndAlso b3 Then
                                    ' The crossing from edge p0-p1 to the diagonal cuts off corner
                                    ' p1. The piece is the triangle p1, vUpper1, vUpper3 when the
                                    ' ceiling is above p1, and otherwise the quadrilateral p0,
                                    ' vUpper1, vUpper3, p2.
                                    tempPolygonLineSegmentsf.Add(vUpper1, vUpper3)

                                    If topElevation > p1.Z Then
                                        Dim maxZ3 As Single = Math.Max(Math.Max(p1.Z, vUpper1.Z), vUpper3.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p1, vUpper1, vUpper3,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        ' The height is measured from maxZ3, the highest corner of
                                        ' the clipped triangle, down to its mean bottom elevation.
                                        result.Volume += area1 * (offset + Math.Max(maxZ3 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += area1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    Else
                                        ' The quadrilateral's highest corner serves as the ceiling
                                        ' level for this piece.
                                        Dim maxZ4 As Single = Math.Max(Math.Max(Math.Max(p0.Z, vUpper1.Z), vUpper3.Z), p2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p0, vUpper1, vUpper3, p2,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(maxZ4 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += area1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    End If
                                ElseIf b2 AndAlso b3 Then
                                    ' The crossing from edge p0-p2 to the diagonal cuts off corner
                                    ' p2. The piece is the triangle p2, vUpper2, vUpper3 above p2,
                                    ' and otherwise the quadrilateral p0, vUpper2, vUpper3, p1.
                                    tempPolygonLineSegmentsf.Add(vUpper2, vUpper3)

                                    If topElevation > p2.Z Then
                                        Dim maxZ3 As Single = Math.Max(Math.Max(p2.Z, vUpper2.Z), vUpper3.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p2, vUpper2, vUpper3,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(maxZ3 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += area1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    Else
                                        ' The quadrilateral p0, vUpper2, vUpper3, p1 is measured
                                        ' from the highest of its four corner elevations.
                                        Dim maxZ4 As Single = Math.Max(Math.Max(Math.Max(p0.Z, vUpper2.Z), vUpper3.Z), p1.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p0, vUpper2, vUpper3, p1,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(maxZ4 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += area1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    End If
                                ElseIf topElevation >= p0.Z AndAlso topElevation >= p1.Z AndAlso topElevation >= p2.Z Then
                                    ' No crossing pair was found, and the ceiling is at or above
                                    ' every corner of p0-p1-p2. The whole triangle counts, with
                                    ' topElevation as its upper level.
                                    Dim maxZ2 As Single = topElevation

                                    Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                    TriangleClippedArea(p0, p1, p2,
                                                           polygon,
                                                           area1, surfaceArea1, centroid1)

                                    ' For a full triangle of area 50 with a mean bottom of 2,
                                    ' topElevation 4 and offset 0, this adds 100.
                                    result.Volume += area1 * (offset + Math.Max(maxZ2 - centroid1, 0))
                                    result.TopArea += area1
                                    result.TopSurfaceArea += area1
                                    result.BottomArea += area1
                                    result.BottomSurfaceArea += surfaceArea1
                                End If

                                ' The second triangle p1-p2-p3 follows the same pattern. b3 with
                                ' b4 cuts off corner p1: the piece is the triangle p1, vUpper3,
                                ' vFacet1 above p1, and otherwise the quadrilateral p2, vUpper3,
                                ' vFacet1, p3.
                                If b3 AndAlso b4 Then
                                    tempPolygonLineSegmentsf.Add(vUpper3, vFacet1)

                                    If topElevation > p1.Z Then
                                        Dim maxZ3 As Single = Math.Max(Math.Max(p1.Z, vUpper3.Z), vFacet1.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p1, vUpper3, vFacet1,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(maxZ3 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += area1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    Else
                                        ' The quadrilateral's highest corner, at about
                                        ' topElevation, is the upper level for the volume.
                                        Dim maxZ4 As Single = Math.Max(Math.Max(Math.Max(p2.Z, vUpper3.Z), vFacet1.Z), p3.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p2, vUpper3, vFacet1, p3,
                                                              polygon,
                                                              area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(maxZ4 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += area1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    End If
                                ElseIf b3 AndAlso b5 Then
                                    ' b3 with b5 cuts off corner p2: the triangle p2, vUpper3,
                                    ' vFacet2 above p2, otherwise the quadrilateral p1, vUpper3,
                                    ' vFacet2, p3.
                                    tempPolygonLineSegmentsf.Add(vUpper3, vFacet2)

                                    If topElevation > p2.Z Then
                                        Dim maxZ3 As Single = Math.Max(Math.Max(p2.Z, vUpper3.Z), vFacet2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p2, vUpper3, vFacet2,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(maxZ3 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += area1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    Else
                                        ' The volume is measured from the highest of the
                                        ' quadrilateral's four corner elevations down to its mean
                                        ' bottom.
                                        Dim maxZ4 As Single = Math.Max(Math.Max(Math.Max(p1.Z, vUpper3.Z), vFacet2.Z), p3.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p1, vUpper3, vFacet2, p3,
                                                              polygon,
                                                              area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(maxZ4 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += area1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    End If
                                ElseIf b4 AndAlso b5 Then
                                    ' b4 with b5 cuts off corner p3: the triangle p3, vFacet1,
                                    ' vFacet2 above p3, otherwise the quadrilateral p1, vFacet1,
                                    ' vFacet2, p2.
                                    tempPolygonLineSegmentsf.Add(vFacet1, vFacet2)

                                    If topElevation > p3.Z Then
                                        Dim maxZ3 As Single = Math.Max(Math.Max(p3.Z, vFacet1.Z), vFacet2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p3, vFacet1, vFacet2,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(maxZ3 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += area1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    Else
                                        ' As in the other quadrilateral cases, maxZ4 gives the
                                        ' upper level for this piece.
                                        Dim maxZ4 As Single = Math.Max(Math.Max(Math.Max(p1.Z, vFacet1.Z), vFacet2.Z), p2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p1, vFacet1, vFacet2, p2,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(maxZ4 - centroid1, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += area1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += surfaceArea1
                                    End If
                                ElseIf topElevation >= p1.Z AndAlso topElevation >= p2.Z AndAlso topElevation >= p3.Z Then
                                    ' No crossing pair was found on the second triangle. The whole
                                    ' triangle p1-p2-p3 counts when the ceiling is at or above all
                                    ' three of its corners.
                                    Dim maxZ2 As Single = topElevation

                                    Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                    TriangleClippedArea(p1, p2, p3,
                                                           polygon,
                                                           area1, surfaceArea1, centroid1)

                                    ' The volume is the clipped area times offset plus
                                    ' topElevation minus the mean bottom, with a negative
                                    ' difference counted as zero.
                                    result.Volume += area1 * (offset + Math.Max(maxZ2 - centroid1, 0))
                                    result.TopArea += area1
                                    result.TopSurfaceArea += area1
                                    result.BottomArea += area1
                                    result.BottomSurfaceArea += surfaceArea1
                                End If

                            End If
                        End If
                    Next
                Next

                ' Outlines are built only when a list was passed. They are appended to whatever
                ' the list already holds.
                If intersectionPolygons IsNot Nothing Then
                    Dim tempPolygons As New List(Of Geometry.Polygon3f)
                    Dim remainders As New List(Of Geometry.Polygon3f)

                    ' The segments are split into chains clipped directly and remainders closed
                    ' with grid corners first, as in TwoSurfaces.
                    tempPolygonLineSegmentsf.SortLineSegmentsIntoPolygons(tempPolygons, remainders)

                    'Now determine whether the derived polygons are within 
                    For Each poly In tempPolygons
                        'iterate on the derived line segment polygons, 
                        ' first the intersecting ones
                        Dim tempList As List(Of Geometry.Polygon3f) = Intersection(polygon, poly)
                        For Each p3f In tempList
                            For Each vector As Geometry.Vector3f In p3f
                                If Single.IsNaN(vector.Z) Then
                                    ' Every outline lies at the ceiling level, so a clipped vertex
                                    ' left without an elevation receives topElevation.
                                    vector.Z = topElevation
                                End If
                            Next
                            intersectionPolygons.Add(p3f)
                        Next
                    Next

                    ' then the external ones (likely need to be integrated into a shared surface)
                    For Each poly In remainders
                        'iterate on the derived line segment polygons, 
                        ' close them along the corners of the grid
                        Dim p00 As Vector3f = BottomSurfaceObject.Point(0, 0)
                        ' Corner points take their X and Y from the bottom grid and their Z from
                        ' topElevation, so closed outlines stay on the ceiling.
                        p00.Z = topElevation
                        Dim p01 As Vector3f = BottomSurfaceObject.Point(0, BottomSurfaceObject.NY - 1)
                        p01.Z = topElevation
                        Dim p10 As Vector3f = BottomSurfaceObject.Point(BottomSurfaceObject.NX - 1, 0)
                        p10.Z = topElevation
                        Dim p11 As Vector3f = BottomSurfaceObject.Point(BottomSurfaceObject.NX - 1, BottomSurfaceObject.NY - 1)
                        p11.Z = topElevation

                        ' Each flag is true where topElevation lies below the bottom surface at
                        ' that grid corner.
                        Dim p02Above As Boolean = topElevation < BottomSurfaceObject.Z(0, 0)
                        Dim p012Above As Boolean = topElevation < BottomSurfaceObject.Z(0, BottomSurfaceObject.NY - 1)
                        Dim p102Above As Boolean = topElevation < BottomSurfaceObject.Z(BottomSurfaceObject.NX - 1, 0)
                        Dim p112Above As Boolean = topElevation < BottomSurfaceObject.Z(BottomSurfaceObject.NX - 1, BottomSurfaceObject.NY - 1)

                        ' The corners are appended by the same first-match rules as in
                        ' TwoSurfaces; diagonal pairs and single flags other than p00 throw.
                        If p012Above AndAlso p102Above AndAlso p112Above Then
                            'add p0x
                            poly.Add(p00)
                        ElseIf p02Above AndAlso p102Above AndAlso p112Above Then
                            'add p1x
                            poly.Add(p01)
                        ElseIf p02Above AndAlso p012Above AndAlso p112Above Then
                            'add px1
                            poly.Add(p10)
                        ElseIf p02Above AndAlso p012Above AndAlso p102Above Then
                            'add px1
                            poly.Add(p11)
                        ElseIf p102Above AndAlso p112Above Then
                            'merge p0x and p1x where p01*-p00*-p0xShared is on one side and p11*-p10*-p1xShared is on the other
                            If poly(poly.Count - 1).Y = p01.Y Then
                                poly.Add(p01)
                                poly.Add(p00)
                            Else
                                poly.Add(p00)
                                poly.Add(p01)
                            End If
                        ElseIf p012Above AndAlso p112Above Then
                            'merge px0 and px1
                            If poly(poly.Count - 1).X = p10.X Then
                                poly.Add(p10)
                                poly.Add(p00)
                            Else
                                poly.Add(p00)
                                poly.Add(p10)
                            End If
                        ElseIf p012Above AndAlso p102Above Then
                            'Special case we need to reconsider in the future
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p02Above AndAlso p112Above Then
                            'Special case we need to reconsider in the future
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p02Above AndAlso p102Above Then
                            'add p11 p1x and p0x
                            If poly(poly.Count - 1).X = p11.X Then
                                poly.Add(p11)
                                poly.Add(p01)
                            Else
                                poly.Add(p01)
                                poly.Add(p11)
                            End If
                        ElseIf p02Above AndAlso p012Above Then
                            'add p10 px0 and p00
                            If poly(poly.Count - 1).Y = p11.Y Then
                                poly.Add(p11)
                                poly.Add(p10)
                            Else
                                poly.Add(p10)
                                poly.Add(p11)
                            End If
                        ElseIf p112Above Then
                            'Special Case
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p102Above Then
                            'Special Case
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p012Above Then
                            'Special Case
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p02Above Then
                            'add p00 p0x and p1x
                            If poly(poly.Count - 1).Y = p10.Y Then
                                poly.Add(p10)
                                poly.Add(p11)
                                poly.Add(p01)
                            Else
                                poly.Add(p01)
                                poly.Add(p11)
                                poly.Add(p10)
                            End If
                        End If

                        ' The closed remainder is clipped to the input polygon, and its pieces are
                        ' appended with missing elevations set to topElevation.
                        Dim tempList As List(Of Geometry.Polygon3f) = Intersection(polygon, poly)
                        For Each p3f In tempList
                            For Each vector As Geometry.Vector3f In p3f
                                If Single.IsNaN(vector.Z) Then
                                    vector.Z = topElevation
                                End If
                            Next
                            intersectionPolygons.Add(p3f)
                        Next
                    Next
                End If
            Else
                ' Any bottom option other than CONSTANT or DATA is rejected.
                Throw New ArgumentException("Surface bottom option {" & System.Enum.GetName(GetType(SURFACE_DEFINITION_OPTIONS), BottomSurfaceObject.SurfaceOption) _
                                            & "} not supported", "Volumes")
            End If

            ' Returns the sums for the constant path or the cell-by-cell path.
            Return result
        End Function

        Public Function SurfaceToElevation(topSurface As Integer,
                                         bottomElevation As Single,
                                         polygon As Geometry.Polygon2f,
                                         offset As Single,
                                         Optional ByRef intersectionPolygons As List(Of Polygon3f) = Nothing) As Volumesf.RESULT

            ' Computes the space between the surface at index topSurface and a flat base at
            ' bottomElevation, inside polygon. A CONSTANT top uses the prism formula. A DATA top
            ' is processed cell by cell, with each bottom edge replaced by a horizontal line at
            ' bottomElevation. An index outside 0 to Count - 1 throws ArgumentException.
            If topSurface >= _surfaces.Count OrElse topSurface < 0 Then
                Throw New ArgumentException("Invalid top surface ID {" & topSurface & "}", "Volumes")
            End If

            Dim TopSurfaceObject As Geometry.Gridf = _surfaces(topSurface)
            Dim result As New Volumesf.RESULT

            If TopSurfaceObject.SurfaceOption = SURFACE_DEFINITION_OPTIONS.CONSTANT Then
                ' With an area of 40, a top constant of 9, bottomElevation 7 and offset 1, the
                ' volume is 40 * 3 = 120.
                result.Volume += polygon.Area * (TopSurfaceObject.SurfaceConstant - bottomElevation + offset)

                result.TopArea = polygon.Area
                result.TopSurfaceArea = polygon.Area
                result.BottomArea = polygon.Area
                result.BottomSurfaceArea = polygon.Area

                ' No outlines are produced for two flat levels, and the caller's list is emptied.
                If intersectionPolygons IsNot Nothing Then
                    intersectionPolygons.Clear()
                End If
            ElseIf TopSurfaceObject.SurfaceOption = SURFACE_DEFINITION_OPTIONS.DATA Then
                ' Collects the segments where the top surface meets the level bottomElevation.
                Dim tempPolygonLineSegmentsf As New PolygonLineSegmentsf()
                'Top surface is buggy in surface manager view, lines along the edges of the 
                'subdomains appear
                For j = 0 To TopSurfaceObject.NY - 2
                    ' Cells and corners are arranged as in TwoSurfaces, here on the top grid.
                    For i = 0 To TopSurfaceObject.NX - 2
                        Dim p0 As Vector3f = TopSurfaceObject.Point(i, j)
                        Dim p1 As Vector3f = TopSurfaceObject.Point(i + 1, j)
                        Dim p2 As Vector3f = TopSurfaceObject.Point(i, j + 1)
                        Dim p3 As Vector3f = TopSurfaceObject.Point(i + 1, j + 1)

                        ' The look-ahead points supply the third plane points for the b4 and b5
                        ' tests and fall back to p1 and p2 on the last row or column.
                        Dim dp1 As Vector3f = p1
                        If j < TopSurfaceObject.NY - 2 Then
                            dp1 = TopSurfaceObject.Point(i, j + 2)
                        End If
                        Dim dp2 As Vector3f = p2
                        If i < TopSurfaceObject.NX - 2 Then
                            dp2 = TopSurfaceObject.Point(i + 2, j)
                        End If

                        ' Only the four top corners are tested for NaN, since the base has one
                        ' fixed elevation.
                        If Not Single.IsNaN(p0.Z) AndAlso Not Single.IsNaN(p1.Z) AndAlso Not Single.IsNaN(p2.Z) AndAlso Not Single.IsNaN(p3.Z) Then
                            ' The top is at or above bottomElevation at every corner, so the whole
                            ' column counts down to bottomElevation - offset. For a cell fully
                            ' inside the polygon with area 100, top flat at 5, bottomElevation 3
                            ' and offset 0.5, Calculate gives 100 * (5 - 2.5) = 250.
                            If p0.Z >= bottomElevation AndAlso p1.Z >= bottomElevation AndAlso p2.Z >= bottomElevation AndAlso p3.Z >= bottomElevation Then
                                'Normal case the called element (child)'s surface is above
                                Dim upperVolume As Volumesf.RESULT = Calculate(p0, p1, p2, p3, bottomElevation - offset, polygon)
                                ' Calculate's base version reports the top's sloped area as
                                ' TopSurfaceArea, and the flat base's projected area as BottomArea
                                ' and BottomSurfaceArea.
                                result.Volume += upperVolume.Volume
                                result.TopArea += upperVolume.TopArea
                                result.TopSurfaceArea += upperVolume.TopSurfaceArea
                                result.BottomArea += upperVolume.BottomArea
                                result.BottomSurfaceArea += upperVolume.BottomSurfaceArea

                                ' Edges and diagonals where the top touches bottomElevation are
                                ' recorded by the same rules as in TwoSurfaces.
                                If p0.Z = bottomElevation AndAlso p1.Z = bottomElevation AndAlso p2.Z <> bottomElevation AndAlso p3.Z <> bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p0, p1)
                                End If
                                If p0.Z = bottomElevation AndAlso p2.Z = bottomElevation AndAlso p1.Z <> bottomElevation AndAlso p3.Z <> bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p0, p2)
                                End If
                                If p1.Z = bottomElevation AndAlso p3.Z = bottomElevation AndAlso p0.Z <> bottomElevation AndAlso p2.Z <> bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p1, p3)
                                End If
                                If p2.Z = bottomElevation AndAlso p3.Z = bottomElevation AndAlso p0.Z <> bottomElevation AndAlso p1.Z <> bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p2, p3)
                                End If

                                If p0.Z = bottomElevation AndAlso p1.Z = bottomElevation AndAlso p2.Z = bottomElevation AndAlso p3.Z <> bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p1, p2)
                                End If

                                If p0.Z = bottomElevation AndAlso p1.Z = bottomElevation AndAlso p2.Z <> bottomElevation AndAlso p3.Z = bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p0, p3)
                                End If
                                If p0.Z = bottomElevation AndAlso p1.Z <> bottomElevation AndAlso p2.Z = bottomElevation AndAlso p3.Z = bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p0, p3)
                                End If
                                If p0.Z <> bottomElevation AndAlso p1.Z = bottomElevation AndAlso p2.Z = bottomElevation AndAlso p3.Z = bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p1, p2)
                                End If
                            ElseIf p0.Z <= bottomElevation AndAlso p1.Z <= bottomElevation AndAlso p2.Z <= bottomElevation AndAlso p3.Z <= bottomElevation Then
                                'Called element (child)'s surface is below the parent's surface, return no volume
                                If p0.Z = bottomElevation AndAlso p1.Z = bottomElevation AndAlso p2.Z <> bottomElevation AndAlso p3.Z <> bottomElevation Then
                                    ' The top is at or below bottomElevation at every corner. No
                                    ' volume is added, but touching edges are still recorded.
                                    tempPolygonLineSegmentsf.Add(p0, p1)
                                End If
                                If p0.Z = bottomElevation AndAlso p2.Z = bottomElevation AndAlso p1.Z <> bottomElevation AndAlso p3.Z <> bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p0, p2)
                                End If
                                If p1.Z = bottomElevation AndAlso p3.Z = bottomElevation AndAlso p0.Z <> bottomElevation AndAlso p2.Z <> bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p1, p3)
                                End If
                                If p2.Z = bottomElevation AndAlso p3.Z = bottomElevation AndAlso p0.Z <> bottomElevation AndAlso p1.Z <> bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p2, p3)
                                End If

                                If p0.Z = bottomElevation AndAlso p1.Z = bottomElevation AndAlso p2.Z = bottomElevation AndAlso p3.Z <> bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p1, p2)
                                End If

                                If p0.Z = bottomElevation AndAlso p1.Z = bottomElevation AndAlso p2.Z <> bottomElevation AndAlso p3.Z = bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p0, p3)
                                End If
                                If p0.Z = bottomElevation AndAlso p1.Z <> bottomElevation AndAlso p2.Z = bottomElevation AndAlso p3.Z = bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p0, p3)
                                End If
                                If p0.Z <> bottomElevation AndAlso p1.Z = bottomElevation AndAlso p2.Z = bottomElevation AndAlso p3.Z = bottomElevation Then
                                    tempPolygonLineSegmentsf.Add(p1, p2)
                                End If
                            Else
                                'Volume terminates at a triangle with three vertices 
                                'determine which facet of the tetrahedral volume is being cut Each tetrahedron
                                'should result in the following intersections: 
                                '   1 - triangle to triangle    (one point on one surface, three on other)
                                '   3 - facet to facet          (two points on one surface, two on other)
                                '   4 - triangle to quad        (three points on one surface, one on the other)
                                Dim vLower1 As New Vector3f
                                Dim vLower2 As New Vector3f
                                Dim vLower3 As New Vector3f

                                Dim vFacet1 As New Vector3f
                                Dim vFacet2 As New Vector3f

                                ' Horizontal lines at bottomElevation above the cell edges p0-p1,
                                ' p0-p2 and p1-p2 are tested against the top plane through p0, p1
                                ' and p2. A crossing point lies on such a line, so its Z is about
                                ' bottomElevation.
                                Dim b1 As Boolean = LinePlaneIntersected(p0, p1, p2, New Vector3f(p0.X, p0.Y, bottomElevation), New Vector3f(p1.X, p1.Y, bottomElevation), vLower1)
                                Dim b2 As Boolean = LinePlaneIntersected(p0, p1, p2, New Vector3f(p0.X, p0.Y, bottomElevation), New Vector3f(p2.X, p2.Y, bottomElevation), vLower2)
                                Dim b3 As Boolean = LinePlaneIntersected(p0, p1, p2, New Vector3f(p1.X, p1.Y, bottomElevation), New Vector3f(p2.X, p2.Y, bottomElevation), vLower3)

                                ' b4 and b5 test the lines at bottomElevation under edges p1-p3
                                ' and p2-p3 against the planes through p1, dp2, p3 and through
                                ' dp1, p2, p3.
                                Dim b4 As Boolean = LinePlaneIntersected(p1, dp2, p3, New Vector3f(p1.X, p1.Y, bottomElevation), New Vector3f(p3.X, p3.Y, bottomElevation), vFacet1)
                                Dim b5 As Boolean = LinePlaneIntersected(dp1, p2, p3, New Vector3f(p2.X, p2.Y, bottomElevation), New Vector3f(p3.X, p3.Y, bottomElevation), vFacet2)

                                ' The crossing from edge p0-p1 to edge p0-p2 cuts off corner p0
                                ' and is recorded for the outline.
                                If b1 AndAlso b2 Then
                                    tempPolygonLineSegmentsf.Add(vLower1, vLower2)

                                    ' The top is above the base at p0, so the space is the
                                    ' triangle p0, vLower1, vLower2. Its lowest corner minZ3 lies
                                    ' at the crossing, at about bottomElevation, so the height is
                                    ' the mean top elevation minus the base.
                                    If p0.Z > bottomElevation Then
                                        Dim minZ3 As Single = Math.Min(Math.Min(p0.Z, vLower1.Z), vLower2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p0, vLower1, vLower2,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        ' A flat base has no slope, so BottomSurfaceArea receives
                                        ' the projected area. With an area of 6, a mean top of
                                        ' 3.5, minZ3 at 3 and offset 0, the piece adds 3.
                                        result.Volume += area1 * (offset + Math.Max(centroid1 - minZ3, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += area1
                                    Else
                                        ' The top is at or below the base at p0, so the space is
                                        ' the quadrilateral p1, vLower1, vLower2, p2, measured
                                        ' from the lowest of its corner elevations.
                                        Dim minZ4 As Single = Math.Min(Math.Min(Math.Min(p1.Z, vLower1.Z), vLower2.Z), p2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p1, vLower1, vLower2, p2,
                                                              polygon,
                                                              area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(centroid1 - minZ4, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += area1
                                    End If
                                ElseIf b1 AndAlso b3 Then
                                    ' The crossing from edge p0-p1 to the diagonal cuts off corner
                                    ' p1. The piece is the triangle p1, vLower1, vLower3 when the
                                    ' top is above the base at p1, and otherwise the quadrilateral
                                    ' p0, vLower1, vLower3, p2.
                                    tempPolygonLineSegmentsf.Add(vLower1, vLower3)

                                    If p1.Z > bottomElevation Then
                                        Dim minZ3 As Single = Math.Min(Math.Min(p1.Z, vLower1.Z), vLower3.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p1, vLower1, vLower3,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(centroid1 - minZ3, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += area1
                                    Else
                                        ' With p0 and p2 above the base, minZ4 is about
                                        ' bottomElevation, taken from the crossing points.
                                        Dim minZ4 As Single = Math.Min(Math.Min(Math.Min(p0.Z, vLower1.Z), vLower3.Z), p2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p0, vLower1, vLower3, p2,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(centroid1 - minZ4, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += area1
                                    End If
                                ElseIf b2 AndAlso b3 Then
                                    ' The crossing from edge p0-p2 to the diagonal cuts off corner
                                    ' p2. The piece is the triangle p2, vLower2, vLower3 above the
                                    ' base, and otherwise the quadrilateral p0, vLower2, vLower3,
                                    ' p1.
                                    tempPolygonLineSegmentsf.Add(vLower2, vLower3)

                                    If p2.Z > bottomElevation Then
                                        Dim minZ3 As Single = Math.Min(Math.Min(p2.Z, vLower2.Z), vLower3.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p2, vLower2, vLower3,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(centroid1 - minZ3, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += area1
                                    Else
                                        ' The quadrilateral p0, vLower2, vLower3, p1 is measured
                                        ' from the lowest of its four corner elevations.
                                        Dim minZ4 As Single = Math.Min(Math.Min(Math.Min(p0.Z, vLower2.Z), vLower3.Z), p1.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p0, vLower2, vLower3, p1,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(centroid1 - minZ4, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += area1
                                    End If
                                ElseIf p0.Z >= bottomElevation AndAlso p1.Z >= bottomElevation AndAlso p2.Z >= bottomElevation Then
                                    ' With no crossing pair, the triangle counts whole when all
                                    ' three corners are at or above bottomElevation, which
                                    ' serves as the base.
                                    Dim minZ2 As Single = bottomElevation

                                    Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                    TriangleClippedArea(p0, p1, p2,
                                                           polygon,
                                                           area1, surfaceArea1, centroid1)

                                    ' For a full triangle of area 50 with a mean top of 6,
                                    ' bottomElevation 4 and offset 0, this adds 100.
                                    result.Volume += area1 * (offset + Math.Max(centroid1 - minZ2, 0))
                                    result.TopArea += area1
                                    result.TopSurfaceArea += surfaceArea1
                                    result.BottomArea += area1
                                    result.BottomSurfaceArea += area1
                                End If

                                ' The second triangle p1-p2-p3 follows the same pattern. b3 with
                                ' b4 cuts off corner p1: the piece is the triangle p1, vLower3,
                                ' vFacet1 above the base, and otherwise the quadrilateral p2,
                                ' vLower3, vFacet1, p3.
                                If b3 AndAlso b4 Then
                                    tempPolygonLineSegmentsf.Add(vLower3, vFacet1)

                                    If p1.Z > bottomElevation Then
                                        Dim minZ3 As Single = Math.Min(Math.Min(p1.Z, vLower3.Z), vFacet1.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p1, vLower3, vFacet1,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(centroid1 - minZ3, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += area1
                                    Else
                                        ' The lowest of the quadrilateral's corners, at about
                                        ' bottomElevation, is the base level for this piece.
                                        Dim minZ4 As Single = Math.Min(Math.Min(Math.Min(p2.Z, vLower3.Z), vFacet1.Z), p3.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p2, vLower3, vFacet1, p3,
                                                              polygon,
                                                              area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(centroid1 - minZ4, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += area1
                                    End If
                                ElseIf b3 AndAlso b5 Then
                                    ' b3 with b5 cuts off corner p2: the triangle p2, vLower3,
                                    ' vFacet2 above the base, otherwise the quadrilateral p1,
                                    ' vLower3, vFacet2, p3.
                                    tempPolygonLineSegmentsf.Add(vLower3, vFacet2)

                                    If p2.Z > bottomElevation Then
                                        Dim minZ3 As Single = Math.Min(Math.Min(p2.Z, vLower3.Z), vFacet2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p2, vLower3, vFacet2,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(centroid1 - minZ3, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += area1
                                    Else
                                        ' The volume is measured from minZ4 up to the mean top
                                        ' elevation of the clipped quadrilateral.
                                        Dim minZ4 As Single = Math.Min(Math.Min(Math.Min(p1.Z, vLower3.Z), vFacet2.Z), p3.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p1, vLower3, vFacet2, p3,
                                                              polygon,
                                                              area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(centroid1 - minZ4, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += area1
                                    End If
                                ElseIf b4 AndAlso b5 Then
                                    ' b4 with b5 cuts off corner p3: the triangle p3, vFacet1,
                                    ' vFacet2 above the base, otherwise the quadrilateral p1,
                                    ' vFacet1, vFacet2, p2.
                                    tempPolygonLineSegmentsf.Add(vFacet1, vFacet2)

                                    If p3.Z > bottomElevation Then
                                        Dim minZ3 As Single = Math.Min(Math.Min(p3.Z, vFacet1.Z), vFacet2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        TriangleClippedArea(p3, vFacet1, vFacet2,
                                                               polygon,
                                                               area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(centroid1 - minZ3, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += area1
                                    Else
                                        ' As in the other quadrilateral cases, the lowest corner
                                        ' elevation serves as the base of this piece.
                                        Dim minZ4 As Single = Math.Min(Math.Min(Math.Min(p1.Z, vFacet1.Z), vFacet2.Z), p2.Z)

                                        Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                        Triangle4ClippedArea(p1, vFacet1, vFacet2, p2,
                                                             polygon,
                                                             area1, surfaceArea1, centroid1)

                                        result.Volume += area1 * (offset + Math.Max(centroid1 - minZ4, 0))
                                        result.TopArea += area1
                                        result.TopSurfaceArea += surfaceArea1
                                        result.BottomArea += area1
                                        result.BottomSurfaceArea += area1
                                    End If
                                ElseIf p1.Z >= bottomElevation AndAlso p2.Z >= bottomElevation AndAlso p3.Z >= bottomElevation Then
                                    Dim minZ2 As Single = bottomElevation

                                    Dim area1 As Single, surfaceArea1 As Single, centroid1 As Single
                                    TriangleClippedArea(p1, p2, p3,
                                                           polygon,
                                                           area1, surfaceArea1, centroid1)

                                    ' The volume is the clipped area times offset plus the mean
                                    ' top minus bottomElevation, with a negative difference
                                    ' counted as zero.
                                    result.Volume += area1 * (offset + Math.Max(centroid1 - minZ2, 0))
                                    result.TopArea += area1
                                    result.TopSurfaceArea += surfaceArea1
                                    result.BottomArea += area1
                                    result.BottomSurfaceArea += area1
                                End If

                            End If
                        End If
                    Next
                Next

                ' Outlines are built only when a list was passed. They are appended to the list's
                ' existing contents.
                If intersectionPolygons IsNot Nothing Then
                    Dim tempPolygons As New List(Of Geometry.Polygon3f)
                    Dim remainders As New List(Of Geometry.Polygon3f)

                    ' Chains are split into those clipped directly and remainders that need grid
                    ' corners, as in the other two methods.
                    tempPolygonLineSegmentsf.SortLineSegmentsIntoPolygons(tempPolygons, remainders)

                    'Now determine whether the derived polygons are within 
                    For Each poly In tempPolygons
                        'iterate on the derived line segment polygons, 
                        ' first the intersecting ones
                        Dim tempList As List(Of Geometry.Polygon3f) = Intersection(polygon, poly)
                        For Each p3f In tempList
                            For Each vector As Geometry.Vector3f In p3f
                                If Single.IsNaN(vector.Z) Then
                                    ' Clipped vertices without a matched elevation get 0 here, not
                                    ' bottomElevation.
                                    vector.Z = 0
                                End If
                            Next
                            intersectionPolygons.Add(p3f)
                        Next
                    Next

                    ' then the external ones (likely need to be integrated into a shared surface)
                    For Each poly In remainders
                        'iterate on the derived line segment polygons, 
                        ' close them along the corners of the grid
                        Dim p00 As Vector3f = TopSurfaceObject.Point(0, 0)
                        Dim p01 As Vector3f = TopSurfaceObject.Point(0, TopSurfaceObject.NY - 1)
                        Dim p10 As Vector3f = TopSurfaceObject.Point(TopSurfaceObject.NX - 1, 0)
                        Dim p11 As Vector3f = TopSurfaceObject.Point(TopSurfaceObject.NX - 1, TopSurfaceObject.NY - 1)

                        ' Each flag is true where the top surface lies below bottomElevation at
                        ' that grid corner.
                        Dim p02Above As Boolean = TopSurfaceObject.Z(0, 0) < bottomElevation
                        Dim p012Above As Boolean = TopSurfaceObject.Z(0, TopSurfaceObject.NY - 1) < bottomElevation
                        Dim p102Above As Boolean = TopSurfaceObject.Z(TopSurfaceObject.NX - 1, 0) < bottomElevation
                        Dim p112Above As Boolean = TopSurfaceObject.Z(TopSurfaceObject.NX - 1, TopSurfaceObject.NY - 1) < bottomElevation

                        ' The corners are appended by the same first-match rules as in
                        ' TwoSurfaces; diagonal pairs and single flags other than p00 throw.
                        If p012Above AndAlso p102Above AndAlso p112Above Then
                            'add p0x
                            poly.Add(p00)
                        ElseIf p02Above AndAlso p102Above AndAlso p112Above Then
                            'add p1x
                            poly.Add(p01)
                        ElseIf p02Above AndAlso p012Above AndAlso p112Above Then
                            'add px1
                            poly.Add(p10)
                        ElseIf p02Above AndAlso p012Above AndAlso p102Above Then
                            'add px1
                            poly.Add(p11)
                        ElseIf p102Above AndAlso p112Above Then
                            'merge p0x and p1x where p01*-p00*-p0xShared is on one side and p11*-p10*-p1xShared is on the other
                            If poly(poly.Count - 1).Y = p01.Y Then
                                poly.Add(p01)
                                poly.Add(p00)
                            Else
                                poly.Add(p00)
                                poly.Add(p01)
                            End If
                        ElseIf p012Above AndAlso p112Above Then
                            'merge px0 and px1
                            If poly(poly.Count - 1).X = p10.X Then
                                poly.Add(p10)
                                poly.Add(p00)
                            Else
                                poly.Add(p00)
                                poly.Add(p10)
                            End If
                        ElseIf p012Above AndAlso p102Above Then
                            'Special case we need to reconsider in the future
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p02Above AndAlso p112Above Then
                            'Special case we need to reconsider in the future
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p02Above AndAlso p102Above Then
                            'add p11 p1x and p0x
                            If poly(poly.Count - 1).X = p11.X Then
                                poly.Add(p11)
                                poly.Add(p01)
                            Else
                                poly.Add(p01)
                                poly.Add(p11)
                            End If
                        ElseIf p02Above AndAlso p012Above Then
                            'add p10 px0 and p00
                            If poly(poly.Count - 1).Y = p11.Y Then
                                poly.Add(p11)
                                poly.Add(p10)
                            Else
                                poly.Add(p10)
                                poly.Add(p11)
                            End If
                        ElseIf p112Above Then
                            'Special Case
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p102Above Then
                            'Special Case
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p012Above Then
                            'Special Case
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        ElseIf p02Above Then
                            'add p00 p0x and p1x
                            If poly(poly.Count - 1).Y = p10.Y Then
                                poly.Add(p10)
                                poly.Add(p11)
                                poly.Add(p01)
                            Else
                                poly.Add(p01)
                                poly.Add(p11)
                                poly.Add(p10)
                            End If
                        End If

                        ' The closed remainder is clipped to the input polygon, and its pieces are
                        ' appended with missing elevations set to 0.
                        Dim tempList As List(Of Geometry.Polygon3f) = Intersection(polygon, poly)
                        For Each p3f In tempList
                            For Each vector As Geometry.Vector3f In p3f
                                If Single.IsNaN(vector.Z) Then
                                    vector.Z = 0
                                End If
                            Next
                            intersectionPolygons.Add(p3f)
                        Next
                    Next
                End If
            Else
                ' Any top option other than CONSTANT or DATA is rejected.
                Throw New ArgumentException("Surface top option {" & System.Enum.GetName(GetType(SURFACE_DEFINITION_OPTIONS), TopSurfaceObject.SurfaceOption) _
                                            & "} not supported", "Volumes")
            End If

            ' Returns the sums for the constant path or the cell-by-cell path.
            Return result
        End Function

        Private Function LinePlaneIntersected(p1 As Geometry.Vector3f,
                                             p2 As Geometry.Vector3f,
                                             p3 As Geometry.Vector3f,
                                             l1 As Geometry.Vector3f,
                                             l2 As Geometry.Vector3f,
                                             ByRef p As Geometry.Vector3f) As Boolean
            ' Unpacks the five points. The components of p are passed by reference, so p receives
            ' the intersection coordinates. They are written as soon as the intersection is
            ' computed, so when a later bounds check rejects the point, p still holds it. A
            ' rejection before that step leaves p unchanged.
            Return LinePlaneIntersected(p1.X, p1.Y, p1.Z,
                                        p2.X, p2.Y, p2.Z,
                                        p3.X, p3.Y, p3.Z,
                                        l1.X, l1.Y, l1.Z,
                                        l2.X, l2.Y, l2.Z,
                                        p.X, p.Y, p.Z)
        End Function

        ''' <summary>
        ''' Checks for intersection with a line over a provided plane and returns the intersection point
        ''' </summary>
        ''' <param name="xp1">Point 1 of the plane X component</param>
        ''' <param name="yp1">Point 1 of the plane Y component</param>
        ''' <param name="zp1">Point 1 of the plane Z component</param>
        ''' <param name="xp2">Point 2 of the plane X component</param>
        ''' <param name="yp2">Point 2 of the plane Y component</param>
        ''' <param name="zp2">Point 2 of the plane Z component</param>
        ''' <param name="xp3">Point 3 of the plane X component</param>
        ''' <param name="yp3">Point 3 of the plane Y component</param>
        ''' <param name="zp3">Point 3 of the plane Z component</param>
        ''' <param name="xl1">Point 1 of the line X component</param>
        ''' <param name="yl1">Point 1 of the line Y component</param>
        ''' <param name="zl1">Point 1 of the line Z component</param>
        ''' <param name="xl2">Point 2 of the line X component</param>
        ''' <param name="yl2">Point 2 of the line Y component</param>
        ''' <param name="zl2">Point 2 of the line Z component</param>
        ''' <param name="x0">X component of the intersection point</param>
        ''' <param name="y0">Y component of the intersection point</param>
        ''' <param name="z0">Z component of the intersection point</param>
        Private Function LinePlaneIntersected(xp1 As Single,
                                             yp1 As Single,
                                             zp1 As Single,
                                             xp2 As Single,
                                             yp2 As Single,
                                             zp2 As Single,
                                             xp3 As Single,
                                             yp3 As Single,
                                             zp3 As Single,
                                             xl1 As Single,
                                             yl1 As Single,
                                             zl1 As Single,
                                             xl2 As Single,
                                             yl2 As Single,
                                             zl2 As Single,
                                             ByRef x0 As Single,
                                             ByRef y0 As Single,
                                             ByRef z0 As Single) As Boolean
            ' Quick rejection by bounding boxes. If the segment lies wholly above or below all
            ' three plane points in Z, then in X, then in Y, it cannot reach the triangle's box,
            ' and False is returned.
            If Math.Min(zl1, zl2) > zp1 AndAlso Math.Min(zl1, zl2) > zp2 AndAlso Math.Min(zl1, zl2) > zp3 Then Return False
            If Math.Max(zl1, zl2) < zp1 AndAlso Math.Max(zl1, zl2) < zp2 AndAlso Math.Max(zl1, zl2) < zp3 Then Return False

            If Math.Min(xl1, xl2) > xp1 AndAlso Math.Min(xl1, xl2) > xp2 AndAlso Math.Min(xl1, xl2) > xp3 Then Return False
            If Math.Max(xl1, xl2) < xp1 AndAlso Math.Max(xl1, xl2) < xp2 AndAlso Math.Max(xl1, xl2) < xp3 Then Return False

            If Math.Min(yl1, yl2) > yp1 AndAlso Math.Min(yl1, yl2) > yp2 AndAlso Math.Min(yl1, yl2) > yp3 Then Return False
            If Math.Max(yl1, yl2) < yp1 AndAlso Math.Max(yl1, yl2) < yp2 AndAlso Math.Max(yl1, yl2) < yp3 Then Return False

            ' u is the segment direction; v1 and v2 are two edges of the triangle from its first
            ' point.
            Dim u As New Vector3f(xl2 - xl1, yl2 - yl1, zl2 - zl1)

            Dim v1 As New Vector3f(xp2 - xp1, yp2 - yp1, zp2 - zp1)
            Dim v2 As New Vector3f(xp3 - xp1, yp3 - yp1, zp3 - zp1)

            ' The triple product of the normal v2 x v1 with u is near zero when the segment runs
            ' parallel to the plane or the triangle is degenerate. The threshold 1e-7 is absolute,
            ' so its effect depends on the coordinate scale.
            If Math.Abs(v2.Cross(v1).Dot(u)) < 0.0000001 Then Return False

            Dim A As Single
            Dim B As Single
            Dim C As Single
            Dim D As Single
            ' Plane coefficients such that A*x + B*y + C*z + D = 0 holds on the plane.
            CalculatePlaneEquation(xp1, yp1, zp1,
                                   xp2, yp2, zp2,
                                   xp3, yp3, zp3,
                                   A, B, C, D)

            ' V1p and V2p are the plane values at the two segment ends. Their signs show which
            ' side each end lies on, and zero means the end lies on the plane.
            Dim V1p As Single = A * xl1 + B * yl1 + C * zl1 + D
            Dim V2p As Single = A * xl2 + B * yl2 + C * zl2 + D

            ' Ends on opposite sides, or touching the plane, mean the segment crosses it;
            ' otherwise the result is False.
            If (V1p <= 0 And V2p >= 0) Or (V1p >= 0 And V2p <= 0) Then
                ' k is the difference of the plane values at the two ends, with D cancelled. The
                ' plane value along the segment is V1p - t*k, which is zero at t = V1p / k. For
                ' the plane z = 0 and ends at z = 2 and z = -2, V1p = 2, k = 4, t = 0.5 and z0 =
                ' 0.
                Dim k As Single = A * (xl1 - xl2) + B * (yl1 - yl2) + C * (zl1 - zl2)

                'k == 0
                'parallel to plane / no solution or accept all solutions
                If k = 0 Then Return False

                ' Because the ends lie on opposite sides, t falls between 0 and 1, and the point
                ' stays on the segment.
                Dim t As Single = V1p / k

                ' Intersection point by linear interpolation from the first end toward the second.
                x0 = xl1 + t * (xl2 - xl1)
                y0 = yl1 + t * (yl2 - yl1)
                z0 = zl1 + t * (zl2 - zl1)

                'Check for no overlap
                If z0 > zp1 AndAlso z0 > zp2 AndAlso z0 > zp3 Then Return False
                ' The point must lie within the triangle's bounding box on every axis. It is not
                ' tested against the triangle itself, so a point inside the box but outside the
                ' triangle still returns True.
                If z0 < zp1 AndAlso z0 < zp2 AndAlso z0 < zp3 Then Return False

                If x0 > xp1 AndAlso x0 > xp2 AndAlso x0 > xp3 Then Return False
                If x0 < xp1 AndAlso x0 < xp2 AndAlso x0 < xp3 Then Return False

                If y0 > yp1 AndAlso y0 > yp2 AndAlso y0 > yp3 Then Return False
                If y0 < yp1 AndAlso y0 < yp2 AndAlso y0 < yp3 Then Return False

                Return True
            End If

            Return False
        End Function

        Private Sub CalculatePlaneEquation(x1 As Single, y1 As Single, z1 As Single,
                                             x2 As Single, y2 As Single, z2 As Single,
                                             x3 As Single, y3 As Single, z3 As Single,
                                             ByRef A As Single, ByRef B As Single, ByRef C As Single, ByRef D As Single)
            ' The coefficients are the normal (p2 - p1) x (p3 - p1), written out component by
            ' component, and D = -normal · p1. For (0,0,0), (1,0,0) and (0,1,0) this gives A = 0,
            ' B = 0, C = 1 and D = 0, the plane z = 0. Collinear points give all four as zero.
            A = y1 * (z2 - z3) + y2 * (z3 - z1) + y3 * (z1 - z2)
            B = z1 * (x2 - x3) + z2 * (x3 - x1) + z3 * (x1 - x2)
            C = x1 * (y2 - y3) + x2 * (y3 - y1) + x3 * (y1 - y2)
            D = -(x1 * (y2 * z3 - y3 * z2) + x2 * (y3 * z1 - y1 * z3) + x3 * (y1 * z2 - y2 * z1))
        End Sub

        ''' <summary>
        ''' Calculate volumes below the surface and above the reference polygon outline
        '''  Partitions the volume into a column of triangular prism volumes consisting of 
        '''  circumcentric cones where the point is the circumcenter perpendicular to the polygon and the 
        '''  cone is the surface (Top-Bottom) projected onto the polygon.  Each cone is defined by an arc section 
        '''  connecting the vertices of the cones.  Each wedge volume is therefore the area of the arc sector and the range of
        '''  potential region is defined as the difference between the minimum z value and the centroid of the arc section times
        '''  the vertical extent of the column.
        ''' </summary>
        Private Function Calculate(top As Single,
                                   p0 As Geometry.Vector3f,
                                   p1 As Geometry.Vector3f,
                                   p2 As Geometry.Vector3f,
                                   p3 As Geometry.Vector3f,
                                   polygon As Geometry.Polygon2f) As Volumesf.RESULT
            ' Ceiling version. Every corner must be at or below top, or InvalidDataException is
            ' thrown. The volume is the clipped area times top - maxZ, plus each triangle's area
            ' times maxZ minus its mean elevation. For a 10 by 10 cell inside the polygon with
            ' corners at 1 and p3 at 3, and top 4: maxZ is 3, and 100 * 1 + 50 * 2 + 50 * (3 -
            ' 5/3) gives about 266.7.
            Dim maxZ As Single = Math.Max(Math.Max(Math.Max(p0.Z, p1.Z), p2.Z), p3.Z)

            If maxZ > top Then
                Throw New IO.InvalidDataException("Not a valid volume; calculate the region intersection and split the object")
            End If

            ' Accumulators for both triangles of the cell; SquareClippedArea resets them as well.
            Dim centroidTop0Top1Top2 As Single = 0
            Dim centroidTop0Top2Top3 As Single = 0
            Dim areaTop0Top1Top2 As Single = 0
            Dim areaTop0Top2Top3 As Single = 0
            Dim areaBottom0Bottom1Bottom2 As Single = 0
            Dim areaBottom0Bottom2Bottom3 As Single = 0
            ' SquareClippedArea fills the projected area, sloped area and mean elevation of each
            ' triangle. The variables named areaBottom receive the sloped areas.
            SquareClippedArea(p0, p1, p2, p3, polygon,
                             areaTop0Top1Top2, areaBottom0Bottom1Bottom2, centroidTop0Top1Top2,
                             areaTop0Top2Top3, areaBottom0Bottom2Bottom3, centroidTop0Top2Top3)

            ' Negative distances are clamped to zero. maxZ is the highest corner, so for a whole
            ' triangle the mean cannot exceed it.
            Dim distanceTop0Top1Top2 As Single = Math.Max(maxZ - centroidTop0Top1Top2, 0)
            Dim distanceTop0Top2Top3 As Single = Math.Max(maxZ - centroidTop0Top2Top3, 0)

            Dim result As New Volumesf.RESULT
            ' The flat band between maxZ and the ceiling covers the whole clipped area. Each
            ' triangle's part above its surface adds the gap between maxZ and its mean.
            result.Volume = (areaTop0Top1Top2 + areaTop0Top2Top3) * (top - maxZ) + (areaTop0Top1Top2 * distanceTop0Top1Top2) + (areaTop0Top2Top3 * distanceTop0Top2Top3)
            result.TopArea = (areaTop0Top1Top2 + areaTop0Top2Top3)
            ' The ceiling is flat, so TopSurfaceArea and BottomArea are the projected clipped
            ' area, and BottomSurfaceArea is the sloped area of the surface.
            result.TopSurfaceArea = areaTop0Top1Top2 + areaTop0Top2Top3
            result.BottomArea = areaTop0Top1Top2 + areaTop0Top2Top3
            result.BottomSurfaceArea = areaBottom0Bottom1Bottom2 + areaBottom0Bottom2Bottom3

            Return result
        End Function

        ''' <summary>
        ''' Calculate volumes below the surface and above the reference polygon outline
        '''  Partitions the volume into a column of triangular prism volumes consisting of 
        '''  circumcentric cones where the point is the circumcenter perpendicular to the polygon and the 
        '''  cone is the surface (Top-Bottom) projected onto the polygon.  Each cone is defined by an arc section 
        '''  connecting the vertices of the cones.  Each wedge volume is therefore the area of the arc sector and the range of
        '''  potential region is defined as the difference between the minimum z value and the centroid of the arc section times
        '''  the vertical extent of the column.
        ''' </summary>
        Private Function Calculate(p0 As Geometry.Vector3f,
                                   p1 As Geometry.Vector3f,
                                   p2 As Geometry.Vector3f,
                                   p3 As Geometry.Vector3f, bottom As Single,
                                   polygon As Geometry.Polygon2f) As Volumesf.RESULT
            ' Base version. Every corner must be at or above bottom, or InvalidDataException is
            ' thrown. The volume is the area times minZ - bottom, plus each triangle's area times
            ' its mean minus minZ. For the same cell with corners at 1, p3 at 3 and bottom 0: minZ
            ' is 1, and 100 * 1 + 50 * 0 + 50 * (5/3 - 1) gives about 133.3.
            Dim minZ As Single = Math.Min(Math.Min(Math.Min(p0.Z, p1.Z), p2.Z), p3.Z)

            If minZ < bottom Then
                Throw New IO.InvalidDataException("Not a valid volume; calculate the region intersection and split the object")
            End If

            Dim centroidTop0Top1Top2 As Single = 0
            Dim centroidTop0Top2Top3 As Single = 0
            Dim areaTop0Top1Top2 As Single = 0
            Dim areaTop0Top2Top3 As Single = 0
            Dim areaBottom0Bottom1Bottom2 As Single = 0
            Dim areaBottom0Bottom2Bottom3 As Single = 0
            SquareClippedArea(p0, p1, p2, p3, polygon,
                             areaTop0Top1Top2, areaBottom0Bottom1Bottom2, centroidTop0Top1Top2,
                             areaTop0Top2Top3, areaBottom0Bottom2Bottom3, centroidTop0Top2Top3)

            ' Triangles whose mean lies below minZ contribute nothing above the band, since the
            ' difference is clamped to zero.
            Dim distanceTop0Top1Top2 As Single = Math.Max(centroidTop0Top1Top2 - minZ, 0)
            Dim distanceTop0Top2Top3 As Single = Math.Max(centroidTop0Top2Top3 - minZ, 0)

            Dim result As New Volumesf.RESULT
            ' The flat band from bottom to minZ covers the whole clipped area; each triangle adds
            ' its mean height above minZ.
            result.Volume = (areaTop0Top1Top2 + areaTop0Top2Top3) * (minZ - bottom) + (areaTop0Top1Top2 * distanceTop0Top1Top2) + (areaTop0Top2Top3 * distanceTop0Top2Top3)
            result.TopArea = (areaTop0Top1Top2 + areaTop0Top2Top3)
            ' Here the surface is the upper side, so its sloped area goes to TopSurfaceArea, and
            ' the flat base reports projected area for BottomArea and BottomSurfaceArea.
            result.TopSurfaceArea = areaBottom0Bottom1Bottom2 + areaBottom0Bottom2Bottom3
            result.BottomArea = (areaTop0Top1Top2 + areaTop0Top2Top3)
            result.BottomSurfaceArea = (areaTop0Top1Top2 + areaTop0Top2Top3)

            Return result
        End Function

        ''' <summary>
        ''' Clips a 3D outline to the input polygon in the plane, and returns the pieces with
        ''' elevations restored where a vertex matches.
        ''' </summary>
        Private Function Intersection(polygon As Geometry.Polygon2f, polygon3d As Geometry.Polygon3f) As List(Of Geometry.Polygon3f)
            Dim subPoints As New List(Of Clipper.IntPoint)

            For Each p As Geometry.Vector2f In polygon
                subPoints.Add(Vector2fToIntPoint(p))
            Next

            Dim clipPoints As New List(Of List(Of Clipper.IntPoint))
            Dim vertices As New List(Of Clipper.IntPoint)
            For Each p As Geometry.Vector3f In polygon3d
                vertices.Add(Vector3fToIntPoint(p))
            Next
            clipPoints.Add(vertices)

            ' Clipper(0) uses no init options. Both paths are closed, and even-odd filling makes
            ' the result independent of vertex order.
            Dim clipperEngine As New Clipper.Clipper(0)

            clipperEngine.AddPath(subPoints, Clipper.PolyType.ptSubject, True)
            clipperEngine.AddPaths(clipPoints, Clipper.PolyType.ptClip, True)

            Dim solution As New List(Of List(Of Clipper.IntPoint))
            Dim results As New List(Of Geometry.Polygon3f)
            ' A failed Execute leaves the result empty. Each output vertex is converted back with
            ' a NaN Z before matching.
            If clipperEngine.Execute(Clipper.ClipType.ctIntersection, solution, Clipper.PolyFillType.pftEvenOdd, Clipper.PolyFillType.pftEvenOdd) Then
                For i = 0 To solution.Count - 1
                    Dim pList As New Geometry.Polygon3f
                    For Each p As Clipper.IntPoint In solution(i)
                        Dim pNew As Geometry.Vector3f = IntPointToVector3f(p)
                        For Each pPrevious As Geometry.Vector3f In polygon3d
                            ' Z is copied from any outline vertex within 10^-decimalPlaces in both
                            ' X and Y, which is 0.01 for two places; if several match, the last
                            ' one wins. Vertices created on the polygon's boundary keep NaN.
                            If Math.Abs(pNew.X - pPrevious.X) < 10 ^ -_decimalPlaces AndAlso Math.Abs(pNew.Y - pPrevious.Y) < 10 ^ -_decimalPlaces Then
                                pNew.Z = pPrevious.Z
                            End If
                        Next
                        pList.Add(pNew)
                    Next
                    results.Add(pList)
                Next
            End If

            Return results
        End Function

        ''' <summary>
        ''' Calculates the area of the portion of the provided polygon that intersects with the polygon defined by the 
        ''' provided vertices.  Additional information about the resulting clipped polygons are returned as well and can 
        ''' be useful in calculating volumes
        ''' </summary>
        ''' <param name="p0">Vertex in the square</param>
        ''' <param name="p1">Vertex opposite p0</param>
        ''' <param name="p2">Vertex on the opposite side from p0</param>
        ''' <param name="p3">Vertex on the opposite side of p3 from p1 and p2 and opposite p1</param>
        ''' <param name="polygon">The
        ''' </param>
        Private Sub SquareClippedArea(p0 As Geometry.Vector3f,
                                      p1 As Geometry.Vector3f,
                                      p2 As Geometry.Vector3f,
                                      p3 As Geometry.Vector3f,
                                      polygon As Geometry.Polygon2f,
                                      ByRef areaLeft As Single,
                                      ByRef surfaceAreaLeft As Single,
                                      ByRef centroidLeft As Single,
                                      ByRef areaRight As Single,
                                      ByRef surfaceAreaRight As Single,
                                      ByRef centroidRight As Single)
            ' Measures the two triangles of a grid cell clipped by the polygon: left is the
            ' p0-p1-p2 plane and right the p1-p2-p3 plane. For each, the outputs are the projected
            ' clipped area, the sloped area and the area-weighted mean elevation. Clipped vertices
            ' get their elevation from the triangle's plane.
            Dim A0, B0, C0, D0 As Single
            p0.CalculatePlaneEquationFromTriangle(p1, p2, A0, B0, C0, D0)
            Dim A1, B1, C1, D1 As Single
            p1.CalculatePlaneEquationFromTriangle(p2, p3, A1, B1, C1, D1)

            ' The footprint spans from p0 to the larger of p1 and p2 in X and Y, so p0 must be the
            ' corner with the smallest X and Y. square0 is the half at p0, p2 and p1, and square1
            ' the half at p2, p3 and p1.
            Dim minX As Single = p0.X
            Dim maxX As Single = Math.Max(p1.X, p2.X)
            Dim minY As Single = p0.Y
            Dim maxY As Single = Math.Max(p1.Y, p2.Y)

            Dim square0 As New List(Of Clipper.IntPoint)
            square0.Add(DataToIntPoint(minX, minY))
            square0.Add(DataToIntPoint(minX, maxY))
            square0.Add(DataToIntPoint(maxX, minY))

            Dim square1 As New List(Of Clipper.IntPoint)
            square1.Add(DataToIntPoint(minX, maxY))
            square1.Add(DataToIntPoint(maxX, maxY))
            square1.Add(DataToIntPoint(maxX, minY))

            Dim clipPoints As New List(Of List(Of Clipper.IntPoint))
            Dim vertices As New List(Of Clipper.IntPoint)
            ' The outline polygon becomes the clip path in the shared integer space.
            For Each p As Geometry.Vector2f In polygon
                vertices.Add(Vector2fToIntPoint(p))
            Next
            clipPoints.Add(vertices)

            ' Outputs start at zero, so a triangle wholly outside the polygon reports zero area,
            ' zero sloped area and a zero mean.
            areaLeft = 0
            surfaceAreaLeft = 0
            centroidLeft = 0
            Dim clipperEngine As Clipper.Clipper = New Clipper.Clipper(0)
            clipperEngine.AddPath(square0, Clipper.PolyType.ptSubject, True)
            clipperEngine.AddPaths(clipPoints, Clipper.PolyType.ptClip, True)

            Dim solution As New List(Of List(Of Clipper.IntPoint))
            If clipperEngine.Execute(Clipper.ClipType.ctIntersection, solution, Clipper.PolyFillType.pftEvenOdd, Clipper.PolyFillType.pftEvenOdd) Then
                For i = 0 To solution.Count - 1
                    Dim temp As New Geometry.Polygon3f
                    For Each p As Clipper.IntPoint In solution(i)
                        Dim v3F As Geometry.Vector3f = IntPointToVector3f(p)
                        ' Solves A*x + B*y + C*z + D = 0 for z, which puts each clipped vertex on
                        ' the triangle's plane. A plane with C = 0 yields an infinite or NaN
                        ' Single instead of an exception.
                        v3F.Z = -(A0 * v3F.X + B0 * v3F.Y + D0) / C0
                        temp.Add(v3F)
                    Next

                    Dim tempT3F As New Geometry.Polygon3f
                    Dim centroid As Single = 0
                    ' The clipped piece is split into triangles stored three points at a time.
                    ' Each triangle's mean corner elevation is weighted by its area from
                    ' GetAreaOfTriangle; on a plane the mean of the corners is the triangle's
                    ' average height.
                    If temp.BuildTrianglesFromPolygon(tempT3F) Then
                        Dim totalArea As Single = 0
                        For i1 = 0 To tempT3F.Count \ 3 - 1
                            Dim c As Single = (tempT3F.Item(i1 * 3).Z + tempT3F.Item(i1 * 3 + 1).Z + tempT3F.Item(i1 * 3 + 2).Z) / 3
                            Dim a As Single = tempT3F.Item(i1 * 3).GetAreaOfTriangle(tempT3F.Item(i1 * 3 + 1), tempT3F.Item(i1 * 3 + 2))
                            centroid += c * a
                            totalArea += a

                            ' Heron's formula on the 3D edge lengths gives the sloped area. Edges
                            ' 3, 4 and 5 give s = 6 and an area of 6.
                            Dim edge1 As Single = tempT3F.Item(i1 * 3).DistanceTo(tempT3F.Item(i1 * 3 + 1))
                            Dim edge2 As Single = tempT3F.Item(i1 * 3 + 1).DistanceTo(tempT3F.Item(i1 * 3 + 2))
                            Dim edge3 As Single = tempT3F.Item(i1 * 3).DistanceTo(tempT3F.Item(i1 * 3 + 2))
                            Dim s As Single = (edge1 + edge2 + edge3) * 0.5
                            surfaceAreaLeft += CSng(Math.Sqrt(s * (s - edge1) * (s - edge2) * (s - edge3)))
                        Next
                        If totalArea <> 0 Then
                            centroid /= totalArea
                        End If
                    End If
                    ' Pieces are combined by weighting each mean by its projected area AreaXY. A
                    ' piece that cannot be triangulated still adds its area, but with a mean of 0.
                    centroidLeft += centroid * temp.AreaXY
                    areaLeft += temp.AreaXY
                Next
                ' An empty intersection keeps the mean at 0 instead of dividing by zero.
                If areaLeft <> 0 Then
                    centroidLeft /= areaLeft
                End If
            End If

            ' Same steps for the second triangle with the p1-p2-p3 plane. The engine and the
            ' solution list are replaced, so no paths from the first clip remain.
            areaRight = 0
            surfaceAreaRight = 0
            centroidRight = 0
            clipperEngine = New Clipper.Clipper(0)
            clipperEngine.AddPath(square1, Clipper.PolyType.ptSubject, True)
            clipperEngine.AddPaths(clipPoints, Clipper.PolyType.ptClip, True)

            solution = New List(Of List(Of Clipper.IntPoint))
            If clipperEngine.Execute(Clipper.ClipType.ctIntersection, solution, Clipper.PolyFillType.pftEvenOdd, Clipper.PolyFillType.pftEvenOdd) Then
                For i = 0 To solution.Count - 1
                    Dim temp As New Geometry.Polygon3f
                    For Each p As Clipper.IntPoint In solution(i)
                        Dim v3F As Geometry.Vector3f = IntPointToVector3f(p)
                        ' Elevations here follow the plane of p1, p2 and p3.
                        v3F.Z = -(A1 * v3F.X + B1 * v3F.Y + D1) / C1
                        temp.Add(v3F)
                    Next

                    Dim tempT3F As New Geometry.Polygon3f
                    Dim centroid As Single = 0
                    If temp.BuildTrianglesFromPolygon(tempT3F) Then
                        Dim totalArea As Single = 0
                        For i1 = 0 To tempT3F.Count \ 3 - 1
                            Dim c As Single = (tempT3F.Item(i1 * 3).Z + tempT3F.Item(i1 * 3 + 1).Z + tempT3F.Item(i1 * 3 + 2).Z) / 3
                            Dim a As Single = tempT3F.Item(i1 * 3).GetAreaOfTriangle(tempT3F.Item(i1 * 3 + 1), tempT3F.Item(i1 * 3 + 2))
                            centroid += c * a
                            totalArea += a

                            Dim edge1 As Single = tempT3F.Item(i1 * 3).DistanceTo(tempT3F.Item(i1 * 3 + 1))
                            Dim edge2 As Single = tempT3F.Item(i1 * 3 + 1).DistanceTo(tempT3F.Item(i1 * 3 + 2))
                            Dim edge3 As Single = tempT3F.Item(i1 * 3).DistanceTo(tempT3F.Item(i1 * 3 + 2))
                            Dim s As Single = (edge1 + edge2 + edge3) * 0.5
                            surfaceAreaRight += CSng(Math.Sqrt(s * (s - edge1) * (s - edge2) * (s - edge3)))
                        Next
                        If totalArea <> 0 Then
                            centroid /= totalArea
                        End If
                    End If
                    centroidRight += centroid * temp.AreaXY
                    areaRight += temp.AreaXY
                Next
                ' The right mean is weighted by projected area and left at 0 when nothing was
                ' clipped.
                If areaRight <> 0 Then
                    centroidRight /= areaRight
                End If
            End If
        End Sub

        ''' <summary>
        ''' Calculates the portion of the polygon that is clipped by the supplied vertices.  
        ''' If the 4 vertices provided define two planes, then in general 
        ''' </summary>
        Private Sub Triangle4ClippedArea(p0 As Geometry.Vector3f,
                                         p1 As Geometry.Vector3f,
                                         p2 As Geometry.Vector3f,
                                         p3 As Geometry.Vector3f,
                                         polygon As Geometry.Polygon2f,
                                         ByRef area As Single,
                                         ByRef surfaceArea As Single,
                                         ByRef centroid As Single)
            ' Clips the quadrilateral p0, p1, p2, p3, taken in that vertex order, to the polygon.
            ' It returns the projected area, the sloped area and the mean elevation. Clipped
            ' vertices follow the plane through p0, p1 and p2 only, so when p3 is off that plane
            ' the piece is treated as lying on the first three points.
            Dim A, B, C, D As Single
            p0.CalculatePlaneEquationFromTriangle(p1, p2, A, B, C, D)

            ' The four corners form one closed path in the given order. The callers list them
            ' around the boundary, and a crossed order would make even-odd filling split the
            ' shape.
            Dim square As New List(Of Clipper.IntPoint)
            square.Add(DataToIntPoint(p0.X, p0.Y))
            square.Add(DataToIntPoint(p1.X, p1.Y))
            square.Add(DataToIntPoint(p2.X, p2.Y))
            square.Add(DataToIntPoint(p3.X, p3.Y))

            Dim clipPoints As New List(Of List(Of Clipper.IntPoint))
            Dim vertices As New List(Of Clipper.IntPoint)
            For Each p As Geometry.Vector2f In polygon
                vertices.Add(Vector2fToIntPoint(p))
            Next
            clipPoints.Add(vertices)

            ' Outputs start at zero for the case where the quadrilateral misses the polygon.
            area = 0
            surfaceArea = 0
            centroid = 0
            Dim clipperEngine As Clipper.Clipper = New Clipper.Clipper(0)
            clipperEngine.AddPath(square, Clipper.PolyType.ptSubject, True)
            clipperEngine.AddPaths(clipPoints, Clipper.PolyType.ptClip, True)

            Dim solution As New List(Of List(Of Clipper.IntPoint))
            If clipperEngine.Execute(Clipper.ClipType.ctIntersection, solution, Clipper.PolyFillType.pftEvenOdd, Clipper.PolyFillType.pftEvenOdd) Then
                For i = 0 To solution.Count - 1
                    Dim temp As New Geometry.Polygon3f
                    For Each p As Clipper.IntPoint In solution(i)
                        Dim v3F As Geometry.Vector3f = IntPointToVector3f(p)
                        ' Each clipped vertex gets its elevation from the plane of the first three
                        ' corners.
                        v3F.Z = -(A * v3F.X + B * v3F.Y + D) / C
                        temp.Add(v3F)
                    Next

                    Dim tempT3F As New Geometry.Polygon3f
                    Dim centroidTri As Single = 0
                    If temp.BuildTrianglesFromPolygon(tempT3F) Then
                        Dim totalArea As Single = 0
                        ' Triangles from BuildTrianglesFromPolygon give the area-weighted mean
                        ' elevation of this piece and, through Heron's formula, its sloped area.
                        For i1 = 0 To tempT3F.Count \ 3 - 1
                            Dim zMean As Single = (tempT3F.Item(i1 * 3).Z + tempT3F.Item(i1 * 3 + 1).Z + tempT3F.Item(i1 * 3 + 2).Z) / 3
                            Dim triangleArea As Single = tempT3F.Item(i1 * 3).GetAreaOfTriangle(tempT3F.Item(i1 * 3 + 1), tempT3F.Item(i1 * 3 + 2))
                            centroidTri += zMean * triangleArea
                            totalArea += triangleArea

                            Dim edge1 As Single = tempT3F.Item(i1 * 3).DistanceTo(tempT3F.Item(i1 * 3 + 1))
                            Dim edge2 As Single = tempT3F.Item(i1 * 3 + 1).DistanceTo(tempT3F.Item(i1 * 3 + 2))
                            Dim edge3 As Single = tempT3F.Item(i1 * 3).DistanceTo(tempT3F.Item(i1 * 3 + 2))
                            Dim s As Single = (edge1 + edge2 + edge3) * 0.5
                            surfaceArea += CSng(Math.Sqrt(s * (s - edge1) * (s - edge2) * (s - edge3)))
                        Next
                        If totalArea <> 0 Then
                            centroidTri /= totalArea
                        End If
                    End If
                    ' Pieces are combined with AreaXY as the weight; the mean stays 0 when nothing
                    ' was clipped.
                    centroid += centroidTri * temp.AreaXY
                    area += temp.AreaXY
                Next
                If area <> 0 Then
                    centroid /= area
                End If
            End If
        End Sub

        ''' <summary>
        ''' Calculates the area of the portion of the provided polygon that intersects the triangle defined by the 
        ''' provided vertices.  Additional information about the resulting clipped polygon"s are returned as well and 
        ''' can be usefull in calculating volumes
        ''' </summary>
        Private Sub TriangleClippedArea(p0 As Geometry.Vector3f,
                                         p1 As Geometry.Vector3f,
                                         p2 As Geometry.Vector3f,
                                         polygon As Geometry.Polygon2f,
                                         ByRef area As Single,
                                         ByRef surfaceArea As Single,
                                         ByRef centroid As Single)
            ' Clips the triangle p0, p1, p2 to the polygon and returns the projected area, the
            ' sloped area and the area-weighted mean elevation. The elevations follow the
            ' triangle's own plane.
            Dim A, B, C, D As Single
            p0.CalculatePlaneEquationFromTriangle(p1, p2, A, B, C, D)

            ' The triangle becomes the subject path in the integer space shared with the outline.
            Dim triangle As New List(Of Clipper.IntPoint)
            triangle.Add(DataToIntPoint(p0.X, p0.Y))
            triangle.Add(DataToIntPoint(p1.X, p1.Y))
            triangle.Add(DataToIntPoint(p2.X, p2.Y))

            Dim clipPoints As New List(Of List(Of Clipper.IntPoint))
            Dim vertices As New List(Of Clipper.IntPoint)
            For Each p As Geometry.Vector2f In polygon
                vertices.Add(Vector2fToIntPoint(p))
            Next
            clipPoints.Add(vertices)

            ' Outputs start at zero for a triangle outside the polygon.
            area = 0
            surfaceArea = 0
            centroid = 0
            Dim clipperEngine As Clipper.Clipper = New Clipper.Clipper(0)
            clipperEngine.AddPath(triangle, Clipper.PolyType.ptSubject, True)
            clipperEngine.AddPaths(clipPoints, Clipper.PolyType.ptClip, True)

            Dim solution As New List(Of List(Of Clipper.IntPoint))
            If clipperEngine.Execute(Clipper.ClipType.ctIntersection, solution, Clipper.PolyFillType.pftEvenOdd, Clipper.PolyFillType.pftEvenOdd) Then
                For i = 0 To solution.Count - 1
                    Dim temp As New Geometry.Polygon3f
                    For Each p As Clipper.IntPoint In solution(i)
                        Dim v3F As Geometry.Vector3f = IntPointToVector3f(p)
                        ' Each clipped vertex is placed on the triangle's plane, so the mean
                        ' elevation of the piece reflects only the part inside the polygon.
                        v3F.Z = -(A * v3F.X + B * v3F.Y + D) / C
                        temp.Add(v3F)
                    Next

                    Dim tempT3F As New Geometry.Polygon3f
                    Dim centroidTri As Single = 0
                    If temp.BuildTrianglesFromPolygon(tempT3F) Then
                        Dim totalArea As Single = 0
                        ' Each triangle contributes its mean corner elevation weighted by area,
                        ' and its sloped area from Heron's formula on the 3D edges.
                        For i1 = 0 To tempT3F.Count \ 3 - 1
                            Dim zMean As Single = (tempT3F.Item(i1 * 3).Z + tempT3F.Item(i1 * 3 + 1).Z + tempT3F.Item(i1 * 3 + 2).Z) / 3
                            Dim triangleArea As Single = tempT3F.Item(i1 * 3).GetAreaOfTriangle(tempT3F.Item(i1 * 3 + 1), tempT3F.Item(i1 * 3 + 2))
                            centroidTri += zMean * triangleArea
                            totalArea += triangleArea

                            Dim edge1 As Single = tempT3F.Item(i1 * 3).DistanceTo(tempT3F.Item(i1 * 3 + 1))
                            Dim edge2 As Single = tempT3F.Item(i1 * 3 + 1).DistanceTo(tempT3F.Item(i1 * 3 + 2))
                            Dim edge3 As Single = tempT3F.Item(i1 * 3).DistanceTo(tempT3F.Item(i1 * 3 + 2))
                            Dim s As Single = (edge1 + edge2 + edge3) * 0.5
                            surfaceArea += CSng(Math.Sqrt(s * (s - edge1) * (s - edge2) * (s - edge3)))
                        Next
                        If totalArea <> 0 Then
                            centroidTri /= totalArea
                        End If
                    End If
                    ' Pieces are weighted by projected area AreaXY, and the final division is
                    ' skipped when no area was clipped.
                    centroid += centroidTri * temp.AreaXY
                    area += temp.AreaXY
                Next
                If area <> 0 Then
                    centroid /= area
                End If
            End If
        End Sub

    End Class
End Namespace
