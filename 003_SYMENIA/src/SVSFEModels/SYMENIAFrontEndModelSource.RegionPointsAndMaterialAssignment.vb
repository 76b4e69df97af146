' Adds model-wide geometry and material helpers to the front-end model source, most of them
' walking RegionInfoList and the first polygon or circle of each region. CreateMissingRegionPoints
' is the main routine. It snaps near-coincident vertices of later regions onto earlier ones,
' gathers junction and crossing points into PlotRegionVertexDictionary through
' AddPointToRegionLineDictionary, and then inserts them into the polygons, highest key first so
' the lower keys stay valid. Smaller queries test whether a coordinate hits a region vertex, move
' a cursor onto the nearest vertex, build a polygon for a circle region, and find the slice
' polygon under a point. Material methods list the soils in use and forward apply or change
' requests to each OneRegion, passing this model, while the Has... methods read
' ModelProcessDetailsList to tell which solvers the model combines.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.S3D
Imports SYMENIA.SVSFEModels.SVSolid
Imports SYMENIA.SVSFEModels.SVSolid.Materials
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels


Partial Public Class SYMENIAFrontEndModelSource
    Inherits SYMENIADataSource

#Region "FEM Environmental and Tools Settings"

    ''' <summary>
    ''' Save all the models processes that will included in the selected model. i.e. a seepage-only model will include 
    ''' SVFlux only; a couple model will include more than one model
    ''' </summary>
    ' <Xml.Serialization.XmlArray("ModelProcessDetails_List")>
    ' <Xml.Serialization.XmlArrayItem("ModelProcessDetailsList", GetType(GlobalSettings.SYMENIA_SOFTWARE))>
    ' Public ModelProcessDetailsList As ArrayList

    ''' <summary>
    ''' This object contains information about the problem dimensions, analysis type, options, and environment.
    ''' </summary>
    ' <Xml.Serialization.XmlElement("Model_Configurations")>
    ' Public GlobalModelSettings As SVSFEModelSettings

#End Region 'FEM Environmental and Tools Settings

#Region "FEM Regions Settings"

    ''' <summary>Holds collection of Region data
    ''' </summary>
    ' <Xml.Serialization.XmlArray("Regions")>
    ' <Xml.Serialization.XmlArrayItem("Region", GetType(OneRegion))>
    ' Public RegionInfoList As ArrayList

#End Region 'FEM Regions Settings

#Region "FEM Materials Settings"

    ''' <summary>Holds collection of Soil Material data
    ''' </summary>
    ' <Xml.Serialization.XmlArray("Soils")>
    ' <Xml.Serialization.XmlArrayItem("Soil", GetType(OneSoil))>
    ' Public SoilInfoList As List(Of OneSoil)


#End Region 'FEM Materials Settings

#Region "FEM Boundary Conditions Settings"

#End Region 'FEM Boundary Conditions Settings

#Region "Climate Boundary Condition Settings"

#End Region

#Region "FEM Solving Information"

    ''' <summary>Holds information on solver process
    ''' </summary>
    ' <Xml.Serialization.XmlIgnore()>
    ' Public SlopeSolverIsRunning As Boolean

#End Region 'FEM Solving Information

#Region "Region stuff"

    ''' <summary>
    ''' Makes neighbouring region outlines share vertices and returns True if anything was snapped
    ''' or queued for insertion; newPointKeys receives the key InsertPoint returns for each added
    ''' point. Only PolygonList(0) of each region is used. It runs in four passes: bounding boxes,
    ''' vertex snapping, collecting junction points, and inserting them. The keys are built from
    ''' vertex counts taken before any insertion, so the last pass must insert in an order that
    ''' keeps the remaining keys valid.
    ''' </summary>
    Public Function CreateMissingRegionPoints(ByRef newPointKeys As IEnumerable(Of Integer)) As Boolean

        Dim newKeys As New List(Of Integer)
        Dim aRegion As OneRegion
        Dim aPolygon As OneRegionPolygon
        Dim i, j As Integer
        ' One more than the largest vertex count, because an insertion index runs from 1 to
        ' nVertex, where nVertex means after the last vertex. It is the multiplier in the region *
        ' largestPointCount + index keys.
        Dim largestPointCount As Integer
        Dim regionsBoundingBox As New SVCommon.Geometry.BoundingBox2d
        Dim regionBoundingBoxes As New List(Of BoundingBox2d)
        Dim regionEdgeBoundingBoxes As New List(Of List(Of BoundingBox2d))
        Dim oneRegionEdgeBB As BoundingBox2d
        largestPointCount = 0
        Dim xInterval, yInterval As Double
        Dim xIntervalSq, yIntervalSq, intervalSq As Double
        For i = 0 To Me.RegionInfoList.Count - 1
            aRegion = DirectCast(Me.RegionInfoList(i), OneRegion)
            ' Regions without a polygon still get Nothing entries, so both box lists stay indexed
            ' like RegionInfoList.
            If aRegion.PolygonList Is Nothing OrElse aRegion.PolygonList.Count < 1 Then
                regionEdgeBoundingBoxes.Add(Nothing)
                regionBoundingBoxes.Add(Nothing)
            Else
                aPolygon = DirectCast(aRegion.PolygonList(0), OneRegionPolygon)
                largestPointCount = Math.Max(largestPointCount, aPolygon.nVertex + 1)
                regionEdgeBoundingBoxes.Add(New List(Of BoundingBox2d))
                Dim oneRegionBB As New BoundingBox2d
                ' Edge j runs from vertex j to vertex j+1, and the last edge wraps to vertex 0.
                ' Its box is padded on each axis by a tenth of its size, but at least 0.0011, so a
                ' horizontal or vertical edge still has a box with area. Example: an edge from
                ' (0,0) to (5,0) is padded by 0.5 in X and 0.0011 in Y.
                For j = 0 To aPolygon.nVertex - 1
                    oneRegionEdgeBB = New BoundingBox2d(aPolygon.pVertex(j).X, aPolygon.pVertex(j).X, aPolygon.pVertex(j).Y, aPolygon.pVertex(j).Y)
                    If j = aPolygon.nVertex - 1 Then
                        oneRegionEdgeBB.Combine(aPolygon.pVertex(0).X, aPolygon.pVertex(0).Y)
                    Else
                        oneRegionEdgeBB.Combine(aPolygon.pVertex(j + 1).X, aPolygon.pVertex(j + 1).Y)
                    End If
                    oneRegionEdgeBB.ExpandBy(Math.Max(0.0011, oneRegionEdgeBB.DeltaX / 10.0), Math.Max(0.0011, oneRegionEdgeBB.DeltaY / 10.0))
                    regionEdgeBoundingBoxes(regionEdgeBoundingBoxes.Count - 1).Add(oneRegionEdgeBB)
                    oneRegionBB.Combine(oneRegionEdgeBB)
                Next

                ' The region box is the union of its padded edge boxes, padded again in the same
                ' way; regionsBoundingBox then unions every region and sets the tolerance below.
                regionBoundingBoxes.Add(oneRegionBB)
                With regionBoundingBoxes(regionBoundingBoxes.Count - 1)
                    .ExpandBy(Math.Max(0.0011, .DeltaX / 10.0), Math.Max(0.0011, .DeltaY / 10.0))
                End With
                regionsBoundingBox.Combine(regionBoundingBoxes(regionBoundingBoxes.Count - 1))
            End If
        Next
        ' The snap tolerance is a millionth of the overall extent on each axis, never below
        ' 0.0019. Example: an extent of 5000 gives 0.005, and an extent of 100 gives 0.0001, which
        ' is raised to 0.0019. The squared values feed IsPointNearLineSegment later.
        xInterval = regionsBoundingBox.DeltaX / 1000000.0
        yInterval = regionsBoundingBox.DeltaY / 1000000.0
        xInterval = Math.Max(xInterval, 0.0019)
        yInterval = Math.Max(yInterval, 0.0019)
        xIntervalSq = xInterval * xInterval
        yIntervalSq = yInterval * yInterval
        intervalSq = xIntervalSq + yIntervalSq
        Dim numSnappedVertices As Integer = 0
        Dim snappedVertexDictionary As New Dictionary(Of Integer, Integer)
        Dim snapVertexKey As Integer
        ' Snapping pass: each vertex of region i is compared only with regions after it, and it is
        ' the later region's vertex that moves. Earlier regions therefore act as the reference,
        ' and a pair of regions is never handled twice.
        For i = 0 To Me.RegionInfoList.Count - 1
            aRegion = DirectCast(Me.RegionInfoList(i), OneRegion)
            If aRegion.PolygonList IsNot Nothing AndAlso aRegion.PolygonList.Count >= 1 Then
                aPolygon = DirectCast(aRegion.PolygonList(0), OneRegionPolygon)
                For j = 0 To aPolygon.nVertex - 1
                    With aPolygon.pVertex(j)
                        For k As Integer = i + 1 To Me.RegionInfoList.Count - 1
                            Dim bRegion As OneRegion = DirectCast(Me.RegionInfoList(k), OneRegion)
                            If bRegion.PolygonList IsNot Nothing AndAlso bRegion.PolygonList.Count >= 1 Then
                                Dim bPolygon As OneRegionPolygon = DirectCast(bRegion.PolygonList(0), OneRegionPolygon)
                                If regionBoundingBoxes(i).IntersectsBoundingBox(regionBoundingBoxes(k)) Then
                                    For l As Integer = 0 To bPolygon.nVertex - 1
                                        Dim xDelta As Double = Math.Abs(bPolygon.pVertex(l).X - .X)
                                        Dim yDelta As Double = Math.Abs(bPolygon.pVertex(l).Y - .Y)
                                        ' Both offsets must be strictly positive and under the
                                        ' tolerance. Exactly coincident vertices, and vertices
                                        ' sharing exactly the same X or Y, are left alone.
                                        If 0.0 < xDelta AndAlso xDelta < xInterval AndAlso 0.0 < yDelta AndAlso yDelta < yInterval Then
                                            ' The key names vertex l of region k uniquely, because
                                            ' k is below the region count. A vertex already moved
                                            ' is not moved again, and finding one ends the search
                                            ' for this vertex in region k.
                                            snapVertexKey = l * Me.RegionInfoList.Count + k
                                            If snappedVertexDictionary.ContainsKey(snapVertexKey) Then
                                                Exit For
                                            End If
                                            'See if another point on this boundary is already in the same place
                                            For m As Integer = 0 To bPolygon.nVertex - 1
                                                ' This only counts the case where region k already
                                                ' has another vertex at the target spot; the snap
                                                ' below still happens.
                                                If m <> l AndAlso bPolygon.pVertex(m).X = .X AndAlso bPolygon.pVertex(m).Y = .Y Then
                                                    'Avoid getting stuck in a loop. This should not happen
                                                    numSnappedVertices += 1

                                                    Exit For
                                                End If
                                            Next
                                            ' Vertex l of region k takes the coordinates of the
                                            ' current vertex of region i, and the search in region
                                            ' k stops at this first match.
                                            bPolygon.pVertex(l).X = .X
                                            bPolygon.pVertex(l).Y = .Y
                                            snappedVertexDictionary.Add(snapVertexKey, 0)
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End With
                Next
            End If
        Next
        If snappedVertexDictionary.Count > 0 Then
        End If
        ' Rebuilt on every call, so points queued by an earlier run never carry over.
        Me.PlotRegionVertexDictionary = New SortedDictionary(Of Integer, List(Of SIMPLE_2D_POINT_D))
        ' Packs the region index and insertion index into one sortable key. Example: with
        ' largestPointCount 7, region 2 and insertion index 3 give key 17, which the last pass
        ' decodes as 17 \ 7 = 2 and 17 Mod 7 = 3.
        Dim assignPointToDictionary As New Action(Of Integer, Integer, Double, Double)(Sub(r, v, x, y) AddPointToRegionLineDictionary(r * largestPointCount + v, x, y))

        ' Junction pass: every edge of region i is tested against every edge of each other region
        ' whose padded box overlaps. Each ordered pair of regions is visited from both sides, so a
        ' vertex of either region that lies on the other's edge is caught.
        For i = 0 To Me.RegionInfoList.Count - 1
            aRegion = DirectCast(Me.RegionInfoList(i), OneRegion)
            If aRegion.PolygonList IsNot Nothing AndAlso aRegion.PolygonList.Count >= 1 Then
                aPolygon = DirectCast(aRegion.PolygonList(0), OneRegionPolygon)
                For j = 0 To aPolygon.nVertex - 1
                    Dim aPointA As OneRegionPoint = aPolygon.pVertex(j)
                    Dim aPointB As OneRegionPoint = aPolygon.pVertex((j + 1) Mod aPolygon.nVertex)
                    For k As Integer = 0 To Me.RegionInfoList.Count - 1
                        Dim bRegion As OneRegion = DirectCast(Me.RegionInfoList(k), OneRegion)
                        If bRegion.PolygonList IsNot Nothing AndAlso bRegion.PolygonList.Count >= 1 Then
                            Dim bPolygon As OneRegionPolygon = DirectCast(bRegion.PolygonList(0), OneRegionPolygon)
                            If i <> k AndAlso regionBoundingBoxes(i).IntersectsBoundingBox(regionBoundingBoxes(k)) Then
                                For l As Integer = 0 To bPolygon.nVertex - 1
                                    Dim oPointA As OneRegionPoint = bPolygon.pVertex(l)
                                    Dim oPointB As OneRegionPoint = bPolygon.pVertex((l + 1) Mod bPolygon.nVertex)
                                    Dim onPoint As Boolean = False
                                    If regionEdgeBoundingBoxes(i)(j).IntersectsBoundingBox(regionEdgeBoundingBoxes(k)(l)) Then

                                        ' T-junction: vertex A of this edge lies within tolerance
                                        ' of the other region's edge l without
                                        ' IsPointNearLineSegment setting onPoint. A is then queued
                                        ' for region k at index l+1, between its vertices l and
                                        ' l+1. Vertex B is checked when the next edge is
                                        ' processed.
                                        If SYMENIAUtilities.Geometry.IsPointNearLineSegment(aPointA.X, aPointA.Y, oPointA.X, oPointA.Y, oPointB.X, oPointB.Y, xIntervalSq, yIntervalSq, intervalSq, onPoint) AndAlso Not onPoint Then
                                            assignPointToDictionary(k, l + 1, aPointA.X, aPointA.Y)
                                        Else
                                            'First determine if the lines are exactly parallel and not collinear
                                            'this makes the assumption that there is no intersection if they are excatly parallel
                                            'and not on top of each other - or the intersection is too far away to have an effect

                                            Dim xIntersect As Double
                                            Dim yIntersect As Double
                                            ' Otherwise the two edges are intersected with
                                            ' tolerance 0.0044. A crossing that is not flagged
                                            ' onPoint is queued for each region whose own edge
                                            ' endpoints both lie at least one tolerance from it on
                                            ' some axis. A crossing at an existing vertex
                                            ' therefore adds nothing to that region.
                                            If SYMENIAUtilities.Geometry.LineLine2DIntersected(aPointA.X, aPointA.Y, aPointB.X, aPointB.Y, oPointA.X, oPointA.Y, oPointB.X, oPointB.Y, xIntersect, yIntersect, onPoint, 0.0044) AndAlso Not onPoint Then
                                                'do not insert inside boundaries that are collinear (edge of two adjacent regions side by side)
                                                If (Math.Abs(oPointA.X - xIntersect) >= xInterval OrElse Math.Abs(oPointA.Y - yIntersect) >= yInterval) AndAlso (Math.Abs(oPointB.X - xIntersect) >= xInterval OrElse Math.Abs(oPointB.Y - yIntersect) >= yInterval) Then
                                                    assignPointToDictionary(k, l + 1, xIntersect, yIntersect)

                                                End If
                                                If (Math.Abs(aPointA.X - xIntersect) >= xInterval OrElse Math.Abs(aPointA.Y - yIntersect) >= yInterval) AndAlso (Math.Abs(aPointB.X - xIntersect) >= xInterval OrElse Math.Abs(aPointB.Y - yIntersect) >= yInterval) Then
                                                    assignPointToDictionary(i, j + 1, xIntersect, yIntersect)
                                                End If

                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                Next
            End If
        Next
        Dim numPointsToAdd As Integer = PlotRegionVertexDictionary.Count

        ' Keys are visited from largest to smallest, so insertions into one polygon go from its
        ' highest index down. Example: with insertion indexes 2 and 4 in one region, inserting at
        ' 4 first leaves index 2 unchanged. Inserting at 2 first would push the old vertex 3 to
        ' index 4, and the second point would land on the wrong edge.
        For Each atet As KeyValuePair(Of Integer, List(Of SIMPLE_2D_POINT_D)) In PlotRegionVertexDictionary.Reverse
            Dim iPolygon As Integer = atet.Key \ largestPointCount
            Dim vertexNumber As Integer = atet.Key Mod largestPointCount


            Dim cPolygon As OneRegionPolygon = DirectCast(DirectCast(RegionInfoList(iPolygon), OneRegion).PolygonList(0), OneRegionPolygon)
            ' Index nVertex belongs to the closing edge from the last vertex back to vertex 0.
            ' Vertex 0 is that edge's end vertex, so distances are measured from it.
            If vertexNumber = cPolygon.nVertex Then
                'Here we want to insert the point nearest the beginning point (Vertex 0) first
                For Each akihito As SIMPLE_2D_POINT_D In atet.Value.OrderBy(Function(pKey As SIMPLE_2D_POINT_D) Math.Sqrt((pKey.X - cPolygon.pVertex(0).X) ^ 2 + (pKey.Y - cPolygon.pVertex(0).Y) ^ 2))
                    newKeys.Add(cPolygon.InsertPoint(Me, vertexNumber, akihito.X, akihito.Y))
                Next

            Else
                ' A single point needs no ordering.
                If atet.Value.Count = 1 Then
                    newKeys.Add(cPolygon.InsertPoint(Me, vertexNumber, atet.Value(0).X, atet.Value(0).Y))
                Else
                    'each point goes in ahead of the last one, so insert them in order of closest distance to the edge's end vertex (vertex at the insertion point)
                    For Each akihito As SIMPLE_2D_POINT_D In atet.Value.OrderBy(Function(pKey As SIMPLE_2D_POINT_D) Math.Sqrt((pKey.X - cPolygon.pVertex(vertexNumber).X) ^ 2 + (pKey.Y - cPolygon.pVertex(vertexNumber).Y) ^ 2))
                        newKeys.Add(cPolygon.InsertPoint(Me, vertexNumber, akihito.X, akihito.Y))
                    Next
                End If
            End If


        Next

        ' Keys come back in insertion order, that is from the highest region and edge downward.
        newPointKeys = newKeys.AsEnumerable()

        ' True also when snapping moved vertices but nothing was inserted.
        Return (snappedVertexDictionary.Count > 0 OrElse Me.PlotRegionVertexDictionary.Count > 0)

    End Function

    ''' <summary>
    ''' Points that CreateMissingRegionPoints inserts, keyed by region index * largest point count
    ''' + insertion index.
    ''' </summary>
    Private PlotRegionVertexDictionary As SortedDictionary(Of Integer, List(Of SIMPLE_2D_POINT_D))

    ''' <summary>
    ''' Queues one point under a packed key and creates its list on first use. A point with exactly
    ''' the same X and Y as one already queued under that key is ignored. This can drop a point
    ''' found again when the same pair of edges is tested from the other region.
    ''' </summary>
    Private Sub AddPointToRegionLineDictionary(key As Integer, x As Double, y As Double)
        Dim points As List(Of SIMPLE_2D_POINT_D) = Nothing
        If Not PlotRegionVertexDictionary.TryGetValue(key, points) Then
            points = New List(Of SIMPLE_2D_POINT_D)
            PlotRegionVertexDictionary.Add(key, points)
        End If
        If Not points.Any(Function(p) p.X = x AndAlso p.Y = y) Then
            Dim p2 As New SIMPLE_2D_POINT_D
            p2.X = x
            p2.Y = y
            points.Add(p2)
        End If
    End Sub


    ''' <summary>
    ''' Returns True when a region vertex matches the coordinate exactly. Only Y is compared for
    ''' ONE_DIMENSION_V systems and only X for ONE_DIMENSION_H. Every polygon of each region is
    ''' checked, not just the first. aPoint is overwritten at every step, so after a False result it
    ''' may hold the last point examined rather than the caller's value.
    ''' </summary>
    Public Function IsPointARegionPoint(ByVal sngX As Double, ByVal sngY As Double, Optional ByRef aPoint As OneRegionPoint = Nothing) As Boolean
        Dim aRegion As OneRegion
        Dim aPolygon As OneRegionPolygon
        Dim aCircle As OneRegionCircle
        Dim i, j As Integer

        For i = 0 To Me.RegionInfoList.Count - 1
            aRegion = DirectCast(Me.RegionInfoList(i), OneRegion)

            For j = 0 To aRegion.PolygonList.Count - 1
                aPolygon = DirectCast(aRegion.PolygonList(j), OneRegionPolygon)

                For k As Integer = 0 To aPolygon.nVertex - 1
                    aPoint = aPolygon.pVertex(k)
                    If SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        If aPoint.Y = sngY Then
                            Return True
                        End If
                    ElseIf SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                        If aPoint.X = sngX Then
                            Return True
                        End If
                    Else
                        If aPoint.X = sngX AndAlso aPoint.Y = sngY Then
                            Return True
                        End If
                    End If


                Next

            Next
            For j = 0 To aRegion.CircleList.Count - 1
                aCircle = DirectCast(aRegion.CircleList(j), OneRegionCircle)
                aPoint = aCircle.point0
                ' A circle counts when the coordinate equals its leftmost point (centre X minus
                ' radius, centre Y); aPoint is then the centre, not that point.
                If aCircle.point0.X - aCircle.radius = sngX AndAlso aCircle.point0.Y = sngY Then
                    Return True
                End If

            Next
        Next

        Return False

    End Function


    ''' <summary>
    ''' Approximates the first circle of region index as a polygon of CIRCLE_NODES evenly spaced
    ''' points, counterclockwise from angle 0. Example: 4 nodes, centre (0,0) and radius 1 give
    ''' (1,0), (0,1), (-1,0) and (0,-1), up to rounding. With no circle, or a radius of zero or
    ''' less, the new polygon is returned with no vertices set.
    ''' </summary>
    Public Function GetCircleRegionPoints(ByVal index As Integer) As OneRegionPolygon
        Dim circlePoly As New OneRegionPolygon
        Dim aRegion As OneRegion = DirectCast(Me.RegionInfoList(index), OneRegion)
        If aRegion.CircleList.Count = 0 Then Return circlePoly

        Dim aCircle As OneRegionCircle = DirectCast(aRegion.CircleList(0), OneRegionCircle)
        If aCircle.radius <= 0 Then Return circlePoly

        Dim nNodes As Integer = GlobalModelSettings.GeoProMeshSettings.CIRCLE_NODES
        circlePoly.nVertex = nNodes
        Dim tmpPoint(nNodes - 1) As OneRegionPoint
        Dim i As Integer
        Dim rinc As Double
        For i = 0 To nNodes - 1
            tmpPoint(i) = New OneRegionPoint
            rinc = 2.0 * Math.PI / nNodes * i
            tmpPoint(i).X = aCircle.point0.X + aCircle.radius * Math.Cos(rinc)
            tmpPoint(i).Y = aCircle.point0.Y + aCircle.radius * Math.Sin(rinc)
        Next

        circlePoly.pVertex = tmpPoint

        Return circlePoly

    End Function

    ''' <summary>
    ''' Moves cX and cY onto the nearest vertex of any region polygon, comparing squared distances
    ''' so no square root is needed. On a tie the first vertex found wins, and with no vertices at
    ''' all the inputs stay unchanged.
    ''' </summary>
    Public Sub CalculateNearestRegionPoints(ByRef cX As Double, ByRef cY As Double)

        Dim aRegion As OneRegion

        Dim nearestX As Double
        Dim nearestY As Double
        Dim foundNearestPoint As Boolean = False
        Dim tmpDistance As Double
        Dim minDistance As Double = Double.MaxValue
        Dim ptArray() As OneRegionPoint
        For m As Integer = 0 To RegionInfoList.Count - 1
            aRegion = DirectCast(RegionInfoList(m), OneRegion)
            For n As Integer = 0 To aRegion.PolygonList.Count - 1
                Dim aPolygon As OneRegionPolygon = DirectCast(aRegion.PolygonList(n), OneRegionPolygon)
                ptArray = aPolygon.pVertex

                For i As Integer = 0 To aPolygon.nVertex - 1

                    tmpDistance = (cX - ptArray(i).X) * (cX - ptArray(i).X) + (cY - ptArray(i).Y) * (cY - ptArray(i).Y)

                    If tmpDistance < minDistance Then
                        minDistance = tmpDistance
                        foundNearestPoint = True
                        nearestX = ptArray(i).X
                        nearestY = ptArray(i).Y
                    End If

                Next
            Next
        Next

        If foundNearestPoint Then
            cX = nearestX
            cY = nearestY
        End If

    End Sub

#End Region 'Region stuff

#Region "Global Extents And Checks"

    ''' <summary>
    ''' Points on the edges count as inside. The test uses the model's BoundingBox, not the region
    ''' boxes built for point insertion.
    ''' </summary>
    Public Function CursorIsInsideBound(ByVal x As Double, ByVal y As Double) As Boolean

        If x < BoundingBox.MinX OrElse x > BoundingBox.MaxX Then
            Return False
        ElseIf y < BoundingBox.MinY OrElse y > BoundingBox.MaxY Then
            Return False
        Else
            Return True
        End If

    End Function

#End Region 'Global Extents And Checks

    ''' <summary>
    ''' Set_StagesForUnsaturatedMaterial:
    ''' It's used mainly for checks at "Change Solver Options" especially right before the analysis
    ''' For SVFLUX: set solver options-analysis type-transient and switch to staged model
    ''' This also used when materials were predefined
    ''' </summary>
    Public Function Set_StagesForUnsaturatedMaterial() As Boolean

        ' Only a steady-state SVFlux model with one stage, where GeneralCode.Check_HCTypeNot0
        ' passes, is switched to two stages. The global stage values are deleted once the count
        ' changes. True means the model was changed.
        If Not TransientProblem AndAlso HasSVFlux() AndAlso GlobalModelSettings.SelectData.STAGES = 1 AndAlso GeneralCode.Check_HCTypeNot0(Me) Then
            GlobalModelSettings.SelectData.STAGES = 2
            VariablesStageable.Delete_GlobalStageValues(Me)

            Return True
        End If

        Return False
    End Function


    ''' <summary>
    ''' There should only be one global default mesh spacing
    ''' This can be overriden by region mesh spacing and individual point mesh spacing
    ''' </summary>
    Public Function IsGlobalMeshSpacingSet() As Boolean

        ' In Visual Basic a Nothing string compares equal to "", so an unset value also returns
        ' False.
        If GlobalModelSettings.SelectData.MESH_SPACING <> "" Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' True as soon as any one region reports its own mesh spacing.
    ''' </summary>
    Public Function IsRegionMeshSpacingSet() As Boolean
        For i As Integer = 0 To RegionInfoList.Count - 1
            If DirectCast(RegionInfoList(i), OneRegion).IsRegionMeshSpacingSet() Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' 09 November 2016- determine if a coordinate is inside a visible region
    ''' need to include only visible regions and regions at the current stage
    ''' </summary>
    Public Function FindLayerForSliceCoordinate(x As Double, y As Double) As SYMENIAEntities.ModelSlice.RegionPolygonRecord

        ' Records come from the current display slice for ModelVolume; Nothing is returned when
        ' there is no slice.
        Dim mrpList As List(Of SYMENIAEntities.ModelSlice.RegionPolygonRecord) = GetCurrentEntityList(Of SYMENIAEntities.ModelSlice)(ModelVolume.Key)
        If mrpList Is Nothing Then Return Nothing


        ' Returns the first visible record whose region passes the stage check (stage argument 0,
        ' with RegionID - 1 as the region index) and whose polygon contains the point. Overlapping
        ' polygons are therefore resolved by list order.
        For Each jamu As SYMENIAEntities.ModelSlice.RegionPolygonRecord In mrpList
            Dim o_Layer As OneRegion = DirectCast(RegionInfoList(jamu.originalRegionIndex), OneRegion)
            If Not o_Layer.Show Then Continue For
            If Not GeneralCode.RegionStageIncluded(Me, o_Layer.RegionID - 1, 0) Then Continue For

            Dim oldPolygon As New Polygon2d(DirectCast(jamu.xyPolygon, Points2))
            If oldPolygon.PointInside(x, y) Then Return jamu

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' The region polygons that the current display slice holds for the volume with this key;
    ''' Nothing when no slice is shown or the volume has not been sliced.
    ''' </summary>
    Public Function GetCurrentEntityList(Of T As SYMENIAEntities.ModelSlice)(key As Integer) As List(Of SYMENIAEntities.ModelSlice.RegionPolygonRecord)
        ' T picks the slice type that GetEntity looks up for CurrentDisplaySlice.
        Dim slice As T = GetEntity(Of T)(CurrentDisplaySlice)
        If slice Is Nothing Then Return Nothing
        Return slice.ExtractedRegionsForVolume(key)
    End Function

    ''' <summary>
    ''' 02 May 2019: Possibly just split method depending on if the list already includes the option or not.
    ''' I am pretty sure it cannot. If so; then what is the case to add?? Duplicate ClimateBC
    ''' </summary>
    Public Function CreateNewClimateBC(climateName As String) As ClimateBC.Climate.CBC
        ' The climate gets a fresh unique index and the trimmed name, and steady-state models
        ' force SIMPLE interpolation. It is validated before it is added to CBCList, and the same
        ' instance is returned, so the caller edits the stored entry.
        Dim newCBC As New ClimateBC.Climate.CBC
        newCBC.CBCIndex = Me.GetUniqueIndexID()
        newCBC.CBCName = Trim(climateName)

        newCBC.FBCDataList = New ArrayList
        newCBC.FBCDailyDataList = New ArrayList
        If Not TransientProblem Then newCBC.FBCType = ClimateBC.Climate.INTERPOLATION_METHOD.SIMPLE

        SYMENIAValidate_ClimateOptions_One(newCBC)
        GlobalModelSettings.CBCList.Add(newCBC)
        Return newCBC
    End Function

    ''' <summary>
    ''' this method is to check if the target system is valid, especially converting to 3D
    ''' Aparently, calculation result will lost when converting between systems 
    ''' Therefore, this method is not quite useful at user side, unless somewhere in the future, 
    ''' SYMENIA will alow user to covert system with calculation.
    ''' </summary>
    Public Function IsSystemValidForSaveAs(ByVal theSystem As GeneralDEF.SYSTEM_TYPE) As Boolean

        ' Copies the untyped process list into a typed list for GlobalSettings.IsSystemValid.
        Dim modelProcessList As New List(Of GlobalSettings.SYMENIA_SOFTWARE)
        ' Every entry must be an SYMENIA_SOFTWARE value, or the cast throws.
        For Each jamu As Object In Me.ModelProcessDetailsList
            modelProcessList.Add(DirectCast(jamu, GlobalSettings.SYMENIA_SOFTWARE))
        Next

        If Not GlobalSettings.IsSystemValid(modelProcessList, Me.CurrentSolver(), theSystem) Then Return False

        Return True

    End Function
