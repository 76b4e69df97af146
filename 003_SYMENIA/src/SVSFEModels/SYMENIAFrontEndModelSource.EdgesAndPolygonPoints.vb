Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.CalroTec
Imports SYMENIA.SoldaTix.DataChecking
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.SVSFEModels.EvneRa.S3D.Model
Imports SYMENIA.SVSFEModels.Slope2D
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.EvneRa2D
Imports SYMENIA.CalroTec.Algorithms.Polygons
Imports SYMENIA.SVSFEModels.Model
Imports LZ4
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.EntityCode
Imports SYMENIA.CalroTec.GeneralDEF
Imports SYMENIA.CalroTec.Geometry.Algorithms
Imports SYMENIA.SVSFEModels.MaterialModels
Imports SYMENIA.SVSFEModels.Materials

Namespace SVSFEModels
Partial Public Class SYMENIAFrontEndModelSource


    Inherits SYMENIADataSource
    ' <Xml.Serialization.XmlArray("Regions"), Xml.Serialization.XmlArrayItem("Region", GetType(OneRegion))> Public RegionInfoList As Collections.ArrayList

    ' <Xml.Serialization.XmlArray("Surfaces"), Xml.Serialization.XmlArrayItem("Surface", GetType(OneSurface))> Public SurfaceInfoList As List(Of OneSurface)

    '* will contains clipped region (2D Region/SubRegion can contain holes so instead of having one closed region, a region with holes will be a line composed of a polygon for the exterior boundary followed by polygon(s) for the interior one(s). This breaks the idea that a list of point can define a closed region so any methods that depends on the SYMENIA.CalroTec.Geometry.getBoundingBox will be broken. 
    ' <Xml.Serialization.XmlIgnore()> Public Clipped2dRegions As List(Of List(Of SimplePolygon3D))

    ' <Xml.Serialization.XmlArray("WaterTables_3D"), Xml.Serialization.XmlArrayItem("WaterTable_3D", GetType(OneSurface))> Public WaterTable3DInfoList As List(Of OneSurface)

    ' <Xml.Serialization.XmlIgnore()> Public EdgeList As List(Of Edge)
    ''' <summary>
    ''' Entries are 1-based indices into EdgeList.
    ''' </summary>
    ' <Xml.Serialization.XmlIgnore()> Public GroundSurfaceEdgeList As List(Of Integer)

    Public Sub GenerateEdges()

        ' need to reset the cache first in case the user just resized a region
        ' the cache will be regenerated when needed
        _groundSegmentsTop.ResetCache()
        _groundSegmentsBot.ResetCache()

        If OriginalRegionEntities IsNot Nothing Then
            '=================================================*
            '*If there are no regions in the system, do nothing
            '*and return
            '*================================================*
            For Each anEntity As EntityBase In OriginalRegionEntities
                Dim RegionIndex As Integer = RegionIndexFromOriginalRegionKey(anEntity.Key)
                Dim aRegion As OneRegion = RegionFromOriginalRegionKey(anEntity.Key)
                ' The stage and soil filters apply only outside 3D. In 3D, every region with a
                ' clipped polygon is added.
                If Me.SystemType <> SYSTEM_TYPE.THREE_DIMMENSION Then
                    If RegionStageIncluded(Me, RegionIndex, -1, -1) = False Then Continue For
                    Dim SoilIndex As Integer = aRegion.RegionSoilIndex
                    Dim SoilKey As Integer = RegionLayerStageSoilIndex(Me, RegionIndex, -1, SoilIndex, -1, True)
                    Dim aSoil As OneSoil = Me.SoilByKey(SoilKey)
                    ' Regions with no soil for this stage, or with a non-strength soil, add no
                    ' ground segments.
                    If aSoil Is Nothing OrElse aSoil.IsNonStrength = True Then Continue For
                End If
                Dim anIndex As Integer = OriginalRegionEntities.IndexOf(anEntity)
                ' Clipped2dRegions is matched to OriginalRegionEntities by position, so entities
                ' beyond its count add nothing.
                If anIndex >= 0 AndAlso anIndex < Clipped2dRegions.Count Then
                    Dim subCount As Integer = 0

                    For Each aPolygon As SimplePolygon3D In Clipped2dRegions(anIndex)
                        ' subCount tells apart the polygons of one clipped region, which can be an
                        ' outer boundary followed by holes.
                        _groundSegmentsTop.AddRegion(anEntity.Key, subCount, aPolygon.polygon)
                        _groundSegmentsBot.AddRegion(anEntity.Key, subCount, aPolygon.polygon)
                        subCount += 1
                    Next
                End If
            Next
            ' Each cache is validated once, after all regions are added.
            _groundSegmentsTop.ValidateCache()
            _groundSegmentsBot.ValidateCache()
        End If

        ' The edge list is built even when there are no region entities.
        ModelGeometry.BuildEdgeList(Me, EdgeList, GroundSurfaceEdgeList)

    End Sub

    ' This subroutine must be called while processing lookup tables
    Public Sub RecreateSurfaceMeshLookUpTables()
        Dim iSurface As Integer

        ' Mesh lookup tables are built only for 3D models; other systems return at once.
        If Me.SystemType <> SYSTEM_TYPE.THREE_DIMMENSION Then Exit Sub

        ' recreate lookuptable for surface defined by mesh
        ' note array mechanism, list, id must be in increasing order from 1
        ' mesh tables stored in array to enable fast access during solution
        ' this array need to be recreated each time entering processor

        ' surfaces
        If Not Me.SurfaceInfoList Is Nothing AndAlso Me.SurfaceInfoList.Count > 0 Then
            For iSurface = 0 To Me.SurfaceInfoList.Count - 1
                Dim aSurface As OneSurface = Me.SurfaceInfoList(iSurface)
                If aSurface.SurfaceOption = SURFACE_DEFINITION_OPTIONS.MESH Then
                    ' Lookup tables are addressed by SurfaceID - 1, so IDs must start at 1;
                    ' surface 1 uses table 0.
                    CalroTec.Algorithms.Miscellaneous.GenerateLookupTablesForMesh(aSurface.SurfaceID - 1, aSurface.MeshNodes, aSurface.MeshIndexes)
                End If
            Next
        End If
        ' water table
        If Not Me.WaterTable3DInfoList Is Nothing AndAlso Me.WaterTable3DInfoList.Count > 0 Then
            ' Only the first water table is used. It always gets ID 101, which is table 100.
            Dim aSurface As OneSurface = Me.WaterTable3DInfoList(0)
            aSurface.SurfaceID = 101   ' conventional water surface id
            If aSurface.SurfaceOption = SURFACE_DEFINITION_OPTIONS.MESH Then
                CalroTec.Algorithms.Miscellaneous.GenerateLookupTablesForMesh(aSurface.SurfaceID - 1, aSurface.MeshNodes, aSurface.MeshIndexes)
            End If
        End If
        ' piezometric
        If Not Me.Piezometric3DInfoList Is Nothing AndAlso Me.Piezometric3DInfoList.Count > 0 Then
            For iSurface = 0 To Me.Piezometric3DInfoList.Count - 1
                Dim aSurface As OneSurface = Me.Piezometric3DInfoList(iSurface)
                ' Piezometric surfaces get 102, 103 and so on in list order, overwriting any
                ' stored ID.
                aSurface.SurfaceID = 102 + iSurface     ' conventional piezometric surface id
                If aSurface.SurfaceOption = SURFACE_DEFINITION_OPTIONS.MESH Then
                    CalroTec.Algorithms.Miscellaneous.GenerateLookupTablesForMesh(aSurface.SurfaceID - 1, aSurface.MeshNodes, aSurface.MeshIndexes)
                End If
            Next
        End If
        ' DIRTCH..revision needed
        If Not Me.slpSlope3D Is Nothing AndAlso Not Me.slpSlope3D.Specified_GeneralSurfaceList Is Nothing AndAlso Me.slpSlope3D.Specified_GeneralSurfaceList.Count > 0 Then
            For iSurface = 0 To Me.slpSlope3D.Specified_GeneralSurfaceList.Count - 1
                Dim aSurface As OneSurface = Me.slpSlope3D.Specified_GeneralSurfaceList(iSurface)
                ' General surfaces get IDs from 301 upward, reassigned on every call.
                aSurface.SurfaceID = 301 + iSurface
                If aSurface.SurfaceOption = SURFACE_DEFINITION_OPTIONS.MESH Then
                    CalroTec.Algorithms.Miscellaneous.GenerateLookupTablesForMesh(aSurface.SurfaceID - 1, aSurface.MeshNodes, aSurface.MeshIndexes)
                End If
            Next

        End If
    End Sub

    Public Sub RecalculateICIsoSurfaceSettings()
        If SystemType <> SYSTEM_TYPE.THREE_DIMMENSION Then Exit Sub
        ' The settings object is created on first use, and later calls reuse it.
        If _initialConditionIsoSurfaceSettings Is Nothing Then
            _initialConditionIsoSurfaceSettings = New InitialConditionIsoSurfaceSettings
        End If
        ' Only the h0 property gets iso-surface settings.
        Dim propertyNames() As String = {"h0"}
        _initialConditionIsoSurfaceSettings.Initialize(propertyNames, _initialConditionSettings, CurrentSolver, TransientProblem, HasGeneralConsolidation, HasSaturatedLargeStrainConsolidation)
    End Sub

    Public Sub RemoveDuplicatePoints()

        '- Remove duplicate point in list of points that define a region: Most common case is that last point is identical to first point
        '- Need to check for other duplicate point (point identical to previously defined point)
        '- A proper solution would be to get rid of the  ArrayList and replace it by a proper list of OneRegionPoint
        '  Note that duplicate point also exist on surface or polyline
        '- This fix is not perfect since collection of RegionPoint don't need to include as first point
        '  a ShapePt3D representing a Entry/Exist as it is defined by the Polyline

        For iRegion As Integer = 0 To (Me.RegionInfoList.Count - 1)
            Dim currentRegion As OneRegion = CType(Me.RegionInfoList(iRegion), OneRegion)
            For iPolygon As Integer = 0 To (currentRegion.PolygonList.Count - 1)
                Dim currentPolygon As OneRegionPolygon = CType(currentRegion.PolygonList(iPolygon), OneRegionPolygon)
                If currentPolygon.nVertex <= 0 Then Continue For  ' for defensive programming??
                '- Find the duplicate point
                Dim newRegionPoints(currentPolygon.nVertex - 1) As OneRegionPoint
                ' Polygons with nVertex <= 0 were skipped above, so index 0 exists.
                newRegionPoints(0) = currentPolygon.pVertex(0)
                Dim subtotal As Integer = 0
                ' Each vertex is compared only with the last kept point, so only runs of
                ' consecutive equivalent points collapse. For example, A, A, B, B, A becomes A, B,
                ' A.
                For iPt As Integer = 1 To currentPolygon.nVertex - 1
                    If newRegionPoints(subtotal).EquivalentTo(currentPolygon.pVertex(iPt), 9) = False Then
                        subtotal += 1
                        newRegionPoints(subtotal) = currentPolygon.pVertex(iPt)
                    End If

                Next
                '- get rid of the duplicate point by updating currentPolygon
                currentPolygon.nVertex = subtotal + 1
                ' The buffer was sized for the case with no duplicates and is trimmed here to the
                ' kept count.
                ReDim Preserve newRegionPoints(currentPolygon.nVertex - 1) ' Point array should always start from 0
                currentPolygon.pVertex = newRegionPoints
                currentRegion.PolygonList.Item(iPolygon) = currentPolygon
            Next
        Next

    End Sub

    Public Function GetTopBoundaryPoints() As List(Of SIMPLE_2D_POINT_D)
        Dim pts As List(Of SIMPLE_2D_POINT_D) = New List(Of SIMPLE_2D_POINT_D)()
        ' YMax holds the smallest X seen so far. It starts at Double.MaxValue, so the first outer
        ' edge always replaces it.
        Dim YMax As Double = Double.MaxValue
        Dim edgeIndex As Integer

        ' find the ground edge start with the lowest X, so going from left to right we find the edges from left to right....
        For index As Integer = 0 To GroundSurfaceEdgeList.Count - 1
            Dim edge As Edge = EdgeList.Item(GroundSurfaceEdgeList.Item(index) - 1)   ' point index is 1 based
            If edge.Position = EDGE_POSITION.Upper Then
                If Math.Min(edge.Point1.X, edge.Point2.X) < YMax Then
                    edgeIndex = index
                    YMax = Math.Min(edge.Point1.X, edge.Point2.X)
                End If
            End If
        Next

        ' Every ground edge is walked once, starting at the leftmost outer edge and wrapping with
        ' Mod. If no edge is outer, edgeIndex stays 0 and the result is empty.
        For i As Integer = edgeIndex To (GroundSurfaceEdgeList.Count() + edgeIndex - 1)
            Dim edge As Edge = EdgeList.Item(GroundSurfaceEdgeList.Item(i Mod GroundSurfaceEdgeList.Count) - 1)   ' point index is 1 based
            If edge.Position = EDGE_POSITION.Upper Then
                Dim p1 As SIMPLE_2D_POINT_D = edge.Point1
                Dim p2 As SIMPLE_2D_POINT_D = edge.Point2

                ' The first edge is stored left to right, which fixes the direction of the walk.
                If pts.Count = 0 Then
                    If p1.X > p2.X Then
                        pts.Add(p2)
                        pts.Add(p1)
                    Else
                        pts.Add(p1)
                        pts.Add(p2)
                    End If
                Else
                    ' for some reason the last time I tried this list always seemed to have the points flip-flopped (the two points for any given edge in potentially the wrong orientation) requiring a check of both XY components
                    If Math.Abs(p1.X - pts.Item(pts.Count - 1).X) <= 0.001 AndAlso Math.Abs(p1.Y - pts.Item(pts.Count - 1).Y) <= 0.001 Then
                        ' An edge joins only if one of its ends lies within 0.001 of the last
                        ' point in both X and Y; otherwise it is skipped. For example, with last
                        ' point (10, 6), edge (20, 4)-(10, 6) adds (20, 4).
                        pts.Add(p2)
                    ElseIf Math.Abs(p2.X - pts.Item(pts.Count - 1).X) <= 0.001 AndAlso Math.Abs(p2.Y - pts.Item(pts.Count - 1).Y) <= 0.001 Then
                        pts.Add(p1)
                    End If

                End If
            End If
        Next

        Return pts
    End Function

    Public Sub AddOnePolygonPoint(ByVal x As Double, ByVal y As Double)

        Dim dx As Double = Me.BoundingBox.DeltaX
        Dim dy As Double = Me.BoundingBox.DeltaY
        ' The snap window on each axis is a ten-thousandth of the bounding box extent, compared
        ' squared. A box 500 wide gives dx2 = 500*500/1e8 = 0.0025, so X must lie within 0.05 of a
        ' vertex.
        Dim dx2 As Double = dx * dx / 100000000.0
        Dim dy2 As Double = dy * dy / 100000000.0
        Dim dLength2 As Double = dx2 + dy2
        Dim currentRegion As OneRegion
        Dim currentPolygon As OneRegionPolygon
        Dim isNear As Boolean

        For iRegion As Integer = 0 To (RegionInfoList.Count - 1)
            currentRegion = CType(RegionInfoList(iRegion), OneRegion)

            For iPolygon As Integer = 0 To (currentRegion.PolygonList.Count - 1)
                currentPolygon = CType(currentRegion.PolygonList.Item(iPolygon), OneRegionPolygon)
                Dim x0 As Double
                Dim y0 As Double
                For iPt As Integer = 0 To (currentPolygon.nVertex - 1)
                    x0 = currentPolygon.pVertex(iPt).X
                    y0 = currentPolygon.pVertex(iPt).Y
                    ' Each axis is tested separately, so the window is a rectangle, not a circle.
                    ' Only the first vertex inside it in each polygon is moved onto (x, y).
                    If ((x - x0) * (x - x0) < dx2) AndAlso ((y - y0) * (y - y0) < dy2) Then
                        currentPolygon.pVertex(iPt).X = x
                        currentPolygon.pVertex(iPt).Y = y
                        Exit For
                    End If
                Next
                currentRegion.PolygonList.Item(iPolygon) = currentPolygon
                If SystemType <> SYSTEM_TYPE.NULL And SystemType <> SYSTEM_TYPE.ONE_DIMENSION_H Then

                    Dim selectedPolygon As OneRegionPolygon = CType(currentRegion.PolygonList.Item(iPolygon), OneRegionPolygon)
                    Dim pointIndex As Integer = 0
                    For iPtNext As Integer = 0 To (currentPolygon.nVertex - 1)
                        If iPtNext > 0 Then
                            ' An edge receives the new point only when IsPointNearLineSegment
                            ' reports it near that segment and its isNear output is False.
                            ' pointIndex counts both the vertices passed and the points already
                            ' inserted, so each insertion index is shifted by the earlier
                            ' insertions.
                            If SYMENIA.SYMENIAUtilities.Geometry.IsPointNearLineSegment(x, y, currentPolygon.pVertex(iPtNext).X, currentPolygon.pVertex(iPtNext).Y, currentPolygon.pVertex(iPtNext - 1).X, currentPolygon.pVertex(iPtNext - 1).Y, dx2, dy2, dLength2, isNear) AndAlso Not isNear Then
                                selectedPolygon.InsertPoint(Me, pointIndex, x, y)
                                pointIndex += 1
                            End If
                        ElseIf SYMENIA.SYMENIAUtilities.Geometry.IsPointNearLineSegment(x, y, currentPolygon.pVertex(0).X, currentPolygon.pVertex(0).Y, currentPolygon.pVertex(currentPolygon.nVertex - 1).X, currentPolygon.pVertex(currentPolygon.nVertex - 1).Y, dx2, dy2, dLength2, isNear) AndAlso Not isNear Then
                            ' Vertex 0 stands for the closing edge from the last vertex back to
                            ' the first. A point found there is appended at the end, so it shifts
                            ' no later insertion index.
                            selectedPolygon.AppendPoint(Me, x, y)

                        End If
                        pointIndex += 1

                    Next
                    currentRegion.PolygonList.Item(iPolygon) = selectedPolygon
                End If
            Next

            RegionInfoList.Item(iRegion) = currentRegion


        Next


    End Sub

    Public Function AddMissingPointsFromPolyline(ByVal polyline As OneRegionPolygon) As Boolean
        'In stratEditor: check in all polygons of all regions if he intersects with polyline 
        Dim hasChanged As Boolean = False
        Dim isParallel As Boolean
        Dim isInterSected As Boolean
        Dim currentRegion As OneRegion
        Dim currentPolygon As OneRegionPolygon
        Dim StartMergeX As Double
        Dim StartMergeY As Double
        Dim EndMergeX As Double
        Dim EndMergeY As Double
        Dim PointX As Double
        Dim PointY As Double

        ' Fewer than two vertices make no segment, so nothing changes and False is returned.
        If polyline.pVertex.Length < 2 Then Return hasChanged
        Try

            Dim hasIntersection As Boolean = False
            Dim indexRegion As Integer = 0
            Dim indexPolygon As Integer = 0
            Dim indexVertex As Integer = 0
            Dim pts As New List(Of OneRegionPoint)
            Dim intersectedPts As New List(Of SIMPLE_2D_POINT_D)

            For iVertexPolyline As Integer = 0 To polyline.nVertex - 2 ' polyline.nVertex-1 and polyline.nVertex-2=> Buffer out of range when bad input are provided

                StartMergeX = polyline.pVertex(iVertexPolyline).X
                StartMergeY = polyline.pVertex(iVertexPolyline).Y
                EndMergeX = polyline.pVertex(iVertexPolyline + 1).X
                EndMergeY = polyline.pVertex(iVertexPolyline + 1).Y

                For iRegion As Integer = 0 To (RegionInfoList.Count - 1)
                    currentRegion = CType(RegionInfoList(iRegion), OneRegion)

                    For iPolygon As Integer = 0 To (currentRegion.PolygonList.Count - 1)
                        currentPolygon = CType(currentRegion.PolygonList.Item(iPolygon), OneRegionPolygon)
                        pts.Clear()
                        intersectedPts.Clear()
                        For iVertexPolygon As Integer = 0 To (currentPolygon.pVertex.Length) - 1
                            If iVertexPolygon = (currentPolygon.pVertex.Length - 1) Then
                                ' The last vertex pairs with vertex 0, so the closing edge is
                                ' tested too.
                                isInterSected = SYMENIA.SYMENIAUtilities.Geometry.LineLine2DIntersected(StartMergeX, StartMergeY, EndMergeX, EndMergeY, currentPolygon.pVertex(iVertexPolygon).X, currentPolygon.pVertex(iVertexPolygon).Y, currentPolygon.pVertex(0).X, currentPolygon.pVertex(0).Y, PointX, PointY, isParallel, 0.0044)
                            Else
                                isInterSected = SYMENIA.SYMENIAUtilities.Geometry.LineLine2DIntersected(StartMergeX, StartMergeY, EndMergeX, EndMergeY, currentPolygon.pVertex(iVertexPolygon).X, currentPolygon.pVertex(iVertexPolygon).Y, currentPolygon.pVertex(iVertexPolygon + 1).X, currentPolygon.pVertex(iVertexPolygon + 1).Y, PointX, PointY, isParallel, 0.0044)
                            End If
                            If isInterSected Then

                                Dim intersectedPt As New SIMPLE_2D_POINT_D(PointX, PointY)
                                hasIntersection = True
                                indexRegion = iRegion
                                indexPolygon = iPolygon
                                indexVertex = iVertexPolygon
                                pts.Add(currentPolygon.pVertex(iVertexPolygon))
                                intersectedPts.Add(intersectedPt)
                            End If

                        Next
                        If hasIntersection Then
                            currentRegion = CType(RegionInfoList.Item(indexRegion), OneRegion)
                            currentPolygon = CType(currentRegion.PolygonList.Item(indexPolygon), OneRegionPolygon)
                            ' add vertex that interesect polyline to current Polygon (polygon attached to selected Region)
                            If intersectedPts.Count = 1 Then
                                If isContainItem(currentPolygon, intersectedPts(0).X, intersectedPts(0).Y) = False Then
                                    currentPolygon.InsertPoint(Me, indexVertex + 1, intersectedPts(0).X, intersectedPts(0).Y)
                                    hasChanged = True
                                End If
                            ElseIf intersectedPts.Count > 1 Then
                                '' this part is not ok in practise (narrative example 
                                'there is a desing with 2 tunnels 
                                'a user create a new line polyline that pass from the left of the first tunnel to far from the right tunnel)
                                ' the result is design with 2 new diagonal lines from the corner of the 2 tunnels to the polyline
                                For index As Integer = 0 To intersectedPts.Count - 1
                                    For i As Integer = 0 To currentPolygon.nVertex - 1
                                        ' Vertices are found again by exact coordinates rather
                                        ' than by stored index, because each insertion shifts the
                                        ' indices of the vertices after it.
                                        If currentPolygon.pVertex(i).X = pts(index).X AndAlso currentPolygon.pVertex(i).Y = pts(index).Y Then
                                            If isContainItem(currentPolygon, intersectedPts(index).X, intersectedPts(index).Y) = False Then
                                                currentPolygon.InsertPoint(Me, i + 1, intersectedPts(index).X, intersectedPts(index).Y)
                                                hasChanged = True
                                                Exit For

                                            End If

                                        End If

                                    Next


                                Next

                            End If

                        End If

                    Next

                Next

            Next
        Catch ex As Exception

            ' Any exception is shown to the user and swallowed. The result still reports changes
            ' made before the failure.
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("FluxSection", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return hasChanged

    End Function

    Public Function AddMissingPointsFromPoints(ByVal segment As LineSegmentd) As Boolean

        Dim hasChanged As Boolean

        Dim index As Integer = -1
        ' Both segment endpoints are tested against every edge. A hit inserts the endpoint after
        ' vertex i.
        For Each o In {segment.StartPoint, segment.EndPoint}

            For iRegion As Integer = 0 To (RegionInfoList.Count - 1)

                ' Only the first polygon of each region is checked.
                With CType(CType(RegionInfoList(iRegion), OneRegion).PolygonList(0), OneRegionPolygon)

                    For i = 0 To .nVertex - 1

                        Dim iPt As Vector3d = New Vector3d(.pVertex(i).X, .pVertex(i).Y, -1)
                        ' The last vertex wraps to index 0, so the closing edge is tested.
                        If i = .nVertex - 1 Then
                            index = 0
                        Else
                            index = i + 1
                        End If


                        Dim iPt2 As Vector3d = New Vector3d(.pVertex(index).X, .pVertex(index).Y, -1)


                        If o.IntersectsLineSegmentXY(iPt, iPt2, 0.000001) Then
                            ' the -1 is to compta the 1 based and 0 based between index vertex en  array 

                            .InsertPoint(Me, i + 1, o.X, o.Y)
                            hasChanged = True


                        End If

                    Next


                End With

            Next

        Next

        Return hasChanged

    End Function

    Private Function isContainItem(ByVal aPolygon As OneRegionPolygon, ByVal x As Double, ByVal y As Double) As Boolean
        For i = 0 To (aPolygon.nVertex - 1)
            ' The comparison is exact, with no tolerance. A point that differs only by rounding
            ' counts as missing and gets inserted.
            If aPolygon.pVertex(i).X = x AndAlso aPolygon.pVertex(i).Y = y Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub DoVerificationBetweenRegionPoints(ByVal currentRegionIndex As Integer, ByVal aPolygon As OneRegionPolygon, ByVal polygonIndex As Integer)
        Dim currentRegion As OneRegion
        Dim currentPolygon As OneRegionPolygon
        Dim iRegion As Integer
        Dim iPolygon As Integer
        Dim iVertex As Integer
        Dim iSymbol As Integer
        Dim x0 As Double
        Dim y0 As Double
        Dim isSameVertex As Boolean
        Dim x As Double
        Dim y As Double
        Dim epsilon As Double = 0.000000001

        Dim sizePoly As Integer = aPolygon.nVertex
        Dim ptsVertexOfPoly As OneRegionPoint() = aPolygon.pVertex

        For iVertex = 0 To sizePoly - 1
            x = ptsVertexOfPoly(iVertex).X
            y = ptsVertexOfPoly(iVertex).Y
            For iRegion = 0 To (RegionInfoList.Count - 1)
                currentRegion = CType(RegionInfoList(iRegion), OneRegion)
                For iPolygon = 0 To (currentRegion.PolygonList.Count - 1)
                    ' different region, or same region but not polygon being edited
                    If iRegion <> currentRegionIndex OrElse (iRegion = currentRegionIndex AndAlso iPolygon <> polygonIndex) Then
                        currentPolygon = CType(currentRegion.PolygonList.Item(iPolygon), OneRegionPolygon)
                        Dim sizeSymbolPoly As Integer = currentPolygon.nVertex
                        Dim ptsSymbolVertexOfPoly As OneRegionPoint() = currentPolygon.pVertex

                        For iSymbol = 0 To sizeSymbolPoly - 1
                            x0 = ptsSymbolVertexOfPoly(iSymbol).X
                            y0 = ptsSymbolVertexOfPoly(iSymbol).Y
                            ' Vertices within 1e-9 of the edited vertex are overwritten with its
                            ' exact coordinates, so shared points become identical. Only the first
                            ' match in each polygon is moved.
                            isSameVertex = ptsVertexOfPoly(iVertex).DistanceTo(ptsSymbolVertexOfPoly(iSymbol)) < epsilon
                            If isSameVertex = True Then
                                ptsSymbolVertexOfPoly(iSymbol).X = x
                                ptsSymbolVertexOfPoly(iSymbol).Y = y
                                Exit For
                            End If
                        Next
                        currentRegion.PolygonList.Item(iPolygon) = currentPolygon
                    End If
                Next
                RegionInfoList.Item(iRegion) = currentRegion
            Next
        Next


    End Sub

End Class
End Namespace
