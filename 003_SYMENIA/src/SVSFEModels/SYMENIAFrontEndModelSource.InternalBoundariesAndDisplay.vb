' Classifies and queries the boundary geometry of a front-end model. It splits 2D region outlines
' into internal and external edge index pairs, and it answers whether internal or ordinary
' boundary conditions sit on region edges, circles, sidewalls or internal boundary lines. The
' boundary-condition queries share one walk over RegionInfoList, each region's PolygonList and its
' vertices; SystemType picks which vertices and surfaces count, and GlobalSettings.SoftwareID
' picks which condition collection is read. RecalculateGeometry is the rebuild entry point: it
' optionally removes duplicate points, recalculates each region, clamps the current region and
' surface selections, derives 3D overlap groups and surface overlaps or rebuilds 2D clipped
' regions and edges, then refreshes tunnels, wells and related settings. Contour initialization, a
' drawing check and a few display properties are kept here as well.
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports System.Xml
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.GlobalSettings
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.SVSFEModels.EntitiesExt

Namespace SVSFEModels

    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

        '''<summary>
        ''' combined from different processes
        '''<para>ArrayList of GlobalSettings.SYMENIA_SOFTWARE</para>
        '''</summary>
        ' <Xml.Serialization.XmlArray("ModelProcessDetails_List")>
        ' <Xml.Serialization.XmlArrayItem("ModelProcessDetailsList", GetType(GlobalSettings.SYMENIA_SOFTWARE))>
        ' Public ModelProcessDetailsList As ArrayList

        '''<summary>
        ''' ArrayList of OneRegion
        '''</summary>
        ' <Xml.Serialization.XmlArray("Regions")>
        ' <Xml.Serialization.XmlArrayItem("Region", GetType(OneRegion))>
        ' Public RegionInfoList As ArrayList

        '''<summary>
        ''' List(Of OneSurface)
        '''</summary>
        ' <Xml.Serialization.XmlArray("Surfaces")>
        ' <Xml.Serialization.XmlArrayItem("Surface", GetType(OneSurface))>
        ' Public SurfaceInfoList As List(Of OneSurface)

        '''<summary>
        ''' region with multiple polygons => combine the polygons to one region polygon (poly shape)
        ''' Max level 1 (Multiple rows are not tested yet)
        '''</summary>
        ' <Xml.Serialization.XmlIgnore>
        ' Public Clipped2dRegions As List(Of List(Of Algorithms.Polygons.SimplePolygon3D))

        Public Function SeperateInternalExternalRegionSegments(internalSegmentIndexes As List(Of Integer), externalSegmentIndexes As List(Of Integer)) As RemoveDuplicateNodes3D
            ' Works only on 2D models. Every original region point, rounded to 9 decimals, goes
            ' into a shared node set, and each region edge is then recorded as a pair of node
            ' indices appended to internalSegmentIndexes or externalSegmentIndexes. An edge first
            ' seen on a top-level region is external; when a later top-level region repeats it,
            ' the pair becomes internal and its external entry is removed. The node set is
            ' returned so callers can turn the indices back into coordinates, and test and test2
            ' are reused for every edge lookup.
            Dim test As New Vector3d
            Dim test2 As New Vector3d
            ' The lists receive indices into this set's Result; it is built with the same 9 that
            ' is used when rounding points below.
            Dim posResult As New RemoveDuplicateNodes3D(Me.BoundingBox, False, 9)
            ' Only a 2D model gets past this test; any other system type returns the empty node
            ' set and leaves both lists untouched.
            If Me.SystemType <> GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION OrElse Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return posResult
            End If

            ' Tracks distinct edges as node-index pairs; a count that does not grow after an add
            ' means an earlier edge already holds that pair.
            Dim tempRemoveDuplicateNode As New RemoveDuplicateLineSegments
            ' First pass loads every region point before any edge is classified, so GetIndex in
            ' the second pass finds nodes for the vertices of any region, including points shared
            ' between regions.
            For regionIndex = 0 To RegionInfoList.Count - 1
                If Me.OriginalRegionEntities Is Nothing Then Exit For

                Dim currentOriginalRegion As GeometryNode = Me.OriginalRegionEntities(regionIndex)
                For kk = 0 To currentOriginalRegion.Points.Count - 1
                    Dim t2 As New Vector3d(currentOriginalRegion.Points(kk))
                    ' Rounding to 9 decimals lets coordinates that differ only by floating-point
                    ' noise collapse onto one node.
                    t2.Round(9)
                    posResult.AddNonDuplicate(t2)
                Next
            Next
            ' Second pass, in region order: edges of earlier regions are already in
            ' tempRemoveDuplicateNode, so region order decides which region first claims a shared
            ' edge.
            For regionIndex = 0 To RegionInfoList.Count - 1
                ' Reset for each region; set when this region's inside point lies within some
                ' earlier region, meaning the region is nested.
                Dim hasInsidePoint As Boolean = False
                If Me.OriginalRegionEntities Is Nothing Then Exit For

                Dim currentOriginalRegion As GeometryNode = Me.OriginalRegionEntities(regionIndex)
                ' The region's points are turned into a 2D polygon for the area, inside-point and
                ' edge steps below.
                Dim tempRegion As New Polygon2d(currentOriginalRegion.Points.ToPolygon2d)
                ' A zero-area outline has no inside to test and is skipped entirely, so none of
                ' its edges reach either list.
                If tempRegion.Area() = 0 Then Continue For
                If tempRegion.Count > 0 Then
                    Dim insidePoint = tempRegion.FindInsidePoint()

                    ' Scans earlier regions from regionIndex down to 0; the equal index is passed
                    ' over by the test below, and the first region containing the inside point
                    ' ends the scan.
                    For regionIndex2 = regionIndex To 0 Step -1
                        If regionIndex <> regionIndex2 Then
                            'New Single region, check if it is inside the region
                            If Me.PointInsideRegion_DoNotExplicitlyCheckBoundary(insidePoint.X, insidePoint.Y, regionIndex2) Then
                                hasInsidePoint = True
                                Exit For
                            End If
                        End If
                    Next
                End If
                ' Each vertex pairs with the next, and Mod closes the ring: with Count = 4,
                ' pointIndex 3 pairs with vertex 0.
                For pointIndex = 0 To tempRegion.Count - 1
                    test.X = tempRegion(pointIndex).X
                    test.Y = tempRegion(pointIndex).Y
                    test2.X = tempRegion((pointIndex + 1) Mod tempRegion.Count).X
                    test2.Y = tempRegion((pointIndex + 1) Mod tempRegion.Count).Y
                    Dim index1 As Integer = posResult.GetIndex(test)
                    Dim index2 As Integer = posResult.GetIndex(test2)
                    Dim beforeCount = tempRemoveDuplicateNode.RetrieveLineSegmentsCount
                    ' The current node count is passed along; the counts read before and after
                    ' this call tell whether the edge is new.
                    tempRemoveDuplicateNode.AddNonDuplicateLineSegmentIndices(index1, index2, posResult.Result.Count)
                    Dim afterCount = tempRemoveDuplicateNode.RetrieveLineSegmentsCount
                    If Not hasInsidePoint Then
                        ' Top-level region: a repeated edge lies on an earlier region's outline,
                        ' so it is internal and its external pair must be dropped.
                        If beforeCount = afterCount Then
                            'Existing Line exist on the one of the region's outer edge
                            'Therefore it is an internal Region Segment
                            internalSegmentIndexes.AddRange({index1, index2})

                            'remove externalSegment
                            For externalSegmentIndex = 0 To externalSegmentIndexes.Count - 1 Step 2
                                ' Entries are read in steps of 2 as endpoint pairs; a pair matches
                                ' only when it holds both index1 and index2, in either order.
                                If externalSegmentIndexes.Item(externalSegmentIndex) <> index1 AndAlso externalSegmentIndexes.Item(externalSegmentIndex + 1) <> index1 Then Continue For
                                If externalSegmentIndexes.Item(externalSegmentIndex) <> index2 AndAlso externalSegmentIndexes.Item(externalSegmentIndex + 1) <> index2 Then Continue For

                                ' The higher position is removed first so the lower one still
                                ' points at the pair's first entry; only the first matching pair
                                ' is removed.
                                externalSegmentIndexes.RemoveAt(externalSegmentIndex + 1)
                                externalSegmentIndexes.RemoveAt(externalSegmentIndex)
                                Exit For
                            Next
                        Else
                            ' First sighting of this edge on a top-level region: it stays external
                            ' unless a later region repeats it.
                            externalSegmentIndexes.AddRange({index1, index2})
                        End If
                    Else
                        ' Nested region: its new edges lie inside the containing region and are
                        ' internal, while repeated edges were classified when first seen and are
                        ' not added again.
                        If beforeCount <> afterCount Then
                            internalSegmentIndexes.AddRange({index1, index2})
                        End If
                    End If
                Next
            Next
            Return posResult
        End Function
        ''' <summary>
        ''' Returns True as soon as any region yields, for this process and surface, a non-Nothing
        ''' condition that reports itself internal; Nothing entries from GetSurfaceBC are passed
        ''' over.
        ''' </summary>
        Private Function IsInternalBCInEffect(softwareID As GlobalSettings.SYMENIA_SOFTWARE, surfaceID As Integer) As Boolean
            For regionID = 0 To RegionInfoList.Count - 1
                For Each bc As GeneralDEF.BC_FLUX_HEAT_CHEM In GetSurfaceBC(softwareID, surfaceID, regionID)
                    If bc Is Nothing Then Continue For
                    If bc.IsInternal(softwareID) Then Return True
                Next
            Next
            Return False
        End Function
        ''' <summary>
        ''' Tries the processes in a fixed order (SVFLUX, CHEMFLUX, SVHEAT, SVAIRFLOW), each only if
        ''' it appears in ModelProcessDetailsList, and stops at the first hit; no other process is
        ''' consulted by this overload.
        ''' </summary>
        Private Function IsInternalBCInEffect(surfaceID As Integer) As Boolean
            If Me.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) AndAlso IsInternalBCInEffect(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, surfaceID) Then
                Return True
            End If
            If Me.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX) AndAlso IsInternalBCInEffect(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, surfaceID) Then
                Return True
            End If
            If Me.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT) AndAlso IsInternalBCInEffect(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, surfaceID) Then
                Return True
            End If
            If Me.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW) AndAlso IsInternalBCInEffect(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, surfaceID) Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Looks for an internal boundary condition at any outer-edge point of any region polygon
        ''' and returns True at the first one, writing the boundary or surface name into BNname;
        ''' when False is returned, BNname keeps its incoming value.
        ''' </summary>
        Public Function ModelContainsInternalBoundaryConditionOnOuterEdge(ByRef BNname As String) As Boolean
            For regionIndex = 0 To Me.RegionInfoList.Count - 1  'regionIndex, useful for soil/groundwater/surface/bci regions
                Dim currentRegion As OneRegion = Me.RegionInfoList(regionIndex)
                For polygonIndex = 0 To currentRegion.PolygonList.Count - 1 'polygon only exist for the original region
                    Dim currentPolygon As OneRegionPolygon = currentRegion.PolygonList(polygonIndex)
                    For vertexIndex = 0 To currentPolygon.nVertex - 1
                        Dim regionPointIndex As Integer
                        If SystemType = SYSTEM_TYPE.TWO_DIMMENSION Then
                            ' In 2D the index is mirrored downward from nVertex \ 2 - 1: with
                            ' nVertex = 8, vertexIndex 0 maps to point 3 and vertexIndex 3 maps to
                            ' point 0.
                            regionPointIndex = currentPolygon.nVertex \ 2 - 1 - vertexIndex
                        Else
                            regionPointIndex = vertexIndex
                        End If
                        ' Only edges reported by IsOuterEdge are examined; every other point is
                        ' passed over.
                        If Me.IsOuterEdge(regionIndex, polygonIndex, regionPointIndex) Then
                            Dim regionPoint As OneRegionPoint = currentPolygon.pVertex(regionPointIndex)
                            If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                                ' The first- and last-surface checks do not depend on the point,
                                ' so in 3D the first outer-edge point reached already settles
                                ' them.
                                Dim currentSurface As OneSurface = SurfaceInfoList(0)
                                If IsInternalBCInEffect(currentSurface.SurfaceID) Then
                                    BNname = currentSurface.CurrentSurfaceName
                                    Return True
                                End If
                                currentSurface = SurfaceInfoList(SurfaceInfoList.Count - 1)
                                If IsInternalBCInEffect(currentSurface.SurfaceID) Then
                                    BNname = currentSurface.CurrentSurfaceName
                                    Return True
                                End If

                                ' The polygon check takes the surface position in SurfaceInfoList,
                                ' whereas the two checks above take SurfaceID.
                                For surfaceIndex = 0 To SurfaceInfoList.Count - 1
                                    If currentPolygon.IsInternalBCInEffect(Me, regionPointIndex, surfaceIndex) Then
                                        BNname = currentPolygon.GetParentBCBoundaryName2D(Me, GlobalSettings.SoftwareID, regionPointIndex)
                                        Return True
                                    End If
                                Next
                            Else
                                ' Outside 3D a surface index of -1 is passed, as in the
                                ' singularity check below.
                                If currentPolygon.IsInternalBCInEffect(Me, regionPointIndex, -1) Then
                                    BNname = currentPolygon.GetParentBCBoundaryName2D(Me, GlobalSettings.SoftwareID, regionPointIndex)
                                    Return True
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            Return False
        End Function
        ''' <summary>
        ''' Returns True if any region polygon reports an internal boundary-condition singularity.
        ''' In 3D each polygon is asked once per surface position, otherwise once with surface index
        ''' -1; circles are not examined.
        ''' </summary>
        Public Function ModelContainsInternalBoundaryConditionSingularity() As Boolean
            For regionIndex = 0 To Me.RegionInfoList.Count - 1  'regionIndex, useful for soil/groundwater/surface/bci regions
                Dim currentRegion As OneRegion = Me.RegionInfoList(regionIndex)
                For polygonIndex = 0 To currentRegion.PolygonList.Count - 1 'polygon only exist for the original region
                    Dim currentPolygon As OneRegionPolygon = currentRegion.PolygonList(polygonIndex)
                    If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        For surfaceIndex = 0 To SurfaceInfoList.Count - 1
                            If currentPolygon.ContainsInternalBCSingularity(Me, surfaceIndex) Then
                                Return True
                            End If
                        Next
                    Else
                        If currentPolygon.ContainsInternalBCSingularity(Me, -1) Then
                            Return True
                        End If
                    End If
                Next
            Next
            Return False
        End Function
        ''' <summary>
        ''' Decides whether at least one non-default boundary condition is attached anywhere,
        ''' returning at the first hit. It checks region polygon vertices, region circles, 3D
        ''' sidewalls as whole region boundaries and internal boundary line features, in that order.
        ''' Each location goes to ModelContainsAtLeastOneBoundaryConditionHelper as a segment check,
        ''' a point check or both.
        ''' </summary>
        Public Function ModelContainsAtLeastOneBoundaryCondition() As Boolean
            Dim vertexIndexStart As Integer
            Dim vertexIndexStop As Integer
            Dim vertexIndexStep As Integer
            For regionIndex = 0 To Me.RegionInfoList.Count - 1  'regionIndex, useful for soil/groundwater/surface/bci regions
                Dim currentRegion As OneRegion = Me.RegionInfoList(regionIndex)
                For polygonIndex = 0 To currentRegion.PolygonList.Count - 1 'polygon only exist for the original region
                    Dim currentPolygon As OneRegionPolygon = currentRegion.PolygonList(polygonIndex)
                    If Me.SystemType = SYSTEM_TYPE.TWO_DIMMENSION Then
                        ' CInt on a Double rounds half to even: nVertex = 8 gives 3, so 2D walks
                        ' 3, 2, 1, 0, and nVertex = 7 gives 2.5, which rounds to 2. 1D_H walks the
                        ' same range upward, and every other type walks all vertices.
                        vertexIndexStart = CInt(currentPolygon.nVertex / 2 - 1)
                        vertexIndexStop = 0
                        vertexIndexStep = -1
                    ElseIf Me.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                        vertexIndexStart = 0
                        vertexIndexStop = CInt(currentPolygon.nVertex / 2 - 1)
                        vertexIndexStep = 1
                    Else
                        vertexIndexStart = 0
                        vertexIndexStop = currentPolygon.nVertex - 1
                        vertexIndexStep = 1
                    End If
                    For vertexIndex = vertexIndexStart To vertexIndexStop Step vertexIndexStep
                        ' The segment check runs for every software except SVSOLID in 2D or 1D_H,
                        ' where SVSOLID is checked only through the point case below.
                        If GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.SVSOLID OrElse (Me.SystemType <> SYSTEM_TYPE.TWO_DIMMENSION AndAlso Me.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                            If ModelContainsAtLeastOneBoundaryConditionHelper(regionIndex, currentPolygon, vertexIndex, currentPolygon.pVertex(vertexIndex), True) Then
                                Return True
                            End If
                        End If
                        'now for the point case (only for SVSOLID
                        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
                            If ModelContainsAtLeastOneBoundaryConditionHelper(regionIndex, currentPolygon, vertexIndex, currentPolygon.pVertex(vertexIndex), False) Then
                                Return True
                            End If
                        End If
                    Next
                Next
                ' Circles have no polygon or vertex index, so Nothing and -1 are passed and the
                ' centre point0 stands for the whole circle, first as a segment and, for SVSOLID,
                ' also as a point.
                For polygonIndex = 0 To currentRegion.CircleList.Count - 1 'polygon only exist for the original region
                    Dim currentCircle As OneRegionCircle = currentRegion.CircleList(polygonIndex)
                    If ModelContainsAtLeastOneBoundaryConditionHelper(regionIndex, Nothing, -1, currentCircle.point0, True) Then
                        Return True
                    End If
                    If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
                        If ModelContainsAtLeastOneBoundaryConditionHelper(regionIndex, Nothing, -1, currentCircle.point0, False) Then
                            Return True
                        End If
                    End If
                Next
            Next
            ' The 3D sidewall pass passes Nothing as the point, which makes the helper test
            ' whole-region boundary references on each surface instead of point or segment
            ' references.
            If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                'for the case of 3D, the bc could be on the sidewall
                For regionIndex = 0 To Me.RegionInfoList.Count - 1  'regionIndex, useful for soil/groundwater/surface/bci regions
                    Dim currentRegion As OneRegion = Me.RegionInfoList(regionIndex)
                    If ModelContainsAtLeastOneBoundaryConditionHelper(regionIndex, Nothing, -1, Nothing, True) Then
                        Return True
                    End If
                Next
            End If
            ' Internal boundary lines belong to no region, so they are checked with region index 0
            ' and use the same vertex ranges and segment/point split as region polygons.
            Dim NoneregionBaseFeatureList = GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)
            For featureIndex = 0 To NoneregionBaseFeatureList.Count - 1
                Dim currentPolygon As OneRegionPolygon = CType(NoneregionBaseFeatureList(featureIndex), OneFeature).Polyline
                If SystemType = SYSTEM_TYPE.TWO_DIMMENSION Then
                    vertexIndexStart = CInt(currentPolygon.nVertex / 2 - 1)
                    vertexIndexStop = 0
                    vertexIndexStep = -1
                ElseIf SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                    vertexIndexStart = 0
                    vertexIndexStop = CInt(currentPolygon.nVertex / 2 - 1)
                    vertexIndexStep = 1
                Else
                    vertexIndexStart = 0
                    vertexIndexStop = currentPolygon.nVertex - 1
                    vertexIndexStep = 1
                End If
                For vertexIndex = vertexIndexStart To vertexIndexStop Step vertexIndexStep
                    If GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.SVSOLID OrElse (SystemType <> SYSTEM_TYPE.TWO_DIMMENSION AndAlso SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                        If ModelContainsAtLeastOneBoundaryConditionHelper(0, currentPolygon, vertexIndex, currentPolygon.pVertex(vertexIndex), True) Then
                            Return True
                        End If
                    End If
                    'now for the point case (only for SVSOLID
                    If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
                        If ModelContainsAtLeastOneBoundaryConditionHelper(0, currentPolygon, vertexIndex, currentPolygon.pVertex(vertexIndex), False) Then
                            Return True
                        End If
                    End If
                Next
            Next
            Return False
        End Function
        ''' <summary>
        ''' Checks one location against the current software's boundary-condition collection and
        ''' returns True on the first condition that references it and is not all defaults. aPoint
        ''' decides which kind of reference is tested, and Nothing means the whole region boundary
        ''' in 3D.
        ''' </summary>
        Private Function ModelContainsAtLeastOneBoundaryConditionHelper(regionIndex As Integer, aPolygon As OneRegionPolygon, pointIndex As Integer, aPoint As OneRegionPoint, isSegment As Boolean) As Boolean
            'if any surface has active bc, then return true, else return false
            'aPolygon could be nothing, but not to worry
            Dim surfaceIndexStart As Integer = 0
            ' This is the upper bound of the surface loop below: in 3D every surface from 0 to
            ' Count - 1 is visited, otherwise only 0.
            If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                surfaceIndexStart = SurfaceInfoList.Count - 1
            End If
            ' The shape index is used only for whole-boundary references, that is when aPoint is
            ' Nothing in 3D.
            Dim regionShapeIndex = GetRegionShapeIndex(regionIndex)
            For surfaceIndex = 0 To surfaceIndexStart
                Dim surfacePtr As OneSurface = Nothing
                If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    surfacePtr = SurfaceInfoList(surfaceIndex)
                End If
                If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID OrElse GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC Then
                    ' A surface and region combination is passed over whenever
                    ' Check_SurfaceAndRegionLimited returns True.
                    If GeneralCode.Check_SurfaceAndRegionLimited(Me, surfaceIndex, regionIndex, True) <> True Then
                        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
                            For Each aBC As GeneralDEF.BC_SOLID In SVSOLID_BCs
                                ' Three reference forms are accepted: in 3D with no point, the
                                ' region boundary on this surface; in 3D with a point, its point,
                                ' segment or sidewall key; outside 3D, its point or segment key.
                                If (SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso aPoint Is Nothing AndAlso aBC.ContainsReferenceBoundary(surfaceIndex, regionShapeIndex)) OrElse
                                    (SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso aPoint IsNot Nothing AndAlso (aBC.ContainsReferencePoint3D(surfaceIndex, aPoint.Key) OrElse aBC.ContainsReferenceSegment3D(surfaceIndex, aPoint.Key) OrElse aBC.ContainsReferenceSidewall(surfaceIndex, aPoint.Key))) OrElse
                                    (SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso aPoint IsNot Nothing AndAlso (aBC.ContainsReferencePoint2D(aPoint.Key) OrElse aBC.ContainsReferenceSegment2D(aPoint.Key))) Then
                                    'so if we have at least one BC, no matter what it is 
                                    'we need to show the boundary name
                                    If aBC.AreAllDefaults(SystemType, isSegment, False) = False Then
                                        Return True
                                    End If
                                End If
                            Next
                        Else
                            For Each aBC As GeneralDEF.BC_SEISMIC In SVSEISMIC_BCs
                                If (SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso aPoint Is Nothing AndAlso aBC.ContainsReferenceBoundary(surfaceIndex, regionShapeIndex)) OrElse
                                    (SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso aPoint IsNot Nothing AndAlso (aBC.ContainsReferencePoint3D(surfaceIndex, aPoint.Key) OrElse aBC.ContainsReferenceSegment3D(surfaceIndex, aPoint.Key) OrElse aBC.ContainsReferenceSidewall(surfaceIndex, aPoint.Key))) OrElse
                                    (SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso aPoint IsNot Nothing AndAlso (aBC.ContainsReferencePoint2D(aPoint.Key) OrElse aBC.ContainsReferenceSegment2D(aPoint.Key))) Then
                                    'so if we have at least one BC, no matter what it is 
                                    'we need to show the boundary name
                                    If aBC.AreAllDefaults(SystemType, isSegment) = False Then
                                        Return True
                                    End If
                                End If
                            Next
                        End If
                    End If
                Else
                    If GeneralCode.Check_SurfaceAndRegionLimited(Me, surfaceIndex, regionIndex, True) <> True Then
                        ' For any other software, the collection indexed by SoftwareID is read.
                        ' Here only whole-boundary or sidewall references count in 3D and only
                        ' segment references count outside 3D; point references are not tested.
                        For Each aBC As GeneralDEF.BC_FLUX_HEAT_CHEM In BCs(GlobalSettings.SoftwareID)
                            If (SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso aPoint Is Nothing AndAlso aBC.ContainsReferenceBoundary(surfaceIndex, regionShapeIndex)) OrElse
                                (SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso aPoint IsNot Nothing AndAlso aBC.ContainsReferenceSidewall(surfaceIndex, aPoint.Key)) OrElse
                                (SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso aPoint IsNot Nothing AndAlso aBC.ContainsReferenceSegment(aPoint.Key)) Then
                                'For SVFLUX, we only show the boundary name if the type is specified flux or leakage
                                'For HEAT we show the boundary name if the BC is "assgined"
                                Dim userBCType As SVSBCSettings.USER_BC_TYPE = aBC(GlobalSettings.SoftwareID)
                                ' This test relies on the order of USER_BC_TYPE: only types
                                ' declared after Continue count, and Free is excluded even though
                                ' it comes after Continue.
                                If userBCType > SVSBCSettings.USER_BC_TYPE.[Continue] AndAlso userBCType <> SVSBCSettings.USER_BC_TYPE.Free Then
                                    Return True
                                End If
                            End If
                        Next
                    End If
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Returns False as soon as a checked vertex has ShowBoundaryName off. In 1D_H and 2D only
        ''' vertex 0 and vertex CInt(nVertex / 2 - 1) are checked (0 and 3 for nVertex = 8), while
        ''' other types check every vertex. Circles are not checked, and a model with no polygons
        ''' returns True.
        ''' </summary>
        Public Function AreAllBoundaryNameShown() As Boolean
            For regionIndex = 0 To Me.RegionInfoList.Count - 1  'regionIndex, useful for soil/groundwater/surface/bci regions
                Dim currentRegion As OneRegion = Me.RegionInfoList(regionIndex)
                For polygonIndex = 0 To currentRegion.PolygonList.Count - 1 'polygon only exist for the original region
                    Dim currentPolygon As OneRegionPolygon = currentRegion.PolygonList(polygonIndex)
                    For vertexIndex = 0 To currentPolygon.nVertex - 1
                        If Me.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse Me.SystemType = SYSTEM_TYPE.TWO_DIMMENSION Then
                            If (vertexIndex = 0 OrElse vertexIndex = CInt(currentPolygon.nVertex / 2 - 1)) AndAlso Not currentPolygon.pVertex(vertexIndex).ShowBoundaryName Then
                                Return False
                            End If
                        Else
                            If currentPolygon.pVertex(vertexIndex).ShowBoundaryName = False Then
                                Return False
                            End If
                        End If
                    Next
                Next
            Next
            Return True
        End Function
        Public Property UseMaterialColorsForLines() As Boolean
            Get
                Return _useMaterialColorsForLines
            End Get
            Set
                _useMaterialColorsForLines = Value
            End Set
        End Property
        Public Property ShowVolumeWireframe() As Boolean
            Get
                Return _showVolumeWireframe
            End Get
            Set
                _showVolumeWireframe = Value
            End Set
        End Property
        ''' <summary>
        ''' Serialized as ExternalFileDic with each entry an ExternalFile string array. The getter
        ''' creates an empty list on first read, so it never returns Nothing, even after Nothing has
        ''' been assigned.
        ''' </summary>
        <Xml.Serialization.XmlArray("ExternalFileDic")>
        <Xml.Serialization.XmlArrayItem("ExternalFile", GetType(String()))>
        Property ExternalFileDic As List(Of String())
            Get
                If _ExternalFileDic Is Nothing Then
                    _ExternalFileDic = New List(Of String())
                End If
                Return _ExternalFileDic
            End Get
            Set(value As List(Of String()))
                _ExternalFileDic = value
            End Set
        End Property

        ''' <summary>
        ''' Elevation contours are set up only for 3D models. The settings are initialized when
        ''' missing, when InitializeNeeded reports a need for the current surface count, or when the
        ''' caller forces it; otherwise the existing settings are kept.
        ''' </summary>
        Public Sub InitializeContour(blnNeedToInitialize As Boolean, viewTemplate As View.LanroRenTemplate)
            If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                If (EleContourSettings Is Nothing) OrElse
                   (EleContourSettings.InitializeNeeded(SurfaceInfoList.Count)) OrElse
                   blnNeedToInitialize = True Then

                    ' The settings object must exist before the template lookup, because the
                    ' lookup key is read from it.
                    If EleContourSettings Is Nothing Then
                        EleContourSettings = New ElevationContourSettings
                    End If

                    Dim currentContourTemplate As View.ContourTemplate = viewTemplate.AllContourTemplates.ItemByKey(EleContourSettings.ContourTemplateKey)

                    ' The settings are sized from the current region count and surface list, with
                    ' the template found above.
                    EleContourSettings.Initialize(RegionInfoList.Count, SurfaceInfoList, currentContourTemplate)
                End If
            End If
        End Sub

        ''' <summary>
        ''' When regions exist, True only if some region holds a polygon or a circle; surfaces are
        ''' consulted only when there are no regions at all.
        ''' </summary>
        Public ReadOnly Property HasSomethingToDraw As Boolean
            Get
                If RegionInfoList.Count > 0 Then
                    For ii = 0 To RegionInfoList.Count - 1
                        If DirectCast(RegionInfoList(ii), OneRegion).PolygonList.Count > 0 OrElse
                            DirectCast(RegionInfoList(ii), OneRegion).CircleList.Count > 0 Then
                            Return True
                        End If
                    Next
                Else
                    If SurfaceInfoList.Count > 0 Then
                        Return True
                    End If
                End If
                Return False
            End Get
        End Property
        Public Sub RecalculateGeometry(Optional doRemoveDuplicatePoints As Boolean = True)
            ' Duplicates are removed before the regions recalculate, so region geometry is built
            ' from the merged points.
            If doRemoveDuplicatePoints Then RemoveDuplicatePoints()

            For regionIndex = 0 To RegionInfoList.Count - 1
                ' Each region recalculates its own geometry before the overlap and edge steps
                ' below read its polygons.
                DirectCast(RegionInfoList(regionIndex), OneRegion).RecalculateGeometry()
            Next
            ' Clamps every stored selection into 0 to Count - 1: with 3 regions, 5 becomes 2 and
            ' -2 becomes 0. With no regions the first test gives -1 and the second lifts it back
            ' to 0, so a selection never ends negative.
            For ii = 0 To _currentRegionIndex.Length - 1
                If _currentRegionIndex(ii) >= RegionInfoList.Count Then
                    _currentRegionIndex(ii) = RegionInfoList.Count - 1
                End If
                If _currentRegionIndex(ii) < 0 Then
                    _currentRegionIndex(ii) = 0
                End If
            Next
            For ii = 0 To _currentSurfaceIndex.Length - 1
                If _currentSurfaceIndex(ii) >= SurfaceInfoList.Count Then
                    _currentSurfaceIndex(ii) = SurfaceInfoList.Count - 1
                End If
                If _currentSurfaceIndex(ii) < 0 Then
                    _currentSurfaceIndex(ii) = 0
                End If
            Next

            ' Groups 3D regions into overlap layers. A region counts as overlapping when one of
            ' its vertices lies inside a same-soil polygon of a region from startedIndex up to the
            ' one before it, and each region's OverlapIndex is the number of overlaps found up to
            ' and including it.
            If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Dim startedIndex As Integer = 0
                Dim overlapCount As Integer = 0
                'Find the number of overlap and the index
                For regionIndex = 1 To RegionInfoList.Count - 1 'we skip the first region (its a bounding box region)
                    Dim isOverlaped As Boolean = False
                    Dim currentRegion As OneRegion = RegionInfoList(regionIndex)
                    'we will test currentRegion polygon Vertex to guarantees that they are outside the previous region that has the same soil index
                    For polygonIndex = 0 To currentRegion.PolygonList.Count - 1 'polygon only exist for the original region
                        Dim currentPolygon As OneRegionPolygon = currentRegion.PolygonList(polygonIndex)
                        For vertexIndex = 0 To currentPolygon.nVertex - 1
                            ' Only regions since the last overlap are compared, because
                            ' startedIndex moves forward each time an overlap is found.
                            For regionIndex2 = startedIndex To regionIndex - 1
                                Dim previousRegion As OneRegion = RegionInfoList(regionIndex2)
                                'we will test currentRegion polygon Vertex to guarantees that they are outside the previous region that has the same soil index
                                For polygonIndex2 = 0 To previousRegion.PolygonList.Count - 1 'polygon only exist for the original region
                                    Dim previousPolygon As OneRegionPolygon = previousRegion.PolygonList(polygonIndex2)
                                    Dim sameSoil As Boolean = True
                                    ' Soil layers match only when every layer of the current
                                    ' region has an equal entry at the same position in the
                                    ' previous region; a current region with no layers always
                                    ' counts as matching.
                                    For ii = 0 To currentRegion.RegionLayerSoilIndex.Count - 1
                                        If previousRegion.RegionLayerSoilIndex.Count <= ii OrElse currentRegion.RegionLayerSoilIndex(ii) <> previousRegion.RegionLayerSoilIndex(ii) Then
                                            sameSoil = False
                                        End If
                                    Next
                                    ' Once isOverlaped is set, the remaining point tests are
                                    ' skipped, but the loops still run to their end.
                                    If isOverlaped = False AndAlso sameSoil Then
                                        If (SYMENIAUtilities.Geometry.PointInsidePolygonIncludeBoundary(previousPolygon.pVertex, previousPolygon.nVertex, currentPolygon.pVertex(vertexIndex).X, currentPolygon.pVertex(vertexIndex).Y, False, False, -1)) Then
                                            isOverlaped = True
                                        End If
                                    End If
                                Next
                            Next
                        Next
                    Next
                    ' Circles are tested by the four corners of their bounding square, centre plus
                    ' or minus radius, against each earlier region; unlike polygons, no soil match
                    ' is required.
                    For polygonIndex = 0 To currentRegion.CircleList.Count - 1
                        Dim currentPolygon As OneRegionCircle = currentRegion.CircleList(polygonIndex)
                        For regionIndex2 = startedIndex To regionIndex - 1
                            If isOverlaped = False Then
                                If (SYMENIAUtilities.Geometry.PointInsideCurrentRegion(SYSTEM_TYPE.THREE_DIMMENSION, Me.RegionInfoList, regionIndex2,
                                                           -1, currentPolygon.point0.X - currentPolygon.radius, currentPolygon.point0.Y - currentPolygon.radius, False, False)) Then
                                    isOverlaped = True
                                End If
                            End If
                            If isOverlaped = False Then
                                If (SYMENIAUtilities.Geometry.PointInsideCurrentRegion(SYSTEM_TYPE.THREE_DIMMENSION, Me.RegionInfoList, regionIndex2,
                                                           -1, currentPolygon.point0.X - currentPolygon.radius, currentPolygon.point0.Y + currentPolygon.radius, False, False)) Then
                                    isOverlaped = True
                                End If
                            End If
                            If isOverlaped = False Then
                                If (SYMENIAUtilities.Geometry.PointInsideCurrentRegion(SYSTEM_TYPE.THREE_DIMMENSION, Me.RegionInfoList, regionIndex2,
                                                           -1, currentPolygon.point0.X + currentPolygon.radius, currentPolygon.point0.Y - currentPolygon.radius, False, False)) Then
                                    isOverlaped = True
                                End If
                            End If
                            If isOverlaped = False Then
                                If (SYMENIAUtilities.Geometry.PointInsideCurrentRegion(SYSTEM_TYPE.THREE_DIMMENSION, Me.RegionInfoList, regionIndex2,
                                                           -1, currentPolygon.point0.X + currentPolygon.radius, currentPolygon.point0.Y + currentPolygon.radius, False, False)) Then
                                    isOverlaped = True
                                End If
                            End If
                        Next
                    Next
                    ' For example, if among regions 1 to 4 only region 3 is found overlapping,
                    ' regions 1 and 2 get OverlapIndex 0, regions 3 and 4 get 1, region 4 is
                    ' compared only against region 3, and _overlapCount becomes 2.
                    If isOverlaped Then
                        overlapCount += 1
                        startedIndex = regionIndex
                    End If
                    currentRegion.OverlapIndex = overlapCount
                Next
                _overlapCount = overlapCount + 1 'we preserved one for unoverlapped
            End If
            If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' Each surface is tested against its neighbours, with Nothing passed for the
                ' missing neighbour of the first and last surface; a single surface gets no test
                ' at all.
                If Me.SurfaceInfoList.Count > 1 Then
                    SurfaceInfoList(0).TestOverlappingSurfaces(Nothing, SurfaceInfoList(1))
                End If
                For surfaceIndex = 1 To Me.SurfaceInfoList.Count - 2
                    SurfaceInfoList(surfaceIndex).TestOverlappingSurfaces(SurfaceInfoList(surfaceIndex - 1), SurfaceInfoList(surfaceIndex + 1))
                Next
                If Me.SurfaceInfoList.Count > 1 Then
                    SurfaceInfoList(Me.SurfaceInfoList.Count - 1).TestOverlappingSurfaces(SurfaceInfoList(Me.SurfaceInfoList.Count - 2), Nothing)
                End If
            Else
                ' Outside 3D, region data and clipped 2D regions are rebuilt only when original
                ' region entities exist, but edges are always regenerated.
                If Me.OriginalRegionEntities IsNot Nothing Then
                    ConvertFromLegacy.RebuildRegionData(Me)
                    Clipped2dRegions = ModelGeometry.BuildClippedRegions(Me.OriginalRegionEntities, RegionInfoList)
                End If
                GenerateEdges()
            End If

            ' Dependent settings and features are refreshed only after the geometry above has been
            ' rebuilt.
            RecalculateICIsoSurfaceSettings()
            UpdateNetPercolationCoordinate()

            Me.ReCalculateTunnels()
            ' In 3D, river and well heights are set before ReCalculateWells runs.
            If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                SYMENIAUtilities.Geometry.Set_River_High(Me)
                SYMENIAUtilities.Geometry.Set_Well_High(Me)
            End If
            Me.ReCalculateWells()
        End Sub
    End Class
End Namespace
