' Holds the settings and results of a pseudo-3D deposition model: grid column counts, stored keys
' for the ground surface and pit boundary, the list of filling and quiescent stages, consolidation
' boundary conditions, display flags, and a list of SolutionPoint snapshots of layer elevations on
' an X-by-Y column grid. Keys and scalar settings are serialized, while the GeometryNode
' references they point to are XmlIgnore and are resolved by SetGeometry after loading.
' InitializeSolutionPoints builds one snapshot per stage from the filling data, then refreshes the
' frame counters that also size RegionElevations. Unsaved changes are tracked per SolutionPoint
' and collected by NeedsSaving and MarkAsSaved.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SYMENIAEntities

Namespace SVSFEModels.Pseudo3D


    ''' <summary>
    ''' Serializable, with XML attributes choosing what persists: stored keys, stage data and
    ''' solution points are written, while resolved geometry references are skipped and must be
    ''' rebuilt through SetGeometry once loading is done. The 3D elevation arrays persist as strings
    ''' through the XML companion properties.
    ''' </summary>
    <Serializable()> Public Class Pseudo3DModelSettings


#Region "Public Enum"
        <Serializable()> Public Enum MODEL_LOCATION_TYPE
            GRID_SPACING = 3
        End Enum

        <Serializable()> Public Enum ConsolidationApproachType
            INSTANTANEOUS_FILLING = 0
            UPDATED_FILLING = 1
        End Enum

        <Serializable()> Public Enum SETTLEMENT_APPROACH
            NONE
            CONSOLIDATION
        End Enum

        <Serializable()> Public Enum StageActionType
            FILLING = 0
            QUIESCENT = 1
        End Enum
#End Region 'Public Enum

#Region "Constructwors"
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Picks a default boundary region from the data source. Region keys come back in sorted
        ''' order. Names containing "Default" are skipped. The first remaining region whose region
        ''' index is 0 is taken as the boundary. If none qualifies, _boundaryKey stays at -1.
        ''' </summary>
        Public Sub New(datasource As SYMENIAFrontEndModelSource)
            'get the key to the material region
            Dim regionDict = New SortedDictionary(Of String, Integer)
            datasource.RecursiveFindGeometryByType(GeometryNode.GEOMETRY_DATA_TYPE.REGION, regionDict)
            For Each kvp As KeyValuePair(Of String, Integer) In regionDict
                Dim node As GeometryNode = datasource.EntityFromKey(kvp.Value)
                If kvp.Key.Contains("Default") Then
                    Continue For
                Else
                    Dim indx = datasource.RegionIndexFromOriginalRegionKey(kvp.Value)
                    Dim regionName As String = CType(datasource.RegionInfoList(indx), OneRegion).RegionName

                    ' The loop stops at the first match, so any later region that also maps to
                    ' index 0 is ignored.
                    If indx = 0 Then
                        _boundaryKey = kvp.Value
                        Exit For
                    End If
                End If
            Next kvp
            ' Runs after the search whether or not a boundary was found.
            datasource.RebuildEntityLookupCache()
        End Sub

        ''' <summary>
        ''' Only the solution points are copied from s, through MemberCopy. Every other setting
        ''' keeps its field default.
        ''' </summary>
        Public Sub New(s As Pseudo3DModelSettings)
            Me.MemberCopy(s)
        End Sub

#End Region 'Constructor

#Region "Public Types"
        ''' <summary>
        ''' Structure used for storing height (elevation) vs volume data at various time steps
        ''' </summary>
        Public Structure VolumeVsHeightData
            Public vol As Double
            Public height As Double
            Public Sub New(v As Double, h As Double)
                vol = v
                height = h
            End Sub
        End Structure

#End Region 'Public Types

