' Represents a slicing plane and turns the entities it references into cut geometry for display
' and picking. A full or incremental recalculation runs CalculateSlicingForOne for each index of
' _layerEntities in parallel. That method dispatches on the entity's type, intersects the entity
' with the plane A·x + B·y + C·z + D = 0, and appends ModelSliceDataBlock entries to _data while
' recording per-key visibility and pseudo-sliced entities. Model volumes take a longer path: plane
' crossings are gathered per layer, the crossing segments are projected onto the bounding surfaces
' in slice-local coordinates, and upper and lower surfaces are paired into region polygons whose
' form depends on QualityMode. AmendRayTraceCache then indexes _data into search trees with ids
' whose upper 32 bits are the _data position, and the QueryRayTraceCache overloads decode them
' back to the layer entity, so _data positions must not shift between indexing and querying.
Imports System.Xml.Serialization
Imports NLog
Imports SYMENIA.Model
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Algorithms.Slicing
Imports SYMENIA.CalroTec.Extensions.LinqExtensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Geometry.Zoned
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAUtilities.algo
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous
Imports SYMENIA.SVSFEModels

Namespace SYMENIAEntities

    ''' <summary>
    ''' A slice entity whose layer entities are addressed by position. In the shown code, each data
    ''' block's TargetNodeIndex is used as an index into _layerEntities, so _layerKeys,
    ''' _layerEntities and the blocks in _data must agree on that ordering.
    ''' </summary>
    <Serializable()>
    Public Class ModelSlice
        Inherits FilledEntity

        Public Const TypeName As String = "Model Slice"
        Public Const TypeNamePlural As String = "Model Slices"

        <NonSerialized>
        Private Shared _logger As Logger = LogManager.GetCurrentClassLogger()

        ''' <summary>
        ''' Used by Clone and deserialization. UpdateTolerance is not called here, so tolerance
        ''' stays 0 until QualityMode or ConvertTolerance is assigned; MemberCopy assigns
        ''' QualityMode, which sets it.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Keeps the field defaults, which describe the plane y = 0 (point at the origin, normal
        ''' (0,1,0)), then derives tolerance and fills missing display defaults through Validate.
        ''' </summary>
        Public Sub New(key As Integer, name As String)
            MyBase.New(key, name)

            UpdateTolerance()
            Validate()
        End Sub

        ''' <summary>
        ''' Builds an axis-aligned plane offset by constant. For example, YZPlane with constant 5
        ''' gives point (5,0,0) and normal (1,0,0), so PlaneD = -5 and the plane is x = 5.
        ''' CustomPlane starts out identical to XZPlane. In both cases the second and third points
        ''' are placed on the plane.
        ''' </summary>
        Public Sub New(key As Integer, name As String, type As SliceType, Optional constant As Double = 0)
            MyBase.New(key, name)
            _sliceType = type
            Select Case type
                Case SliceType.XZPlane, SliceType.CustomPlane
                    _planePoint.X = 0
                    _planePoint.Y = constant
                    _planePoint.Z = 0
                    _planeNormal.X = 0
                    _planeNormal.Y = 1
                    _planeNormal.Z = 0
                    _secondPoint.X = 1
                    _secondPoint.Y = constant
                    _secondPoint.Z = 0
                    _thirdPoint.X = 0
                    _thirdPoint.Y = constant
                    _thirdPoint.Z = 1
                Case SliceType.YZPlane
                    _planePoint.X = constant
                    _planePoint.Y = 0
                    _planePoint.Z = 0
                    _planeNormal.X = 1
                    _planeNormal.Y = 0
                    _planeNormal.Z = 0
                    _secondPoint.X = constant
                    _secondPoint.Y = 1
                    _secondPoint.Z = 0
                    _thirdPoint.X = constant
                    _thirdPoint.Y = 0
                    _thirdPoint.Z = 1
                Case Else
                    ' Reached only when an integer outside the three SliceType values is passed in
                    ' as a SliceType.
                    Throw New Exception("Unknown slice type.")
            End Select

            ' Runs after the geometry is set so that Validate sees a fully built entity.
            UpdateTolerance()
            Validate()
        End Sub

        ''' <summary>
        ''' Defines a CustomPlane from a point and a normal. Only _planePoint and _planeNormal feed
        ''' PlaneA to PlaneD and the slicing code below. The second and third points are derived
        ''' from the given point.
        ''' </summary>
        Public Sub New(key As Integer, name As String, point As Vector3d, normal As Vector3d)
            MyBase.New(key, name)
            _sliceType = SliceType.CustomPlane
            _planePoint.MemberCopy(point)
            _planeNormal.MemberCopy(normal)
            _secondPoint.MemberCopy(point)
            _secondPoint.IncreaseBy(point.Cross(normal))
            _thirdPoint.MemberCopy(point)
            _thirdPoint.IncreaseBy(point)

            UpdateTolerance()
            Validate()
        End Sub

        ''' <summary>
        ''' The clone starts from the parameterless constructor, so every field it needs must be
        ''' carried over by MemberCopy.
        ''' </summary>
        Public Overrides Function Clone() As EntityBase
            Dim newEnt As New ModelSlice()
            newEnt.MemberCopy(Me)
            Return newEnt
        End Function

        ''' <summary>
        ''' Copies the settings and plane but not the computed results. _data and
        ''' _extractedRegionsForVolumes are not touched, and _layerEntities is replaced by an empty
        ''' list. A clone must therefore have its layer entities reattached and be sliced again
        ''' before it shows anything. The plane vectors are rebuilt with New Vector3d so the copy
        ''' does not share them with the source. QualityMode is assigned through its property, which
        ''' also recomputes tolerance.
        ''' </summary>
        Public Overrides Sub MemberCopy(entity As EntityBase)
            ' Guards against self-copy. Without it, _layerKeys would be replaced by a new empty
            ' list before AddRange read from ms._layerKeys, which would then be that same empty
            ' list, and all keys would be lost.
            If Not Object.ReferenceEquals(Me, entity) Then
                MyBase.MemberCopy(entity)

                ' CType throws when the entity is not a ModelSlice, so callers must pass the same
                ' entity type.
                Dim ms As ModelSlice = CType(entity, ModelSlice)
                _layerKeys = New List(Of Integer)
                _layerEntities = New List(Of FilledEntity)
                If ms._layerKeys IsNot Nothing Then
                    _layerKeys.AddRange(ms._layerKeys)
                End If

                If ms._pseudoSliceEntities IsNot Nothing Then
                    ' Entries are added to the dictionaries this instance already holds, so keys
                    ' already present in both would collide on Add.
                    For Each kvp In ms._pseudoSliceEntities
                        _pseudoSliceEntities.Add(kvp.Key, kvp.Value)
                    Next
                End If

                If ms._currentlyVisibleEntities IsNot Nothing Then
                    For Each kvp In ms._currentlyVisibleEntities
                        _currentlyVisibleEntities.Add(kvp.Key, kvp.Value)
                    Next
                End If

                _sliceInstruction = ms._sliceInstruction
                _planePoint = New Vector3d(ms._planePoint)
                _planeNormal = New Vector3d(ms._planeNormal)
                _secondPoint = New Vector3d(ms._secondPoint)
                _thirdPoint = New Vector3d(ms._thirdPoint)
                XOffset = ms.XOffset
                _zoneVariableIndex = ms._zoneVariableIndex
                _colorFromGeometry = ms._colorFromGeometry
                _showPlane = ms._showPlane
                _sliceType = ms._sliceType
                _sliceDefinition = ms._sliceDefinition
                IsView = ms.IsView
                QualityMode = ms.QualityMode
            End If
        End Sub

        Public Overrides ReadOnly Property EntityTypeName() As String
            Get
                Return TypeName
            End Get
        End Property

        Public Overrides ReadOnly Property EntityTypeNamePlural() As String
            Get
                Return TypeNamePlural
            End Get
        End Property

        Public IsView As Boolean = False

        ''' <summary>
        ''' When set, this point replaces the plane point plus XOffset as the anchor in
        ''' GetXYTransformationMatrix. It is excluded from XML, so it is not persisted.
        ''' </summary>
        <XmlIgnore()>
        Public OriginPoint As Vector3d = Nothing

        ''' <summary>
        ''' Drives both tolerance (via UpdateTolerance) and how model-volume regions are assembled
        ''' in ExtractPolygonsFromModelVolume.
        ''' </summary>
        Private _quality As QualityModes = QualityModes.Accurate
        ''' <summary>
        ''' When true, GetXYTransformationMatrix overwrites one translation term so that the chosen
        ''' anchor, not the raw local origin, determines the slice-local X (or Y) position.
        ''' </summary>
        Public AlignTransformedToCenterPoint As Boolean = True

        ''' <summary>
        ''' Can match geologic linework but takes a while.
        ''' In some instances this can cause borders to get clipped
        '''     that don't need to be clipped.
        ''' </summary>
        ''' <remarks></remarks>
        Public ClipSlicedModelPolys As Boolean = False

        ''' <summary>
        ''' Of these values, only Specified has an effect in this class: UpdateReferencingMap then
        ''' registers this slice as referencing each key in LayerKeys.
        ''' </summary>
        Public Enum SliceInstructionType
            Everything
            AllZones
            Specified
        End Enum

        Private _sliceInstruction As SliceInstructionType = SliceInstructionType.Everything
        ''' <summary>
        ''' Setters in this class mark the entity dirty only on an actual change. The exceptions are
        ''' LayerKeys, LayerEntities, Data and ZoneVariableIndex, which mark on every assignment,
        ''' and QualityMode and ConvertTolerance, which never mark.
        ''' </summary>
        Property SliceInstruction() As SliceInstructionType
            Get
                Return _sliceInstruction
            End Get
            Set(value As SliceInstructionType)
                If _sliceInstruction <> value Then
                    _sliceInstruction = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Keys of the entities to slice, kept index-aligned with _layerEntities; CanRecalculate
        ''' compares the two by position. Negative keys are skipped by CanRecalculate.
        ''' </summary>
        Private _layerKeys As New List(Of Integer)
        ''' <summary>
        ''' The getter returns the live list, so calls such as Add through it, including
        ''' LayerKeysAddWithoutDuplicates, change the keys without calling MarkAsNeedingSaving.
        ''' </summary>
        Property LayerKeys() As List(Of Integer)
            Get
                Return _layerKeys
            End Get
            Set(value As List(Of Integer))
                _layerKeys = value
                MarkAsNeedingSaving()
            End Set
        End Property
        ''' <summary>
        ''' The resolved entities, excluded from XML and rebuilt by the owner after loading. A
        ''' position here is the layer index l passed to CalculateSlicingForOne. Entries may be
        ''' Nothing, and every loop over this list skips them.
        ''' </summary>
        <XmlIgnore()>
        Property LayerEntities() As List(Of FilledEntity)
            Get
                Return _layerEntities
            End Get
            Set(value As List(Of FilledEntity))
                _layerEntities = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Private _layerEntities As New List(Of FilledEntity)

        Private _sliceType As SliceType = SliceType.XZPlane
        Public Property Type() As SliceType
            Get
                Return _sliceType
            End Get
            Set(value As SliceType)
                If _sliceType <> value Then
                    _sliceType = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Selects how the constructors seed the plane and how GetXYTransformationMatrix adjusts
        ''' the translation. XZPlane and CustomPlane are handled alike there.
        ''' </summary>
        Public Enum SliceType
            XZPlane
            YZPlane
            CustomPlane
        End Enum

        ''' <summary>
        ''' In this class the format is only stored, copied and persisted. The slicing math reads
        ''' the stored point and normal, whatever format produced them.
        ''' </summary>
        Public Enum SliceDefinitionFormat
            PointDipDirection
            ThreePoints
            VerticalSlice
            PointAndNormal
            PlaneEquation
            XZSlice
            YZSlice
        End Enum

        Private _sliceDefinition As SliceDefinitionFormat = SliceDefinitionFormat.PointDipDirection
        Public Property Definition() As SliceDefinitionFormat
            Get
                Return _sliceDefinition
            End Get
            Set(value As SliceDefinitionFormat)
                If _sliceDefinition <> value Then
                    _sliceDefinition = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' With _planeNormal, defines the cutting plane used by every slicing path through PlaneA
        ''' to PlaneD and Plane.
        ''' </summary>
        Private _planePoint As New Vector3d(0, 0, 0)
        Public Property PlanePoint() As Vector3d
            Get
                Return _planePoint
            End Get
            Set(value As Vector3d)
                If _planePoint <> value Then
                    _planePoint = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The default normal (0,1,0) with the origin point gives the plane y = 0. The normal need
        ''' not be unit length; ValidPlane only rejects normals that are nearly zero.
        ''' </summary>
        Private _planeNormal As New Vector3d(0, 1, 0)
        Public Property PlaneNormal() As Vector3d
            Get
                Return _planeNormal
            End Get
            Set(value As Vector3d)
                If _planeNormal <> value Then
                    _planeNormal = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The default second and third points, (1,0,0) and (0,0,1), lie on the default plane y =
        ''' 0. In this class they are only set, copied and exposed, not used for slicing.
        ''' </summary>
        Private _secondPoint As New Vector3d(1, 0, 0)
        Public Property SecondPoint() As Vector3d
            Get
                Return _secondPoint
            End Get
            Set(value As Vector3d)
                If _secondPoint <> value Then
                    _secondPoint = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Private _thirdPoint As New Vector3d(0, 0, 1)
        Public Property ThirdPoint() As Vector3d
            Get
                Return _thirdPoint
            End Get
            Set(value As Vector3d)
                If _thirdPoint <> value Then
                    _thirdPoint = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' PlaneA, PlaneB and PlaneC are the normal's components, and PlaneD = -normal·point, so
        ''' A·x + B·y + C·z + D = 0 holds on the plane. For example, normal (0,1,0) and point
        ''' (0,7,0) give D = -7, which is the plane y = 7.
        ''' </summary>
        Public ReadOnly Property PlaneA() As Double
            Get
                Return _planeNormal.X
            End Get
        End Property
        Public ReadOnly Property PlaneB() As Double
            Get
                Return _planeNormal.Y
            End Get
        End Property
        Public ReadOnly Property PlaneC() As Double
            Get
                Return _planeNormal.Z
            End Get
        End Property
        Public ReadOnly Property PlaneD() As Double
            Get
                Return -_planeNormal.Dot(_planePoint)
            End Get
        End Property
        ''' <summary>
        ''' A new Plane3d is built on every access. SliceGeometryNode therefore reads it once into a
        ''' local, rather than calling it inside its per-point lambdas.
        ''' </summary>
        Public ReadOnly Property Plane() As Plane3d
            Get
                Return New Plane3d(_planePoint, _planeNormal)
            End Get
        End Property

        ''' <summary>
        ''' Guards against a degenerate normal. For example, normal (0, 0.0005, 0) sums to 0.0005,
        ''' which is below 0.001, so both recalculation methods skip slicing.
        ''' </summary>
        Public ReadOnly Property ValidPlane() As Boolean
            Get
                Return Math.Abs(PlaneA) + Math.Abs(PlaneB) + Math.Abs(PlaneC) >= 0.001
            End Get
        End Property

        Private _showPlane As Boolean = False

        <XmlAttribute()>
        Property ShowPlane() As Boolean
            Get
                Return _showPlane
            End Get
            Set(value As Boolean)
                If _showPlane <> value Then
                    _showPlane = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Private _colorFromGeometry As Boolean = True
        <XmlAttribute()>
        Property ColorFromGeometry() As Boolean
            Get
                Return _colorFromGeometry
            End Get
            Set(value As Boolean)
                If _colorFromGeometry <> value Then
                    _colorFromGeometry = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Tolerance selection: DisplayOnly uses 1e-9, so Douglas-Peucker simplification and the
        ''' polygon cleanup keep almost every vertex. Accurate uses convertTol (0.01 by default),
        ''' which also sets the merge tolerances of the segment collector.
        ''' </summary>
        Private Const displayTol As Double = 0.000000001
        Private convertTol As Double = 0.01
        ''' <summary>
        ''' Left at 0 until UpdateTolerance runs. It is read concurrently by the projection tasks
        ''' but written only by UpdateTolerance.
        ''' </summary>
        Private tolerance As Double

        ''' <summary>
        ''' A value of -1 leaves projected points unrounded in GetValidProjectedLine. A value of 0
        ''' or more rounds each transformed 2D point to that many decimal places.
        ''' </summary>
        <XmlIgnore()>
        Public ProjectedSegmentDecimalPlaces As Integer = -1

        ''' <summary>
        ''' Holds one block per piece of sliced output. Incremental recalculation sets entries to
        ''' Nothing instead of removing them, so the other blocks keep the positions encoded in
        ''' ray-trace ids.
        ''' </summary>
        Private _data As New List(Of ModelSliceDataBlock)
        ''' <summary>Warning: Contains null data blocks</summary>
        Property Data() As List(Of ModelSliceDataBlock)
            Get
                Return _data
            End Get
            Set(value As List(Of ModelSliceDataBlock))
                _data = value
                MarkAsNeedingSaving()
            End Set
        End Property

        <XmlIgnore()>
        Default Public ReadOnly Property ExtractedRegionsForVolume(key As Integer) As List(Of RegionPolygonRecord)
            Get
                If _extractedRegionsForVolumes.ContainsKey(key) Then
                    Return _extractedRegionsForVolumes(key)
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Keyed by ModelVolume key. A full recalculation clears the lists but keeps the keys.
        ''' Appends from the parallel workers take a SyncLock on the dictionary.
        ''' </summary>
        Private _extractedRegionsForVolumes As New Dictionary(Of Integer, List(Of RegionPolygonRecord))

        ''' <summary>
        ''' One region polygon in slice-local 2D coordinates. In DisplayOnly mode, gnsdb receives
        ''' the triangulated mesh that is added to _data. In Accurate mode, gnsdb is Nothing. The
        ''' name is assigned later as R0, R1 and so on, in final list order.
        ''' </summary>
        Public Class RegionPolygonRecord
            Public xyPolygon As Poly2
            Public gnsdb As ModelSliceDataBlock
            Public name As String

            Public Sub New(p As Poly2, db As ModelSliceDataBlock, regionName As String)
                xyPolygon = p
                gnsdb = db
                name = regionName
            End Sub

            ''' <summary>
            ''' Filled only in DisplayOnly mode, where they fix the output order. originalLayerID is
            ''' 1-based, the layer index plus one.
            ''' </summary>
            Public originalLayerID As Integer
            Public originalRegionIndex As Integer
            Public originalRegionSubIndex As Integer
        End Class

        ''' <summary>
        ''' A value of -1 means each ZoneNode's own ContourVariableIndex is used, both when slicing
        ''' and in UpdateContourRanges.
        ''' </summary>
        Private _zoneVariableIndex As Integer = -1
        Public Property ZoneVariableIndex() As Integer
            Get
                Return _zoneVariableIndex
            End Get
            Set(value As Integer)
                _zoneVariableIndex = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Returns true if all of the layers are available and their geometry is available
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property CanRecalculate() As Boolean
            Get
                ' Only non-negative keys are checked. A key whose position lies past the end of
                ' _layerEntities means the entities have not been resolved, so the property
                ' reports False.
                For jj = 0 To _layerKeys.Count - 1
                    If _layerKeys(jj) >= 0 Then
                        If jj >= _layerEntities.Count Then Return False

                        If _layerEntities(jj) Is Nothing Then
                            Return True
                        ElseIf TypeOf _layerEntities(jj) Is GeometryNode Then
                            Dim gn = CType(_layerEntities(jj), GeometryNode)
                            If gn.FileName <> "" AndAlso Not gn.CacheValid Then
                                Return False
                            End If
                        End If

                        ' A hidden model volume never blocks recalculation; a visible one defers
                        ' to its own CanRecalculate.
                        If TypeOf _layerEntities(jj) Is ModelVolume Then
                            Dim mv = CType(_layerEntities(jj), ModelVolume)
                            If mv.Visible AndAlso Not mv.CanRecalculate Then
                                Return False
                            End If
                        End If
                    End If
                Next
                Return True
            End Get
        End Property

#Region " Slicing for Single Entities "

        ''' <summary>
        ''' Projects the line segment onto the surface, with the intersection point used for
        ''' the Z coordinate
        ''' </summary>
        ''' <param name="segStart">Starting point in XY plane</param>
        ''' <param name="segEnd">Ending point in XY plane</param>
        ''' <param name="surface">Surface to project onto (its geometry node may be Nothing)</param>
        ''' <returns>3D polyline</returns>
        ''' <remarks></remarks>
        Private Function ProjectSegmentOntoSurface(segStart As Vector2d, segEnd As Vector2d,
                                                   surface As GeometryNodeKeyData) As Polygon3d

            ' Without a geometry node the surface is flat at surface.Constant, so the projection
            ' is just the two endpoints at that height.
            If surface.GeometryNode Is Nothing Then
                Return New Polygon3d From {
                    New Vector3d(segStart.X, segStart.Y, surface.Constant),
                    New Vector3d(segEnd.X, segEnd.Y, surface.Constant)
                    }
            End If

            ' The midpoint elevation decides whether the segment is over the surface at all. NaN
            ' returns Nothing, which CalcProjectedSegment skips via IsNullOrEmpty.
            Dim midPoly = (segStart + segEnd) / 2

            If Double.IsNaN(surface.GeometryNode.GetInterpolatedElevation(midPoly)) Then
                Return Nothing
            End If

            Dim proj As Polygon3d
            ' The intersection collector is scoped by Using, so it is disposed once the polyline
            ' has been read from it.
            Using pointSurfaceIntersections As New CytaDex.GeometryTree.SegmentIntersections
                Dim gn As GeometryNode = surface.GeometryNode

                Select Case gn.DataType

                    Case GeometryNode.GEOMETRY_DATA_TYPE.GRID
                        ' The index ranges bound which grid lines the loops below visit, computed
                        ' from the segment's smaller and larger X and Y.
                        Dim xStartInd = VolumeCalculationV2.GetCeilingIndex(Math.Min(segStart.X, segEnd.X), gn.GridXCurrent)
                        Dim xEndInd = VolumeCalculationV2.GetFloorIndex(Math.Max(segStart.X, segEnd.X), gn.GridXCurrent)
                        Dim yStartInd = VolumeCalculationV2.GetCeilingIndex(Math.Min(segStart.Y, segEnd.Y), gn.GridYCurrent)
                        Dim yEndInd = VolumeCalculationV2.GetFloorIndex(Math.Max(segStart.Y, segEnd.Y), gn.GridYCurrent)

                        ' Vertical segments are skipped here to avoid dividing by zero; they still
                        ' meet the horizontal grid lines in the Y pass. For example, the segment
                        ' (0,0)-(10,5) has m = 0.5, so it meets the grid line x = 4 at y = 2.
                        If segStart.X <> segEnd.X Then
                            Dim m = (segEnd.Y - segStart.Y) / (segEnd.X - segStart.X)
                            For jj = xStartInd To xEndInd
                                Dim pt = New Vec2(gn.GridXCurrent(jj), m * (gn.GridXCurrent(jj) - segStart.X) + segStart.Y)
                                pointSurfaceIntersections.AddPointToResult(segStart.ToVec2(), segEnd.ToVec2(), pt)
                            Next
                        End If

                        ' Same idea with X as a function of Y. Horizontal segments are skipped
                        ' here and handled by the X pass. Adding a vertex at each grid-line
                        ' crossing lets the interpolated elevations follow every cell the segment
                        ' passes over.
                        If segStart.Y <> segEnd.Y Then
                            Dim m = (segEnd.X - segStart.X) / (segEnd.Y - segStart.Y)
                            For jj = yStartInd To yEndInd
                                Dim pt = New Vec2(m * (gn.GridYCurrent(jj) - segStart.Y) + segStart.X, gn.GridYCurrent(jj))
                                pointSurfaceIntersections.AddPointToResult(segStart.ToVec2(), segEnd.ToVec2(), pt)
                            Next
                        End If

                    Case GeometryNode.GEOMETRY_DATA_TYPE.MESH
                        ' For meshes, the cell tree reports where the segment crosses triangle
                        ' edges directly into the same collector.
                        gn.cellTree.GetSegmentTriangleIntersections(segStart.ToVec2(), segEnd.ToVec2(), pointSurfaceIntersections)

                    Case Else
                        ' Other data types only log a warning, so the result contains just the two
                        ' endpoints at their interpolated elevations.
                        _logger.Warn("Projecting segment not implemented for {0}", surface.GeometryNode.DataType)

                End Select

                ' The polyline is the start point, then the collected crossings in the order the
                ' collector returns them, then the end point, each lifted to the surface
                ' elevation.
                proj = New Polygon3d
                proj.Add(New Vector3d(segStart.X, segStart.Y, surface.GeometryNode.GetInterpolatedElevation(segStart.X, segStart.Y, False)))
                For Each s In pointSurfaceIntersections.GetManagedResult
                    proj.Add(New Vector3d(s.X, s.Y, surface.GeometryNode.GetInterpolatedElevation(s.X, s.Y, False)))
                Next
                proj.Add(New Vector3d(segEnd.X, segEnd.Y, surface.GeometryNode.GetInterpolatedElevation(segEnd.X, segEnd.Y, False)))

            End Using

            Return proj

        End Function

        ''' <summary>
        ''' Walks every edge of the closed ring, including the closing edge from the last vertex
        ''' back to the first via Mod. For example, with 4 vertices, jj = 3 pairs vertex 3 with
        ''' vertex 0. Each edge is intersected with the segment planePoints(0)–planePoints(1), so
        ''' planePoints must hold at least two points. An empty ring adds nothing.
        ''' </summary>
        Private Sub AddIntersectingPoints(intersectingPoints As Polygon2d, clippedRegion As Polygon2d, planePoints As Polygon2d)
            For jj = 0 To clippedRegion.Count - 1
                Dim intPt = Miscellaneous.LineSegmentLineSegment2DIntersection(
                    clippedRegion(jj), clippedRegion((jj + 1) Mod clippedRegion.Count),
                    planePoints(0), planePoints(1))
                If intPt IsNot Nothing Then
                    intersectingPoints.Add(intPt)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the world-to-slice-local transform used for every 2D output.
        ''' </summary>
        Public Function GetXYTransformationMatrix() As Matrix4d
            Dim xylxOrig = Plane.GetTransformToLocalCoords()

            ' translateOffset is the anchor minus its image under the local transform. For XZ and
            ' custom planes, its X replaces the XW entry. For YZ planes, its Y replaces the YW
            ' entry and the XY entry is negated. For example, if the transform maps the anchor's X
            ' of 10 to 3, the XW entry becomes 7.
            If AlignTransformedToCenterPoint Then
                Dim translateOffset As Vector3d = Nothing
                If OriginPoint IsNot Nothing Then
                    translateOffset = OriginPoint - xylxOrig * OriginPoint
                Else
                    translateOffset = _planePoint - xylxOrig * _planePoint
                    translateOffset.X += XOffset
                End If
                If Type = SliceType.XZPlane OrElse Type = SliceType.CustomPlane Then
                    xylxOrig.XW = translateOffset.X
                ElseIf Type = SliceType.YZPlane Then
                    xylxOrig.YW = translateOffset.Y
                    xylxOrig.XY *= -1
                End If
            End If
            Return xylxOrig
        End Function

        ''' <summary>
        ''' Returns crossing points indexed as [layer][clipped region]. For each region, this is
        ''' where the plane's XY trace line A·x + B·y + D = 0 crosses the region boundary and its
        ''' holes. PlaneC is not used, so the trace is the plane's footprint in XY. Consecutive
        ''' points become the segments projected in ExtractPolygonsFromModelVolume.
        ''' </summary>
        Private Function GatherIntersectingPoints(mv As ModelVolume) As List(Of Polygon2d)()
            'first create a separate list for each surface
            Dim intersectingPointsForSurfaces(mv.LayerClippedRegions.Count - 1) As List(Of Polygon2d)
            For jj = 0 To mv.LayerClippedRegions.Count - 1
                intersectingPointsForSurfaces(jj) = New List(Of Polygon2d)
            Next

            'next create a function that can be called to sort the points
            Dim direction = Plane.Right.ToVector2d()
            Dim point = _planePoint.ToVector2d()
            Dim sortFunc = Function(points As Polygon2d) As IOrderedEnumerable(Of Vector2d)
                               Return points.Distinct().OrderBy(Function(p) (p - point).Dot(direction))
                           End Function

            'next create the list of intersecting points
            Dim surfInd = -1
            For Each regions In mv.LayerClippedRegions
                surfInd += 1
                Dim intersectingPoints = intersectingPointsForSurfaces(surfInd)
                For Each clippedRegion In regions
                    Dim bb As New BoundingBox2d(clippedRegion.Data)
                    ' The trace line is clipped to the region's bounding box. Nothing means the
                    ' line misses the box; the region then gets an empty point list, which still
                    ' occupies its slot so region indices stay aligned.
                    Dim planePoints = bb.IntersectWithLine(PlaneA, PlaneB, PlaneD)
                    Dim regionIntersectionPoints As New Polygon2d()
                    If planePoints IsNot Nothing Then
                        AddIntersectingPoints(regionIntersectionPoints, clippedRegion.Data, planePoints)
                        If clippedRegion.Holes IsNot Nothing Then
                            For Each hole In clippedRegion.Holes
                                AddIntersectingPoints(regionIntersectionPoints, hole, planePoints)
                            Next
                        End If
                        regionIntersectionPoints = New Polygon2d(sortFunc(regionIntersectionPoints))
                    End If
                    intersectingPoints.Add(regionIntersectionPoints)
                Next
            Next

            Return intersectingPointsForSurfaces
        End Function

        ''' <summary>
        ''' Replaces a NaN or out-of-range Z with the previous point's Z, which has already been
        ''' repaired. The first point borrows the second point's Z, or the method returns Nothing if
        ''' it cannot. For example, Zs of NaN, 5, NaN become 5, 5, 5. The input polygon is modified
        ''' in place. Each point is then transformed to slice-local coordinates and flattened to 2D.
        ''' </summary>
        Public Shared Function GetValidProjectedLine(projectedLine As Polygon3d, transform As Matrix4d,
                                                      decimalPlaces As Integer) As Polyline2d
            Dim transformedProjection As New Polyline2d(projectedLine.Count)
            For jj = 0 To projectedLine.Count - 1
                If Double.IsNaN(projectedLine(jj).Z) OrElse projectedLine(jj).Z < General.SMALLLIMIT OrElse projectedLine(jj).Z > General.BIGLIMIT Then
                    If jj > 0 Then
                        projectedLine(jj).Z = projectedLine(jj - 1).Z
                    ElseIf projectedLine.Count > 1 AndAlso Not Double.IsNaN(projectedLine(1).Z) Then
                        projectedLine(jj).Z = projectedLine(1).Z
                    Else
                        Return Nothing
                    End If
                End If

                Dim pt2d = (transform * projectedLine(jj)).ToVector2d()
                If decimalPlaces >= 0 Then pt2d.Round(decimalPlaces)
                transformedProjection.Add(pt2d)
            Next
            Return transformedProjection
        End Function

        ''' <summary>
        ''' Decides whether the piece of the trace between two consecutive crossings belongs to the
        ''' region by testing its midpoint. For example, with crossings at x = 2, 5 and 8 on a
        ''' U-shaped region, the piece 2–5 may be inside and 5–8 in the gap. Returns zero or one
        ''' simplified polyline. It runs inside tasks and only reads shared fields.
        ''' </summary>
        Private Function CalcProjectedSegment(segStart As Vector2d, segEnd As Vector2d,
                                               transform As Matrix4d,
                                               clippedRegion As ModelVolumeClippedRegion,
                                               surf As GeometryNodeKeyData) As List(Of Polyline2d)
            Dim newSegments As New List(Of Polyline2d)

            Dim segmentMidpoint = (segStart + segEnd) / 2

            Dim polyProjected As Polygon3d
            If clippedRegion.ContainsNotInHole(segmentMidpoint.X, segmentMidpoint.Y) Then
                polyProjected = ProjectSegmentOntoSurface(segStart, segEnd, surf)

                If Not polyProjected.IsNullOrEmpty() Then

                    Dim transformedProjected = GetValidProjectedLine(polyProjected, transform, ProjectedSegmentDecimalPlaces)

                    If Not transformedProjected.IsNullOrEmpty() Then
                        ' the projected data was valid
                        Dim sf As New Polyline2d(LineSimplification.DouglasPeucker(transformedProjected, tolerance))
                        newSegments.Add(sf)
                    End If
                End If
            End If

            Return newSegments

        End Function

        ''' <summary>
        ''' Builds region polygons for one model volume by projecting the same crossing segments
        ''' onto the two surfaces that bound each layer and joining the pairs.
        ''' </summary>
        Private Function ExtractPolygonsFromModelVolume(
            mv As ModelVolume, layerIndex As Integer,
            intersectingPoints As List(Of Polygon2d)(),
            transform As Matrix4d, ByRef abort As Boolean) As List(Of RegionPolygonRecord)

            Dim regionPolygons As New List(Of RegionPolygonRecord)

            ' create line segments for each combination

            Dim tcomb As New List(Of Task)

            ' Two slots per surface: slot 2·jj holds surface jj projected with the crossings of
            ' layer jj-1, and slot 2·jj+1 holds it with the crossings of layer jj. Layer jj is
            ' later bounded by slots 2·jj+1 and 2·jj+2, so both sides use the same crossings. The
            ' lists are created up front so aliased slots can share list objects before those
            ' lists are filled.
            Dim projectedSegments(mv.Surfaces.Count * 2 - 1) As List(Of List(Of List(Of Polyline2d)))
            For jj = 0 To mv.Surfaces.Count - 1
                projectedSegments(jj * 2) = New List(Of List(Of List(Of Polyline2d)))
                projectedSegments(jj * 2 + 1) = New List(Of List(Of List(Of Polyline2d)))
                For surf = 0 To 1
                    Dim layer = jj + surf - 1
                    Dim pSegments = jj * 2 + surf
                    Dim hasData = (layer >= 0 AndAlso
                                  layer < mv.LayerHasLimitedRegions.Count AndAlso
                                  mv.LayerHasLimitedRegions(layer)) _
                                  OrElse
                            (layer > 0 AndAlso
                             layer < mv.LayerHasLimitedRegions.Count AndAlso
                             mv.LayerHasLimitedRegions(layer - 1))
                    ' The first slot has no layer below, so it aliases slot 1. The last surface's
                    ' upper slot aliases its lower slot. When neither this layer nor the previous
                    ' one has limited regions, slot 2·jj+1 reuses the list already built for slot
                    ' 2·jj.
                    If jj = 0 AndAlso surf = 0 Then
                        projectedSegments(pSegments) = projectedSegments(pSegments + 1)
                    ElseIf jj = mv.Surfaces.Count - 1 AndAlso surf = 1 Then
                        projectedSegments(pSegments) = projectedSegments(pSegments - 1)
                    ElseIf Not hasData AndAlso (surf = 1 AndAlso jj > 0) Then
                        projectedSegments(pSegments) = projectedSegments(pSegments - 1)
                    ElseIf surf = 0 OrElse hasData OrElse (jj = 0 AndAlso surf = 1) Then
                        If mv.LayerClippedRegions.Count > layer Then
                            Dim clippedRegions = mv.LayerClippedRegions(layer)
                            For cr = 0 To clippedRegions.Count - 1
                                ' Each region gets its list, and each crossing pair gets its inner
                                ' list, before any task starts. The tasks therefore only append to
                                ' their own inner list, and results keep their positions whatever
                                ' order the tasks finish in.
                                Dim lli As New List(Of List(Of Polyline2d))
                                projectedSegments(pSegments).Add(lli)
                                Dim intPoints = intersectingPoints(layer)(cr)
                                For jjjj = 0 To intPoints.Count - 2
                                    Dim lllli As New List(Of Polyline2d)
                                    lli.Add(lllli)
                                    ' These are declared inside the loop body, so each task's
                                    ' lambda captures its own segment, region and surface.
                                    Dim segStart = intPoints(jjjj)
                                    Dim segEnd = intPoints(jjjj + 1)
                                    Dim currClippedRegion = clippedRegions(cr)
                                    Dim currSurface = mv.Surfaces(jj)
                                    tcomb.Add(Task.Factory.StartNew(
                                        Sub()
                                            Dim segments = CalcProjectedSegment(segStart, segEnd, transform, currClippedRegion, currSurface)
                                            SyncLock lli
                                                lllli.AddRange(segments)
                                            End SyncLock
                                        End Sub))

                                Next
                            Next
                        End If
                    End If
                Next
            Next
            ' All projections must finish before the pairing loop reads the nested lists.
            Task.WaitAll(tcomb.ToArray())
            tcomb.Clear()

            ' The segment collector exists only in Accurate mode; in DisplayOnly mode the variable
            ' is Nothing and is never used.
            Dim tol = If(QualityMode = QualityModes.Accurate, New SegmentFixer(convertTol, convertTol, True), Nothing)

            ' Covers layers that have both clipped regions and an upper surface. For example, 4
            ' surfaces and 3 layers give jj = 0 to 2.
            For jj = 0 To Math.Min(mv.LayerClippedRegions.Count, mv.Surfaces.Count - 1) - 1
                Dim layerClippedRegions = mv.LayerClippedRegions(jj)
                For ii = 0 To layerClippedRegions.Count - 1

                    Dim layerClippedRegion = layerClippedRegions(ii)

                    ' The lower surface of layer jj (slot 2·jj+1) and its upper surface (slot
                    ' 2·jj+2) were both projected with layer jj's crossings, so region ii and
                    ' piece kk correspond.
                    Dim llsA = projectedSegments(jj * 2 + 1)(ii)
                    Dim lls_Aplus = projectedSegments(jj * 2 + 2)(ii)

                    For kk = 0 To llsA.Count - 1
                        Dim llA = llsA(kk)
                        Dim lls_Aplusj = lls_Aplus(kk)

                        ' Pairs are used only when both surfaces yielded the same number of
                        ' polylines for a piece. A piece where one surface had no valid elevation
                        ' is dropped.
                        If llA.Count = lls_Aplusj.Count Then
                            For hh = 0 To llA.Count - 1
                                Dim pA = llA(hh)
                                Dim pAp = lls_Aplusj(hh)
                                ' DisplayOnly builds one closed ring per pair: the upper polyline
                                ' forward, then the lower polyline reversed. For example, upper
                                ' [a,b] and lower [c,d] give [a,b,d,c]. The polygon cleanup then
                                ' runs in a task.
                                If QualityMode = QualityModes.DisplayOnly Then
                                    Dim alternativeLayerNum = jj
                                    Dim newData = New List(Of Vec2)(pA.Count + pAp.Count)
                                    newData.AddRange(pAp.ToPoints2().P)
                                    Dim pAReversed = New Polyline2d(pA)
                                    pAReversed.Reverse()
                                    newData.AddRange(pAReversed.ToPoints2().P)
                                    tcomb.Add(Task.Factory.StartNew(
                                        Sub()
                                            Dim fixedPolys = PolygonFixer.GetFixedPolys(newData, tolerance)
                                            For Each fixedPoly In fixedPolys
                                                ' When the entity region index is -1, it is derived
                                                ' from VolumeRegionIndex counted from the end. For
                                                ' example, with 5 regions, VolumeRegionIndex 1 gives
                                                ' 3. The block's second index is then jj·5 + (5 - 3
                                                ' - 1); for jj = 2 that is 11.
                                                Dim regionIndex = layerClippedRegion.EntityRegionIndex
                                                If regionIndex = -1 Then
                                                    regionIndex = mv.Regions.Count - layerClippedRegion.VolumeRegionIndex - 1
                                                End If
                                                Dim dataBlock = New ModelSliceDataBlock(layerIndex, alternativeLayerNum * mv.Regions.Count + (mv.Regions.Count - regionIndex - 1))
                                                Dim record = New RegionPolygonRecord(fixedPoly.poly, dataBlock, "") With {
                                                    .originalLayerID = alternativeLayerNum + 1,
                                                    .originalRegionIndex = regionIndex,
                                                    .originalRegionSubIndex = layerClippedRegion.EntityRegionSubIndex}
                                                SyncLock regionPolygons
                                                    regionPolygons.Add(record)
                                                End SyncLock
                                            Next
                                        End Sub))
                                Else
                                    ' Accurate mode feeds both polylines plus two closing
                                    ' segments, first point to first point and last point to last
                                    ' point, into one collector. Segments from neighbouring
                                    ' regions and layers can then be merged before polygons are
                                    ' built.
                                    tol.AddGeometry(pAp)
                                    tol.AddGeometry(pA)
                                    tol.AddSegment(New Vec2(pAp.First.X, pAp.First.Y), New Vec2(pA.First.X, pA.First.Y))
                                    tol.AddSegment(New Vec2(pAp.Last.X, pAp.Last.Y), New Vec2(pA.Last.X, pA.Last.Y))
                                End If
                            Next
                        End If
                    Next
                Next
            Next

            Task.WaitAll(tcomb.ToArray())

            ' In Accurate mode no tasks added records, so the list is replaced by the polygons
            ' rebuilt from all collected segments; these carry no data block or original indices.
            If QualityMode = QualityModes.Accurate Then
                Dim polysWithHoles = SYMENIA.CalroTec.Algorithms.SegmentsToPolys.ToPolys(tol.GetSegments, True, False, False)
                regionPolygons = polysWithHoles.Select(Function(poly) _
                                                           New RegionPolygonRecord(poly.poly, Nothing, "")).ToList()
            Else
                ' Tasks finish in any order, so DisplayOnly records are sorted by layer, region
                ' and sub-region to give stable names.
                regionPolygons = regionPolygons.OrderBy(Function(pr) pr.originalLayerID).ThenBy(Function(pr) pr.originalRegionIndex) _
                                 .ThenBy(Function(pr) pr.originalRegionSubIndex).ToList()
            End If

            ' Names follow the final list order: R0, R1 and so on.
            Dim jjj = -1
            For Each pr In regionPolygons
                jjj += 1
                pr.name = "R" & jjj.ToString()
            Next

            Return regionPolygons

        End Function

        ''' <summary>
        ''' Returns pairs of points, each pair being one cut segment; AmendRayTraceCache later reads
        ''' even-length point lists this way. Each grid cell is split into the triangles
        ''' (p00,p10,p01) and (p01,p10,p11). Points are rotated by -rotAngle about rotOrigin only
        ''' when an origin is given and the angle is nonzero.
        ''' </summary>
        Public Function SliceRegularGrid(grid As RegularGrid3, Optional rotOrigin As Vector2d = Nothing, Optional rotAngle As Double = 0.0) As Polygon3d

            Dim ro As Vec2
            If rotOrigin Is Nothing Then
                ro = New Vec2
            Else
                ro = rotOrigin.ToVec2()
            End If
            Dim proj As New Polygon3d()
            Dim slicePlane As New Plane(Plane.A, Plane.B, Plane.C, Plane.D)
            For jj = 0 To grid.NumPointsY - 2
                For ii = 0 To grid.NumPointsX - 2
                    Dim p00 = grid.GetPoint(ii, jj)
                    Dim p11 = grid.GetPoint(ii + 1, jj + 1)
                    Dim p01 = grid.GetPoint(ii, jj + 1)
                    Dim p10 = grid.GetPoint(ii + 1, jj)
                    If rotOrigin IsNot Nothing AndAlso rotAngle <> 0.0 Then
                        p00 = p00.GetRotatedZ(ro, -rotAngle)
                        p11 = p11.GetRotatedZ(ro, -rotAngle)
                        p01 = p01.GetRotatedZ(ro, -rotAngle)
                        p10 = p10.GetRotatedZ(ro, -rotAngle)
                    End If
                    ' A point exactly on the plane counts as being on the positive side.
                    Dim pos00 = slicePlane.DistanceToSigned(p00) >= 0
                    Dim pos11 = slicePlane.DistanceToSigned(p11) >= 0
                    Dim pos01 = slicePlane.DistanceToSigned(p01) >= 0
                    Dim pos10 = slicePlane.DistanceToSigned(p10) >= 0

                    ' The triangles are intersected only when the corners of either diagonal lie
                    ' on opposite sides of the plane.
                    If pos00 <> pos11 OrElse pos10 <> pos01 Then
                        Dim inter1 = Miscellaneous.CalculateVerticalPlaneTriangleIntersection(p00, p10, p01, slicePlane)
                        If inter1 IsNot Nothing Then
                            proj.Add(New Vector3d(inter1.Value.Item1))
                            proj.Add(New Vector3d(inter1.Value.Item2))
                        End If

                        Dim inter2 = Miscellaneous.CalculateVerticalPlaneTriangleIntersection(p01, p10, p11, slicePlane)
                        If inter2 IsNot Nothing Then
                            proj.Add(New Vector3d(inter2.Value.Item1))
                            proj.Add(New Vector3d(inter2.Value.Item2))
                        End If
                    End If
                Next
            Next

            Return proj

        End Function

        ''' <summary>
        ''' Produces one data block per blob, indexed (layerIndex, m). The slicer maps the blob mesh
        ''' into world space with the block model's transform and emits meshes in slice-local
        ''' coordinates.
        ''' </summary>
        Protected Function SliceBlockModel(bm As BlockModel.BlockModelEnt, layerIndex As Integer) As List(Of ModelSliceDataBlock)
            Dim pl = New Plane(Plane.Point.ToVec3(), Plane.Normal.ToVec3())
            Dim xyt = GetXYTransformationMatrix().ToMat4()

            Dim res As New List(Of ModelSliceDataBlock)

            For m = 0 To bm.Blobs.Count - 1
                Dim mb = bm.Blobs(m)

                Dim vms = New VolumeMeshSlicer(mb.mesh, pl, xyt)
                vms.InputTransform = bm.GeometryTransform.ToMat4()
                ' A point counts as inside the blob when mapping it back through ReverseTransform
                ' lands in a block whose value equals this blob's soil name.
                vms.PointInsideVolume = Function(p)
                                            Dim vp = (bm.ReverseTransform * p)
                                            Return bm.Model.BlockValueAt(vp.X, vp.Y, vp.Z) = mb.soilName
                                        End Function
                vms.Execute(False, False, True)
                Dim block = New ModelSliceDataBlock(layerIndex, m) With {.Points = New Polygon3d(), .Mesh = New List(Of Integer)}
                For Each msm In vms.Meshes
                    ' Each mesh's indices are shifted by the number of points already in the
                    ' block, so the points must be appended after the indices. For example, a
                    ' second 3-point mesh with indices 0–2 is stored as 3–5.
                    block.Mesh.AddRange(msm.Inds.I.Select(Function(ind) ind + block.Points.Count))
                    block.Points.AddRange(New Polygon3d(msm.Points))
                Next
                res.Add(block)
            Next
            Return res
        End Function

        ''' <summary>
        ''' Returns intersection points. For surface types these are pairs forming segments. For
        ''' line and scatter types, pointSources receives the index of the source segment start or
        ''' source point for each returned point. pointSources is reset to Nothing first, so surface
        ''' types leave it Nothing.
        ''' </summary>
        Public Function SliceGeometryNode(gn As GeometryNode, Optional ByRef pointSources As List(Of Integer) = Nothing, Optional bb As BoundingBox3d = Nothing, Optional sliceTolerance As Double? = Nothing) As Polygon3d
            Dim pl = Plane

            Dim theseIntersections As New Polygon3d()
            pointSources = Nothing

            Select Case gn.DataType
                Case GeometryNode.GEOMETRY_DATA_TYPE.MESH
                    Dim pts = gn.PointsCurrent
                    Dim mesh = gn.MeshCurrent
                    ' Transformed copies are used so that the node's own points are not altered.
                    If gn.GeometryTransform IsNot Nothing AndAlso Not gn.GeometryTransform.IsIdentity() Then
                        pts = New Polygon3d(pts.Count)
                        For Each p In gn.PointsCurrent
                            pts.Add(gn.GeometryTransform * p)
                        Next
                    End If

                    ' Indices are read in triplets. A triangle that references a point past the
                    ' end, or an incomplete final triplet, is skipped. The triangle test receives
                    ' PlaneA, PlaneB and PlaneD but not PlaneC.
                    If gn.IsIndexedMesh Then
                        For j = 0 To mesh.Count - 1 Step 3
                            If j + 2 < mesh.Count AndAlso mesh(j) < pts.Count AndAlso mesh(j + 1) < pts.Count AndAlso mesh(j + 2) < pts.Count Then
                                Dim intersections = Miscellaneous.CalculateVerticalPlaneTriangleIntersection(pts(mesh(j)), pts(mesh(j + 1)), pts(mesh(j + 2)), PlaneA, PlaneB, PlaneD)
                                If intersections IsNot Nothing Then
                                    theseIntersections.AddRange(intersections)
                                End If
                            End If
                        Next
                    Else
                        For j = 0 To pts.Count - 1 Step 3
                            If j + 2 < pts.Count Then
                                Dim intersections = Miscellaneous.CalculateVerticalPlaneTriangleIntersection(pts(j), pts(j + 1), pts(j + 2), PlaneA, PlaneB, PlaneD)
                                If intersections IsNot Nothing Then
                                    theseIntersections.AddRange(intersections)
                                End If
                            End If
                        Next
                    End If


                Case GeometryNode.GEOMETRY_DATA_TYPE.GRID
                    ' Each grid cell is cut as two triangles that share the diagonal from
                    ' (ii+1,jj) to (ii,jj+1).
                    For ii = 0 To gn.GridXCurrent.Count - 2
                        For jj = 0 To gn.GridYCurrent.Count - 2
                            Dim interPoints1 = Miscellaneous.CalculateVerticalPlaneTriangleIntersection(
                                gn.GridCurrent(ii, jj), gn.GridCurrent(ii + 1, jj), gn.GridCurrent(ii, jj + 1),
                                PlaneA, PlaneB, PlaneD)
                            If interPoints1 IsNot Nothing Then
                                theseIntersections.AddRange(interPoints1)
                            End If

                            Dim interPoints2 = Miscellaneous.CalculateVerticalPlaneTriangleIntersection(
                                gn.GridCurrent(ii, jj + 1), gn.GridCurrent(ii + 1, jj), gn.GridCurrent(ii + 1, jj + 1),
                                PlaneA, PlaneB, PlaneD)
                            If interPoints2 IsNot Nothing Then
                                theseIntersections.AddRange(interPoints2)
                            End If
                        Next
                    Next

                Case GeometryNode.GEOMETRY_DATA_TYPE.POLYGON
                    ' Only flat four-point polygons are handled, split along the diagonal from
                    ' vertex 0 to vertex 2. Anything else is logged and yields no points.
                    If gn.PointsCurrent.Count = 4 AndAlso gn.PointsCurrent(0).Z = gn.PointsCurrent(1).Z AndAlso gn.PointsCurrent(0).Z = gn.PointsCurrent(2).Z AndAlso gn.PointsCurrent(0).Z = gn.PointsCurrent(3).Z Then

                        Dim interPoints1 = Miscellaneous.CalculateVerticalPlaneTriangleIntersection(
                            gn.PointsCurrent(0), gn.PointsCurrent(1), gn.PointsCurrent(2),
                            PlaneA, PlaneB, PlaneD)
                        If interPoints1 IsNot Nothing Then
                            theseIntersections.AddRange(interPoints1)
                        End If

                        Dim interPoints2 = Miscellaneous.CalculateVerticalPlaneTriangleIntersection(
                            gn.PointsCurrent(0), gn.PointsCurrent(2), gn.PointsCurrent(3),
                            PlaneA, PlaneB, PlaneD)
                        If interPoints2 IsNot Nothing Then
                            theseIntersections.AddRange(interPoints2)
                        End If
                    Else
                        _logger.Debug("Slicing of polygons is not supported ""{0}""", gn.Name)
                    End If

                Case GeometryNode.GEOMETRY_DATA_TYPE.LINESEGMENTS

                    Dim sliceDepthDistanceThreshold = GetSliceDepthDistanceThreshold(bb, sliceTolerance)

                    ' If every point lies within the threshold of the plane, the whole node is
                    ' treated as lying in the slice: it is pseudo-sliced and marked visible, and
                    ' no intersection points are returned. Otherwise, points are taken in pairs
                    ' (0,1), (2,3) and so on. For example, the pair starting at index 4 records
                    ' source 4.
                    If gn.PointsCurrent.All(Function(p) pl.DistanceToPoint(p) < sliceDepthDistanceThreshold) Then
                        AddEntityToPseudoSlice(gn)
                        UpdateEntityVisibility(gn.Key, True)
                    Else
                        UpdateEntityVisibility(gn.Key, False)
                        pointSources = New List(Of Integer)
                        For ii = 0 To gn.PointsCurrent.Count - 2 Step 2
                            Dim p = pl.IntersectWithLine(gn.PointsCurrent(ii), gn.PointsCurrent(ii + 1))
                            If p IsNot Nothing Then
                                theseIntersections.Add(p)
                                pointSources.Add(ii)
                            End If
                        Next
                    End If

                Case GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE

                    Dim sliceDepthDistanceThreshold = GetSliceDepthDistanceThreshold(bb, sliceTolerance)

                    ' Same rule as line segments, but the points form a connected chain, so every
                    ' consecutive pair is tested.
                    If gn.PointsCurrent.All(Function(p) pl.DistanceToPoint(p) < sliceDepthDistanceThreshold) Then
                        AddEntityToPseudoSlice(gn)
                        UpdateEntityVisibility(gn.Key, True)
                    Else
                        UpdateEntityVisibility(gn.Key, False)
                        pointSources = New List(Of Integer)
                        For ii = 0 To gn.PointsCurrent.Count - 2
                            Dim p = pl.IntersectWithLine(gn.PointsCurrent(ii), gn.PointsCurrent(ii + 1))
                            If p IsNot Nothing Then
                                theseIntersections.Add(p)
                                pointSources.Add(ii)
                            End If
                        Next
                    End If

                Case GeometryNode.GEOMETRY_DATA_TYPE.SCATTER
                    pointSources = New List(Of Integer)
                    Dim sliceDepthDistanceThreshold = GetSliceDepthDistanceThreshold(bb, sliceTolerance)

                    Dim i = -1
                    For Each p In gn.PointsCurrent
                        i += 1
                        ' The test here is inclusive (≤), while the line types use a strict < to
                        ' decide pseudo-slicing.
                        If pl.DistanceToPoint(p) <= sliceDepthDistanceThreshold Then
                            theseIntersections.Add(p)
                            pointSources.Add(i)
                        End If
                    Next
            End Select

            Return theseIntersections

        End Function

        ''' <summary>
        ''' Uses the explicit tolerance first, then the passed box, the cached internalBoundingBox,
        ''' and finally a freshly computed box. The threshold is the length of the box's DeltaXY
        ''' divided by 60; for example, DeltaXY (300,400) has length 500, giving about 8.33. With no
        ''' box at all it is 0.001.
        ''' </summary>
        Private Function GetSliceDepthDistanceThreshold(Optional bb As BoundingBox3d = Nothing, Optional sliceTolerance As Double? = Nothing) As Double
            If sliceTolerance.HasValue Then
                Return sliceTolerance.Value
            End If

            If bb Is Nothing Then bb = internalBoundingBox
            If bb Is Nothing Then bb = GetBoundingBox()

            If bb IsNot Nothing Then
                Return bb.DeltaXY.Length() / 60
            End If

            Return 0.001
        End Function

        ''' <summary>
        ''' Runs concurrently for different layer indices. A read lock on the entity is held for the
        ''' whole dispatch, and the Finally block releases it on every exit, including the early
        ''' Returns inside the Try.
        ''' </summary>
        Private Sub CalculateSlicingForOne(l As Integer, bb As BoundingBox3d, sliceTolerance As Double?, ByRef abort As Boolean)
            If _layerEntities(l) Is Nothing Then Return

            Try
                _layerEntities(l).RWLock.EnterReadLock()
                'slice geometry nodes
                If TypeOf _layerEntities(l) Is GeometryNode Then
                    Dim gn = CType(_layerEntities(l), GeometryNode)
                    ' A node with neither a valid cache nor valid data adds no block.
                    If Not gn.CacheValid AndAlso Not gn.DataValid Then Return

                    Dim pointSources As List(Of Integer) = Nothing
                    Dim points As Polygon3d = SliceGeometryNode(gn, pointSources, bb, sliceTolerance)
                    Dim newItem As New ModelSliceDataBlock(l, -1) With {.Points = points, .PointSources = pointSources}
                    ' Several workers append at once, so the shared list is locked for the Add.
                    SyncLock _data
                        _data.Add(newItem)
                    End SyncLock

                    '' slice material meshes
                ElseIf TypeOf _layerEntities(l) Is MaterialMesh Then
                    Dim mm = DirectCast(_layerEntities(l), MaterialMesh)

                    ' The slicer receives the XY transform, so its meshes come out already in
                    ' slice-local coordinates. Visibility is written once per output mesh, so the
                    ' last mesh determines the stored value.
                    Dim pl = New Plane(Plane.Point.ToVec3(), Plane.Normal.ToVec3())
                    Dim vms = New VolumeMeshSlicer(mm.Mesh, pl, GetXYTransformationMatrix().ToMat4())
                    vms.Execute(False, False, True)

                    For Each m In vms.Meshes
                        Dim nvsdb = New ModelSliceDataBlock(l, -1)
                        nvsdb.Points = New Polygon3d(m.Points)
                        nvsdb.Mesh = m.Inds.I.ToList()
                        _data.Add(nvsdb)

                        UpdateEntityVisibility(_layerEntities(l).Key, nvsdb.Points.Count > 0)
                    Next

                    'slice model volumes
                ElseIf TypeOf _layerEntities(l) Is ModelVolume Then
                    ' Model volumes: gather crossings, build region polygons, and store them under
                    ' the volume's key. Only DisplayOnly mode turns them into drawable blocks.
                    Dim xyla_localVolume = GetXYTransformationMatrix()
                    Dim mv = DirectCast(_layerEntities(l), ModelVolume)

                    'Gather the list of intersecting points for regions on all the surfaces
                    Dim intersectingPoints = GatherIntersectingPoints(mv)

                    Dim regionPolygons = ExtractPolygonsFromModelVolume(mv, l, intersectingPoints, xyla_localVolume, abort)
                    ' The dictionary is shared by the parallel workers, so the lookup and append
                    ' happen under one lock.
                    SyncLock _extractedRegionsForVolumes
                        If Not _extractedRegionsForVolumes.ContainsKey(mv.Key) Then
                            _extractedRegionsForVolumes.Add(mv.Key, New List(Of RegionPolygonRecord)())
                        End If
                        _extractedRegionsForVolumes(mv.Key).AddRange(regionPolygons)
                    End SyncLock

                    If QualityMode = QualityModes.DisplayOnly Then

                        ' The local transform is inverted in place, so it now maps slice-local
                        ' points (with z = 0, on the plane) back to world space.
                        xyla_localVolume.Invert()
                        ' Every record under this key is meshed. Both recalculation paths clear
                        ' the list before slicing, so these are the records just extracted.
                        For Each pr In _extractedRegionsForVolumes(mv.Key)
                            Dim m = Polygons.PolygonToMesh(pr.xyPolygon, New List(Of Poly2)(), tolerance)
                            ' If triangulation returns more than 100 times the polygon's vertex
                            ' count, it is retried with tolerance 0.001 and no holes. For example,
                            ' a 10-vertex polygon yielding 1500 points triggers the retry.
                            If m.Points.Count > CType(pr.xyPolygon, Points2).Count * 100 Then
                                _logger.Debug("PolygonToMesh produced unreasonable output; trying again with a small tolerance")
                                m = Polygons.PolygonToMesh(pr.xyPolygon, holes:=Nothing, tol:=0.001)
                            End If

                            If m.Points.Count > 0 AndAlso m.Inds.Count > 0 Then

                                pr.gnsdb.Points = New Polygon3d(m.Points.Count)
                                For kk = 0 To m.Points.Count - 1
                                    pr.gnsdb.Points.Add(xyla_localVolume * New Vector3d(m.Points(kk).X, m.Points(kk).Y, 0.0))
                                Next

                                pr.gnsdb.Mesh = m.Inds.I.ToList()
                                pr.gnsdb.ShowContouring = mv.ContourSettings.ShowContours
                                SyncLock _data
                                    _data.Add(pr.gnsdb)
                                End SyncLock
                                UpdateEntityVisibility(_layerEntities(l).Key, pr.gnsdb.Points.Count > 0)
                            End If
                        Next

                    End If

                    'slice zone nodes
                ElseIf TypeOf _layerEntities(l) Is ZoneNode Then
                    Dim zn = CType(_layerEntities(l), ZoneNode)
                    Dim ni = CType(_layerEntities(l), ZoneNode)

                    ' ZoneVariableIndex overrides the node's own contour variable unless it is -1.
                    Dim contourIndex = _zoneVariableIndex
                    If contourIndex = -1 Then contourIndex = ni.ContourVariableIndex

                    Dim contours As List(Of Double)
                    Dim bbn As BoundingBox3d

                    Select Case zn.Zone.ElementType
                        Case ELEMENT_TYPE.TETRAHEDRON

                            ' Element data is flattened: each unblanked tetrahedron contributes 4
                            ' nodes × 3 coordinates, plus one decoration value per node. Blanked
                            ' elements are left out entirely. Deformed coordinates are used when
                            ' the node is not set to standard data and the zone has them. A
                            ' negative contour index writes 0.0 for every node.
                            Dim tetrahedronNodeData As New List(Of Double)(12 * zn.Zone.ElementCount)
                            Dim tetrahedronDecorationData As New List(Of Double)(4 * zn.Zone.ElementCount)
                            For ie = 0 To zn.Zone.ElementCount - 1

                                If Not zn.Zone.IsElementBlanked(ie) Then
                                    For ii = 0 To 3
                                        Dim i = zn.Zone.Node(ie, ii)
                                        If Not zn.UseStandardData AndAlso zn.Zone.HasDeformedCoordinates Then
                                            tetrahedronNodeData.Add(zn.Zone.DeformedCoordinateX(i))
                                            tetrahedronNodeData.Add(zn.Zone.DeformedCoordinateY(i))
                                            tetrahedronNodeData.Add(zn.Zone.DeformedCoordinateZ(i))
                                        Else
                                            tetrahedronNodeData.Add(zn.Zone.CoordinateX(i))
                                            tetrahedronNodeData.Add(zn.Zone.CoordinateY(i))
                                            tetrahedronNodeData.Add(zn.Zone.CoordinateZ(i))
                                        End If
                                        If contourIndex < 0 Then
                                            tetrahedronDecorationData.Add(0.0)
                                        Else
                                            tetrahedronDecorationData.Add(zn.Zone.Datum(i, contourIndex))
                                        End If
                                    Next
                                End If
                            Next

                            ' PlaneD is passed increased by 0.0016, so the cut is made on a plane
                            ' shifted slightly from the stored one.
                            contours = CytaDex.Slicing.SliceTetrahedralMesh(
                                tetrahedronNodeData, tetrahedronDecorationData, PlaneA, PlaneB, PlaneC, PlaneD + 0.0016)

                        Case ELEMENT_TYPE.BRICK

                            ' Bricks are flattened the same way, with 8 nodes per element.
                            Dim brickNodeData As New List(Of Double)(6 * zn.Zone.ElementCount)
                            Dim brickDecorationData As New List(Of Double)(8 * zn.Zone.ElementCount)
                            For ie = 0 To zn.Zone.ElementCount - 1

                                If Not zn.Zone.IsElementBlanked(ie) Then
                                    For ii = 0 To 7
                                        Dim i = zn.Zone.Node(ie, ii)
                                        If Not zn.UseStandardData AndAlso zn.Zone.HasDeformedCoordinates Then
                                            brickNodeData.AddRange(New Double() {
                                                   zn.Zone.DeformedCoordinateX(i), zn.Zone.DeformedCoordinateY(i), zn.Zone.DeformedCoordinateZ(i)})
                                        Else
                                            brickNodeData.AddRange(New Double() {
                                                   zn.Zone.CoordinateX(i), zn.Zone.CoordinateY(i), zn.Zone.CoordinateZ(i)})
                                        End If
                                        If contourIndex < 0 Then
                                            brickDecorationData.Add(0.0)
                                        Else
                                            brickDecorationData.Add(zn.Zone.Datum(i, contourIndex))
                                        End If
                                    Next
                                End If
                            Next

                            contours = CytaDex.Slicing.SliceBlockMesh(brickNodeData, brickDecorationData, PlaneA, PlaneB, PlaneC, PlaneD + 0.0016)

                        Case Else
                            ' Inside the parallel loops this exception surfaces to the caller
                            ' wrapped in an AggregateException.
                            Throw New Exception("Slicing is only supported for tetrahedrons and bricks.")
                    End Select

                    bbn = CType(_layerEntities(l), ZoneNode).GetBoundingBox()

                    ' Without a bounding box the mesh builder cannot be sized, so no block is
                    ' added; the Finally block still releases the lock.
                    If bbn Is Nothing Then Return

                    ' The slicer output is read as flat groups of four doubles (x, y, z, value)
                    ' per vertex. A vertex whose four values are all NaN is replaced by the box's
                    ' minimum corner with value 0.
                    Using mb = New CytaDex.IndexedMeshBuilderContour(contours.Count \ 12, bbn.MinX, bbn.MaxX, bbn.MinY, bbn.MaxY, bbn.MinZ, bbn.MaxZ)
                        For ii = 0 To contours.Count - 4 Step 4
                            If Double.IsNaN(contours(ii)) AndAlso Double.IsNaN(contours(ii + 1)) AndAlso Double.IsNaN(contours(ii + 2)) AndAlso Double.IsNaN(contours(ii + 3)) Then
                                mb.AddVertex(bbn.MinX, bbn.MinY, bbn.MinZ, 0, 0.00001)
                            Else
                                mb.AddVertex(contours(ii), contours(ii + 1), contours(ii + 2), contours(ii + 3), 0.00001)
                            End If
                        Next

                        Dim dataBlock = New ModelSliceDataBlock(l)
                        dataBlock.Mesh = mb.Indices
                        dataBlock.ContourValues = mb.ContourValues
                        ' Contour shading is enabled only when the builder produced values and the
                        ' zone node shows contours.
                        dataBlock.ShowContouring = (dataBlock.ContourValues IsNot Nothing AndAlso ni.ContourSettings.ShowContours)
                        ' The builder's vertices are a flat x, y, z list, so every three values
                        ' make one point.
                        dataBlock.Points = New Polygon3d(mb.Vertices.Count \ 3)
                        For ii = 0 To mb.Vertices.Count - 3 Step 3
                            dataBlock.Points.Add(New Vector3d(mb.Vertices(ii), mb.Vertices(ii + 1), (mb.Vertices(ii + 2))))
                        Next
                        SyncLock _data
                            _data.Add(dataBlock)
                        End SyncLock

                        UpdateEntityVisibility(_layerEntities(l).Key, dataBlock.Points.Count > 0)
                    End Using

                    'slice bedding visualizations
                ElseIf TypeOf _layerEntities(l) Is BeddingVis Then
                    Dim mv = DirectCast(_layerEntities(l), BeddingVis)

                    ' The bedding grid is cut cell by cell in world orientation, using its own
                    ' rotation, and yields segment point pairs.
                    Dim points = SliceRegularGrid(mv.Grid, mv.RotationOrigin, mv.RotationAngle)

                    Dim dataBlock As New ModelSliceDataBlock(l, -1)
                    dataBlock.Points = points
                    _data.Add(dataBlock)

                    UpdateEntityVisibility(mv.Key, dataBlock.Points.Count > 0)

                    ''slice soil boxes
                ElseIf TypeOf _layerEntities(l) Is BlockModel.BlockModelEnt Then
                    Dim mv = DirectCast(_layerEntities(l), BlockModel.BlockModelEnt)
                    Dim hadPoints = False
                    ' The block model counts as visible if any blob's block has points.
                    For Each mb In SliceBlockModel(mv, l)
                        If mb.Points.Count > 0 Then hadPoints = True
                        _data.Add(mb)
                    Next
                    UpdateEntityVisibility(mv.Key, hadPoints)

                ElseIf TypeOf _layerEntities(l) Is CPT Then
                    Dim sliceDepthDistanceThreshold = GetSliceDepthDistanceThreshold(bb, sliceTolerance)

                    Dim c = DirectCast(_layerEntities(l), CPT)

                    ' CPTs and piezometers are always pseudo-sliced. Their visibility depends only
                    ' on whether the top position lies within the threshold of the plane.
                    AddEntityToPseudoSlice(c)
                    Dim isVisible = Plane.DistanceToPoint(New Vector3d(c.TopPosition)) < sliceDepthDistanceThreshold
                    UpdateEntityVisibility(c.Key, isVisible)

                ElseIf TypeOf _layerEntities(l) Is Piezometer Then
                    Dim sliceDepthDistanceThreshold = GetSliceDepthDistanceThreshold(bb, sliceTolerance)

                    Dim p = DirectCast(_layerEntities(l), Piezometer)

                    AddEntityToPseudoSlice(p)
                    Dim isVisible = Plane.DistanceToPoint(New Vector3d(p.TopPosition)) < sliceDepthDistanceThreshold
                    UpdateEntityVisibility(p.Key, isVisible)
                Else
                    ' Any other entity type is only registered as pseudo-sliced and produces no
                    ' data block.
                    SyncLock _pseudoSliceEntities
                        'add to the pseudo-sliced entities
                        _pseudoSliceEntities(_layerEntities(l).Key) = _layerEntities(l)
                    End SyncLock

                End If

            Finally
                _layerEntities(l).RWLock.ExitReadLock()
            End Try

        End Sub

        ''' <summary>
        ''' Re-slices only the entities whose keys are listed. If the plane is invalid, nothing is
        ''' changed and the previous results remain.
        ''' </summary>
        Public Sub CalculateSlicingIncremental(keysToUpdate As HashSet(Of Integer), bb As BoundingBox3d, sliceTolerance As Double?, Optional ByRef abort As Boolean = False)
            _logger.Trace("Calculating incremental slice data for {0}", Name)
            If ValidPlane Then

                ' If any listed entity is a model volume, the work becomes a full recalculation
                ' and returns.
                For Each ent In _layerEntities
                    If TypeOf ent Is ModelVolume AndAlso keysToUpdate.Contains(ent.Key) Then
                        _logger.Trace("Upgrading incremental slicing to full due to ModelVolume being included")
                        CalculateSlicingData(bb, sliceTolerance, abort)
                        Return
                    End If
                Next

                Dim indexesToUpdate As New List(Of Integer)


                For ei = 0 To _layerEntities.Count - 1
                    Dim ent = _layerEntities(ei)

                    If ent IsNot Nothing AndAlso keysToUpdate.Contains(ent.Key) Then
                        For jj = 0 To _data.Count - 1
                            ' Blocks of updated entities are set to Nothing rather than removed,
                            ' so the other blocks keep their positions. The visibility entries are
                            ' not cleared here; the re-slice overwrites them.
                            If _data(jj) IsNot Nothing AndAlso _data(jj).TargetNodeIndex = ei Then
                                _data(jj) = Nothing
                            End If
                        Next

                        If TypeOf ent Is ModelVolume AndAlso _extractedRegionsForVolumes.ContainsKey(ent.Key) Then
                            _extractedRegionsForVolumes(ent.Key).Clear()
                        End If

                        indexesToUpdate.Add(ei)
                    End If
                Next

                Parallel.ForEach(indexesToUpdate, Sub(ei)
                                                      CalculateSlicingForOne(ei, bb, sliceTolerance, False)
                                                  End Sub)

                CalculatePseudoSliceData()

            End If

        End Sub

        ''' <summary>
        ''' Clears the blocks, the visibility entries and the contents of the region lists (the
        ''' volume keys remain) before slicing every layer index in parallel. Unlike the incremental
        ''' path, an invalid plane leaves _data empty.
        ''' </summary>
        Public Sub CalculateSlicingData(bb As BoundingBox3d, sliceTolerance As Double?, Optional ByRef abort As Boolean = False)
            _logger.Trace("Calculating full slice data for {0}", Name)
            _data.Clear()

            _currentlyVisibleEntities.Clear()

            For Each l In _extractedRegionsForVolumes
                l.Value.Clear()
            Next

            If ValidPlane Then

                Parallel.For(0, _layerEntities.Count, Sub(ei)
                                                          CalculateSlicingForOne(ei, bb, sliceTolerance, False)
                                                      End Sub)

                CalculatePseudoSliceData()

            End If

        End Sub

        ''' <summary>
        ''' Tests entities that were pseudo-sliced but are no longer among the layer entities. Their
        ''' bounding box is cut as a single block, and any returned point marks them visible.
        ''' Entities without a bounding box keep their previous visibility.
        ''' </summary>
        Private Sub CalculatePseudoSliceData()
            For Each kvp In _pseudoSliceEntities
                If _layerEntities.Contains(kvp.Value) Then Continue For
                Dim bb = kvp.Value.BoundingBox
                If bb IsNot Nothing Then
                    Dim points = CytaDex.Slicing.SliceSingleBlock(bb.MinX, bb.MaxX, bb.MinY, bb.MaxY, bb.MinZ, bb.MaxZ, PlaneA, PlaneB, PlaneC, PlaneD)
                    Dim isVisible = points.Count > 0
                    UpdateEntityVisibility(kvp.Key, isVisible)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Inserts or overwrites under a lock; when several writers report the same key, the last
        ''' one wins.
        ''' </summary>
        Private Function UpdateEntityVisibility(key As Integer, vis As Boolean) As Boolean
            SyncLock _currentlyVisibleEntities
                If _currentlyVisibleEntities.ContainsKey(key) Then
                    _currentlyVisibleEntities(key) = vis
                Else
                    _currentlyVisibleEntities.Add(key, vis)
                End If
            End SyncLock
        End Function

        ''' <summary>
        ''' Returns Nothing for a key that has never been evaluated, which is distinct from an
        ''' explicit False.
        ''' </summary>
        Public Function IsEntityCurrentlyVisible(key As Integer) As Boolean?
            If _currentlyVisibleEntities.ContainsKey(key) Then
                Return _currentlyVisibleEntities(key)
            End If
            Return Nothing
        End Function

#End Region

        Private _currentlyVisibleEntities As New Dictionary(Of Integer, Boolean)
        Private _pseudoSliceEntities As New Dictionary(Of Integer, FilledEntity)

        ''' <summary>
        ''' Returns a copy, so callers may change it without affecting the dictionary.
        ''' </summary>
        Public ReadOnly Property PseudoSlicedKeys As List(Of Integer)
            Get
                Dim result As New List(Of Integer)
                For Each k In _pseudoSliceEntities.Keys
                    result.Add(k)
                Next
                Return result
            End Get
        End Property

        Public Sub AddEntityToPseudoSlice(ent As FilledEntity)
            SyncLock _pseudoSliceEntities
                _pseudoSliceEntities(ent.Key) = ent
            End SyncLock
        End Sub
        Public Sub ClearPseudoSliceEntities()
            SyncLock _pseudoSliceEntities
                _pseudoSliceEntities.Clear()
            End SyncLock
        End Sub
        Public Sub LayerKeysAddWithoutDuplicates(key As Integer)
            If Not LayerKeys.Contains(key) Then
                LayerKeys.Add(key)
            End If
        End Sub

        ''' <summary>
        ''' Builds the union of the entities' bounding boxes, each read under that entity's read
        ''' lock. The first box is copied so that Combine never changes an entity's own box. Returns
        ''' Nothing when no entity has a box.
        ''' </summary>
        Public Function GetBoundingBox() As BoundingBox3d
            Dim bb As BoundingBox3d = Nothing

            For jj = 0 To _layerEntities.Count - 1
                If _layerEntities(jj) IsNot Nothing Then
                    _layerEntities(jj).RWLock.EnterReadLock()
                    Try
                        Dim lBB As BoundingBox3d
                        If TypeOf (_layerEntities(jj)) Is GeometryNode Then
                            lBB = CType(_layerEntities(jj), GeometryNode).GetBoundingBox()
                        ElseIf TypeOf (_layerEntities(jj)) Is ModelVolume Then
                            lBB = CType(_layerEntities(jj), ModelVolume).GetBoundingBox()
                        ElseIf TypeOf (_layerEntities(jj)) Is ZoneNode Then
                            lBB = CType(_layerEntities(jj), ZoneNode).GetBoundingBox()
                        Else
                            lBB = _layerEntities(jj).BoundingBox
                        End If

                        If lBB IsNot Nothing Then
                            If bb Is Nothing Then
                                bb = New BoundingBox3d(lBB)
                            Else
                                bb.Combine(lBB)
                            End If
                        End If
                    Finally
                        _layerEntities(jj).RWLock.ExitReadLock()
                    End Try
                End If
            Next

            Return bb
        End Function

        Public Overrides Sub RebuildGeometryCache()

            ' The cached box is what GetSliceDepthDistanceThreshold and UpdateContourRanges read.
            internalBoundingBox = GetBoundingBox()

            ResizeSelectionArrays(0, 0, 0)
        End Sub

        ''' <summary>
        ''' Each tree entry id holds the _data position in its upper 32 bits. The lower bits hold
        ''' the point source for point-like data, the segment number (pair index) for segment lists,
        ''' or 0 for triangles. For example, block 3's segment made of points 4 and 5 gets (3
        ''' &lt;&lt; 32) | 2. Blocks set to Nothing, or whose entity slot is Nothing, are skipped.
        ''' </summary>
        Public Overrides Sub AmendRayTraceCache(Optional cpc As Miscelllaneous.CalculationProgressCallback = Nothing)

            ResetRtcData()

            For dataInd = 0 To _data.Count - 1

                Dim db = _data(dataInd)
                If db IsNot Nothing AndAlso _layerEntities.Count > db.TargetNodeIndex Then
                    Dim le = _layerEntities(db.TargetNodeIndex)
                    If le Is Nothing Then Continue For
                    Dim gn = TryCast(le, GeometryNode)

                    If db.Mesh IsNot Nothing Then
                        'This will be true in the majority for most graphics with a heavy load (e.g. volume surfaces, multimesh)
                        If cellTree IsNot Nothing Then
                            For jj = 0 To db.Mesh.Count - 2 Step 3
                                cellTree.AddTriangle(CULng(dataInd) << 32,
                                      db.Points(db.Mesh(jj)).ToVec3(),
                                      db.Points(db.Mesh(jj + 1)).ToVec3(),
                                      db.Points(db.Mesh(jj + 2)).ToVec3())
                            Next
                        End If
                    ElseIf gn IsNot Nothing AndAlso (gn.DataType = GeometryNode.GEOMETRY_DATA_TYPE.SCATTER OrElse gn.DataType = GeometryNode.GEOMETRY_DATA_TYPE.LINESEGMENTS OrElse gn.DataType = GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE) Then
                        ' For line and scatter nodes that were wholly pseudo-sliced, Points is
                        ' empty and pointSources is Nothing, so this loop does not run.
                        If pointsTree IsNot Nothing Then
                            For jj = 0 To db.Points.Count - 1
                                pointsTree.AddPoint(CULng(dataInd) << 32 Or CULng(db.PointSources(jj)), db.Points(jj).ToVec3())
                            Next
                        End If
                    Else
                        If db.Points IsNot Nothing AndAlso db.Points.Count Mod 2 = 0 AndAlso meshTree IsNot Nothing Then
                            For jj = 0 To db.Points.Count - 1 Step 2
                                Dim p1 = db.Points(jj)
                                Dim p2 = db.Points(jj + 1)
                                meshTree.AddSegment(CULng(dataInd) << 32 Or (CUInt(jj) \ 2), p1.ToVec3(), p2.ToVec3())
                            Next
                        End If
                    End If
                End If
                ' Integer division gives whole percentages from 0 up to just under 100.
                If cpc IsNot Nothing Then cpc.SetProgress(100 * dataInd \ _data.Count)
            Next

        End Sub

        ''' <summary>
        ''' Decodes the nearest hit back to its block and layer entity. When selectionMode is 0, the
        ''' sub-index is reported as 0. A miss, a block set to Nothing or a missing entity all
        ''' return (-1, -1, Me).
        ''' </summary>
        Public Overrides Function QueryRayTraceCache(config As EntityBase.RayTraceQueryConfig, origin As Vec3, direction As Vec3, frustum As Mat4) As (Double, Integer, EntityBase)

            Dim ret As (Double, Long) = TraceRay(config, origin, direction, frustum)

            If ret.Item1 = -1 Then Return (-1, -1, Me)

            Dim selInd As Integer = CInt(ret.Item2 >> 32)
            Dim subsetIndex = If(config.selectionMode = 0, 0, CInt(ret.Item2 And &HFFFFFFFFL))
            Dim db As ModelSliceDataBlock = _data(selInd)
            If db IsNot Nothing AndAlso db.TargetNodeIndex < _layerEntities.Count AndAlso _layerEntities(db.TargetNodeIndex) IsNot Nothing Then
                Return (ret.Item1, subsetIndex, _layerEntities(_data(selInd).TargetNodeIndex))
            Else
                Return (-1, -1, Me)
            End If
        End Function

        ''' <summary>
        ''' Frustum selection looks only at the points tree, so only scatter and line intersection
        ''' points can be picked this way. An empty list is returned when there is no tree, or when
        ''' points, lines and fill are all hidden.
        ''' </summary>
        Public Overrides Function QueryRayTraceCache(config As EntityBase.RayTraceQueryConfig,
                origin As Vec3,
                frustum As Mat4,
                mustContain As Boolean) As List(Of (Integer, Vec3, EntityBase))

            Dim res As New List(Of (Integer, Vec3, EntityBase))

            If pointsTree Is Nothing Then Return res

            If Not pointsCurrentlyVisible AndAlso Not ShowLines AndAlso Not ShowFill Then Return res
            Dim selResults = pointsTree.TraceFrustumMulti(origin, frustum)

            For Each selResult In selResults
                Dim selInd As Integer = CInt(selResult.id >> 32)
                Dim subsetIndex = If(config.selectionMode = 0, 0, CInt(selResult.id And &HFFFFFFFFUL))
                Dim db As ModelSliceDataBlock = _data(selInd)
                If db IsNot Nothing AndAlso db.TargetNodeIndex < _layerEntities.Count AndAlso _layerEntities(db.TargetNodeIndex) IsNot Nothing Then
                    res.Add((subsetIndex, selResult.hit, _layerEntities(_data(selInd).TargetNodeIndex)))
                End If
            Next

            Return res
        End Function

        ''' <summary>
        ''' DisplayOnly meshes each region separately for drawing. Accurate merges all boundary
        ''' segments into polygons and creates no meshes.
        ''' </summary>
        Public Enum QualityModes
            DisplayOnly
            Accurate
        End Enum

        Private Sub UpdateTolerance()
            If _quality = QualityModes.Accurate Then
                tolerance = convertTol
            Else
                tolerance = displayTol
            End If
        End Sub


        ''' <summary>Sets region divider quality, and optimize lines to a small, nonzero number for faster processing</summary>
        Public Property QualityMode() As QualityModes
            Get
                Return _quality
            End Get
            Set(ByVal value As QualityModes)
                _quality = value
                UpdateTolerance()
            End Set
        End Property

        ''' <summary>
        ''' In DisplayOnly mode this changes tolerance only after switching back to Accurate, but
        ''' the Accurate segment collector reads convertTol directly.
        ''' </summary>
        Public Property ConvertTolerance() As Double
            Get
                Return convertTol
            End Get
            Set(ByVal value As Double)
                convertTol = value
                UpdateTolerance()
            End Set
        End Property

        ''' <summary>
        ''' The map goes from a referenced key to the keys that reference it. A key listed twice in
        ''' _layerKeys adds this slice's key twice.
        ''' </summary>
        Public Overrides Sub UpdateReferencingMap(referencingMap As Dictionary(Of Integer, List(Of Integer)))
            If _sliceInstruction = SliceInstructionType.Specified Then
                For Each k In _layerKeys
                    If Not referencingMap.ContainsKey(k) Then
                        referencingMap.Add(k, New List(Of Integer) From {Key})
                    Else
                        referencingMap(k).Add(Key)
                    End If
                Next
            End If

            MyBase.UpdateReferencingMap(referencingMap)
        End Sub

        ''' <summary>
        ''' Added to the X of the translation offset, and only when OriginPoint is Nothing.
        ''' </summary>
        Public XOffset As Double = 0.0

        ''' <summary>
        ''' The first ZoneNode among the layer entities sets the contour levels from its local or
        ''' global per-variable data, then the base method runs and the loop exits. Range is saved
        ''' and restored because the levels are set through the CUSTOM range.
        ''' </summary>
        Public Overrides Sub UpdateContourRanges(reverseColorMap As Boolean, colorScheme As GeneralDEF.COLOR_SCHEME)
            For Each ent In _layerEntities
                If ent IsNot Nothing AndAlso TypeOf ent Is ZoneNode Then
                    Dim zn = CType(ent, ZoneNode)
                    Dim contourIndex = _zoneVariableIndex
                    If contourIndex = -1 Then contourIndex = zn.ContourVariableIndex
                    If zn.UseLocalContourSettings Then
                        If ContourSettings IsNot Nothing Then
                            Dim oldRange = ContourSettings.Range
                            ContourSettings.SetRangeAndContourLevels(GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM, zn.PerVariableLocalContourData(contourIndex).values)
                            ContourSettings.Range = oldRange
                        End If
                    Else
                        If ContourSettings IsNot Nothing Then
                            Dim oldRange = ContourSettings.Range
                            ContourSettings.SetRangeAndContourLevels(GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM, zn.PerVariableGlobalContourData(contourIndex).values)
                            ContourSettings.Range = oldRange
                        End If
                    End If

                    MyBase.UpdateContourRanges(reverseColorMap, colorScheme)
                    Return
                End If
            Next

            'set contours to something if we dont have a contour node (no min max set)
            If Visible AndAlso ContourSettings IsNot Nothing AndAlso ContourSettings.ShowContours Then
                With ContourSettings
                    Select Case .Range
                        Case GeometryNodeContourSettings.LEVEL_RANGE.ELEVATION
                            If .Minimum = .Maximum Then
                                .CalculateContourData(.Range, internalBoundingBox.MinZ, internalBoundingBox.MaxZ, 10)
                            End If
                            MyBase.UpdateContourRanges(reverseColorMap, colorScheme)
                        Case GeometryNodeContourSettings.LEVEL_RANGE.THICKNESS
                            If .Minimum = .Maximum Then
                                .CalculateContourData(.Range, internalBoundingBox.MinZ, internalBoundingBox.MaxZ, 10)
                            End If
                            MyBase.UpdateContourRanges(reverseColorMap, colorScheme)
                        Case GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM
                            If .Minimum = .Maximum Then
                                .CalculateContourData(.Range, internalBoundingBox.MinZ, internalBoundingBox.MaxZ, 10)
                            End If
                            MyBase.UpdateContourRanges(reverseColorMap, colorScheme)
                    End Select
                End With
            End If
        End Sub

        ''' <summary>
        ''' The slice counts as unsaved if any layer entity is.
        ''' </summary>
        Public Overrides Function NeedsSaving() As Boolean

            For Each ent In _layerEntities

                If ent IsNot Nothing AndAlso ent.NeedsSaving() Then
                    Return True
                End If
            Next

            Return MyBase.NeedsSaving()

        End Function

        ''' <summary>
        ''' Negative line and point keys are replaced with fixed defaults, the line default
        ''' depending on the software ID. Missing contour settings are created before the base
        ''' validation runs.
        ''' </summary>
        Public Overrides Sub Validate()
            ' check defaults

            If LineKey < 0 Then
                If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER Then
                    LineKey = 146
                Else
                    LineKey = 143
                End If
            End If

            If PointKey < 0 Then
                PointKey = 400
            End If

            If ContourSettings Is Nothing Then
                ' likely a legacy sld file loaded with missing contour data.  we will generate default data
                ContourSettings = New GeometryNodeContourSettings()
            End If

            MyBase.Validate()
        End Sub
    End Class

End Namespace
