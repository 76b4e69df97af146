Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant
Imports SYMENIA.SVSFEModels.Stresses
Imports SYMENIA.SVSFEModels.WalkerStructures
Imports SYMENIA.SVSFEModels.MaterialStructs
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.Transients
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels.EvneRa.Common.RFEM
Imports SYMENIA.SVSFEModels.EvneRa.Common.Utility
Imports SYMENIA.SVSFEModels.SYMENIAModelChecking

Namespace SVSFEModels
Partial Public Class SYMENIAFrontEndModelSource
    Inherits SYMENIADataSource


    ''' <summary>
    ''' The primary collection of solid features (Regions, Circles) in SYMENIA.
    ''' When serialized, an SYMENIA_EntityModel will have an XML element
    ''' which is an EntityCollection containing these features.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property BoundaryEntities() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            ' Every collection property below follows this pattern. It returns Nothing when no
            ' entity exists under its key, so callers must check for Nothing before using the
            ' collection.
            Dim entity As EntityBase = EntityFromKey(BOUNDARIES_COLLECTION_KEY)

            If Not entity Is Nothing Then
                ' This is an implicit conversion from EntityBase. An entity under this key that is
                ' not a GroupingEntity raises an InvalidCastException here instead of returning
                ' Nothing.
                grouping = entity
                Return grouping.Collection
            End If
            Return Nothing
        End Get
    End Property