#Region "Private Properties"
        ''' <summary>
        ''' Column counts set the first two dimensions of every SolutionPoint elevation array and of
        ''' RegionElevations. With 10 by 10, the x and y indices run from 0 to 9.
        ''' </summary>
        Private _numXColumns As Integer = 10  ' number of columns along the x-axis
        Private _numYColumns As Integer = 10  ' number of columns along the  y-axis
        Private _maximumNumberOfColumns As Integer = 200
        Private _relativeError As Double = 0.001
        Private _absoluteError As Double = Double.MaxValue
        ''' <summary>
        ''' -1 means no ground surface is chosen. SetGeometry only resolves it when it is 0 or more,
        ''' and GetGroundSurfaceEntityKey returns -1 straight away for it. The value is a surface
        ''' info key, not an entity key.
        ''' </summary>
        Private _groundSurfaceKey As Integer = -1
        Private _groundSurfaceName As String = ""
        ''' <summary>
        ''' -1 means no boundary. The datasource constructor may fill it, and SetGeometry skips
        ''' negative values.
        ''' </summary>
        Private _boundaryKey As Integer = -1
        Private _boundaryName As String = ""
        Private _boundarySubdividedKey As Integer = -1
        ''' <summary>
        ''' The ordered stage list drives the solution points, the frame counters, the output times
        ''' and the deposition point lookup, so its order matters to all of them.
        ''' </summary>
        Private _depositionFillingData As New List(Of FillingData)


        'Input Entities
        Private _groundSurface As GeometryNode 'surface describing the bottom of the model
        ''' <summary>
        ''' Set only by SetGeometry from the stored keys. It is not serialized, so it is Nothing
        ''' after loading until SetGeometry runs.
        ''' </summary>
        Private _boundaryRegion As GeometryNode 'region that defines the boundary of the pit and the subdivisions to be used for deposition modeling
        Private _boundaryRegionSubvided As GeometryNode 'region that defines the boundary of the pit and the subdivisions to be used for deposition modeling
        Private _depositionPoints As List(Of GeometryNode) 'list of point data that defined the deposition points.

        Private _allZones As New List(Of Zoned)
        Private _unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC
        Private _timeUnit As String = "day"
        Private _geometricError As Double = 5 ' percent

        'consolidation approach.
        Private _includeConsolidation As Boolean = True
        Private _consolidationApproach As ConsolidationApproachType = ConsolidationApproachType.INSTANTANEOUS_FILLING

        Private _topBCType As SVSBCSettings.USER_BC_TYPE = SVSBCSettings.USER_BC_TYPE.NULL
        Private _bottomBCType As SVSBCSettings.USER_BC_TYPE = SVSBCSettings.USER_BC_TYPE.NULL
        Private _topBCConstant As Double = Double.MinValue
        Private _bottomBCConstant As Double = Double.MinValue
        Private _plotOutputIncrement As Double = 0

#End Region 'Private Properties

#Region "Public Properties"

        ''' <summary>
        ''' Replacing the list does not refresh the filling and quiescent counters. Call
        ''' UpdateSolutionPointCounters or InitializeSolutionPoints afterwards so
        ''' NumberOfFillingFrames matches.
        ''' </summary>
        Public Property DepositionalFillingData As List(Of FillingData)
            Get
                Return _depositionFillingData
            End Get
            Set
                _depositionFillingData = value
            End Set
        End Property

        ''' <summary>
        ''' Changing the count does not resize existing arrays. RegionElevations is only allocated
        ''' while it is Nothing, and SolutionPoint arrays are sized when created, so
        ''' InitializeSolutionPoints must be rerun after a change.
        ''' </summary>
        Public Property NumXColumns As Integer
            Get
                Return _numXColumns
            End Get
            Set
                If _numXColumns <> value Then
                    _numXColumns = value
                End If
            End Set
        End Property

        Public Property NumYColumns As Integer
            Get
                Return _numYColumns
            End Get
            Set
                If _numYColumns <> value Then
                    _numYColumns = value
                End If
            End Set
        End Property

        Public Property MaximumNumberOfColumns As Integer
            Get
                Return _maximumNumberOfColumns
            End Get
            Set
                If _maximumNumberOfColumns <> value Then
                    _maximumNumberOfColumns = value
                End If
            End Set
        End Property

        Public Property AbsoluteError As Double
            Get
                Return _absoluteError
            End Get
            Set
                _absoluteError = value
            End Set
        End Property

        Public Property RelativeError As Double
            Get
                Return _relativeError
            End Get
            Set
                _relativeError = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the surface info key, which GetGroundSurfaceEntityKey maps to the entity key that
        ''' SetGeometry actually loads.
        ''' </summary>
        Public Property GroundOneSurfaceKey As Integer
            Get
                Return _groundSurfaceKey
            End Get
            Set
                _groundSurfaceKey = value
            End Set
        End Property

        Public Property GroundSurfaceName As String
            Get
                Return _groundSurfaceName
            End Get
            Set
                _groundSurfaceName = value
            End Set
        End Property

        Public Property BoundaryKey As Integer
            Get
                Return _boundaryKey
            End Get
            Set
                _boundaryKey = value
            End Set
        End Property

        Public Property BoundarySubdividedKey As Integer
            Get
                Return _boundarySubdividedKey
            End Get
            Set
                _boundarySubdividedKey = value
            End Set
        End Property

        Public Property BoundaryName As String
            Get
                Return _boundaryName
            End Get
            Set
                _boundaryName = value
            End Set
        End Property

        Public Property ModelLocationsVisible As Boolean
            Get
                Return _modelLocationsVisible
            End Get
            Set
                _modelLocationsVisible = value
            End Set
        End Property

        Public Property DepositionalSurfacesVisible As Boolean
            Get
                Return _depositionalSurfacesVisible
            End Get
            Set
                _depositionalSurfacesVisible = value
            End Set
        End Property

        Public Property DepositionalSurfacesShowWireframe As Boolean
            Get
                Return _depositionalSurfacesShowWireframe
            End Get
            Set
                _depositionalSurfacesShowWireframe = value
            End Set
        End Property

        Public Property DepositionalSurfacesCropWithPit As Boolean
            Get
                Return _depositionalSurfacesCropWithPit
            End Get
            Set
                _depositionalSurfacesCropWithPit = value
            End Set
        End Property

        Public Property DepositionalSurfacesShowContourLabels As Boolean
            Get
                Return _depositionalSurfacesShowContourLabels
            End Get
            Set
                _depositionalSurfacesShowContourLabels = value
            End Set
        End Property

        Public Property DepositionalSurfacesOpacity As Integer
            Get
                Return _depositionalSurfacesOpacity
            End Get
            Set
                _depositionalSurfacesOpacity = value
            End Set
        End Property

        Public Property PlotOutputIncrement As Double
            Get
                Return _plotOutputIncrement
            End Get
            Set
                _plotOutputIncrement = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as an XML attribute, so the enum member name appears in the saved settings.
        ''' </summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property ConsolidationApproach As ConsolidationApproachType
            Get
                Return _consolidationApproach
            End Get
            Set
                If _consolidationApproach <> value Then
                    _consolidationApproach = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Read-only and Nothing until SetGeometry finds the ground surface, so callers such as
        ''' GetMinMaxPitNodeWithinBoundary must run after SetGeometry.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property GroundSurface As GeometryNode
            Get
                Return _groundSurface
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property BoundaryRegion As GeometryNode
            Get
                Return _boundaryRegion
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property BoundaryRegionSubdivided As GeometryNode
            Get
                Return _boundaryRegionSubvided
            End Get
        End Property

        ''' <summary>
        ''' Filled by SetGeometry with one entry per filling stage, in stage order. An entry is
        ''' Nothing where its stage's key did not resolve.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property DepositionPoints As List(Of GeometryNode)
            Get
                Return _depositionPoints
            End Get
        End Property

        Public Property HeightData As List(Of Double)
            Get
                Return _heightData
            End Get
            Set
                _heightData = value
            End Set
        End Property

        Public Property VolumeData As List(Of Double)
            Get
                Return _volumeData
            End Get
            Set
                _volumeData = value
            End Set
        End Property

        Public Property SolutionPoints As List(Of SolutionPoint)
            Get
                Return _solutionPoints
            End Get
            Set
                _solutionPoints = value
            End Set
        End Property

        Public Property AllZones As List(Of Zoned)
            Get
                Return _allZones
            End Get
            Set
                _allZones = value
            End Set
        End Property

        ''' <summary>
        ''' Allocated lazily on first read, using the column counts and NumberOfFillingFrames in
        ''' effect at that moment. Later changes to those values do not reallocate it unless it is
        ''' set back to Nothing.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property RegionElevations As Double(,,)
            Get
                If _regionElevations Is Nothing Then
                    ' VB array bounds are upper bounds, so 10 by 10 columns with 3 filling frames
                    ' gives a 10 x 10 x 4 array. The last dimension holds one slot more than the
                    ' number of filling frames.
                    _regionElevations = New Double(_numXColumns - 1, _numYColumns - 1, Me.NumberOfFillingFrames) {}
                End If
                Return _regionElevations
            End Get
            Set
                Me._regionElevations = Value
            End Set
        End Property

        ''' <summary>
        ''' Reads the backing field directly, so serializing does not trigger the lazy allocation in
        ''' RegionElevations. An array that was never allocated is passed to the conversion as
        ''' Nothing.
        ''' </summary>
        <Xml.Serialization.XmlElement("RegionElevations")>
        Public Property XMLRegionElevations As String
            Get
                Return Conversion.Array3DToString(Me._regionElevations, -1)
            End Get
            Set
                Me._regionElevations = Conversion.StringToArray3D_Double(Value)
            End Set
        End Property

        ''' <summary>
        ''' Will get the number of layer up to a fillingDataIndex. This can be used, for example, 
        ''' to get the number of layers at a given stage in the modeling.
        ''' </summary>
        ''' <param name="fillingDataIndex">The index of the time stage being referred to</param>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property CurrentNumberOfLayers(fillingDataIndex As Integer) As Integer
            Get
                ' Counts only FILLING stages from index 0 through fillingDataIndex inclusive. For
                ' stages FILLING, QUIESCENT, FILLING and index 2, the result is 2. An index beyond
                ' the stage list raises the list's out-of-range exception.
                Dim layers As Integer = 0
                For i As Integer = 0 To fillingDataIndex
                    If _depositionFillingData(i).actionType = StageActionType.FILLING Then layers += 1
                Next
                Return layers
            End Get
        End Property

        Public Property MinPitSurfacePoint As Vector3d
            Get
                Return _minPitPoint
            End Get
            Set
                _minPitPoint = value
            End Set
        End Property

        Public Property MaxPitSurfacePoint As Vector3d
            Get
                Return _maxPitPoint
            End Get
            Set
                _maxPitPoint = value
            End Set
        End Property

        ''' <summary>
        ''' Reflects the counters from the last UpdateSolutionPointCounters call, not the live stage
        ''' list.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property NumberOfFillingFrames As Integer
            Get
                Return _numFillingFrames
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property NumberOfQuiescentFrames As Integer
            Get
                Return _numQuiescentFrames
            End Get
        End Property

        Public Property VolumeHeightData As List(Of VolumeVsHeightData)
            Get
                Return _volumeHeightData
            End Get
            Set
                _volumeHeightData = value
            End Set
        End Property


#Region "Consolidation Modeler Properties"
        ''' <summary>
        ''' Stored as an XML attribute and defaults to True through _largeStrain.
        ''' </summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property LargeStrainConsolidation As Boolean
            Get
                Return _largeStrain
            End Get
            Set
                If _largeStrain <> value Then
                    _largeStrain = value
                End If
            End Set
        End Property

        Public Property ConsolidationSaturationFormulation As SVSolid.SolidModelSettings.CONSOLIDATION_SATURATIONLEVEL_FORMULATION
            Get
                Return _consolidationSaturationFormulation
            End Get
            Set
                If _consolidationSaturationFormulation <> value Then
                    _consolidationSaturationFormulation = value
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttribute()>
        Public Property TopBCType As SVSBCSettings.USER_BC_TYPE
            Get
                Return _topBCType
            End Get
            Set
                _topBCType = value
            End Set
        End Property

        <Xml.Serialization.XmlAttribute()>
        Public Property BottomBCType As SVSBCSettings.USER_BC_TYPE
            Get
                Return _bottomBCType
            End Get
            Set
                _bottomBCType = value
            End Set
        End Property

        <Xml.Serialization.XmlAttribute()>
        Public Property TopBCConstant As Double
            Get
                Return _topBCConstant
            End Get
            Set
                If _topBCConstant <> value Then
                    _topBCConstant = value
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttribute()>
        Public Property BottomBCConstant As Double
            Get
                Return _bottomBCConstant
            End Get
            Set
                If _bottomBCConstant <> value Then
                    _bottomBCConstant = value
                End If
            End Set
        End Property
