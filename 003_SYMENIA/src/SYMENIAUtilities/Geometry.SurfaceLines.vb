Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels

Namespace SYMENIAUtilities
Partial Public Class Geometry
    ''' <summary>
    ''' the following method returns the max or min value of the model edge
    ''' </summary>
    ''' <param name="aPolygon">one region polygon</param>
    ''' <param name="max_flag">whether we are searching for max value</param>
    ''' <param name="y_flag">whether we are searching for y direction</param>
    ''' <returns>max or min value of the model edge</returns>
    ''' <remarks></remarks>
    Public Shared Function GetEdge(ByVal aPolygon As OneRegionPolygon, _
                                   ByVal max_flag As Boolean, _
                                   ByVal y_flag As Boolean, _
                                   ByRef edge As Double) As Boolean
        Dim value As Double
        Dim x, y As Double
        Dim k As Integer
        Dim blnReturn As Boolean = False

        edge = 0.0
        If aPolygon Is Nothing OrElse aPolygon.nVertex <= 0 Then Return blnReturn

        For k = 0 To aPolygon.nVertex - 1
            x = aPolygon.pVertex(k).X
            y = aPolygon.pVertex(k).Y

            If y_flag Then
                value = y
            Else
                value = x
            End If

            ' The first vertex seeds edge, so no sentinel is needed. With any vertex present the
            ' result is True.
            If blnReturn = False Then
                edge = value
                blnReturn = True
                Continue For
            End If

            If max_flag Then
                If value > edge Then edge = value
            Else
                If value < edge Then edge = value
            End If
        Next k

        Return blnReturn

    End Function

    ''' <summary>
    ''' the following method returns the max or min value of the model edge
    ''' </summary>
    ''' <param name="given">given location to get edge value</param>
    ''' <param name="svDataSource">model data source</param>
    ''' <param name="max_flag">whether we are searching for max value</param>
    ''' <param name="y_flag">whether we are searching for y direction</param>
    ''' <returns>max or min value of the model edge</returns>
    ''' <remarks></remarks>
    Public Shared Function GetEdge(ByVal given As Double, _
                                   ByVal svDataSource As SYMENIAFrontEndModelSource, _
                                   ByVal circle_flag As Boolean, _
                                   ByVal max_flag As Boolean, _
                                   ByVal y_flag As Boolean, _
                                   ByRef edge As Double) As Boolean
        Dim regionList As ArrayList
        Dim aRegion As OneRegion
        Dim i As Integer

        Dim value As Double
        Dim blnReturn As Boolean = False

        edge = 0.0
        If svDataSource Is Nothing OrElse _
           svDataSource.RegionInfoList Is Nothing OrElse _
           svDataSource.RegionInfoList.Count <= 0 Then Return blnReturn

        regionList = svDataSource.RegionInfoList
        For i = 0 To regionList.Count - 1
            aRegion = regionList.Item(i)

            ' Regions with nothing at given are skipped. False comes back only when no region
            ' yields a value.
            If GetEdge(given, aRegion, circle_flag, max_flag, y_flag, value) Then
                If blnReturn = False Then
                    edge = value
                    blnReturn = True
                    Continue For
                End If
                If max_flag Then
                    If value > edge Then
                        edge = value
                    End If
                Else
                    If value < edge Then
                        edge = value
                    End If
                End If
            End If
        Next i

        Return blnReturn
    End Function


    ''' <summary>
    ''' the following method returns the max or min value of the model edge
    ''' </summary>
    ''' <param name="given">given location to get edge value</param>
    ''' <param name="aRegion">one region</param>
    ''' <param name="max_flag">whether we are searching for max value</param>
    ''' <param name="y_flag">whether we are searching for y direction</param>
    ''' <returns>max or min value of the model edge</returns>
    ''' <remarks></remarks>
    Public Shared Function GetEdge(ByVal given As Double, _
                                   ByVal aRegion As OneRegion, _
                                   ByVal circle_flag As Boolean, _
                                   ByVal max_flag As Boolean, _
                                   ByVal y_flag As Boolean, _
                                   ByRef edge As Double) As Boolean
        Dim aPolygon As OneRegionPolygon
        Dim value As Double
        Dim i As Integer
        Dim blnReturn As Boolean = False

        edge = 0.0
        If aRegion Is Nothing Then Return blnReturn

        For i = 0 To aRegion.PolygonList.Count - 1
            aPolygon = aRegion.PolygonList.Item(i)
            If GetEdge(given, aPolygon, max_flag, y_flag, value) Then
                If blnReturn = False Then
                    edge = value
                    blnReturn = True
                    Continue For
                End If
                If max_flag Then
                    If value > edge Then
                        edge = value
                    End If
                Else
                    If value < edge Then
                        edge = value
                    End If
                End If
            End If
        Next i

        ' Circles join the same running max or min as the polygons, and only when circle_flag is
        ' set.
        If circle_flag Then
            For i = 0 To aRegion.CircleList.Count - 1
                Dim aCurve As OneRegionCircle = aRegion.CircleList.Item(i)
                Dim x0 As Double = aCurve.point0.X
                Dim y0 As Double = aCurve.point0.Y
                Dim r As Double = aCurve.radius

                If y_flag Then
                    ' The range test keeps the square root argument non-negative. An X outside the
                    ' circle contributes nothing.
                    If given >= (x0 - r) AndAlso given <= (x0 + r) Then
                        If max_flag Then
                            ' With y_flag set, given is an X, and the circle's upper or lower Y
                            ' there is y0 plus or minus the half-chord. For example, centre (0,
                            ' 0), radius 5 and given 3 give 4 for max and -4 for min.
                            value = y0 + Math.Sqrt(r * r - (given - x0) * (given - x0))
                        Else
                            value = y0 - Math.Sqrt(r * r - (given - x0) * (given - x0))
                        End If
                    Else
                        Continue For
                    End If
                Else
                    If given >= (y0 - r) AndAlso given <= (y0 + r) Then
                        If max_flag Then
                            value = x0 + Math.Sqrt(r * r - (given - y0) * (given - y0))
                        Else
                            value = x0 - Math.Sqrt(r * r - (given - y0) * (given - y0))
                        End If
                    Else
                        Continue For
                    End If
                End If

                If blnReturn = False Then
                    edge = value
                    blnReturn = True
                    Continue For
                End If
                If max_flag Then
                    If value > edge Then
                        edge = value
                    End If
                Else
                    If value < edge Then
                        edge = value
                    End If
                End If
            Next i
        End If
        Return blnReturn
    End Function

    ''' <summary>
    ''' the following method returns the max or min value of the model edge
    ''' </summary>
    ''' <param name="given">given location to get edge value</param>
    ''' <param name="aPolygon">one region polygon</param>
    ''' <param name="max_flag">whether we are searching for max value</param>
    ''' <param name="y_flag">whether we are searching for y direction</param>
    ''' <returns>max or min value of the model edge</returns>
    ''' <remarks></remarks>
    Public Shared Function GetEdge(ByVal given As Double, _
                                   ByVal aPolygon As OneRegionPolygon, _
                                   ByVal max_flag As Boolean, _
                                   ByVal y_flag As Boolean, _
                                   ByRef edge As Double) As Boolean
        Dim slope, value As Double
        Dim x0, y0, x, y As Double
        Dim k As Integer
        Dim blnReturn As Boolean = False

        edge = 0.0
        ' edge stays 0.0 whenever False is returned, so callers must test the result and not the
        ' value.
        If aPolygon Is Nothing OrElse aPolygon.nVertex <= 0 Then Return blnReturn

        ' A lone vertex counts only on an exact match with given, since there is no edge to
        ' interpolate.
        If aPolygon.nVertex = 1 Then
            x0 = aPolygon.pVertex(0).X
            y0 = aPolygon.pVertex(0).Y

            If y_flag Then
                If given = x0 Then
                    blnReturn = True
                    edge = y0
                End If
            Else
                If given = y0 Then
                    blnReturn = True
                    edge = x0
                End If
            End If
            Return blnReturn
        End If

        ' Starting from the last vertex makes the first pass handle the closing edge from it back
        ' to vertex 0.
        x0 = aPolygon.pVertex(aPolygon.nVertex - 1).X
        y0 = aPolygon.pVertex(aPolygon.nVertex - 1).Y

        For k = 0 To aPolygon.nVertex - 1
            x = aPolygon.pVertex(k).X
            y = aPolygon.pVertex(k).Y

            ' With y_flag set, given is an X, and only edges whose X span includes it, ends
            ' inclusive, are used. The span test orders the two ends because edges can run either
            ' way. Otherwise the same applies with Y.
            If y_flag Then
                If x0 > x Then
                    If given < x OrElse given > x0 Then
                        ' Continue For skips the update at the bottom of the loop, so the previous
                        ' vertex must be advanced here or the next edge would start from the wrong
                        ' point.
                        x0 = x
                        y0 = y
                        Continue For
                    End If
                Else
                    If given < x0 OrElse given > x Then
                        x0 = x
                        y0 = y
                        Continue For
                    End If
                End If
            Else
                If y0 > y Then
                    If given < y OrElse given > y0 Then
                        x0 = x
                        y0 = y
                        Continue For
                    End If
                Else
                    If given < y0 OrElse given > y Then
                        x0 = x
                        y0 = y
                        Continue For
                    End If
                End If
            End If

            If y_flag Then
                ' A vertical edge lying exactly at given has no single Y, so the larger or smaller
                ' end is taken to match max_flag.
                If x0 = x Then
                    value = y0
                    If max_flag Then
                        If y > value Then value = y
                    Else
                        If y < value Then value = y
                    End If
                Else
                    ' X differs here, so there is no division by zero. For example, edge (0, 0) to
                    ' (4, 8) with given 1 gives slope 2 and value 2.
                    slope = (y - y0) / (x - x0)
                    value = y0 + slope * (given - x0)
                End If
            Else
                If y0 = y Then
                    value = x0
                    If max_flag Then
                        If x > value Then value = x
                    Else
                        If x < value Then value = x
                    End If
                Else
                    slope = (x - x0) / (y - y0)
                    value = x0 + slope * (given - y0)
                End If
            End If

            If blnReturn = False Then
                edge = value
                blnReturn = True
            Else
                If max_flag Then
                    If value > edge Then
                        edge = value
                    End If
                Else
                    If value < edge Then
                        edge = value
                    End If
                End If
            End If
            x0 = x
            y0 = y
        Next k
        Return blnReturn
    End Function

    Public Shared Sub GenerateSurfaceLines(ByVal svDataSource As SYMENIAFrontEndModelSource, ByRef theSurfaceLineList As List(Of List(Of SIMPLE_2D_POINT_D)), ByRef xCutValues As List(Of Double), ByRef message As String)
        ' xCutValues is replaced, not appended to. On return it holds X values sorted ascending,
        ' with duplicates judged by exact equality.
        xCutValues = New List(Of Double)

        Dim minX As Double = Double.MaxValue
        Dim maxX As Double = Double.MinValue
        Dim minY As Double = Double.MaxValue
        Dim maxY As Double = Double.MinValue

        Dim blnBCFoundForModule As Boolean = False

        'collect x cuts associated with pinchouts, polygons, and bcs
        For regionIndex = 0 To svDataSource.RegionInfoList.Count - 1

            Dim aRegion As OneRegion = svDataSource.RegionInfoList(regionIndex)

            'polygon cuts
            For polygonIndex As Integer = 0 To aRegion.PolygonList.Count - 1

                Dim aPolygon As OneRegionPolygon = aRegion.PolygonList.Item(polygonIndex)

                Dim polygon_min_x As Double = Double.MaxValue
                Dim polygon_max_x As Double = Double.MinValue

                For vertexIndex As Integer = 0 To aPolygon.nVertex - 1

                    Dim aPoint As OneRegionPoint = aPolygon.pVertex(vertexIndex)

                    If minX > aPoint.X Then minX = aPoint.X
                    If maxX < aPoint.X Then maxX = aPoint.X
                    If minY > aPoint.Y Then minY = aPoint.Y
                    If maxY < aPoint.Y Then maxY = aPoint.Y

                    If polygon_min_x > aPoint.X Then polygon_min_x = aPoint.X
                    If polygon_max_x < aPoint.X Then polygon_max_x = aPoint.X

                    ' Reset per vertex. Once any module finds a non-default condition at this
                    ' vertex, the remaining modules are skipped, since they would only add the
                    ' same X and EndX.
                    blnBCFoundForModule = False

                    'bc cuts
                    If svDataSource.HasSVSolid Then
                        For Each solidBCObj In svDataSource.GetSolidPointBC(aPoint.Key, True, False, 0)
                            If solidBCObj.AreAllDefaults(svDataSource.SystemType, True, False) = False Then
                                blnBCFoundForModule = True
                                ' A condition cuts at both ends of the segment that starts at this
                                ' vertex.
                                If Not xCutValues.Contains(aPoint.X) Then xCutValues.Add(aPoint.X)
                                If Not xCutValues.Contains(aPoint.EndX) Then
                                    xCutValues.Add(aPoint.EndX)
                                End If
                                Exit For
                            End If
                        Next

                        For Each solidBCObj In svDataSource.GetSolidPointBC(aPoint.Key, False, False, 0)
                            If solidBCObj.AreAllDefaults(svDataSource.SystemType, False, False) = False Then
                                blnBCFoundForModule = True
                                If Not xCutValues.Contains(aPoint.X) Then xCutValues.Add(aPoint.X)
                                If Not xCutValues.Contains(aPoint.EndX) Then
                                    xCutValues.Add(aPoint.EndX)
                                End If
                            End If
                        Next

                        For Each solidBCObj In svDataSource.GetSolidPointBC(aPoint.Key, False, True, 0)
                            If solidBCObj.AreAllDefaults(svDataSource.SystemType, False, True) = False Then
                                blnBCFoundForModule = True
                                If Not xCutValues.Contains(aPoint.X) Then xCutValues.Add(aPoint.X)
                                If Not xCutValues.Contains(aPoint.EndX) Then
                                    xCutValues.Add(aPoint.EndX)
                                End If
                            End If
                        Next

                    End If

                    If Not blnBCFoundForModule AndAlso svDataSource.HasSVFlux Then
                        GenerateSurfaceLines_AddCutPerBC_FLUX_HEAT_CHEM(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, aPolygon, aPoint.X, vertexIndex, blnBCFoundForModule, xCutValues)
                    End If

                    If Not blnBCFoundForModule AndAlso svDataSource.HasChemFlux Then
                        GenerateSurfaceLines_AddCutPerBC_FLUX_HEAT_CHEM(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, aPolygon, aPoint.X, vertexIndex, blnBCFoundForModule, xCutValues)
                    End If

                    If Not blnBCFoundForModule AndAlso svDataSource.HasSVHeat Then
                        GenerateSurfaceLines_AddCutPerBC_FLUX_HEAT_CHEM(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, aPolygon, aPoint.X, vertexIndex, blnBCFoundForModule, xCutValues)
                    End If

                    If Not blnBCFoundForModule AndAlso svDataSource.HasSVAirFlow Then
                        GenerateSurfaceLines_AddCutPerBC_FLUX_HEAT_CHEM(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, svDataSource, aPolygon, aPoint.X, vertexIndex, blnBCFoundForModule, xCutValues)
                    End If

                    aPoint = Nothing
                Next

                ' Each polygon's leftmost and rightmost X always become cuts, with or without
                ' conditions.
                If Not xCutValues.Contains(polygon_min_x) Then xCutValues.Add(polygon_min_x)
                If Not xCutValues.Contains(polygon_max_x) Then xCutValues.Add(polygon_max_x)

            Next polygonIndex

        Next regionIndex

        'cut at first min and max point if not already there
        If Not xCutValues.Contains(minX) Then xCutValues.Add(minX)
        If Not xCutValues.Contains(maxX) Then xCutValues.Add(maxX)
        xCutValues.Sort()

        Dim vYValues As List(Of Double) = New List(Of Double)
        For regionIndex = 0 To svDataSource.RegionInfoList.Count - 1

            Dim aRegion As OneRegion = svDataSource.RegionInfoList(regionIndex)

            'polygon cuts
            For polygonIndex As Integer = 0 To aRegion.PolygonList.Count - 1

                Dim aPolygon As OneRegionPolygon = aRegion.PolygonList.Item(polygonIndex)

                For vertexIndex As Integer = 0 To aPolygon.nVertex - 1

                    Dim aPoint As OneRegionPoint = aPolygon.pVertex(vertexIndex)

                    ' Only vertices lying exactly on the leftmost X start a surface line, one per
                    ' distinct Y.
                    If aPoint.X = minX AndAlso Not vYValues.Contains(aPoint.Y) Then vYValues.Add(aPoint.Y)

                    aPoint = Nothing
                Next

            Next

        Next

        vYValues.Sort()

        theSurfaceLineList = New List(Of List(Of SIMPLE_2D_POINT_D))
        ' The values are sorted ascending and walked backwards, so tracing starts from the highest
        ' left-edge point.
        For i As Integer = vYValues.Count - 1 To 0 Step -1

            Dim traceLine As List(Of SIMPLE_2D_POINT_D) = New List(Of SIMPLE_2D_POINT_D)
            Dim firstPoint As SIMPLE_2D_POINT_D = New SIMPLE_2D_POINT_D(minX, vYValues(i))
            traceLine.Add(firstPoint)

            TraceSurfaceLine(svDataSource, theSurfaceLineList, traceLine, maxX)
        Next

        'check that 2D model left and right are vertical or slope inwards, no outward slopes
        Dim minYData As Double = Double.MaxValue
        Dim maxYData As Double = Double.MinValue
        For Each line As List(Of SIMPLE_2D_POINT_D) In theSurfaceLineList
            For Each point As SIMPLE_2D_POINT_D In line
                If minYData > point.Y Then minYData = point.Y
                If maxYData < point.Y Then maxYData = point.Y
            Next point
        Next line
        ' If no traced line reaches the lowest or highest vertex Y of the geometry, part of it
        ' lies on no line and the warning is set. message is assigned only here, so otherwise the
        ' caller's value is left as it was.
        If minYData > minY OrElse maxYData < maxY Then
            message = "WARNING: unable to generate a complete 3D model from the provided 2D model geometry. This is typically due to its shape."
            message = message & Environment.NewLine & "The left and right sides of the geometry must be vertical, or must slope inwards."
            message = message & Environment.NewLine & "Please resolve this by modifying the sides of your model geometry to meet these requirements."
        End If

        'change order for processing
        theSurfaceLineList.Reverse()

        ' The lines now start with the one traced from the lowest left-edge point. Points are
        ' added at every cut first, so that all lines share the same X sequence. The
        ' index-by-index comparison in the sort and the neighbour check for pinchouts both rely on
        ' that.
        CalculateMissingSurfaceLinePoints(theSurfaceLineList, xCutValues)

        RemoveVerticalSegmentsFromSurfaceLines(theSurfaceLineList)

        SortAndRemoveCrossedSurfaceLines(theSurfaceLineList)

        AddRemainingRegionCutsFromPinchouts(theSurfaceLineList, xCutValues)

    End Sub

    ''' <summary>
    ''' Adds cuts at X and at the EndX of vertex v when a non-default condition exists for
    ''' softwareID. Other IDs do nothing. The flag is only ever set True, never False.
    ''' </summary>
    Public Shared Sub GenerateSurfaceLines_AddCutPerBC_FLUX_HEAT_CHEM(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aPolygon As OneRegionPolygon, ByVal X As Double, ByVal v As Integer, ByRef blnBCFoundForAnyModule As Boolean, ByRef xCutValues As List(Of Double))
        If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX OrElse softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX OrElse softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT OrElse softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW OrElse softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
            For Each fluxBCObj In svDataSource.GetPointBC(softwareID, aPolygon.pVertex(v).Key, 0)
                If fluxBCObj.IsDefault(softwareID) = False Then
                    blnBCFoundForAnyModule = True
                    If Not xCutValues.Contains(X) Then xCutValues.Add(X)
                    If Not xCutValues.Contains(aPolygon.pVertex(v).EndX) Then
                        xCutValues.Add(aPolygon.pVertex(v).EndX)
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Extends traceLine rightward along polygon segments until its last point reaches maxX
    ''' exactly. Only finished lines are added to theSurfaceLineList, so a line that dead-ends is
    ''' dropped.
    ''' </summary>
    Private Shared Sub TraceSurfaceLine(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal theSurfaceLineList As List(Of List(Of SIMPLE_2D_POINT_D)), ByVal traceLine As List(Of SIMPLE_2D_POINT_D), ByVal maxX As Double)
        If traceLine(traceLine.Count - 1).X = maxX Then
            theSurfaceLineList.Add(traceLine)
            Return
        End If

        Dim connectionList As List(Of SIMPLE_2D_POINT_D) = New List(Of SIMPLE_2D_POINT_D)
        'find all connections at trace point
        For regionIndex = 0 To svDataSource.RegionInfoList.Count - 1
            Dim aRegion As OneRegion = svDataSource.RegionInfoList(regionIndex)

            For polygonIndex As Integer = 0 To aRegion.PolygonList.Count - 1
                Dim aPolygon As OneRegionPolygon = aRegion.PolygonList.Item(polygonIndex)

                For vertexIndex As Integer = 0 To aPolygon.nVertex - 1
                    Dim aPoint As OneRegionPoint = aPolygon.pVertex(vertexIndex)

                    'see if trace point connects to another point
                    Dim connection As SIMPLE_2D_POINT_D = New SIMPLE_2D_POINT_D()
                    Dim foundConnection As Boolean = False
                    'if trace point lies at first c-c of segment, find end point of segment
                    If (aPoint.X = traceLine(traceLine.Count - 1).X AndAlso aPoint.Y = traceLine(traceLine.Count - 1).Y) Then
                        ' Skips the segment that leads back to the point just before the trace
                        ' point.
                        If (traceLine.Count = 1 OrElse aPoint.EndX <> traceLine(traceLine.Count - 2).X OrElse aPoint.EndY <> traceLine(traceLine.Count - 2).Y) Then
                            'if the other connection exists, and is to the right, add connection
                            If aPoint.EndX > aPoint.X Then
                                connection.X = aPoint.EndX
                                connection.Y = aPoint.EndY
                                foundConnection = True
                            End If
                        End If
                    End If
                    'if trace point lies at second c-c of segment, find first point
                    If (aPoint.EndX = traceLine(traceLine.Count - 1).X AndAlso aPoint.EndY = traceLine(traceLine.Count - 1).Y) Then
                        If (traceLine.Count = 1 OrElse aPoint.X <> traceLine(traceLine.Count - 2).X OrElse aPoint.Y <> traceLine(traceLine.Count - 2).Y) Then
                            'if other connection exists, and is to the right, add connection
                            If aPoint.X > aPoint.EndX Then
                                connection.X = aPoint.X
                                connection.Y = aPoint.Y
                                foundConnection = True
                            End If
                        End If
                    End If

                    'if could find connection to other point, and connection is not previously traced, add to connections in increasing slope order, to right side of model
                    If foundConnection AndAlso Not connectionList.Contains(connection) Then
                        'start from flattest slope until the one that's greater
                        Dim foundInsertionIndex As Boolean = False
                        For index As Integer = 0 To connectionList.Count - 1
                            ' Every listed connection lies strictly to the right of the trace
                            ' point, so the denominator is positive and neither slope divides by
                            ' zero.
                            Dim slope As Double = (connectionList(index).Y - traceLine(traceLine.Count - 1).Y) / (connectionList(index).X - traceLine(traceLine.Count - 1).X)
                            Dim connectionSlope As Double = (connection.Y - traceLine(traceLine.Count - 1).Y) / (connection.X - traceLine(traceLine.Count - 1).X)

                            'insert connection into list if its slope is smaller, or if slope is equal but X position is larger (i.e. it is to the left)
                            If connectionSlope < slope OrElse ((connectionSlope = slope) AndAlso connection.X < connectionList(index).X) Then
                                connectionList.Insert(index, connection)
                                foundInsertionIndex = True
                                Exit For
                            End If
                        Next
                        If Not foundInsertionIndex Then
                            connectionList.Add(connection)
                        End If
                    End If

                    aPoint = Nothing
                Next vertexIndex
            Next polygonIndex
        Next

        'reverse list so that higher slopes go first
        connectionList.Reverse()

        'follow through all connections
        Select Case connectionList.Count
            'if no connections, means dead end
            Case 0
                Return

            'if one connection, add to trace point
            Case 1
                ' With a single connection the same list is extended in place.
                traceLine.Add(connectionList(0))
                TraceSurfaceLine(svDataSource, theSurfaceLineList, traceLine, maxX)
                Return

            'if more than one connection, make identical copies of previous trace points and add details
            Case Else
                ' Each branch gets its own copy because the branches append different points, and
                ' sharing traceLine would mix them. Every branch point multiplies the number of
                ' lines produced.
                For Each connection As SIMPLE_2D_POINT_D In connectionList
                    Dim copyTraceList As List(Of SIMPLE_2D_POINT_D) = New List(Of SIMPLE_2D_POINT_D)
                    For Each Point As SIMPLE_2D_POINT_D In traceLine
                        copyTraceList.Add(Point)
                    Next
                    copyTraceList.Add(connection)

                    TraceSurfaceLine(svDataSource, theSurfaceLineList, copyTraceList, maxX)
                Next connection
                Return
        End Select
    End Sub

    Private Shared Sub CalculateMissingSurfaceLinePoints(ByVal theSurfaceLineList As List(Of List(Of SIMPLE_2D_POINT_D)), ByVal additionalXValues As List(Of Double))
        ' A copy is filled so the caller's list is not changed by the X values gathered below.
        Dim xCutValues As List(Of Double) = New List(Of Double)
        For Each x As Double In additionalXValues
            xCutValues.Add(x)
        Next

        'collect all xCutValues from surface lines
        For Each surfaceLine As List(Of SIMPLE_2D_POINT_D) In theSurfaceLineList
            For Each Point As SIMPLE_2D_POINT_D In surfaceLine
                If Not xCutValues.Contains(Point.X) Then xCutValues.Add(Point.X)
            Next
        Next

        xCutValues.Sort()
        xCutValues.Reverse()

        For Each x As Double In xCutValues
            'go through all surface lines
            For Each surfaceLine In theSurfaceLineList
                'for each surface line, find the segment that spans across the x location, if found, stop
                For index As Integer = 0 To surfaceLine.Count - 1
                    If surfaceLine(index).X = x Then
                        Exit For
                    ElseIf surfaceLine(index).X > x Then
                        'interpolate the y value at x and insert the point
                        Dim y As Double = (surfaceLine(index).Y - surfaceLine(index - 1).Y) / (surfaceLine(index).X - surfaceLine(index - 1).X) * (x - surfaceLine(index - 1).X) + surfaceLine(index - 1).Y
                        surfaceLine.Insert(index, New SIMPLE_2D_POINT_D(x, y))

                        Exit For
                    End If
                Next
            Next
        Next
    End Sub

    Private Shared Sub RemoveVerticalSegmentsFromSurfaceLines(ByVal theSurfaceLineList As List(Of List(Of SIMPLE_2D_POINT_D)))
        'if first or last segments are vertical, remove them
        For Each surfaceLine As List(Of SIMPLE_2D_POINT_D) In theSurfaceLineList
            ' Needs at least two points per line.
            If surfaceLine(0).X = surfaceLine(1).X Then
                surfaceLine.RemoveAt(0)
            End If
            If surfaceLine(surfaceLine.Count - 1).X = surfaceLine(surfaceLine.Count - 2).X Then
                surfaceLine.RemoveAt(surfaceLine.Count - 1)
            End If
        Next

        'if there are any other vertical segments, either delete identical points, or throw an error
        For Each surfaceLine As List(Of SIMPLE_2D_POINT_D) In theSurfaceLineList
            ' Walked backwards so RemoveAt does not shift points still to be visited. A run of
            ' identical points collapses to one.
            For index As Integer = surfaceLine.Count - 1 To 1 Step -1
                If surfaceLine(index).X = surfaceLine(index - 1).X Then
                    If surfaceLine(index).Y = surfaceLine(index - 1).Y Then
                        surfaceLine.RemoveAt(index - 1)
                    Else
                        ' An inner vertical step with differing Y ends the build with
                        ' InvalidDataException.
                        Throw (New IO.InvalidDataException(GlobalSettings.Language.Translate("ProblemWithCrossSectionGeometry", Nothing, Nothing, Nothing, Nothing, Nothing)))
                    End If
                End If
            Next
        Next
    End Sub

    Private Shared Sub SortAndRemoveCrossedSurfaceLines(ByVal theSurfaceLineList As List(Of List(Of SIMPLE_2D_POINT_D)))
        Dim temporary As List(Of SIMPLE_2D_POINT_D)
        'make sure surface lines are sorted and remove crossing lines
        'conduct sufficient number of operations to ensure sorting has completed in worst case that all lines need to move to top
        For k As Integer = 0 To theSurfaceLineList.Count * 2
            Dim noChanges As Boolean = True
            For index As Integer = theSurfaceLineList.Count - 1 To 1 Step -1
                Select Case CompareSurfaceLines(theSurfaceLineList(index), theSurfaceLineList(index - 1))
                    ' Code 1 means the line at index has a smaller Y at some shared X, or fewer
                    ' points. Swapping moves it toward index 0, so the list ends with the bottom
                    ' line first.
                    Case 1
                        'switch lines, index-1 is higher slope, index is lower slope
                        temporary = theSurfaceLineList(index)
                        theSurfaceLineList(index) = theSurfaceLineList(index - 1)
                        theSurfaceLineList(index - 1) = temporary
                        noChanges = False
                    Case 0
                        'remove duplicate line
                        theSurfaceLineList.RemoveAt(index)
                        noChanges = False
                    Case -2
                        'remove crossing lines
                        If index = 1 Then
                            theSurfaceLineList.RemoveAt(index)
                        Else
                            theSurfaceLineList.RemoveAt(index - 1)
                        End If
                        noChanges = False
                End Select
            Next
            'restart the process if any changes were made
            If noChanges Then Exit For
        Next
    End Sub

    Private Shared Function CompareSurfaceLines(ByVal line1 As List(Of SIMPLE_2D_POINT_D), ByVal line2 As List(Of SIMPLE_2D_POINT_D)) As Integer

        'returns 1 if line1 is higher slope than line 2
        'returns -1 if line1 is lower slope than line 2
        'returns 0 if the lines are equal
        'returns -2 if the lines cros each other

        If line1.Count < line2.Count Then
            Return 1
        ElseIf line1.Count > line2.Count Then
            Return -1
        End If

        ' Y values are compared only where both lines have the same X at the same index.
        ' line1HigherThanLine2 is set when line1 has the smaller Y there.
        Dim line1HigherThanLine2 As Boolean = False
        Dim line1LowerThanLine2 As Boolean = False

        For index As Integer = 0 To line1.Count - 1
            If line1(index).X = line2(index).X Then
                If line1(index).Y < line2(index).Y Then
                    line1HigherThanLine2 = True
                End If
                If line1(index).Y > line2(index).Y Then
                    line1LowerThanLine2 = True
                End If
            End If
        Next

        If line1HigherThanLine2 AndAlso line1LowerThanLine2 Then
            'lines cross each other, remove line with lower original slope
            Return -2
        ElseIf line1HigherThanLine2 Then
            'line1 has higher slope
            Return 1
        ElseIf line1LowerThanLine2 Then
            'line1 has lower slope
            Return -1
        End If

        ' Returns 0 when every compared Y is equal, including when no index has a matching X.
        Return 0
    End Function

    Private Shared Sub AddRemainingRegionCutsFromPinchouts(ByVal theSurfaceLineList As List(Of List(Of SIMPLE_2D_POINT_D)), ByRef xCutValues As List(Of Double))
        'to catch all internal polygon edges, compare neighbouring lines
        For i As Integer = 0 To theSurfaceLineList.Count - 2
            For j As Integer = 1 To theSurfaceLineList(i).Count - 2
                'if point and neighbouring line's pair are both in same position along X, but have different Y, and neighbouring line's point is not already recorded as a cut, add it to the list
                If theSurfaceLineList(i)(j - 1).X = theSurfaceLineList(i + 1)(j - 1).X AndAlso _
                    theSurfaceLineList(i)(j).X = theSurfaceLineList(i + 1)(j).X AndAlso _
                    theSurfaceLineList(i)(j - 1).Y <> theSurfaceLineList(i + 1)(j - 1).Y AndAlso _
                    theSurfaceLineList(i)(j).Y = theSurfaceLineList(i + 1)(j).Y AndAlso _
                    Not xCutValues.Contains(theSurfaceLineList(i)(j).X) Then

                    xCutValues.Add(theSurfaceLineList(i)(j).X)
                End If
                ' The same test toward the right catches lines that separate after meeting.
                If theSurfaceLineList(i)(j + 1).X = theSurfaceLineList(i + 1)(j + 1).X AndAlso _
                    theSurfaceLineList(i)(j).X = theSurfaceLineList(i + 1)(j).X AndAlso _
                    theSurfaceLineList(i)(j + 1).Y <> theSurfaceLineList(i + 1)(j + 1).Y AndAlso _
                    theSurfaceLineList(i)(j).Y = theSurfaceLineList(i + 1)(j).Y AndAlso _
                    Not xCutValues.Contains(theSurfaceLineList(i)(j).X) Then

                    xCutValues.Add(theSurfaceLineList(i)(j).X)
                End If
            Next j
        Next i

        ' Values appended above land at the end of the list, and sorting restores ascending order
        ' for the caller.
        xCutValues.Sort()
    End Sub

End Class
End Namespace