#Region "Original Region (Polygon/Circle) Key Map"

    ''' <summary>
    ''' Clears out the original region map.
    ''' Aquires a lock on the map while clearing.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearOriginalRegionMap()
        ' Each member locks only for its own call. A sequence such as clear, then several adds,
        ' then a lookup is not atomic, and another thread can see the map part-filled.
        SyncLock _originalRegionMap
            ' The map is cleared in place rather than replaced. The map instance is the lock
            ' object for every member in this region, so swapping it would let readers lock a
            ' different object from writers.
            _originalRegionMap.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Aquires a lock on the map while adding the region to it.
    ''' For use on Original Region Map initialization and loading.
    ''' No generated keys, safer way to fill this map.
    ''' Just passes regionIndex, regionID, regionName (used only for debugging)
    ''' to the OriginalRegionMap
    ''' </summary>
    ''' <param name="regionIndex"></param>
    ''' <param name="regionID"></param>
    ''' <param name="regionName"></param>
    ''' <remarks>
    ''' Pre-fills the lookup table used by methods that take a currentRegionIndex
    ''' and currentItemIndex (currentBoundaryIndex) parameter.
    '''
    ''' Whenever possible, using any EntityCollection-based key is safer.
    ''' </remarks>
    Public Sub AddRegionToOriginalRegionMap(ByVal regionIndex As Integer,
                                        ByVal regionID As Integer,
                                        ByVal regionName As String)
        SyncLock _originalRegionMap
            _originalRegionMap.AddRegion(regionIndex, regionID, regionName)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Used by SVFlux file loads. Must not be used with new AcuMesh files
    ''' since they will have had the sign of their polygon point ids remapped
    ''' to be all negative to avoid collisions with valid (non-zero) region ids
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="regionIndex"></param>
    ''' <param name="regionID"></param>
    ''' <param name="regionName"></param>
    ''' <remarks></remarks>
    Public Sub AddRegionToOriginalRegionMap(
                                        ByVal key As Integer,
                                        ByVal regionIndex As Integer,
                                        ByVal regionID As Integer,
                                        ByVal regionName As String)
        SyncLock _originalRegionMap
            ' This overload takes the key from the caller instead of deriving it. The key must
            ' match what the lookup members below expect for the same region.
            _originalRegionMap.AddRegion(key, regionIndex, regionID, regionName)
        End SyncLock

    End Sub

    Public Sub AddPolygonToOriginalRegionMap(ByVal key As Integer,
                                        ByVal regionIndex As Integer,
                                        ByVal regionID As Integer,
                                        ByVal regionName As String,
                                        ByVal polygonID As Integer)
        SyncLock _originalRegionMap
            _originalRegionMap.AddPolygon(key, regionIndex, regionID, regionName, polygonID)
        End SyncLock
    End Sub

    Public Sub AddCircleToOriginalRegionMap(ByVal key As Integer,
                                        ByVal regionIndex As Integer,
                                        ByVal regionID As Integer,
                                        ByVal regionName As String,
                                        ByVal circleID As Integer)
        SyncLock _originalRegionMap
            _originalRegionMap.AddCircle(key, regionIndex, regionID, regionName, circleID)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Retuns the OneRegion containing the original region ID polygon 
    ''' indicated by the originalRegionKey.
    ''' If the originalRegionKey specifies a Circle instead, this property will return Nothing.
    ''' 
    ''' Aquires a lock on the map while performing this unit of work.
    ''' </summary>
    ''' <param name="originalRegionKey"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' orignialRegionKey is the regionID specified by the original model file, 
    ''' if positive, or the negative of the next polygonID (circleID) decremented by one.
    ''' </remarks>
    Public ReadOnly Property RegionFromOriginalRegionKey(ByVal originalRegionKey As Integer) As OneRegion
        Get
            SyncLock _originalRegionMap
                ' The model itself is passed in, so the map resolves the key against this model's
                ' current regions under the same lock.
                Return _originalRegionMap(Me, originalRegionKey)
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns the region index into RegionInfoList
    ''' which identifies the Region containing a polygon which originally had this
    ''' region ID.
    ''' Will return -1 if the orignalRegionKey identifies a circle (See RegionCircleFromRegionID)
    ''' or if no polygon had the orignalRegionKey as its region ID.
    ''' 
    ''' Aquires a lock on the map while performing this unit of work.
    ''' </summary>
    ''' <param name="originalRegionKey"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' orignialRegionKey is the regionID specified by the original model file, 
    ''' if positive, or the negative of the next polygonID (circleID) decremented by one.
    ''' </remarks>
    Public ReadOnly Property RegionIndexFromOriginalRegionKey(ByVal originalRegionKey As Integer) As Integer
        Get
            SyncLock _originalRegionMap
                Return _originalRegionMap.RegionIndexFromKey(Me, originalRegionKey)
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns the single OneRegionPolygon which originally specified the given original region ID, 
    ''' if it was positive. 
    ''' Otherwise returns Nothing.
    ''' Only Original Region Polygon IDs may be used to find a OneRegionPolygon with this method.
    '''
    ''' Aquires a lock on the map while performing this unit of work.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' orignialRegionKey is the regionID specified by the original model file, 
    ''' if positive, or the negative of the next polygonID (circleID) decremented by one.
    ''' </remarks>
    Public ReadOnly Property PolygonFromOriginalRegionKey(ByVal originalRegionKey As Integer) As OneRegionPolygon
        Get
            SyncLock _originalRegionMap
                Return _originalRegionMap.PolygonFromKey(Me, originalRegionKey)
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns the single OneRegionCircle which originally specified the given original region ID, 
    ''' if it was negative. 
    ''' Otherwise returns Nothing.
    ''' Only Original Region Circle IDs may be used to find a OneRegionCircle with this method.
    ''' 
    ''' Aquires a lock on the map while performing this unit of work.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' orignialRegionKey is the regionID specified by the original model file, 
    ''' if positive, or the negative of the next polygonID (circleID) decremented by one.
    ''' </remarks>
    Public ReadOnly Property CircleFromOriginalRegionKey(ByVal originalRegionKey As Integer) As OneRegionCircle
        Get
            SyncLock _originalRegionMap
                Return _originalRegionMap.CircleFromKey(Me, originalRegionKey)
            End SyncLock
        End Get
    End Property


    ''' <summary>
    ''' Returns the entity of the region
    ''' containing a RegionComponent with this Name.
    ''' This will match polygons or circles.
    ''' If no RegionComponent has this Name, returns Nothing.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EntityFromRegionName(ByVal regionName As String) As EntityBase
        Get
            SyncLock _originalRegionMap
                Return _originalRegionMap.EntityFromRegionName(Me, regionName)
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns the RegionInfoList reference to the OneRegion
    ''' containing a RegionComponent with this Name.
    ''' This will match polygons or circles.
    ''' If no RegionComponent has this Name, returns Nothing.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RegionFromName(ByVal regionName As String) As OneRegion
        Get
            SyncLock _originalRegionMap
                Return _originalRegionMap.RegionFromName(Me, regionName)
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns the maximum RegionID of all OneRegions in this
    ''' front-end model.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property MaxRegionID() As Integer
        Get
            SyncLock _originalRegionMap
                ' The value comes from the original region map, so it reflects whatever the map
                ' holds after the last clear and adds.
                Return _originalRegionMap.MaxRegionID
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns the number of regions in the original region ID map.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property NumRegions() As Integer
        Get
            SyncLock _originalRegionMap
                ' The count is of regions in the original region map, which is filled separately
                ' from RegionInfoList.
                Return _originalRegionMap.NumRegions
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns the number of original Polygon IDs in the original region ID map.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property NumPolygons() As Integer
        Get
            SyncLock _originalRegionMap
                Return _originalRegionMap.NumPolygons
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns the count of circles in the originalRegionIDMap.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property NumCircles() As Integer
        Get
            SyncLock _originalRegionMap
                Return _originalRegionMap.NumCircles
            End SyncLock
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Can be used to query for corresponding surfaces, and corresponding regions.
    ''' </summary>
    ''' <param name="surfaceKey"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Requires a linear search returning the first surface index with the matching
    ''' surfaceKey attribute.
    ''' </remarks>
    Public ReadOnly Property SurfaceFromSurfaceKey(ByVal surfaceKey As Integer) As OneSurface
        Get

            ' The loop is bounded by SurfaceInfoList but tests SurfaceEntities at the same index.
            ' The two lists must stay in the same order, and SurfaceEntities must be at least as
            ' long as SurfaceInfoList. The first surface with a matching Key wins, so a duplicate
            ' key is never reached.
            For i As Integer = 0 To SurfaceInfoList.Count - 1
                If SurfaceEntities(i).Key = surfaceKey Then
                    Return SurfaceInfoList(i)
                End If
            Next

            Return Nothing

        End Get
    End Property

    ''' <summary>
    ''' Based on the given original region key query for region index and the corresponding region based on the index
    ''' Then in region, query for the corresponding polygon or circle object
    ''' </summary>
    ''' <param name="originalRegionKey"></param>
    ''' <param name="aPolygon"></param>
    ''' <param name="aCircle"></param>
    ''' <returns>
    ''' True: polygon or circle
    ''' False: no region corresponding to the original region key are found
    ''' </returns>
    ''' <remarks></remarks>
    Public Function RegionPolygonOrCircleFromOriginalRegionKey(ByVal originalRegionKey As Integer, ByRef aPolygon As OneRegionPolygon, ByRef aCircle As OneRegionCircle) As Boolean
        ' The outputs are reset first so that a False result always leaves both as Nothing,
        ' whatever the caller passed in.
        aPolygon = Nothing
        aCircle = Nothing

        'Find polygon and circle
        Dim anOriginalPolygon As OneRegionPolygon = PolygonFromOriginalRegionKey(originalRegionKey)
        Dim anOriginalCircle As OneRegionCircle = CircleFromOriginalRegionKey(originalRegionKey)
        ' The polygon is tested before the circle, so if a key matched both, the polygon wins and
        ' aCircle stays Nothing. Both lookups run every time, and each takes the map lock on its
        ' own, so the pair is not one atomic read.
        If anOriginalPolygon IsNot Nothing Then
            aPolygon = anOriginalPolygon
            Return True
        ElseIf anOriginalCircle IsNot Nothing Then
            aCircle = anOriginalCircle
            Return True
        Else
            Return False
        End If
    End Function

    Public ReadOnly Property PolygonPointFromRegionIndexAndPointKey(ByVal regionIndex As Integer, ByVal pointKey As Integer) As OneRegionPoint
        Get
            ' An out-of-range region index returns Nothing instead of throwing.
            If regionIndex < 0 OrElse regionIndex >= RegionInfoList.Count Then
                Return Nothing
            End If

            Dim oneRegion As OneRegion = RegionInfoList(regionIndex)

            If oneRegion.PolygonList.Count > 0 Then
                ' Only the first polygon of the region is searched. The first vertex whose Key
                ' matches is returned.
                Dim onePolygon = oneRegion.PolygonList(0)                'In 2D problem or slice the region only has one polygon
                For pointIndex As Integer = 0 To onePolygon.nVertex - 1 'Identify the polygon point in polygon
                    Dim onePoint = onePolygon.pVertex(pointIndex)
                    If onePoint.Key = pointKey Then
                        Return onePoint
                    End If
                Next
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property CirclePointFromRegionIndexAndPointKey(ByVal regionIndex As Integer, ByVal pointKey As Integer) As OneRegionPoint
        Get
            ' An out-of-range region index returns Nothing instead of throwing.
            If regionIndex < 0 OrElse regionIndex >= RegionInfoList.Count Then
                Return Nothing
            End If

            Dim oneRegion As OneRegion = RegionInfoList(regionIndex)

            If oneRegion.CircleList.Count > 0 Then
                Dim oneCircle = oneRegion.CircleList(0)                'In 2D problem or slice the region only has one circle
                ' Only point0 of the first circle is compared with pointKey; no other circle point
                ' is examined.
                If oneCircle.point0.Key = pointKey Then
                    Return oneCircle.point0
                End If
            End If
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' A group entity with children of type PiezometricSurface, PiezometricDepth, or PiezometricElevation.
    ''' Can be a the shallow reference holder of piezometers (A decorator of MemberedEntityHolder)
    ''' or an instance of PiezometricSurfaceCollection holder.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property PiezometricSurfaces() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(PIEZOMETRIC_SURFACE_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If
            Return Nothing
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property BackEndSlices() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(BACKEND_SLICE_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If
            Return Nothing
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property FEAStates() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(BACKEND_ZONE_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property FEAState(ByVal stateIndex As Integer) As EntityCollection
        Get
            ' FEAStates performs a fresh key lookup on each read. This guard and the indexing
            ' below look it up separately.
            If FEAStates Is Nothing Then
                Return Nothing
            End If

            ' stateIndex is zero-based here, unlike lngState in GetTotalNumberOfNodes.
            Dim grouping As GroupingEntity = FEAStates(stateIndex)
            Return grouping.Collection
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property SitePhotos() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(SITE_PHOTO_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' General Isosurfaces do not yet have a draw order.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property GeneralIsoSurfaces() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(GENERAL_ISOSURFACE_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Contour Isosurfaces have a drawing order.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property ContourIsoSurfaces() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(CONTOUR_ISOSURFACE_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If
            Return Nothing
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property SlipPlanes() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(SLIP_PLANES_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Holds all of the MaterialMeshEntities used by this Model.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property MaterialMeshes() As EntityCollection
        Get
            ' The grouping is fetched already typed, so this property needs no separate cast step.
            Dim grouping As GroupingEntity = GetEntityNonSync(Of GroupingEntity)(MATERIAL_MESH_COLLECTION_KEY)

            If Not grouping Is Nothing Then
                Return grouping.Collection
            End If

            Return Nothing
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property SlopeReinforcements() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(SLOPE_REINFORCEMENTS_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If

            Return Nothing
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property SpecifiedSlips2D() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(SPECIFIED_SLIPS2D_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If

            Return Nothing
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property ExternalLoads() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(EXTERNAL_LOADS_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If

            Return Nothing
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property TempFoSGridParts() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(TEMP_FOS_GRIDS_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If

            Return Nothing
        End Get
    End Property

    'Internal Boundary Lines
    <XmlIgnore()>
    Public ReadOnly Property InternalBoundaryEntities() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(INTERNAL_BOUNDARY_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If
            Return Nothing
        End Get
    End Property

    'Crease Singularities
    <XmlIgnore()>
    Public ReadOnly Property CreaseLineEntities() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(CREASE_LINE_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If
            Return Nothing
        End Get
    End Property

    'Meshing Lines
    <XmlIgnore()>
    Public ReadOnly Property MeshLineEntities() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(MESH_LINE_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If
            Return Nothing
        End Get
    End Property

    Public Function GetSpecificFeatureEntityList(featureType As GeneralDEF.FEATURE_TYPE) As EntityCollection
        Select Case featureType
            Case GeneralDEF.FEATURE_TYPE.InternalBoundaryLine
                Return InternalBoundaryEntities
            Case GeneralDEF.FEATURE_TYPE.MeshLine
                Return MeshLineEntities
            Case GeneralDEF.FEATURE_TYPE.CreaseLine
                Return CreaseLineEntities
            ' Any feature type not listed falls back to the internal boundary collection rather
            ' than returning Nothing.
            Case Else
                Return InternalBoundaryEntities
        End Select

    End Function

    <XmlIgnore()>
    Public ReadOnly Property RiverEntities() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(RIVER_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If

            Return Nothing
        End Get
    End Property
    <XmlIgnore()>
    Public ReadOnly Property TunnelEntities() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(TUNNEL_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If

            Return Nothing
        End Get
    End Property
    <XmlIgnore()>
    Public ReadOnly Property WellEntities() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(WELL_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If

            Return Nothing
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property GeoProMeshes() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(GEOPRO_MESH_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If

            Return Nothing
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property FoSBandEntities() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            Dim entity As EntityBase = EntityFromKey(FOS_BAND_COLLECTION_KEY)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If

            Return Nothing
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property SlopeResultSlicePolygons() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            ' Only the entity stored under the base key itself is looked up here.
            Dim entity As EntityBase = EntityFromKey(SLOPE_RESULT_SLICE_POLYS_KEY_BASE)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If

            Return Nothing
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property SlopeResultSliceLineSegments() As EntityCollection
        Get
            Dim grouping As GroupingEntity
            ' Only the entity stored under the base key itself is looked up here.
            Dim entity As EntityBase = EntityFromKey(SLOPE_RESULT_SLICE_SEGS_KEY_BASE)

            If Not entity Is Nothing Then
                grouping = entity
                Return grouping.Collection
            End If

            Return Nothing
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property SAFEStressFieldPointsEntity() As GeometryNode
        Get
            Return EntityFromKey(SAFE_STRESS_FIELD_POINTS_KEY)
        End Get
    End Property

    ''' <summary>
    ''' The Mesh entity used only for Slope Analysis.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property SlopeMesh() As GeometryNode
        Get
            Return EntityFromKey(SLOPE_MESH_KEY)
        End Get
    End Property

    ''' <summary>
    ''' WARNING !!!
    ''' This only works with the DELETED! (invisible) internal back-end mesh on the front-end model!
    ''' Since this mesh is actually an internal structure of a slope model, different from the unrefined slope mesh
    ''' which is added through the SlopeMesh Property, this is used ONLY for FoS Regions on XY planes.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' This critical mass is also used to draw the zone polygons.
    ''' </remarks>
    <XmlIgnore()>
    Public ReadOnly Property CriticalMass() As ZoneNode
        Get
            Return EntityFromKey(CRITICAL_MASS_KEY)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property CriticalMassTemporarySelection() As GeometryNode
        Get
            Return EntityFromKey(CRITICAL_MASS_TEMPORARY_SELECTION_KEY)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property CriticalMassCutoutMesh() As GeometryNode
        Get
            Return EntityFromKey(CRITICAL_MASS_CUTOUT_MESH_KEY)
        End Get
    End Property

    ''' <summary>
    ''' Deprecated. Migrate... to use SearchGridEntity.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property SearchGridSelectionPoints() As GeometryNode
        Get
            Return EntityFromKey(SEARCH_GRID_SELECTION_POINTS_KEY)
        End Get
    End Property

    ''' <summary>
    ''' Deprecated. Migrate... to use TangentPlaneEntity.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property TangentPlaneSelectionPoints() As GeometryNode
        Get
            Return EntityFromKey(TANGENT_PLANE_SELECTION_POINTS_KEY)
        End Get
    End Property


    ''' <summary>
    ''' The original defined axis point (AXIS_POINT_KEY) used by the search grid, 
    ''' tangent plane, and slope direction.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property AxisPointEntity() As GeometryNode
        Get
            Return EntityFromKey(AXIS_POINT_KEY)
        End Get
    End Property

    ''' <summary>
    ''' This is the front-end model's user-visible total search grid, grid entity lines not including the axis point...
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property SearchGridEntity() As GeometryNode
        Get
            Return EntityFromKey(SEARCH_GRID_KEY)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property FoSGridEntity() As ZoneNode
        Get
            Return EntityFromKey(FOS_GRID_KEY)
        End Get
    End Property

    ''' <summary>
    ''' This is the user-visible tangent plane, as three selection points, and front-end triangle polygon area.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property TangentPlaneEntity() As GeometryNode
        Get
            Return EntityFromKey(TANGENT_PLANE_KEY)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property RadiusGridEntity() As GeometryNode
        Get
            Return EntityFromKey(RADIUS_GRID_KEY)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property EntryLineEntity() As GeometryNode
        Get
            Return EntityFromKey(ENTRY_LINE_KEY)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property ExitLineEntity() As GeometryNode
        Get
            Return EntityFromKey(EXIT_LINE_KEY)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property EllipsoidEntity() As GeometryNode
        Get
            Return EntityFromKey(ELLIPSOID_KEY)
        End Get
    End Property

    ''' <summary>
    ''' This is the user-visible total slope direction arrow, graphic arrow entity not including the axis point...
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property SlopeDirectionEntity() As GeometryNode
        Get
            Return EntityFromKey(SLOPE_DIRECTION_KEY)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property SAFESearchBoundaryEntity() As GeometryNode
        Get
            Return EntityFromKey(SAFE_SEARCH_BOUNDARY_KEY)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property SlopeDirectionCriticalEntity() As GeometryNode
        Get
            Return EntityFromKey(SLOPE_DIRECTION_CRITICAL_KEY)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property SearchWedgeEntity() As SearchWedge
        Get
            Return EntityFromKey(SEARCH_WEDGE_KEY)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property SlopeSearch3DLineEntity() As GeometryNode
        Get
            Return EntityFromKey(SLOPE_SEARCH_3D_LINE_KEY)
        End Get
    End Property


    Public ReadOnly Property GroundSegmentsTop() As GroundSegmentsCache
        Get
            Return _groundSegmentsTop
        End Get
    End Property
    Public ReadOnly Property GroundSegmentsBot() As GroundSegmentsCache
        Get
            Return _groundSegmentsBot
        End Get
    End Property

    ''' <summary>
    ''' A masswise representation of borehole data included with this
    ''' FrontEndModel.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BlockModel() As SYMENIA.Model.BlockModel.ICategoricalBlockModel(Of String)
        Get
            ' The property is read once into a local, so the Nothing test and the Model read use
            ' the same entity.
            Dim mod_ent As SYMENIA.Model.BlockModel.BlockModelEnt = BlockModelEnt
            If mod_ent Is Nothing Then
                Return Nothing
            Else
                Return mod_ent.Model
            End If
        End Get
    End Property


    <XmlIgnore()>
    Public Property BlockModelEnt() As SYMENIA.Model.BlockModel.BlockModelEnt
        Get
            Return GetEntityNonSync(Of SYMENIA.Model.BlockModel.BlockModelEnt)(BLOCK_MODEL_DISPLAY_KEY)
        End Get
        Set(value As SYMENIA.Model.BlockModel.BlockModelEnt)
            ' Any existing block model entity is removed before adding, so at most one is kept
            ' under BLOCK_MODEL_DISPLAY_KEY. Setting Nothing just removes it.
            UserEntities.RemoveByKey(BLOCK_MODEL_DISPLAY_KEY)
            If value IsNot Nothing Then
                UserEntities.Add(value)
            End If
        End Set
    End Property

    <XmlIgnore()>
    Public ReadOnly Property Pseudo3DModelLocations() As Pseudo3DColumns
        Get
            ' TryCast returns Nothing both when the key is absent and when the entity under it is
            ' of another type.
            Return TryCast(EntityFromKey(PSEUDO3D_MODEL_LOCATIONS_KEY), Pseudo3DColumns)
        End Get
    End Property

    ''' <summary>
    ''' Depositional Surfaces are an array of GeometryNodes, which can belong to a back-end material or stage as "New"
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public ReadOnly Property DepositionalSurfaces(ByVal i As Integer) As GeometryNode
        Get
            ' The item at i is cast with TryCast, so an item that is not a GeometryNode yields
            ' Nothing rather than an exception.
            Return TryCast(TryCast(EntityFromKey(DEPOSITIONAL_SURFACES_GROUPING_KEY), GroupingEntity).Collection.Item(i), GeometryNode)
        End Get
    End Property
    <XmlIgnore()>
    Public ReadOnly Property DepositionalSurfaces() As GroupingEntity
        Get
            Return TryCast(EntityFromKey(DEPOSITIONAL_SURFACES_GROUPING_KEY), GroupingEntity)
        End Get
    End Property

    ''' <summary>
    ''' This should be used rather than accessing _currentSolver directly
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CurrentSolver() As GlobalSettings.SOLVER
        ' Reading through this function keeps every caller on the same solver value that the
        ' initial-condition calls use.
        Return _currentSolver
    End Function

    ''' <summary>
    ''' CurrentSolver is one of the arguments Set_InitialConditionBC and Get_InitialConditionBC pass
    ''' in. Changing it changes which initial-condition entry those calls address.
    ''' </summary>
    Public Sub SetCurrentSolver(selSolver As GlobalSettings.SOLVER)
        _currentSolver = selSolver
    End Sub

    ''' <summary>
    ''' Check if the current situation meets the requirements so that spatial variability showing is valid for flux or slope
    ''' </summary>
    ''' <remarks></remarks>
    ''' <return>
    ''' True: valid
    ''' False: invalid
    ''' </return>
    Public Function IsSpatialVariabilityValid(ByRef randomFieldSettings As RandomField_Settings, ByRef randomFieldParameter As RandomField_Parameters, ByRef currentSoil As OneSoil) As Boolean
        ' Each check is chained with AndAlso, so once a step is False the later steps are not
        ' evaluated. That keeps a missing settings object from being dereferenced by the next
        ' line.
        Dim blnCheckResult As Boolean = True
        ' The ByRef outputs are cleared first, so an early False leaves all three as Nothing. A
        ' False from the two final checks still leaves them filled in.
        randomFieldSettings = Nothing
        randomFieldParameter = Nothing
        currentSoil = Nothing

        ' The result depends on which program is running. Any SoftwareID other than these two
        ' returns False with every output still Nothing.
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
            blnCheckResult = blnCheckResult AndAlso GlobalModelSettings.FluxModelSettings IsNot Nothing
            blnCheckResult = blnCheckResult AndAlso GlobalModelSettings.FluxModelSettings.RandomFieldSettings IsNot Nothing
            blnCheckResult = blnCheckResult AndAlso GlobalModelSettings.FluxModelSettings.SpatialVariabilityType = SPATIAL_VARIABILITY_TYPE.Two_D
            If Not blnCheckResult Then Return False

            ' The flux branch never assigns randomFieldParameter, so callers on this path always
            ' receive Nothing for it.
            currentSoil = Me.SoilByKey(GlobalModelSettings.FluxModelSettings.RandomFieldSettings.currentSoilIndex)
            If currentSoil Is Nothing Then Return False
            randomFieldSettings = GlobalModelSettings.FluxModelSettings.RandomFieldSettings

            ' ShowContour is written onto the settings handed back to the caller. When
            ' Check_OneSoilUsed reports False for this soil, the final check below turns the whole
            ' result False.
            randomFieldSettings.ShowContour = GeneralCode.Check_OneSoilUsed(currentSoil.SoilIndex, RegionInfoList, SurfaceInfoList, SystemType)

        ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
            blnCheckResult = blnCheckResult AndAlso GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing
            blnCheckResult = blnCheckResult AndAlso GlobalModelSettings.SlopeAnalysisSettings.RandomFieldSettings IsNot Nothing
            ' currentParameterIndex is checked before it is used to index RandomFieldParameters at
            ' the end of this branch. The flux branch makes no such check because it reads no
            ' parameter.
            blnCheckResult = blnCheckResult AndAlso GlobalModelSettings.SlopeAnalysisSettings.RandomFieldSettings.currentParameterIndex >= 0
            blnCheckResult = blnCheckResult AndAlso GlobalModelSettings.SlopeAnalysisSettings.SpatialVariabilityType = SPATIAL_VARIABILITY_TYPE.Two_D
            If Not blnCheckResult Then Return False

            currentSoil = SoilByKey(GlobalModelSettings.SlopeAnalysisSettings.RandomFieldSettings.currentSoilIndex)
            If currentSoil Is Nothing Then Return False
            randomFieldSettings = GlobalModelSettings.SlopeAnalysisSettings.RandomFieldSettings
            randomFieldSettings.ShowContour = GeneralCode.Check_OneSoilUsed(currentSoil.SoilIndex, RegionInfoList, SurfaceInfoList, SystemType)
            ' The parameter is taken from the soil looked up by currentSoilIndex, not from the
            ' settings object itself.
            randomFieldParameter = currentSoil.ProbStatData.RandomFieldParameters(randomFieldSettings.currentParameterIndex)
        Else
            Return False
        End If

        ' Both branches end here. Contouring must be on and the soil index must not be negative
        ' for the check to pass.
        blnCheckResult = blnCheckResult AndAlso randomFieldSettings.ShowContour
        blnCheckResult = blnCheckResult AndAlso Not randomFieldSettings.currentSoilIndex < 0

        Return blnCheckResult
    End Function

    Public Function GeometryCount() As Integer
        Dim result As Integer = 0

        ' Polygons and circles are counted together across all regions. For example, one region
        ' with 1 polygon and another with 1 polygon and 2 circles gives 4.
        For indexRegion As Integer = 0 To RegionInfoList.Count - 1
            Dim oneRegion As OneRegion = RegionInfoList(indexRegion)
            result += (oneRegion.PolygonList.Count + oneRegion.CircleList.Count)
        Next

        Return result
    End Function

    Public Function GetTotalNumberOfNodes(ByVal lngState As Integer) As Integer

        ' OrElse keeps Count from being read when the collection is missing. A state number above
        ' Count gives 0 nodes rather than an exception.
        If FEAStates Is Nothing OrElse FEAStates.Count < lngState Then
            Return 0
        Else
            ' lngState is one-based here: state 1 reads FEAStates(0). With three states, lngState
            ' 3 reads index 2 and lngState 4 returns 0. FEAState(stateIndex) below is zero-based
            ' instead.
            Dim zoneEnt As AcuMeshFEAState = FEAStates(lngState - 1)
            Return zoneEnt.NodeCount
        End If

    End Function

    ''' <summary>
    ''' represents the entire Initial Condition settings for both Flux, and Stress. 
    ''' it is the source of truth against user input on initial conditions.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlElement("Initial_Condition_Settings")>
    Public Property InitialConditionSettings As SYMENIAInitialConditions
        Get
            Return _initialConditionSettings
        End Get
        Set(value As SYMENIAInitialConditions)
            ' The whole settings object is replaced. Set_InitialConditionBC and
            ' Get_InitialConditionBC read through this property, so they act on whatever object
            ' was set last.
            _initialConditionSettings = value ' _initialConditionSettings should, from now on be updated only via this setter.
        End Set
    End Property

    ''' <summary>
    ''' Sets the value of an initial condition setting via the SYMENIAInitialConditions.
    ''' </summary>
    ''' <param name="icProcess"></param>
    ''' <param name="intBNIndex"></param>
    ''' <param name="intBCSurfaceIndex"></param>
    ''' <param name="theBCICVariable"></param>
    ''' <param name="theBCICType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Set_InitialConditionBC(icProcess As SYMENIAInitialConditions.IC_VARIABLE_TYPE, intBNIndex As Integer,
                                       intBCSurfaceIndex As Integer, theBCICVariable As SYMENIAInitialConditions.IC_VARIABLE,
                                       theBCICType As SYMENIAInitialConditions.INITIAL_CONDITION_TYPES) As SYMENIAInitialConditions.INITIAL_CONDITIONS

        ' Set and Get address the same entry using the same process, solver, transient and
        ' consolidation arguments. They differ only in the variable and type passed; Get passes
        ' NONE for both.
        Return Me.InitialConditionSettings(icProcess, Me.CurrentSolver, Me.TransientProblem, Me.HasGeneralConsolidation, Me.HasSaturatedLargeStrainConsolidation, intBNIndex, intBCSurfaceIndex, theBCICVariable, theBCICType, False)


    End Function

    ''' <summary>
    ''' Gets the value of an initial condition from the SYMENIAInitialConditions.
    ''' </summary>
    ''' <param name="icProcess"></param>
    ''' <param name="intBNIndex"></param>
    ''' <param name="intBCSurfaceIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Get_InitialConditionBC(icProcess As SYMENIAInitialConditions.IC_VARIABLE_TYPE, intBNIndex As Integer,
                                       intBCSurfaceIndex As Integer) As SYMENIAInitialConditions.INITIAL_CONDITIONS

        Return Me.InitialConditionSettings(icProcess, Me.CurrentSolver, Me.TransientProblem, Me.HasGeneralConsolidation, Me.HasSaturatedLargeStrainConsolidation, intBNIndex, intBCSurfaceIndex, SYMENIAInitialConditions.IC_VARIABLE.NONE, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE, False)

    End Function

End Class

End Namespace