#End Region 'Consolidation Modeler Properties

#End Region 'Public Properties

#Region "Public Methods"
        ''' <summary>
        ''' Turns the stored keys into geometry references. The ground surface, boundary and
        ''' subdivided boundary are loaded only when their key is 0 or more; otherwise the previous
        ''' reference is kept. Deposition points are then looked up once per filling stage.
        ''' </summary>
        Public Sub SetGeometry(datasource As SYMENIAFrontEndModelSource)
            'Find the specified ground surface in the model settings.  This ground service is
            'defined relative to a datum and its bathymetry defined the location of potential
            'deposition nodes used in modeling
            If _groundSurfaceKey >= 0 Then
                ' The entity key is found through the data source's own Pseudo3DModel settings
                ' rather than through this instance, then loaded as a GeometryNode.
                _groundSurface = datasource.GetEntity(Of GeometryNode)(datasource.Pseudo3DModel.GetGroundSurfaceEntityKey(datasource))
            End If

            'Find the boundary region and subdivision region.  This is used to determine the bathymetry.
            'Eventually this could be combined to be a single function call that finds the bathymetry value
            'for the closest point in the subdivided surface
            If _boundaryKey >= 0 Then _boundaryRegion = datasource.GetEntity(Of GeometryNode)(_boundaryKey)
            If _boundarySubdividedKey >= 0 Then _boundaryRegionSubvided = datasource.GetEntity(Of GeometryNode)(_boundarySubdividedKey)

            ' Built index-aligned with _depositionFillingData, so depositions(i) always belongs to
            ' stage i even when the lookup returns Nothing.
            Dim depositions As New List(Of GeometryNode)

            If Me.DepositionalFillingData IsNot Nothing Then
                For i As Integer = 0 To _depositionFillingData.Count - 1
                    depositions.Add(datasource.GetEntity(Of GeometryNode)(_depositionFillingData(i).deposition_points_key))
                    ' Entries that did not resolve are left as Nothing and skipped for the cache
                    ' rebuild.
                    If depositions(i) IsNot Nothing Then depositions(i).RebuildGeometryCache()
                Next

                ' An empty stage list leaves any earlier _depositionPoints in place instead of
                ' clearing it.
                If depositions.Count > 0 Then _depositionPoints = depositions
            End If

        End Sub

        ''' <summary>
        ''' Uses the keys passed in instead of the stored fields, and leaves the stored keys and
        ''' deposition points untouched. A negative key skips that entity and keeps its current
        ''' reference.
        ''' </summary>
        Public Sub SetGeometry(ByVal datasource As SYMENIAFrontEndModelSource,
                               ByVal groundKey As Integer, ByVal boundaryKey As Integer,
                               ByVal boundarySubdividedKey As Integer)
            'Find the specified ground surface in the model settings.  This ground service is
            'defined relative to a datum and its bathymetry defined the location of potential
            'deposition nodes used in modeling
            If groundKey >= 0 Then _groundSurface = datasource.GetEntity(Of GeometryNode)(groundKey)

            'Find the boundary region and subdivision region.  This is used to determine the bathymetry.
            'Eventually this could be combined to be a single function call that finds the bathymetry value
            'for the closest point in the subdivided surface
            If boundaryKey >= 0 Then _boundaryRegion = datasource.GetEntity(Of GeometryNode)(boundaryKey)
            If boundarySubdividedKey >= 0 Then _boundaryRegionSubvided = datasource.GetEntity(Of GeometryNode)(boundarySubdividedKey)

        End Sub

        Public Sub SetDepositionalSurfaces(datasource As SYMENIAFrontEndModelSource)
            SyncLock datasource
            End SyncLock

        End Sub

        ''' <summary>
        ''' Recounts the frames from the stage list. For stages FILLING, FILLING, QUIESCENT this
        ''' gives 2 filling frames and 1 quiescent frame. When the stage list is Nothing, all
        ''' counters keep their old values.
        ''' </summary>
        Public Sub UpdateSolutionPointCounters()
            If _depositionFillingData IsNot Nothing Then
                _numFillingFrames = 0
                ' These two counters are reset here but no stage type increases them, so they
                ' remain 0 after the loop.
                _numCokeCappingFrames = 0
                _numQuiescentFrames = 0
                _numFramesPriorToCoke = 0

                Dim final = _depositionFillingData.Count - 1
                For i As Integer = 0 To final
                    Select Case _depositionFillingData(i).actionType
                        Case StageActionType.FILLING
                            _numFillingFrames += 1
                        Case StageActionType.QUIESCENT
                            _numQuiescentFrames += 1
                    End Select
                Next
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the solution points from the stage list. First comes an initial-condition point
        ''' at time 0 with one elevation layer, then one point per stage at the stage's end time
        ''' (time + duration). Each filling stage adds a layer, and quiescent stages keep the
        ''' current layer count. The frame counters are refreshed at the end.
        ''' </summary>
        Public Sub InitializeSolutionPoints()
            ' Any time unit other than "day" is labelled as years. IIf returns Object, so ToString
            ' converts the result back to a string.
            Dim unitLabel = IIf(_timeUnit = "day", "Day ", "Year ").ToString()
            _solutionPoints.Clear()
            ' The layer count is the third dimension of each new point's elevation array. The
            ' initial point gets a single slice.
            Dim layer As Integer = 1
            'create the initial condition
            _solutionPoints.Add(New SolutionPoint(0.0, unitLabel & "0 - initial condition", _numXColumns, _numYColumns, layer))
            If _depositionFillingData IsNot Nothing Then
                For i As Integer = 0 To _depositionFillingData.Count - 1
                    Dim fd As FillingData = _depositionFillingData(i)
                    ' Example: a filling stage with time 0 and duration 10, after the initial
                    ' point, adds a point at 10 named "Day 10 - post filling" with 2 layers.
                    If _depositionFillingData(i).actionType = StageActionType.FILLING Then
                        'Create a tailings layer
                        layer += 1
                        _solutionPoints.Add(New SolutionPoint(fd.time + fd.duration, unitLabel & (fd.time + fd.duration).ToString & " - post filling", _numXColumns, _numYColumns, layer))
                    ElseIf _depositionFillingData(i).actionType = StageActionType.QUIESCENT Then
                        ' A quiescent stage reuses the current layer count, so its array has as
                        ' many slices as the previous filling point. Stage types other than these
                        ' two add no point.
                        _solutionPoints.Add(New SolutionPoint(fd.time + fd.duration, unitLabel & (fd.time + fd.duration).ToString & " - post quiescent consolidation", _numXColumns, _numYColumns, layer))
                    End If
                    fd = Nothing
                Next
            End If

            ' Keeps NumberOfFillingFrames and NumberOfQuiescentFrames in step with the stage list
            ' the points were just built from.
            Me.UpdateSolutionPointCounters()
        End Sub

        ''' <summary>
        ''' Scans linearly, so if surface info keys repeat, the first match decides which entity key
        ''' is returned.
        ''' </summary>
        Public Function GetGroundSurfaceEntityKey(datasource As SYMENIAFrontEndModelSource) As Integer
            If _groundSurfaceKey = -1 Then Return -1
            ' The stored ground key is a surface info key, which is mapped here to the matching
            ' surface entity key. SurfaceInfoList and SurfaceEntities must be index aligned. When
            ' nothing matches, the function returns -1.
            For i As Integer = 0 To datasource.SurfaceInfoList.Count - 1
                If datasource.SurfaceInfoList(i).Key = _groundSurfaceKey Then
                    Return datasource.SurfaceEntities(i).Key
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Attempts to find the minimum and maximum points based on the grid of the ground fl surface.  The ground fl surface is also
        ''' referred to as the bathymetry of the model
        ''' </summary>
        Public Function GetMinMaxPitNodeWithinBoundary(datasource As SYMENIAFrontEndModelSource, ByRef minPoint As Vector3d, ByRef maxPoint As Vector3d) As Boolean
            ' The Z values start at the opposite extremes, so the first candidate compared
            ' replaces each of them. The comparisons are strict, so ties keep the point found
            ' first.
            Dim minPitPoint As New Vector3d, maxPitPoint As New Vector3d

            minPitPoint.Z = Double.MaxValue
            maxPitPoint.Z = Double.MinValue

            Dim extent As BoundingBox2d
            ' Without a usable boundary, every ground node counts. With no ground surface at all,
            ' the data source's physical bounding box supplies the Z range.
            If IsNothing(Me.BoundaryRegion) OrElse IsNothing(Me.BoundaryRegion.PointsCurrent) Then
                If Not IsNothing(GroundSurface) Then
                    If GroundSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID Then
                        ' GridZ is stored row by row, with np values per row. With np = 5, row 2
                        ' and column 3, the index is 2 * 5 + 3 = 13.
                        Dim np As Integer = GroundSurface.GridX.Count
                        For iRow As Integer = 0 To GroundSurface.GridY.Count - 1
                            For ix As Integer = 0 To np - 1
                                If GroundSurface.GridZ(iRow * np + ix) < minPitPoint.Z Then
                                    minPitPoint = New Vector3d(GroundSurface.GridX(ix), GroundSurface.GridY(iRow), GroundSurface.GridZ(iRow * np + ix))
                                End If
                                If GroundSurface.GridZ(iRow * np + ix) > maxPitPoint.Z Then
                                    maxPitPoint = New Vector3d(GroundSurface.GridX(ix), GroundSurface.GridY(iRow), GroundSurface.GridZ(iRow * np + ix))
                                End If
                            Next
                        Next
                    ElseIf GroundSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
                        For ix As Integer = 0 To GroundSurface.Points.Count - 1
                            If GroundSurface.Points(ix).Z < minPitPoint.Z Then
                                minPitPoint = GroundSurface.Points(ix)
                            End If
                            If GroundSurface.Points(ix).Z > maxPitPoint.Z Then
                                maxPitPoint = GroundSurface.Points(ix)
                            End If
                        Next
                    End If
                Else
                    ' Only Z carries information here; X and Y are set to 0.
                    minPitPoint = New Vector3d(0.0, 0.0, datasource.PhysicalBoundingBox.MinZ)
                    maxPitPoint = New Vector3d(0.0, 0.0, datasource.PhysicalBoundingBox.MaxZ)
                End If
            Else

                ' With a boundary present, a node is a candidate only if it lies inside the
                ' boundary's 2D bounding box and inside or on the boundary polygon.
                Dim poly2d As Polygon2d = Me.BoundaryRegion.PointsCurrent.ToPolygon2d
                Dim thisPoint2d As New Vector2d
                ' The stored bounding box is used when present; otherwise one is computed from the
                ' boundary.
                If BoundaryRegion.BoundingBox Is Nothing Then
                    extent = BoundaryRegion.GetBoundingBox.ToBoundingBox2d
                Else
                    extent = BoundaryRegion.BoundingBox.ToBoundingBox2d
                End If

                If Not IsNothing(GroundSurface) Then
                    If GroundSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID Then
                        If GroundSurface.GridX IsNot Nothing AndAlso GroundSurface.GridY IsNot Nothing Then
                            Dim np As Integer = GroundSurface.GridX.Count
                            For iRow As Integer = 0 To GroundSurface.GridY.Count - 1
                                For ix As Integer = 0 To np - 1
                                    thisPoint2d.X = GroundSurface.GridX(ix)
                                    thisPoint2d.Y = GroundSurface.GridY(iRow)
                                    ' The quick box test comes before the polygon test, so nodes
                                    ' outside the box never reach the more costly polygon check.
                                    If GroundSurface.GridZ(iRow * np + ix) < minPitPoint.Z AndAlso extent.IsPointInBox(thisPoint2d) AndAlso poly2d.PointInsidePolygonIncludeBoundary(thisPoint2d) Then
                                        minPitPoint = New Vector3d(GroundSurface.GridX(ix), GroundSurface.GridY(iRow), GroundSurface.GridZ(iRow * np + ix))
                                    End If
                                    If GroundSurface.GridZ(iRow * np + ix) > maxPitPoint.Z AndAlso extent.IsPointInBox(thisPoint2d) AndAlso poly2d.PointInsidePolygonIncludeBoundary(thisPoint2d) Then
                                        maxPitPoint = New Vector3d(GroundSurface.GridX(ix), GroundSurface.GridY(iRow), GroundSurface.GridZ(iRow * np + ix))
                                    End If
                                Next
                            Next
                        End If
                    ElseIf GroundSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
                        If GroundSurface.Points IsNot Nothing Then
                            For ix As Integer = 0 To GroundSurface.Points.Count - 1
                                If GroundSurface.Points(ix).Z < minPitPoint.Z AndAlso extent.IsPointInBox(GroundSurface.Points(ix).X, GroundSurface.Points(ix).Y) AndAlso poly2d.PointInsidePolygonIncludeBoundary(GroundSurface.Points(ix).X, GroundSurface.Points(ix).Y) Then
                                    minPitPoint = GroundSurface.Points(ix)
                                End If
                                If GroundSurface.Points(ix).Z > maxPitPoint.Z AndAlso extent.IsPointInBox(GroundSurface.Points(ix).X, GroundSurface.Points(ix).Y) AndAlso poly2d.PointInsidePolygonIncludeBoundary(GroundSurface.Points(ix).X, GroundSurface.Points(ix).Y) Then
                                    maxPitPoint = GroundSurface.Points(ix)
                                End If
                            Next
                        End If
                    End If

                    Dim ptLntiBoundary As Vector3d
                    Dim surfaceElevation As Double
                    ' Boundary vertices are also tested, at the elevation interpolated from the
                    ' ground surface. This lets the rim count even when no grid or mesh node lies
                    ' exactly on it. Vertices that fall off the surface give NaN and are skipped.
                    For ix As Integer = 0 To Me.BoundaryRegion.Points.Count - 1
                        ptLntiBoundary = Me.BoundaryRegion.Points(ix)
                        surfaceElevation = GroundSurface.GetInterpolatedElevation(ptLntiBoundary.X, ptLntiBoundary.Y, False)
                        If Not Double.IsNaN(surfaceElevation) AndAlso surfaceElevation < minPitPoint.Z Then
                            minPitPoint = New Vector3d(ptLntiBoundary.X, ptLntiBoundary.Y, surfaceElevation)
                        End If
                        If Not Double.IsNaN(surfaceElevation) AndAlso surfaceElevation > maxPitPoint.Z Then
                            maxPitPoint = New Vector3d(ptLntiBoundary.X, ptLntiBoundary.Y, surfaceElevation)
                        End If
                    Next
                Else
                    minPitPoint = New Vector3d(0.0, 0.0, datasource.PhysicalBoundingBox.MinZ)
                    maxPitPoint = New Vector3d(0.0, 0.0, datasource.PhysicalBoundingBox.MaxZ)
                End If
            End If

            ' If no candidate qualified, the sentinel is still in place and is replaced by the
            ' data source's overall bounding box Z, not the physical bounding box used above.
            If minPitPoint.Z = Double.MaxValue Then minPitPoint.Z = datasource.BoundingBox.MinZ
            If maxPitPoint.Z = Double.MinValue Then maxPitPoint.Z = datasource.BoundingBox.MaxZ
            minPoint = minPitPoint
            maxPoint = maxPitPoint
            ' Always reports success, so callers cannot tell a fallback result from a real one by
            ' the return value.
            Return True
        End Function

        ''' <summary>
        ''' Empties the solution, volume, height and zone lists in place, so references already held
        ''' elsewhere see the cleared lists. The grouping entity stored under the fixed user-entity
        ''' key is emptied and then removed from the data source.
        ''' </summary>
        Public Sub ClearSolutionData(datasource As SYMENIAFrontEndModelSource)
            SolutionPoints.Clear()
            VolumeData.Clear()
            HeightData.Clear()
            AllZones.Clear()

            ' The cast result is checked for Nothing before its collection is cleared. The removal
            ' by key still runs either way.
            Dim oldCloneSurfaceGrp = CType(datasource.EntityFromKey(70043), GroupingEntity)
            If oldCloneSurfaceGrp IsNot Nothing Then oldCloneSurfaceGrp.Collection.Clear()
            datasource.UserEntities.RemoveByKey(70043)
        End Sub

        ''' <summary>
        ''' Collects the times that receive output: 0, each stage's end time, and, when
        ''' PlotOutputIncrement is nonzero, regular steps from 0 up to the final stage's end time.
        ''' With end times 10 and 25 and an increment of 10, the result is 0, 10, 20, 25.
        ''' </summary>
        Public Function GetModelOutputTimes() As List(Of Double)
            Dim modelTimes As New List(Of Double)
            modelTimes.Add(0)
            For i As Integer = 0 To DepositionalFillingData.Count - 1
                modelTimes.Add(DepositionalFillingData(i).EndTime)
            Next
            ' Requires at least one stage. An empty list makes the index -1 and raises an
            ' out-of-range exception.
            Dim finalModelTime As Double = DepositionalFillingData(DepositionalFillingData.Count - 1).EndTime
            If PlotOutputIncrement <> 0 Then
                ' A negative increment makes this loop run zero times. Rounding to 4 decimals lets
                ' floating-point steps such as 0.30000000000000004 match 0.3, so Distinct can
                ' merge them.
                For t As Double = 0 To finalModelTime Step PlotOutputIncrement
                    Dim time = Math.Round(t, 4)
                    modelTimes.Add(time)
                Next
            End If
            ' Sorting first keeps the result in ascending order. Distinct then drops duplicates,
            ' such as a step time that equals a stage end time.
            modelTimes.Sort()
            modelTimes = modelTimes.Distinct.ToList

            Return modelTimes
        End Function

        ''' <summary>
        ''' Returns True as soon as any solution point reports unsaved changes. If none does,
        ''' execution reaches the end and VB returns the default value False.
        ''' </summary>
        Public Function NeedsSaving() As Boolean
            For Each sp In _solutionPoints
                If sp.NeedsSaving Then
                    Return True
                End If
            Next
        End Function

        Public Sub MarkAsSaved()
            For Each sp In _solutionPoints
                sp.MarkAsSaved()
            Next
        End Sub

#Region "Members To Implement"
        ''' <summary>
        ''' Only the solution points are copied. All other settings of this instance stay as they
        ''' were.
        ''' </summary>
        Public Sub MemberCopy(ByVal obj As Object)
            If ReferenceEquals(Me, obj) OrElse ReferenceEquals(Me, obj) Then Exit Sub
            Dim s As Pseudo3DModelSettings = obj

            ' The existing points are discarded, and each source point is rebuilt through the
            ' SolutionPoint copy constructor, so the two lists hold different point objects.
            _solutionPoints.Clear()
            For Each sp As SolutionPoint In s.SolutionPoints
                _solutionPoints.Add(New SolutionPoint(sp))
            Next sp

        End Sub

        ''' <summary>
        ''' Checks each point, refreshes the frame counters from the stage list, and, when a data
        ''' source is given, rebuilds its lookup cache and bounding box. Passing Nothing skips the
        ''' data source steps.
        ''' </summary>
        Public Sub Validate(ds As SYMENIAFrontEndModelSource)
            For Each sp As SolutionPoint In _solutionPoints
                sp.Validate()
            Next
            Me.UpdateSolutionPointCounters()
            If ds IsNot Nothing Then
                ds.RebuildEntityLookupCache()
                ds.RecalculateBoundingBox(False)
            End If
        End Sub
