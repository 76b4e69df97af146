' Stores a layered volume built from an ordered stack of surfaces, optionally split into regions,
' together with piezometric and water-table references, and the per-block data, materials and
' visibility used to display it. A block is addressed by a region and by a layer, where a layer
' lies between two consecutive surfaces; the pair gives a flat index into the data, material and
' visibility lists. Validate repairs loaded state. RebuildGeometryCache and AmendRayTraceCache
' turn the stored block meshes into the bounding box, the render cache and the ray-trace tree.
' FixInvalidSidewalls fills missing sidewall elevations from neighbouring surfaces in parallel,
' and NeedsSaving and MarkAsSaved walk the same key references and data blocks.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.General
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.IO
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.FEMesh
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous
Imports SYMENIA.View

Namespace SYMENIAEntities
    ''' <summary>
    ''' Each geometry reference is a GeometryNodeKeyData, and a negative Key means a constant
    ''' elevation taken from its Constant rather than a geometry node, as FindBetterElevation and
    ''' CanRecalculate treat it.
    ''' </summary>
    <Serializable>
    Public Class ModelVolume
        Inherits FilledEntity

        Public Const TypeName As String = "Model Volume"
        Public Const TypeNamePlural As String = "Model Volumes"

        Public PwpPointsKey As Integer = -1

        ''' <summary>
        ''' Runtime-only switch, excluded from XML, that RebuildGeometryCache forwards to
        ''' CacheBlockMeshes.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public DisableGfx As Boolean = False

        ''' <summary>
        ''' Runtime-only switch, excluded from XML; when set, AmendRayTraceCache still resets the
        ''' ray-trace data but adds no triangles afterwards.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public DisableRTC As Boolean = False


        ''' <summary>
        ''' Stored as an integer. Only WATER_TABLE and PIEZO_AND_WATER_TABLE make CanRecalculate and
        ''' UpdateReferencingMap consider the separate water table, and Validate moves a first
        ''' piezometric entry into the water table only in WATER_TABLE mode.
        ''' </summary>
        <Serializable>
        Public Enum WATER_TABLE_MODE As Integer
            NONE = 0
            WATER_TABLE = 1
            PIEZOMETRIC = 2
            DISCRETE_POINTS = 3
            PIEZO_AND_WATER_TABLE = 4
        End Enum

        Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Validate runs right away so a keyed volume starts with default line and point style keys
        ''' and contour settings; the parameterless constructor skips this.
        ''' </summary>
        Sub New(key As Integer, name As String)
            MyBase.New(key, name)
            Validate()
        End Sub

        Public Overrides Function Clone() As EntityBase
            ' Builds an empty volume and copies into it, so the clone gets its own key lists but
            ' keeps its own fresh Data and ClippedRegions lists, because MemberCopy does not touch
            ' block data or clipped regions.
            Dim res As New ModelVolume
            res.MemberCopy(Me)
            Return res
        End Function

        Public Overrides Sub MemberCopy(entity As EntityBase)
            ' Copying from itself must be skipped: each list is replaced with a new empty one
            ' before its source is read, so with Me as the source the loops would read the already
            ' emptied list and lose every entry.
            If Object.ReferenceEquals(Me, entity) Then Return
            MyBase.MemberCopy(entity)
            Dim vol As ModelVolume = entity
            ' Each entry is rebuilt with the GeometryNodeKeyData copy constructor, so the two
            ' volumes share no list or entry objects for regions, surfaces and piezometric
            ' references.
            _regions = New List(Of GeometryNodeKeyData)(vol._regions.Count)
            For Each n As GeometryNodeKeyData In vol._regions
                _regions.Add(New GeometryNodeKeyData(n))
            Next
            _surfaces = New List(Of GeometryNodeKeyData)(vol._surfaces.Count)
            For Each s As GeometryNodeKeyData In vol._surfaces
                _surfaces.Add(New GeometryNodeKeyData(s))
            Next
            _piezoSurfaces = New List(Of GeometryNodeKeyData)(vol._piezoSurfaces.Count)
            For Each p As GeometryNodeKeyData In vol._piezoSurfaces
                _piezoSurfaces.Add(New GeometryNodeKeyData(p))
            Next
            ' The water table is copied into the existing object rather than replaced, so any
            ' outside reference to this volume's WaterTable stays attached to it.
            _waterTable.MemberCopy(vol._waterTable)
            ' A null materials or visibility list stays null, because Validate and the block
            ' accessors treat null as not allocated.
            If vol._materials Is Nothing Then
                _materials = Nothing
            Else
                _materials = New List(Of Integer)(vol._materials)
            End If
            _waterTableMode = vol._waterTableMode
            _showLabels = vol._showLabels
            _showWaterTable = vol._showWaterTable
            If vol._visibility Is Nothing Then
                _visibility = Nothing
            Else
                _visibility = New List(Of Boolean)(vol._visibility)
            End If
            _colorPaletteOrScheme = vol._colorPaletteOrScheme
            ' Arrays are reference types, so this shares the same index array with the source
            ' rather than copying it.
            TopSolidSurfaceInd = vol.TopSolidSurfaceInd
        End Sub

        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property

        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property

        ''' <summary>
        ''' Derived from the key so each volume gets its own legend name; key 5, for example, gives
        ''' VolumeLegend5.
        ''' </summary>
        Public ReadOnly Property VolumeLegendName As String
            Get
                Return "VolumeLegend" & Me.Key.ToString
            End Get
        End Property

        Private _clippedRegions As New List(Of ModelVolumeClippedRegion)
        Public Property ClippedRegions As List(Of ModelVolumeClippedRegion)
            Get
                Return _clippedRegions
            End Get
            Set(Value As List(Of ModelVolumeClippedRegion))
                ' List setters mark the entity dirty on every assignment, even of the same list,
                ' while the scalar settings further down only do so when the value changes.
                _clippedRegions = Value
                MarkAsNeedingSaving()
            End Set
        End Property

        Private _regions As New List(Of GeometryNodeKeyData)
        Public Property Regions As List(Of GeometryNodeKeyData)
            Get
                Return _regions
            End Get
            Set(ByVal value As List(Of GeometryNodeKeyData))
                _regions = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Private _surfaces As New List(Of GeometryNodeKeyData)
        Public Property Surfaces As List(Of GeometryNodeKeyData)
            Get
                Return _surfaces
            End Get
            Set(ByVal value As List(Of GeometryNodeKeyData))
                _surfaces = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Private _piezoSurfaces As New List(Of GeometryNodeKeyData)
        '_piezoSurfaces(0) is _waterTable if WaterTableMode is WATER_TABLE
        Public Property Water As List(Of GeometryNodeKeyData)
            Get
                Return _piezoSurfaces
            End Get
            Set(ByVal value As List(Of GeometryNodeKeyData))
                _piezoSurfaces = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Private _waterTable As New GeometryNodeKeyData
        Public Property WaterTable As GeometryNodeKeyData
            Get
                Return _waterTable
            End Get
            Set(value As GeometryNodeKeyData)
                _waterTable = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Null until allocated. It holds one material key per block in BlockIndex order, where -1
        ''' means none and is skipped by UpdateReferencingMap.
        ''' </summary>
        Private _materials As List(Of Integer) = Nothing
        Public Property Materials As List(Of Integer)
            Get
                Return _materials
            End Get
            Set(Value As List(Of Integer))
                _materials = Value
                MarkAsNeedingSaving()
            End Set
        End Property

        Private _waterTableMode As WATER_TABLE_MODE = WATER_TABLE_MODE.NONE
        <Xml.Serialization.XmlAttribute>
        Public Property WaterTableMode As WATER_TABLE_MODE
            Get
                Return _waterTableMode
            End Get
            Set(ByVal value As WATER_TABLE_MODE)
                If _waterTableMode <> value Then
                    _waterTableMode = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Private _showLabels As Boolean = True
        <Xml.Serialization.XmlAttribute>
        Public Property ShowLabels As Boolean
            Get
                Return _showLabels
            End Get
            Set(ByVal value As Boolean)
                If _showLabels <> value Then
                    _showLabels = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' One data block per region and layer, laid out layer by layer with the regions inside
        ''' each layer, as DataBlock and FixInvalidSidewalls index it.
        ''' </summary>
        Private _data As New List(Of ModelVolumeDataBlock)
        Public Property Data As List(Of ModelVolumeDataBlock)
            Get
                Return _data
            End Get
            Set(ByVal value As List(Of ModelVolumeDataBlock))
                _data = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Region IDs must be 0 when there are fewer than two regions, and otherwise must lie in 0
        ''' to Count-1. Layer IDs run over the gaps between consecutive surfaces, so 4 surfaces
        ''' allow layers 0 to 2. With fewer than two surfaces no layer passes, and every call
        ''' throws.
        ''' </summary>
        Private Sub ValidateRegionLayer(regionID As Integer, layerID As Integer)
            If _regions.Count < 2 AndAlso regionID <> 0 Then Throw New IO.InvalidDataException("Region ID must be 0")
            If _regions.Count > 0 Then
                If regionID < 0 OrElse regionID >= _regions.Count Then Throw New IO.InvalidDataException($"Region ID must be between 0 and {_regions.Count - 1}")
            End If
            If layerID < 0 OrElse layerID >= _surfaces.Count - 1 Then Throw New IO.InvalidDataException($"Layer ID must be between 0 and {_surfaces.Count - 2}")
        End Sub

        ''' <summary>
        ''' The index is the layer times the region count (at least 1) plus the region: with 3
        ''' regions, layer 2 and region 1 give block 7. An index past the end of the list throws
        ''' rather than returning Nothing.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Default Public ReadOnly Property DataBlock(regionID As Integer, layerID As Integer) As ModelVolumeDataBlock
            Get
                ValidateRegionLayer(regionID, layerID)
                Dim id As Integer = layerID * Math.Max(1, _regions.Count) + regionID
                If _surfaces Is Nothing OrElse _data Is Nothing OrElse id >= _data.Count Then
                    Throw New IO.InvalidDataException("Data not available")
                Else
                    Return _data(id)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Uses BlockIndex, which counts regions from the end within each layer: with 3 regions,
        ''' layer 2 and region 0 map to slot 8. The setter writes in place and marks dirty only on
        ''' change. The list must already be allocated, by AllocateVisibilbityData or Validate, or
        ''' both accessors throw.
        ''' </summary>
        Public Property BlockMaterial(regionID As Integer, layerID As Integer) As Integer
            Get
                ValidateRegionLayer(regionID, layerID)
                Dim id As Integer = BlockIndex(regionID, layerID)
                If _materials Is Nothing OrElse id >= _materials.Count Then
                    Throw New IO.InvalidDataException("Material not available")
                Else
                    Return _materials(id)
                End If
            End Get
            Set(value As Integer)
                ValidateRegionLayer(regionID, layerID)
                Dim id As Integer = BlockIndex(regionID, layerID)
                If _materials Is Nothing OrElse id >= _materials.Count Then
                    Throw New IO.InvalidDataException("Material not available")
                Else
                    If _materials(id) <> value Then
                        _materials(id) = value
                        MarkAsNeedingSaving()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same slot mapping, allocation rule and change-only dirty marking as BlockMaterial,
        ''' applied to the visibility list.
        ''' </summary>
        Public Property BlockVisibility(regionID As Integer, layerID As Integer) As Boolean
            Get
                ValidateRegionLayer(regionID, layerID)
                Dim id As Integer = BlockIndex(regionID, layerID)
                If _visibility Is Nothing OrElse id >= _visibility.Count Then
                    Throw New IO.InvalidDataException("Visibility not available")
                Else
                    Return _visibility(id)
                End If
            End Get
            Set(value As Boolean)
                ValidateRegionLayer(regionID, layerID)
                Dim id As Integer = BlockIndex(regionID, layerID)
                If _visibility Is Nothing OrElse id >= _visibility.Count Then
                    Throw New IO.InvalidDataException("Visibility not available")
                Else
                    If _visibility(id) <> value Then
                        _visibility(id) = value
                        MarkAsNeedingSaving()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Null until AllocateVisibilbityData runs; its length sets how far Validate pads the
        ''' materials list.
        ''' </summary>
        Private _visibility As List(Of Boolean) = Nothing
        Public Property Visibility As List(Of Boolean)
            Get
                Return _visibility
            End Get
            Set(Value As List(Of Boolean))
                _visibility = Value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' True only when every referenced geometry node exists and has either valid data or a
        ''' valid cache. Entries with a negative key hold a constant and need no node. The water
        ''' table counts only in the two modes that use it, and a volume with no references at all
        ''' gives True.
        ''' </summary>
        Public ReadOnly Property CanRecalculate As Boolean
            Get
                For Each sur As GeometryNodeKeyData In _surfaces
                    If sur.Key >= 0 Then
                        If sur.GeometryNode Is Nothing OrElse (Not sur.GeometryNode.DataValid AndAlso Not sur.GeometryNode.CacheValid) Then
                            Return False
                        End If
                    End If
                Next
                For Each pw As GeometryNodeKeyData In _piezoSurfaces
                    If pw.Key >= 0 Then
                        If pw.GeometryNode Is Nothing OrElse (Not pw.GeometryNode.DataValid AndAlso Not pw.GeometryNode.CacheValid) Then
                            Return False
                        End If
                    End If
                Next
                If _waterTableMode = WATER_TABLE_MODE.WATER_TABLE OrElse _waterTableMode = WATER_TABLE_MODE.PIEZO_AND_WATER_TABLE Then
                    If _waterTable.Key >= 0 Then
                        If _waterTable.GeometryNode Is Nothing OrElse (Not _waterTable.GeometryNode.DataValid AndAlso Not _waterTable.GeometryNode.CacheValid) Then
                            Return False
                        End If
                    End If
                End If
                For Each reg As GeometryNodeKeyData In _regions
                    If reg.Key >= 0 Then
                        If reg.GeometryNode Is Nothing OrElse (Not reg.GeometryNode.DataValid AndAlso Not reg.GeometryNode.CacheValid) Then
                            Return False
                        End If
                    End If
                Next
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Excluded from XML, so it is not stored with the entity, yet a change still marks the
        ''' entity as needing saving.
        ''' </summary>
        Private _showWaterTable As Boolean = False
        <Xml.Serialization.XmlIgnore>
        Public Property ShowWaterTable As Boolean
            Get
                Return _showWaterTable
            End Get
            Set(ByVal Value As Boolean)
                If _showWaterTable <> Value Then
                    _showWaterTable = Value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Holds either a colour scheme value or a palette template key; GetColorMapOrPalette tells
        ''' the two apart by comparing it against the number of scheme values.
        ''' </summary>
        Private _colorPaletteOrScheme As Integer = 2

        <Xml.Serialization.XmlAttribute>
        Public Property ColorPaletteOrScheme As Integer
            Get
                Return _colorPaletteOrScheme
            End Get
            Set(ByVal Value As Integer)
                If _colorPaletteOrScheme <> Value Then
                    _colorPaletteOrScheme = Value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public LayerClippedRegions As New List(Of List(Of ModelVolumeClippedRegion))
        Public LayerHasLimitedRegions As New List(Of Boolean)
        Public TopSolidSurfaceInd() As Integer

        ''' <summary>
        ''' Merges every top, bottom and sidewall fill point of each non-null block; with no data
        ''' the box stays as newly constructed.
        ''' </summary>
        Public Function GetBoundingBox() As BoundingBox3d
            Dim res As New BoundingBox3d
            For Each vdb As ModelVolumeDataBlock In _data
                If vdb IsNot Nothing Then
                    If vdb.TopFillPoints.Count > 0 Then
                        res.Combine(vdb.TopFillPoints)
                    End If
                    If vdb.BottomFillPoints.Count > 0 Then
                        res.Combine(vdb.BottomFillPoints)
                    End If
                    If vdb.SidewallSections.Count > 0 Then
                        For Each sw As ModelVolumeDataBlock.SidewallSection In vdb.SidewallSections
                            res.Combine(sw.SidewallPoints)
                        Next
                    End If
                End If
            Next
            Return res
        End Function

        ''' <summary>
        ''' Refreshes the cached bounding box from the fill points, sizes the selection arrays with
        ''' one entry per block, and then has VolumeCalculation cache the block meshes, passing
        ''' DisableGfx through.
        ''' </summary>
        Public Overrides Sub RebuildGeometryCache()
            MyBase.internalBoundingBox = GetBoundingBox()
            ResizeSelectionArrays(0, 0, _data.Count)
            VolumeCalculation.CacheBlockMeshes(Me.Data, Me.DisableGfx)
        End Sub

        ''' <summary>
        ''' Rebuilds the ray-trace data from scratch. Every triangle of each block's top, bottom and
        ''' sidewall meshes is added to cellTree under the block's list index, so a hit identifies
        ''' the block it belongs to.
        ''' </summary>
        Public Overrides Sub AmendRayTraceCache(Optional ByVal cpc As CalculationProgressCallback = Nothing)
            ResetRtcData()
            If Not DisableRTC Then
                Dim addMeshToRtc As Action(Of Mesh, ULong) = Sub(mesh As Mesh, id As ULong)
                                                                 ' Indices are read in triples, and the Count-3 bound
                                                                 ' stops before a trailing incomplete triple, so 7
                                                                 ' indices yield two triangles.
                                                                 For i As Integer = 0 To mesh.Inds.Count - 3 Step 3
                                                                     cellTree.AddTriangle(id, mesh.PointAt(mesh.Inds(i)), mesh.PointAt(mesh.Inds(i + 1)), mesh.PointAt(mesh.Inds(i + 2)))
                                                                 Next
                                                             End Sub
                For j As Integer = 0 To _data.Count - 1
                    addMeshToRtc.Invoke(_data(j).TopMesh, CULng(j))
                    addMeshToRtc.Invoke(_data(j).BottomMesh, CULng(j))
                    For i As Integer = 0 To _data(j).SidewallSections.Count - 1
                        addMeshToRtc.Invoke(_data(j).SidewallSections(i).MeshGfx.Mesh, CULng(j))
                    Next
                    ' Reports an integer percentage after each block, so 4 blocks report 0, 25, 50
                    ' and 75. The loop never runs with an empty list, so there is no division by
                    ' zero.
                    cpc?.SetProgress((100 * j) \ _data.Count)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Records this volume's Key under every key it refers to. That covers all region, surface
        ''' and piezometric keys, negative ones included; the water table only in its two modes; and
        ''' only non-negative material keys. A key referenced twice adds Key twice to its list.
        ''' </summary>
        Public Overrides Sub UpdateReferencingMap(referencingMap As Dictionary(Of Integer, List(Of Integer)))
            For Each reg As GeometryNodeKeyData In _regions
                If Not referencingMap.ContainsKey(reg.Key) Then
                    referencingMap.Add(reg.Key, New List(Of Integer) From {Key})
                Else
                    referencingMap(reg.Key).Add(Key)
                End If
            Next
            For Each surface As GeometryNodeKeyData In _surfaces
                If Not referencingMap.ContainsKey(surface.Key) Then
                    referencingMap.Add(surface.Key, New List(Of Integer) From {Key})
                Else
                    referencingMap(surface.Key).Add(Key)
                End If
            Next
            For Each piezo As GeometryNodeKeyData In _piezoSurfaces
                If Not referencingMap.ContainsKey(piezo.Key) Then
                    referencingMap.Add(piezo.Key, New List(Of Integer) From {Key})
                Else
                    referencingMap(piezo.Key).Add(Key)
                End If
            Next
            If _waterTableMode = WATER_TABLE_MODE.WATER_TABLE OrElse _waterTableMode = WATER_TABLE_MODE.PIEZO_AND_WATER_TABLE Then
                If Not referencingMap.ContainsKey(_waterTable.Key) Then
                    referencingMap.Add(_waterTable.Key, New List(Of Integer) From {Key})
                Else
                    referencingMap(_waterTable.Key).Add(Key)
                End If
            End If
            If _materials IsNot Nothing Then
                For Each pt As Integer In _materials
                    If pt >= 0 Then
                        If Not referencingMap.ContainsKey(pt) Then
                            referencingMap.Add(pt, New List(Of Integer) From {Key})
                        Else
                            referencingMap(pt).Add(Key)
                        End If
                    End If
                Next
            End If
            MyBase.UpdateReferencingMap(referencingMap)
        End Sub

        ''' <summary>
        ''' Looks for a usable elevation at x, y. It tries the higher-index surfaces first, nearest
        ''' first, and then the lower-index ones. The first constant surface or the first non-NaN
        ''' interpolated value wins, and NaN means none was found. With surfaces 0 to 3 and
        ''' startIndex 1, the order is 2, 3, then 0.
        ''' </summary>
        Private Function FindBetterElevation(x As Double, y As Double, startIndex As Integer) As Double
            For i As Integer = startIndex + 1 To _surfaces.Count - 1
                If _surfaces(i).Key < 0 Then
                    Return _surfaces(i).Constant
                ElseIf _surfaces(i).GeometryNode IsNot Nothing Then
                    Dim value As Double = _surfaces(i).GeometryNode.GetInterpolatedElevation(x, y, False)
                    If Not Double.IsNaN(value) Then
                        Return value
                    End If
                End If
            Next
            For i As Integer = startIndex - 1 To 0 Step -1
                If _surfaces(i).Key < 0 Then
                    Return _surfaces(i).Constant
                ElseIf _surfaces(i).GeometryNode IsNot Nothing Then
                    Dim value As Double = _surfaces(i).GeometryNode.GetInterpolatedElevation(x, y, False)
                    If Not Double.IsNaN(value) Then
                        Return value
                    End If
                End If
            Next
            Return Double.NaN
        End Function

        ''' <summary>
        ''' Sidewall points come in pairs: the even one belongs to the block's bottom surface and
        ''' the odd one to its top. A NaN elevation is replaced in place, searching outward from the
        ''' bottom or top surface index respectively. The point count must be even for this paired
        ''' access.
        ''' </summary>
        Private Sub FixBlockSidewalls(vdb As ModelVolumeDataBlock, botLayer As Integer, topLayer As Integer)
            For i As Integer = 0 To vdb.SidewallSections.Count - 1
                Dim sw As ModelVolumeDataBlock.SidewallSection = vdb.SidewallSections(i)
                For j As Integer = 0 To sw.SidewallPoints.Count - 1 Step 2
                    If Double.IsNaN(sw.SidewallPoints(j).Z) Then
                        sw.SidewallPoints(j).Z = FindBetterElevation(sw.SidewallPoints(j).X, sw.SidewallPoints(j).Y, botLayer)
                    End If
                    If Double.IsNaN(sw.SidewallPoints(j + 1).Z) Then
                        sw.SidewallPoints(j + 1).Z = FindBetterElevation(sw.SidewallPoints(j + 1).X, sw.SidewallPoints(j + 1).Y, topLayer)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Starts one task per block, where layer i lies between surfaces i and i+1 and the block
        ''' index is m*i+j, matching DataBlock's layout. Data must already hold (surfaces-1)*m
        ''' blocks. Each task writes only its own block's points, while the shared surfaces are only
        ''' read.
        ''' </summary>
        Public Sub FixInvalidSidewalls()
            Dim m As Integer = Math.Max(1, _regions.Count)
            Dim tasks As New List(Of Task)
            For i As Integer = 0 To _surfaces.Count - 2
                For j As Integer = 0 To m - 1
                    ' Per-iteration copies, so each lambda sees its own layer and region rather
                    ' than the loop variables' final values.
                    Dim li As Integer = i
                    Dim lj As Integer = j
                    tasks.Add(Task.Factory.StartNew(Sub()
                                                        Dim vdb As ModelVolumeDataBlock = _data(m * li + lj)
                                                        FixBlockSidewalls(vdb, li, li + 1)
                                                    End Sub))
                Next
            Next
            ' Blocks until every task has finished; an exception in any task surfaces here wrapped
            ' in an AggregateException.
            Task.WaitAll(tasks.ToArray)
        End Sub

        ''' <summary>
        ''' Resets every block to visible with material -1, one entry per block: surfaces-1 entries
        ''' without regions, otherwise (surfaces-1)*regions, so 4 surfaces and 3 regions give 9.
        ''' With no surfaces and no regions both lists become Nothing. With regions but no surfaces
        ''' the loops add nothing, and both lists end up empty.
        ''' </summary>
        Public Sub AllocateVisibilbityData()
            If _surfaces.Count = 0 AndAlso _regions.Count = 0 Then
                _visibility = Nothing
                _materials = Nothing
            ElseIf _regions.Count = 0 Then
                _visibility = New List(Of Boolean)(_surfaces.Count - 1)
                For i As Integer = 0 To _surfaces.Count - 2
                    _visibility.Add(True)
                Next
                _materials = New List(Of Integer)(_surfaces.Count - 1)
                For i As Integer = 0 To _surfaces.Count - 2
                    _materials.Add(-1)
                Next
            Else
                _visibility = New List(Of Boolean)(Math.Max(0, (_surfaces.Count - 1) * _regions.Count))
                For i As Integer = 0 To (_surfaces.Count - 1) * _regions.Count - 1
                    _visibility.Add(True)
                Next
                _materials = New List(Of Integer)(_surfaces.Count * _regions.Count)
                For i As Integer = 0 To (_surfaces.Count - 1) * _regions.Count - 1
                    _materials.Add(-1)
                Next
            End If
        End Sub

        ''' <summary>
        ''' A local view needs at least one surface and one region.
        ''' </summary>
        Public Overrides Function AllowLocalView() As Boolean
            Return _surfaces.Count > 0 AndAlso _regions.Count > 0
        End Function

        ''' <summary>
        ''' At most one output is set, and the other stays Nothing. A value below the number of
        ''' COLOR_SCHEME members builds a 256-colour map whose levels are the block indices 0 to
        ''' min(blocks, 256)-1, so 300 blocks give levels 0 to 255. Any other value is looked up as
        ''' a palette template key.
        ''' </summary>
        Public Sub GetColorMapOrPalette(viewTemplate As LanroRenTemplate, ByRef colorMap As SYMENIAColorMap, ByRef colorPalette As ColorPaletteViewTemplate)
            colorMap = Nothing
            colorPalette = Nothing
            If ColorPaletteOrScheme < [Enum].GetValues(GetType(GeneralDEF.COLOR_SCHEME)).Length Then
                colorMap = New SYMENIAColorMap(CType(_colorPaletteOrScheme, GeneralDEF.COLOR_SCHEME), 256)
                Dim IDs(Math.Min(_data.Count, 256) - 1) As Double
                For i As Integer = 0 To IDs.Length - 1
                    IDs(i) = i
                Next
                colorMap.ColorLevels = IDs
            Else
                'pass index into layer or region data types
                colorPalette = viewTemplate.AllColorPaletteViewTemplates.ItemByKey(ColorPaletteOrScheme)
            End If
        End Sub

        ''' <summary>
        ''' Acts only on a visible volume with contours shown. For elevation, thickness and custom
        ''' ranges, a range whose minimum equals its maximum is treated as unset and recalculated
        ''' from the cached bounding box's Z extent, so RebuildGeometryCache must have run first.
        ''' Any other range leaves the base update uncalled.
        ''' </summary>
        Public Overrides Sub UpdateContourRanges(reverseColorMap As Boolean, colorScheme As GeneralDEF.COLOR_SCHEME)
            If Me.Visible AndAlso ContourSettings IsNot Nothing AndAlso ContourSettings.ShowContours Then
                With ContourSettings
                    Select Case .Range
                        Case GeometryNodeContourSettings.LEVEL_RANGE.ELEVATION
                            If .Minimum = .Maximum Then    'otherwise assume already set
                                .CalculateContourData(.Range, MyBase.internalBoundingBox.MinZ, MyBase.internalBoundingBox.MaxZ, 10)
                            End If
                            MyBase.UpdateContourRanges(reverseColorMap, colorScheme)
                        Case GeometryNodeContourSettings.LEVEL_RANGE.THICKNESS
                            If .Minimum = .Maximum Then    'otherwise assume already set
                                .CalculateContourData(.Range, MyBase.internalBoundingBox.MinZ, MyBase.internalBoundingBox.MaxZ, 10)
                            End If
                            MyBase.UpdateContourRanges(reverseColorMap, colorScheme)
                        Case GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM
                            If .Minimum = .Maximum Then    'otherwise assume already set
                                .CalculateContourData(.Range, MyBase.internalBoundingBox.MinZ, MyBase.internalBoundingBox.MaxZ, 10)
                            End If
                            MyBase.UpdateContourRanges(reverseColorMap, colorScheme)
                    End Select
                End With
            End If
        End Sub

        ''' <summary>
        ''' Region order is reversed within each layer: with 3 regions, layer 2 and region 0 give
        ''' 2*3+2 = 8, while region 2 gives 6. With no regions, region 0 maps straight to the layer
        ''' index.
        ''' </summary>
        Public Function BlockIndex(regionInd As Integer, layerInd As Integer) As Integer
            Dim m As Integer = Math.Max(1, Me.Regions.Count)
            Return layerInd * m + (m - regionInd - 1)
        End Function

        ''' <summary>
        ''' Equality covers only the geometry references: regions, surfaces and piezometric entries
        ''' compared in order with GeometryNodeKeyData's operator, plus the water table. Mode,
        ''' materials, visibility, display settings and block data are not compared.
        ''' </summary>
        Public Shared Operator =(v1 As ModelVolume, v2 As ModelVolume) As Boolean
            If v1.Regions.Count <> v2.Regions.Count Then Return False
            For i As Integer = 0 To v1.Regions.Count - 1
                If v1.Regions(i) <> v2.Regions(i) Then Return False
            Next
            If v1.Surfaces.Count <> v2.Surfaces.Count Then Return False
            For i As Integer = 0 To v1.Surfaces.Count - 1
                If v1.Surfaces(i) <> v2.Surfaces(i) Then Return False
            Next
            If v1.Water.Count <> v2.Water.Count Then Return False
            For i As Integer = 0 To v1.Water.Count - 1
                If v1.Water(i) <> v2.Water(i) Then Return False
            Next
            If v1._waterTable <> v2._waterTable Then Return False
            Return True
        End Operator

        Public Shared Operator <>(v1 As ModelVolume, v2 As ModelVolume) As Boolean
            Return Not v1 = v2
        End Operator

        ''' <summary>
        ''' Dirty if any key reference, the water table, any data block or the base entity is dirty;
        ''' the checks stop at the first dirty one.
        ''' </summary>
        Public Overrides Function NeedsSaving() As Boolean
            For Each reg As GeometryNodeKeyData In _regions
                If reg.NeedsSaving Then Return True
            Next
            For Each surface As GeometryNodeKeyData In _surfaces
                If surface.NeedsSaving Then Return True
            Next
            For Each piezo As GeometryNodeKeyData In _piezoSurfaces
                If piezo.NeedsSaving Then Return True
            Next
            If _waterTable.NeedsSaving Then Return True
            If _data IsNot Nothing Then
                For Each db As ModelVolumeDataBlock In _data
                    If db.NeedsSaving Then Return True
                Next
            End If
            Return MyBase.NeedsSaving
        End Function

        ''' <summary>
        ''' Clears the flag on every object that NeedsSaving inspects, so the two must be kept in
        ''' step when a collection is added to either.
        ''' </summary>
        Public Overrides Sub MarkAsSaved()
            For Each reg As GeometryNodeKeyData In _regions
                reg.MarkAsSaved()
            Next
            For Each surface As GeometryNodeKeyData In _surfaces
                surface.MarkAsSaved()
            Next
            For Each piezo As GeometryNodeKeyData In _piezoSurfaces
                piezo.MarkAsSaved()
            Next
            _waterTable.MarkAsSaved()
            If _data IsNot Nothing Then
                For Each dat As ModelVolumeDataBlock In _data
                    dat.MarkAsSaved()
                Next
            End If
            MyBase.MarkAsSaved()
        End Sub

        ''' <summary>
        ''' Fills in defaults and repairs loaded state. The line and point style keys are set only
        ''' when negative, and the line default depends on which product is running.
        ''' </summary>
        Public Overrides Sub Validate()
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
            ' A missing contour settings object is created. When contours are hidden and the range
            ' is elevation or thickness with the untouched 0 to 10 span, the levels are replaced
            ' with a new two-element array.
            If ContourSettings Is Nothing Then
                ContourSettings = New GeometryNodeContourSettings
            ElseIf Not ContourSettings.ShowContours Then
                'check if update range may affect things
                If ContourSettings.Range = GeometryNodeContourSettings.LEVEL_RANGE.ELEVATION OrElse ContourSettings.Range = GeometryNodeContourSettings.LEVEL_RANGE.THICKNESS Then
                    If ContourSettings.Minimum = 0 AndAlso ContourSettings.Maximum = 10 Then
                        ContourSettings.ContourLevels = New Double(1) {}
                    End If
                End If
            End If
            For Each r As GeometryNodeKeyData In _regions
                r.Validate()
            Next
            For Each s As GeometryNodeKeyData In _surfaces
                s.Validate()
            Next
            For Each s As GeometryNodeKeyData In _piezoSurfaces
                s.Validate()
            Next
            _waterTable.Validate()
            ' In WATER_TABLE mode, the first piezometric entry is copied into the water table and
            ' the list is emptied, so from then on only _waterTable holds that surface.
            If _waterTableMode = WATER_TABLE_MODE.WATER_TABLE AndAlso _piezoSurfaces.Count > 0 Then
                _waterTable.MemberCopy(_piezoSurfaces(0))
                _piezoSurfaces.Clear()
            End If
            For Each db As ModelVolumeDataBlock In _data
                db.Validate()
                'check number of sidewall section points against number of regions, if not equal then clear data and let recalculate warn user and fix problem
                For Each sec As ModelVolumeDataBlock.SidewallSection In db.SidewallSections
                    ' Each region point id needs a bottom and a top sidewall point, so a section
                    ' with 3 ids must hold 6 points. On a mismatch, _data is replaced by an empty
                    ' list, and the outer loop keeps walking the old list it started on.
                    If 2 * sec.SidewallRegionPointIds.Count <> sec.SidewallPoints.Count Then
                        _data = New List(Of ModelVolumeDataBlock)
                        Exit For
                    End If
                Next
            Next
            ' Materials follow visibility. With no visibility, the materials are dropped; missing
            ' materials become -1 per block; a short list is padded with -1; and a longer list is
            ' left as it is.
            If _visibility Is Nothing Then   'clear materials
                _materials = Nothing
            ElseIf _materials Is Nothing Then
                _materials = New List(Of Integer)(_visibility.Count)
                For i As Integer = 0 To _visibility.Count - 1
                    _materials.Add(-1)
                Next
            ElseIf _materials.Count < _visibility.Count Then
                Do Until _materials.Count >= _visibility.Count
                    _materials.Add(-1)
                Loop
            End If
            MyBase.Validate()
        End Sub

        ''' <summary>
        ''' Disposes each block, skipping null entries, then empties the list; the list object
        ''' itself is kept, so existing references to Data still see it.
        ''' </summary>
        Public Sub ClearAndDisposeData()
            For Each db As ModelVolumeDataBlock In _data
                db?.Dispose()
            Next
            _data.Clear()
        End Sub

        Private disposedValue As Boolean 'To detect redundant calls
        ''' <summary>
        ''' Blocks are disposed only on the first call made with disposing set; later calls and
        ''' calls without disposing skip them, while the base dispose always runs.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    For Each db As ModelVolumeDataBlock In _data
                        db?.Dispose()
                    Next
                End If
            End If
            Me.disposedValue = True
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