#Region "ChangeMaterial"
    ''' <summary>
    ''' resolve the issue of erasing unused material 
    ''' erase the unused materials at each time the model is changed. 
    ''' This function is used in many other functions
    ''' </summary>
    Public Function GetModelAppliedMaterials() As IList(Of OneSoil)
        ' Keeps SoilInfoList order and includes a soil only when Get_MaterialAppliedCount reports
        ' at least one use in this model.
        Dim SoilList As New List(Of OneSoil)
        For i2 As Integer = 0 To Me.SoilInfoList.Count - 1
            Dim aSoil As OneSoil = SoilInfoList(i2)
            If aSoil.Get_MaterialAppliedCount(Me) > 0 Then SoilList.Add(aSoil)
        Next

        Return SoilList

    End Function

    ''' <summary>
    ''' Checks criteria not equal to zero which is returned from the Get_MaterialAppliedCount function
    ''' </summary>
    ''' <returns>Return a List of the soil indexes</returns>
    Public Function GetModelAppliedMaterialIndexes() As List(Of Integer)


        Dim SoilList As IList(Of OneSoil) = GetModelAppliedMaterials()

        Dim SoilIndexList As New List(Of Integer)
        ' Collects each soil's SoilIndex value, not its position in SoilInfoList.
        For Each enird In SoilList
            SoilIndexList.Add(enird.SoilIndex)
        Next

        Return SoilIndexList
    End Function

    ''' <summary>
    ''' Only 3D models with slpSlope3D are checked. A soil counts when any specified wedge or
    ''' general surface names it as its discontinuity soil, and every other system type returns
    ''' False.
    ''' </summary>
    Public Function HasDiscontinuityMaterial(ByVal aSoil As OneSoil) As Boolean

        Dim materialCount As Integer = 0

        If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

            If slpSlope3D IsNot Nothing Then
                If slpSlope3D.Specified_WedgeList IsNot Nothing AndAlso slpSlope3D.Specified_WedgeList.Count > 0 Then
                    Dim aWedge As Slope_DEF.Wedge
                    For wI As Integer = 0 To slpSlope3D.Specified_WedgeList.Count - 1
                        aWedge = slpSlope3D.Specified_WedgeList(wI)
                        If aSoil.SoilIndex = aWedge.Discontinuity_Soil_Index Then
                            materialCount += 1
                        End If
                    Next
                End If

                If slpSlope3D.Specified_GeneralSurfaceList IsNot Nothing AndAlso slpSlope3D.Specified_GeneralSurfaceList.Count > 0 Then

                    Dim aSurface As OneSurface
                    For wI As Integer = 0 To slpSlope3D.Specified_GeneralSurfaceList.Count - 1
                        aSurface = slpSlope3D.Specified_GeneralSurfaceList(wI)
                        If aSoil.SoilIndex = aSurface.Discontinuity_Soil_Index Then
                            materialCount += 1
                        End If
                    Next
                End If

            End If
        End If

        Return materialCount > 0

    End Function

    ''' <summary>
    ''' Check for layers that are excluded but have ApplyMaterial selected. The user can change the number of layers as well as land and run to region start layer
    ''' and region end layer and this propigates to each region
    ''' </summary>
    Public Function ModelHasExcludedLayerWithMaterialSelections() As Boolean
        ' A soil index of -1 means no material. A layer whose LimitedLayers entry is False but
        ' still holds a soil makes this True. LimitedLayers needs an entry for every index of
        ' RegionLayerSoilIndex. RemoveMaterialSelectionsFromExcludedLayers uses the same test, so
        ' this returns False after it runs.
        For j = 0 To Me.RegionInfoList.Count - 1

            Dim aLayer As OneRegion = DirectCast(Me.RegionInfoList(j), OneRegion)
            For m = aLayer.RegionLayerSoilIndex.Count - 1 To 0 Step -1

                If aLayer.RegionLayerSoilIndex(m) <> -1 AndAlso Not aLayer.LimitedLayers(m) Then Return True
            Next

        Next

        Return False

    End Function

    Public Sub RemoveMaterialSelectionsFromExcludedLayers()

        For j = 0 To Me.RegionInfoList.Count - 1

            Dim aLayer As OneRegion = DirectCast(Me.RegionInfoList(j), OneRegion)
            For m = aLayer.RegionLayerSoilIndex.Count - 1 To 0 Step -1

                ' Clears the soil to -1 on each layer that the check above would flag.
                If aLayer.RegionLayerSoilIndex(m) <> -1 AndAlso Not aLayer.LimitedLayers(m) Then
                    aLayer.RegionLayerSoilIndex(m) = -1
                End If
            Next

        Next


    End Sub

    ''' <summary>
    ''' A regionIndex past the end of RegionInfoList is ignored; otherwise the region is given this
    ''' model and applies the soil to that layer and stage.
    ''' </summary>
    Public Sub ApplyMaterialToOneRegionLayerOnOneStage(ByVal newSoilIndex As Integer, ByVal regionIndex As Integer, ByVal layerIndex As Integer, ByVal stageIndex As Integer)
        If Me.RegionInfoList.Count > regionIndex Then
            Dim o_Layer As OneRegion = DirectCast(RegionInfoList(regionIndex), OneRegion)
            o_Layer.ApplyMaterialToOneLayerOnOneStage(Me, newSoilIndex, layerIndex, stageIndex)
        End If
    End Sub

    ''' <summary>
    ''' Sends the request to every region, each of which handles all of its layers on that stage.
    ''' </summary>
    Public Sub ApplyMaterialToAllLayersOnOneStage(ByVal newSoilIndex As Integer, ByVal stageIndex As Integer)
        For Each oneLayer As OneRegion In RegionInfoList
            oneLayer.ApplyMaterialToAllLayersOnOneStage(Me, newSoilIndex, stageIndex)
        Next
    End Sub

    ''' <summary>
    ''' Same guard as the one-stage version, but the region is asked to cover all stages for that
    ''' layer.
    ''' </summary>
    Public Sub ApplyMaterialToOneRegionLayerOnAllStages(ByVal newSoilIndex As Integer, ByVal regionIndex As Integer, ByVal layerIndex As Integer)
        If Me.RegionInfoList.Count > regionIndex Then
            Dim o_Layer As OneRegion = DirectCast(RegionInfoList(regionIndex), OneRegion)
            o_Layer.ApplyMaterialToOneLayerOnAllStages(Me, newSoilIndex, layerIndex)
        End If
    End Sub

    Public Sub ApplyMaterialToAllLayersOnAllStages(ByVal newSoilIndex As Integer)
        For Each oneLayer As OneRegion In RegionInfoList
            oneLayer.ApplyMaterialToAllLayersOnAllStages(Me, newSoilIndex)
        Next
    End Sub

    ''' <summary>
    ''' Same guard as the apply methods; both soil indexes are passed to the region for that layer
    ''' and stage.
    ''' </summary>
    Public Sub ChangeMaterialForOneRegionLayerOnOneStage(ByVal oldSoilIndex As Integer, ByVal newSoilIndex As Integer, ByVal regionIndex As Integer, ByVal layerIndex As Integer, ByVal stageIndex As Integer)
        If Me.RegionInfoList.Count > regionIndex Then
            Dim o_Layer As OneRegion = DirectCast(RegionInfoList(regionIndex), OneRegion)
            o_Layer.ChangeMaterialForOneLayerOnOneStage(Me, oldSoilIndex, newSoilIndex, layerIndex, stageIndex)
        End If
    End Sub

    ''' <summary>
    ''' Every region receives both soil indexes for all of its layers on that stage.
    ''' </summary>
    Public Sub ChangeMaterialForAllLayersOnOneStage(ByVal oldSoilIndex As Integer, ByVal newSoilIndex As Integer, ByVal stageIndex As Integer)
        For Each oneLayer As OneRegion In RegionInfoList
            oneLayer.ChangeMaterialForAllLayersOnOneStage(Me, oldSoilIndex, newSoilIndex, stageIndex)
        Next
    End Sub

    Public Sub ChangeMaterialForOneRegionLayerOnAllStages(ByVal oldSoilIndex As Integer, ByVal newSoilIndex As Integer, ByVal regionIndex As Integer, ByVal layerIndex As Integer)
        If Me.RegionInfoList.Count > regionIndex Then
            Dim o_Layer As OneRegion = DirectCast(RegionInfoList(regionIndex), OneRegion)
            o_Layer.ChangeMaterialForOneLayerOnAllStages(Me, oldSoilIndex, newSoilIndex, layerIndex)
        End If
    End Sub

    ''' <summary>
    ''' Every region receives both soil indexes for all of its layers and stages.
    ''' </summary>
    Public Sub ChangeMaterialForAllLayersOnAllStages(ByVal oldSoilIndex As Integer, ByVal newSoilIndex As Integer)
        For Each oneLayer As OneRegion In RegionInfoList
            oneLayer.ChangeMaterialForAllLayersOnAllStages(Me, oldSoilIndex, newSoilIndex)
        Next
    End Sub


#End Region 'ChangeMaterial

    ''' <summary>
    ''' More than one entry in ModelProcessDetailsList marks a coupled model.
    ''' </summary>
    Public Function IsCoupledModel() As Boolean
        Return Me.ModelProcessDetailsList.Count > 1
    End Function
    Public Function HasSVFlux() As Boolean
        ' ArrayList.Contains compares with Equals, so the boxed enum entries match the enum value
        ' passed here.
        Return ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX)
    End Function
    Public Function HasSVHeat() As Boolean
        Return ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT)
    End Function

    Public Function HasSVAirFlow() As Boolean
        Return Me.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW)
    End Function

    Public Function HasChemFlux() As Boolean
        Return Me.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX)
    End Function

    Public Function HasEvneRa() As Boolean
        Return Me.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.EVNERA)
    End Function

    Public Function HasSVSolid() As Boolean
        Return Me.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID)
    End Function

    Public Function HasSVSeismic() As Boolean
        Return Me.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC)
    End Function

    Public Function HasGeneralConsolidation() As Boolean

        ' False while the slope solver runs. Otherwise it is True only when SVSolid and SVFlux are
        ' both present and the GENERAL consolidation formulation is selected. Reaching End
        ' Function returns the default value, False.
        If SlopeSolverIsRunning Then Return False
        If HasSVSolid() AndAlso HasSVFlux() Then
            'here we want to know if consolidation was selected even if the solver has not yet run
            If GlobalModelSettings.SolidModelSettings.CurrentConsolidationFormulation =
                            SVSolid.SolidModelSettings.CONSOLIDATION_FORMULATION.GENERAL Then

                Return True
            End If
        End If

    End Function

End Class

End Namespace