#End Region

#End Region 'Public Methods

#Region "Private Variables"
        ''' <summary>
        ''' Snapshots in stage order, rebuilt by InitializeSolutionPoints and replaced by
        ''' MemberCopy.
        ''' </summary>
        Private _solutionPoints As New List(Of SolutionPoint)
        Private _regionElevations As Double(,,)
        Private _surfaceElevationOffsets As New List(Of Double)
        Private _regionsElevationsFromDeepestPoint As New List(Of Double)
        Private _heightData As New List(Of Double)
        Private _volumeData As New List(Of Double)
        ''' <summary>
        ''' NaN Z marks pit points that have not been set yet.
        ''' </summary>
        Private _minPitPoint As New Vector3d(0, 0, Double.NaN)
        Private _maxPitPoint As New Vector3d(0, 0, Double.NaN)


        'Display properties
        Private _modelLocationsVisible As Boolean = True
        Private _depositionalSurfacesVisible As Boolean = True
        Private _depositionalSurfacesShowWireframe As Boolean = True
        Private _depositionalSurfacesShowContourLabels As Boolean = True
        Private _depositionalSurfacesCropWithPit As Boolean = False
        Private _depositionalSurfacesOpacity As Integer = 255

        ''' <summary>Number of filling frames extracted from deposition data</summary>
        Private _numFillingFrames As Integer = 0
        ''' <summary>
        ''' Reset by UpdateSolutionPointCounters but never increased in the shown code.
        ''' </summary>
        Private _numCokeCappingFrames As Integer = 0
        ''' <summary>Number of quiescent frames extracted from deposition data</summary>
        Private _numQuiescentFrames As Integer = 0

        Private _numFramesPriorToCoke As Integer = 0
        Private _volumeHeightData As New List(Of VolumeVsHeightData)

#Region "Consolidation Modeler Variables"
        ''' <summary>
        ''' Defaults to large-strain consolidation with the saturated formulation.
        ''' </summary>
        Private _largeStrain As Boolean = True
        Private _consolidationSaturationFormulation As SVSolid.SolidModelSettings.CONSOLIDATION_SATURATIONLEVEL_FORMULATION = SVSolid.SolidModelSettings.CONSOLIDATION_SATURATIONLEVEL_FORMULATION.SATURATED
#End Region 'Consolidation Modeler Variables

#End Region 'Private Variables


#Region "Other Structures" 'Support the Model Settings"

        ''' <summary>
        ''' One model snapshot at a time value. It holds a layer elevation array indexed x, y,
        ''' layer, plus volume and mass totals. Each setter marks the point unsaved only when the
        ''' value actually changes, and NeedsSaving and MarkAsSaved read and clear that flag.
        ''' </summary>
        <Serializable()> Public Class SolutionPoint
#Region "Constructors"
            Public Sub New()
            End Sub

            ''' <summary>
            ''' numLayers is a count, so 10, 10, 2 gives an array with upper bounds 9, 9 and 1.
            ''' </summary>
            Public Sub New(t As Double, name As String, numXColumns As Integer, numYColumns As Integer, numLayers As Integer)
                _time = t
                _timestepName = name
                _layerElevations = New Double(numXColumns - 1, numYColumns - 1, numLayers - 1) {}
            End Sub

            Public Sub New(s As SolutionPoint)
                MemberCopy(s)
            End Sub
#End Region 'Constructors

#Region "Properties"
            Public Property Time As Double
                Get
                    Return _time
                End Get
                Set
                    ' Because NaN never equals anything, setting a field that holds NaN always
                    ' counts as a change. This also holds when the new value is NaN, so the point
                    ' is marked unsaved again.
                    If _time <> value Then
                        _time = value
                        _notSaved = True
                    End If
                End Set
            End Property

            Public Property TimestepName As String
                Get
                    Return _timestepName
                End Get
                Set
                    If _timestepName <> value Then
                        _timestepName = value
                        _notSaved = True
                    End If
                End Set
            End Property

            Public Property TotalVolume As Double
                Get
                    Return _volume_total
                End Get
                Set
                    If _volume_total <> value Then
                        _volume_total = value
                        _notSaved = True
                    End If
                End Set
            End Property

            Public Property TailingsVolume As Double
                Get
                    Return _volume_tailings
                End Get
                Set
                    If _volume_tailings <> value Then
                        _volume_tailings = value
                        _notSaved = True
                    End If
                End Set
            End Property

            Public Property WaterVolume As Double
                Get
                    Return _volume_water
                End Get
                Set
                    If _volume_water <> value Then
                        _volume_water = value
                        _notSaved = True
                    End If
                End Set
            End Property

            Public Property TotalMass As Double
                Get
                    Return _mass_total
                End Get
                Set
                    If _mass_total <> value Then
                        _mass_total = value
                        _notSaved = True
                    End If
                End Set
            End Property

            Public Property TailingsMass As Double
                Get
                    Return _mass_tailings
                End Get
                Set
                    If _mass_tailings <> value Then
                        _mass_tailings = value
                        _notSaved = True
                    End If
                End Set
            End Property

            Public Property WaterMass As Double
                Get
                    Return _mass_water
                End Get
                Set
                    If _mass_water <> value Then
                        _mass_water = value
                        _notSaved = True
                    End If
                End Set
            End Property

            Public Property Calculated As Boolean
                Get
                    Return _calculated
                End Get
                Set
                    If _calculated <> value Then
                        _calculated = value
                        _notSaved = True
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Reads and writes a single cell. Indices outside the array's bounds raise the array's
            ''' out-of-range exception. Writing an equal value leaves the saved state unchanged.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()>
            Public Property Elevation(xIndex As Integer, yIndex As Integer, layerIndex As Integer) As Double
                Get
                    Return _layerElevations(xIndex, yIndex, layerIndex)
                End Get
                Set(value As Double)
                    If _layerElevations(xIndex, yIndex, layerIndex) <> value Then
                        _layerElevations(xIndex, yIndex, layerIndex) = value
                        _notSaved = True
                    End If
                End Set
            End Property

            ''' <summary>
            ''' The top layer is the last index of the third dimension, so a 2-layer array reads
            ''' slice 1.
            ''' </summary>
            Public ReadOnly Property TopElevation(xIndex As Integer, yIndex As Integer) As Double
                Get
                    Return _layerElevations(xIndex, yIndex, _layerElevations.GetUpperBound(2))
                End Get
            End Property

            <Xml.Serialization.XmlElement("LayerElevations")>
            Public Property XMLLayerElevations As String
                Get
                    Return Conversion.Array3DToString(Me._layerElevations, -1)
                End Get
                Set
                    Me._layerElevations = Conversion.StringToArray3D_Double(Value)
                End Set
            End Property

            ''' <summary>
            ''' Returns a new 2D copy of the top slice, so changes to the result do not reach the
            ''' stored elevations.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()>
            Public ReadOnly Property TopLayerElevations As Double(,)
                Get
                    Dim le As Double(,) = New Double(_layerElevations.GetUpperBound(0), _layerElevations.GetUpperBound(1)) {}
                    For iCol As Integer = 0 To _layerElevations.GetUpperBound(0)
                        For jRow As Integer = 0 To _layerElevations.GetUpperBound(1)
                            le(iCol, jRow) = _layerElevations(iCol, jRow, _layerElevations.GetUpperBound(2))
                        Next
                    Next
                    Return le
                End Get
            End Property

            ''' <summary>
            ''' Copies one layer slice into a new 2D array. elevationIndex must be within 0 and the
            ''' layer upper bound.
            ''' </summary>
            Public ReadOnly Property LayerElevations(elevationIndex As Integer) As Double(,)
                Get
                    Dim le As Double(,) = New Double(_layerElevations.GetUpperBound(0), _layerElevations.GetUpperBound(1)) {}
                    For iCol As Integer = 0 To _layerElevations.GetUpperBound(0)
                        For jRow As Integer = 0 To _layerElevations.GetUpperBound(1)
                            le(iCol, jRow) = _layerElevations(iCol, jRow, elevationIndex)
                        Next
                    Next
                    Return le
                End Get
            End Property

            ''' <summary>
            ''' Unlike the other setters, this one marks the point unsaved even when the same array
            ''' is assigned again.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()>
            Public Property VoidRatio_vs_H As Double(,)
                Get
                    Return _voidratio_vs_h
                End Get
                Set
                    _voidratio_vs_h = value
                    _notSaved = True
                End Set
            End Property
#End Region 'Properties

#Region "Members to implement"
            Public Overridable Function NeedsSaving() As Boolean
                Return _notSaved
            End Function

            Public Overridable Sub MarkAsSaved()
                _notSaved = False
            End Sub

            ''' <summary>
            ''' Copies every stored value except the unsaved flag, which stays True from its
            ''' initializer on a newly built point. The elevation and void-ratio arrays are assigned
            ''' by reference, so the copy and its source share them.
            ''' </summary>
            Public Overridable Sub MemberCopy(ByVal obj As Object)
                If ReferenceEquals(Me, obj) Then Exit Sub
                Dim s As SolutionPoint = obj
                _time = s._time
                _timestepName = s._timestepName
                _layerElevations = s._layerElevations
                _calculated = s._calculated
                _volume_total = s._volume_total
                _volume_water = s._volume_water
                _volume_tailings = s._volume_tailings
                _layerElevations = s._layerElevations
                _voidratio_vs_h = s._voidratio_vs_h
                _mass_total = s._mass_total
                _mass_tailings = s._mass_tailings
                _mass_water = s._mass_water
            End Sub

            Public Overridable Sub Validate()

            End Sub
#End Region 'Members to implement


#Region "Private Variables"
            ''' <summary>
            ''' New points start as unsaved until MarkAsSaved is called.
            ''' </summary>
            Private _notSaved As Boolean = True
            Private _time As Double
            Private _timestepName As String
            Private _layerElevations As Double(,,)
            Private _calculated As Boolean = False
            ''' <summary>
            ''' NaN marks volumes and masses that have not been calculated yet.
            ''' </summary>
            Private _volume_total As Double = Double.NaN
            Private _volume_tailings As Double = Double.NaN
            Private _volume_water As Double = Double.NaN
            Private _mass_total As Double = Double.NaN
            Private _mass_tailings As Double = Double.NaN
            Private _mass_water As Double = Double.NaN
            Private _voidratio_vs_h As Double(,)
#End Region 'Private Variables

        End Class

        ''' <summary>
        ''' Pairs the contouring flag and the labels flag. Two states are equal only when both flags
        ''' match.
        ''' </summary>
        Structure GeometryContouringState
            Public contouring As Boolean
            Public labels As Boolean

            Public Shared Operator =(ByVal s1 As GeometryContouringState, ByVal s2 As GeometryContouringState) As Boolean
                Return (s1.contouring = s2.contouring AndAlso s1.labels = s2.labels)
            End Operator '=

            ''' <summary>
            ''' VB requires = and &lt;&gt; to be declared together. This one is defined as the
            ''' negation of =, so the two always agree.
            ''' </summary>
            Public Shared Operator <>(ByVal s1 As GeometryContouringState, ByVal s2 As GeometryContouringState) As Boolean
                Return Not (s1 = s2)
            End Operator '<>
        End Structure

#End Region


    End Class


End Namespace ' Pseudo3D
