' Holds one geometry entity whose shape is stored in one of several layouts chosen by DataType: X
' and Y node lists with row-by-row Z values for grids, a point list with optional triangle indices
' for meshes, a point list for polygons, regions, polylines, line segments and scatter data, or
' four coefficients for planes. Each layout has an original copy, which is serialised and marks
' the node as needing saving, and a cache copy; the Current accessors return the cache whenever
' CacheValid is True. Validate must run after the type changes, because it clears every other
' layout's fields and fills default keys. RebuildGeometryCache then derives the bounding box, a
' unified triangle mesh, areas and lengths, selection array sizes and ray-trace trees from the
' current data, and interpolation, perimeter, contour and clipboard methods read those results.
' Shared helpers resolve a file type from an extension or an explicit type and ask importers
' whether the file is supported.
Imports SYMENIA.GFX
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Drawing
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec.Importers
Imports Clipboard = System.Windows.Forms.Clipboard
Imports DataObject = System.Windows.Forms.DataObject
Imports DataFormats = System.Windows.Forms.DataFormats


Namespace SYMENIAEntities


    ''' <summary>
    ''' Marked Serializable and annotated for XmlSerializer: members tagged XmlIgnore hold runtime
    ''' or derived state, while list data is written either as Conversion strings (GridX, GridY,
    ''' GridZ, Mesh) or as the Points3 and Indices wrapper elements PointsN and MeshN.
    ''' </summary>
    <Serializable> _
    Public Class GeometryNode
        Inherits LoadableEntity
        Implements Geometry.IGeometry3, SVCommon.Extensions.CloneExtensions.IDeepCopy

        ''' <summary>
        ''' Initial value of BorderFillColor for every new node: gray with alpha 54 of 255, roughly
        ''' 21 percent opaque.
        ''' </summary>
        Public Shared DEFAULT_BORDER_FILL_COLOR As Color = Color.FromArgb(54, Color.Gray)


        ''' <summary>
        ''' Checked only by BuildUniMesh: when True, UniMesh is still rebuilt but the graphics
        ''' intermediate cache is neither disposed nor replaced. MemberCopy carries the flag to
        ''' copies.
        ''' </summary>
        Public DisableGfx As Boolean = False

        ''' <summary>
        ''' Indicates the type of geometry data the node contains.
        ''' </summary>
        <Serializable> Public Enum GEOMETRY_DATA_TYPE
            GRID
            MESH
            POLYGON
            REGION
            POLYLINE
            LINESEGMENTS
            SCATTER
            PLANE3D
            ''' <summary>
            ''' NONE has no branch in GeometryTypeName, GeometryTypeNamePlural or Validate, so all
            ''' three throw for a node of this type.
            ''' </summary>
            NONE
        End Enum
        ''' <summary>
        ''' Singular display name for a type, used by EntityTypeName; the Case Else throw covers
        ''' NONE and any value cast in from outside the enum.
        ''' </summary>
        Public Shared ReadOnly Property GeometryTypeName(type As GEOMETRY_DATA_TYPE) As String
            Get
                Select Case type
                    Case GEOMETRY_DATA_TYPE.GRID : Return "Grid"
                    Case GEOMETRY_DATA_TYPE.MESH : Return "Mesh"
                    Case GEOMETRY_DATA_TYPE.POLYGON : Return "Polygon"
                    Case GEOMETRY_DATA_TYPE.POLYLINE : Return "Polyline"
                    Case GEOMETRY_DATA_TYPE.LINESEGMENTS : Return "Line Segments"
                    Case GEOMETRY_DATA_TYPE.SCATTER : Return "Scatter Data"
                    Case GEOMETRY_DATA_TYPE.REGION : Return "Region"
                    Case GEOMETRY_DATA_TYPE.PLANE3D : Return "3D Plane"
                    Case Else : Throw New InvalidDataException("Unknown data type.")
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Plural counterpart of GeometryTypeName; Line Segments and Scatter Data read the same in
        ''' both forms.
        ''' </summary>
        Public Shared ReadOnly Property GeometryTypeNamePlural(type As GEOMETRY_DATA_TYPE) As String
            Get
                Select Case type
                    Case GEOMETRY_DATA_TYPE.GRID : Return "Grids"
                    Case GEOMETRY_DATA_TYPE.MESH : Return "Meshes"
                    Case GEOMETRY_DATA_TYPE.POLYGON : Return "Polygons"
                    Case GEOMETRY_DATA_TYPE.POLYLINE : Return "Polylines"
                    Case GEOMETRY_DATA_TYPE.LINESEGMENTS : Return "Line Segments"
                    Case GEOMETRY_DATA_TYPE.SCATTER : Return "Scatter Data"
                    Case GEOMETRY_DATA_TYPE.REGION : Return "Regions"
                    Case GEOMETRY_DATA_TYPE.PLANE3D : Return "3D Planes"
                    Case Else : Throw New InvalidDataException("Unknown data type.")
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Identifies what type of file the geometry resides in. Used when reading/saving geometry.
        ''' </summary>
        <Serializable> Public Enum GEOMETRY_FILE_TYPE
            ''' <summary>
            ''' AUTO_DETECT is the only value for which TestFileType looks at the file extension;
            ''' every other value goes straight to the test for that type.
            ''' </summary>
            AUTO_DETECT
            THREEDS
            BOREHOLE_CSV
            CLW
            DAT
            DEM
            DTM
            DXF
            ESRI_GRID
            FPN
            GEOTIFF
            GSZ
            IGES
            KSJ
            LAND_XML
            LIGHTWAVE_OBJ
            POLY
            SHAPEFILE
            STL
            SVA
            SVM
            SVP
            SYMENIA
            SVTP
            TBL
            TEXT_ARRAY
            VMESH
            XLS
        End Enum

        ''' <summary>
        ''' Both names follow _dataType directly, so they change as soon as DataType is assigned,
        ''' before any Validate call.
        ''' </summary>
        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return GeometryTypeName(_dataType)
            End Get
        End Property
        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return GeometryTypeNamePlural(_dataType)
            End Get
        End Property


        ''' <summary>
        ''' Defaults to SCATTER, so a node made by the parameterless constructor stays a scatter set
        ''' until the DataType XML attribute or a setter says otherwise.
        ''' </summary>
        Private _dataType As GEOMETRY_DATA_TYPE = GEOMETRY_DATA_TYPE.SCATTER
        ''' <summary>
        ''' Changing DataType only stores the value and marks the node as needing saving; the fields
        ''' of the old layout stay in place. ChangeDataType adds the Validate call that clears them
        ''' and fills type defaults.
        ''' </summary>
        <XmlAttribute> Public Property DataType As GEOMETRY_DATA_TYPE
            Get
                Return _dataType
            End Get
            Set(value As GEOMETRY_DATA_TYPE)
                If _dataType <> value Then
                    _dataType = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Private _borderFillColor As Color = DEFAULT_BORDER_FILL_COLOR
        <XmlIgnore> Public Property BorderFillColor As Color
            Get
                Return _borderFillColor
            End Get
            Set(value As Color)
                _borderFillColor = value
                MarkAsNeedingSaving()
            End Set
        End Property
        ''' <summary>
        ''' String form used in XML through Conversion.ColorToString and StringToColor. The setter
        ''' writes the backing field directly, so reading a file does not mark the node as needing
        ''' saving, whereas the BorderFillColor setter does.
        ''' </summary>
        <XmlElement("BorderFillColor")> Public Property XmlBorderFillColor As String
            Get
                Return Conversion.ColorToString(_borderFillColor)
            End Get
            Set(value As String)
                _borderFillColor = Conversion.StringToColor(value)
            End Set
        End Property

        ''' <summary>
        ''' Border key serialised as an attribute and copied by CopyAppearanceDataFrom; only a real
        ''' change marks the node as needing saving.
        ''' </summary>
        Private _borderLineKey As Integer = 168
        <XmlAttribute> Public Property BorderLineKey As Integer
            Get
                Return _borderLineKey
            End Get
            Set(value As Integer)
                If _borderLineKey <> value Then
                    _borderLineKey = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Grid column coordinates. GetBoundingBox takes the first and last entries as the X extent
        ''' and GetInterpolatedElevation binary-searches the list, so both expect the values in
        ''' ascending order.
        ''' </summary>
        Private _gridX As List(Of Double) = Nothing
        <XmlIgnore> Public Property GridX As List(Of Double)
            Get
                Return _gridX
            End Get
            Set(value As List(Of Double))
                _gridX = value
                MarkAsNeedingSaving()
            End Set
        End Property
        ''' <summary>
        ''' Serialised string form of GridX; GridY and GridZ follow the same pattern. Reading
        ''' replaces the whole list and marks the node as needing saving.
        ''' </summary>
        <XmlElement("GridX")> Public Property XMLGridX As String
            Get
                Return Conversion.Array1DToString(_gridX, -1)
            End Get
            Set(value As String)
                _gridX = Conversion.StringToList1D_Double(value)
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Cached grid lists are never serialised and their setters do not mark the node dirty.
        ''' InvalidateCache sets all three to Nothing, and CacheValid for a grid needs all three
        ''' present.
        ''' </summary>
        Private _gridXCache As List(Of Double) = Nothing
        <XmlIgnore> Public Property GridXCache As List(Of Double)
            Get
                Return _gridXCache
            End Get
            Set(value As List(Of Double))
                _gridXCache = value
            End Set
        End Property
        ''' <summary>
        ''' Picks the cache or the original by CacheValid; GridYCurrent and GridZCurrent use the
        ''' same test, so the three come from the same source as long as CacheValid does not change
        ''' between the calls.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property GridXCurrent As List(Of Double)
            Get
                If CacheValid Then
                    Return _gridXCache
                Else
                    Return _gridX
                End If
            End Get
        End Property

        Private _gridY As List(Of Double) = Nothing
        <XmlIgnore> Public Property GridY As List(Of Double)
            Get
                Return _gridY
            End Get
            Set(value As List(Of Double))
                _gridY = value
                MarkAsNeedingSaving()
            End Set
        End Property
        <XmlElement("GridY")> Public Property XMLGridY As String
            Get
                Return Conversion.Array1DToString(_gridY, -1)
            End Get
            Set(value As String)
                _gridY = Conversion.StringToList1D_Double(value)
                MarkAsNeedingSaving()
            End Set
        End Property

        Private _gridYCache As List(Of Double) = Nothing
        <XmlIgnore> Public Property GridYCache As List(Of Double)
            Get
                Return _gridYCache
            End Get
            Set(value As List(Of Double))
                _gridYCache = value
            End Set
        End Property
        <XmlIgnore> Public ReadOnly Property GridYCurrent As List(Of Double)
            Get
                If CacheValid Then
                    Return _gridYCache
                Else
                    Return _gridY
                End If
            End Get
        End Property

        ''' <summary>
        ''' Elevations stored row by row: the node in column ix and row iy is at iy * GridX.Count +
        ''' ix, so the list needs GridX.Count * GridY.Count values. In a 3 x 2 grid, node (2, 1)
        ''' sits at index 1 * 3 + 2 = 5.
        ''' </summary>
        Private _gridZ As List(Of Double) = Nothing
        <XmlIgnore> Public Property GridZ As List(Of Double)
            Get
                Return _gridZ
            End Get
            Set(value As List(Of Double))
                _gridZ = value
                MarkAsNeedingSaving()
            End Set
        End Property
        <XmlElement("GridZ")> Public Property XMLGridZ As String
            Get
                Return Conversion.Array1DToString(_gridZ, -1)
            End Get
            Set(value As String)
                _gridZ = Conversion.StringToList1D_Double(value)
                MarkAsNeedingSaving()
            End Set
        End Property

        Private _gridZCache As List(Of Double) = Nothing
        <XmlIgnore> Public Property GridZCache As List(Of Double)
            Get
                Return _gridZCache
            End Get
            Set(value As List(Of Double))
                _gridZCache = value
            End Set
        End Property
        <XmlIgnore> Public ReadOnly Property GridZCurrent As List(Of Double)
            Get
                If CacheValid Then
                    Return _gridZCache
                Else
                    Return _gridZ
                End If
            End Get
        End Property

        ''' <summary>
        ''' Flattens the grid with X as the outer loop, so node (ix, iy) becomes point ix *
        ''' GridY.Count + iy, unlike the row-by-row GridZ order; AsMeshData builds its triangle
        ''' indices on this ordering. In a 3 x 2 grid, node (1, 0) is point 2 but GridZ entry 1. A
        ''' new polygon is built on each call, and GridX and GridY must be set.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property GridAsPolygon As Polygon3d
            Get
                Dim ret As New Polygon3d()
                Dim countX As Integer = _gridX.Count
                Dim countY As Integer = _gridY.Count
                For ix = 0 To countX - 1
                    For iy = 0 To countY - 1
                        ret.Add(Grid(ix, iy))
                    Next
                Next
                Return ret
            End Get
        End Property
        ''' <summary>
        ''' Same flattening over the cache lists; GridCurrentAsPolygon reaches it only when
        ''' CacheValid is True.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property GridCacheAsPolygon As Polygon3d
            Get
                Dim ret As New Polygon3d()
                Dim countX As Integer = _gridXCache.Count
                Dim countY As Integer = _gridYCache.Count
                For ix = 0 To countX - 1
                    For iy = 0 To countY - 1
                        ret.Add(GridCache(ix, iy))
                    Next
                Next
                Return ret
            End Get
        End Property
        <XmlIgnore> Public ReadOnly Property GridCurrentAsPolygon As Polygon3d
            Get
                If CacheValid Then
                    Return GridCacheAsPolygon
                Else
                    Return GridAsPolygon
                End If
            End Get
        End Property

        ''' <summary>
        ''' Setting a node writes its X into the column list and its Y into the row list shared by
        ''' every node of that column and row, so only Z is truly per node; changing one node's X
        ''' moves the whole column.
        ''' </summary>
        Public Property Grid(ix As Integer, iy As Integer) As Vector3d
            Get
                Return New Vector3d(_gridX(ix), _gridY(iy), _gridZ(iy * _gridX.Count + ix))
            End Get
            Set(value As Vector3d)
                _gridX(ix) = value.X
                _gridY(iy) = value.Y
                _gridZ(iy * _gridX.Count + ix) = value.Z
                MarkAsNeedingSaving()
            End Set
        End Property
        ''' <summary>
        ''' Cache counterpart of Grid; writes here do not mark the node as needing saving.
        ''' </summary>
        Public Property GridCache(ix As Integer, iy As Integer) As Vector3d
            Get
                Return New Vector3d(_gridXCache(ix), _gridYCache(iy), _gridZCache(iy * _gridXCache.Count + ix))
            End Get
            Set(value As Vector3d)
                _gridXCache(ix) = value.X
                _gridYCache(iy) = value.Y
                _gridZCache(iy * _gridXCache.Count + ix) = value.Z
            End Set
        End Property
        ''' <summary>
        ''' Used by bilinear interpolation; each call reads cache or original according to
        ''' CacheValid at that moment.
        ''' </summary>
        Public ReadOnly Property GridCurrent(ix As Integer, iy As Integer) As Vector3d
            Get
                If CacheValid Then
                    Return GridCache(ix, iy)
                Else
                    Return Grid(ix, iy)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Pivot for GridRotationAngle. AsMeshData rotates grid points about it only when the
        ''' origin is set and the angle is a non-zero number; the stored grid lists themselves are
        ''' never rotated.
        ''' </summary>
        Private _gridRotationOrigin As Vector2d = Nothing
        Public Property GridRotationOrigin As Vector2d
            Get
                Return _gridRotationOrigin
            End Get
            Set(value As Vector2d)
                If _gridRotationOrigin <> value Then
                    _gridRotationOrigin = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Private _gridRotationAngle As Double = 0.0
        Public Property GridRotationAngle As Double
            Get
                Return _gridRotationAngle
            End Get
            Set(value As Double)
                If _gridRotationAngle <> value Then
                    _gridRotationAngle = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property


        ''' <summary>
        ''' Older point list kept for reading. Validate moves a non-empty legacy list into _points
        ''' and then sets this field to Nothing, so after validation nothing is written under this
        ''' name.
        ''' </summary>
        Private _pointsLegacy As Polygon3d = Nothing
        <XmlArrayItem("P")> Public Property PointsLegacy As Polygon3d
            Get
                Return _pointsLegacy
            End Get
            Set(value As Polygon3d)
                _pointsLegacy = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Original points for the point-based types: vertices of polygons, regions and polylines,
        ''' pairs for line segments, and either mesh vertices or consecutive triangle corners for
        ''' meshes.
        ''' </summary>
        Private _points As Polygon3d = Nothing
        <XmlIgnore> Public Property Points As Polygon3d
            Get
                Return _points
            End Get
            Set(value As Polygon3d)
                _points = value
                MarkAsNeedingSaving()
            End Set
        End Property
        ''' <summary>
        ''' The string form is accepted when reading older XML; output goes through PointsN instead.
        ''' </summary>
        <XmlElement("Points")> Public Property XMLPoints As String
            Get
                Return Nothing  ' to prevent WriteXml() from creating an empty Points node
            End Get
            Set(value As String)
                _points = Conversion.StringToPolygon3D(value)
                MarkAsNeedingSaving()
            End Set
        End Property
        ''' <summary>
        ''' Present form of the point data in XML. The null-conditional call returns Nothing when
        ''' there are no points, so no element is emitted.
        ''' </summary>
        <XmlElement("PointsN")> Public Property XMLPointsN As Points3
            Get
                Return Points?.ToPoints3()
            End Get
            Set(value As Points3)
                _points = New Polygon3d(value)
                MarkAsNeedingSaving()
            End Set
        End Property


        ''' <summary>
        ''' Cache counterpart of Points, not serialised and not marking the node dirty; for non-grid
        ''' types CacheValid is True whenever it is set.
        ''' </summary>
        Private _pointsCache As Polygon3d = Nothing
        <XmlIgnore> Public Property PointsCache As Polygon3d
            Get
                Return _pointsCache
            End Get
            Set(value As Polygon3d)
                _pointsCache = value
            End Set
        End Property
        ''' <summary>
        ''' RebuildGeometryCache, the selection and clipboard members and GetMeshPerimeter read
        ''' points through here, so a set cache hides the original points from them.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property PointsCurrent As Polygon3d
            Get
                If CacheValid Then
                    Return _pointsCache
                Else
                    Return _points
                End If
            End Get
        End Property

        ''' <summary>
        ''' Triangle indices into Points, three per triangle. An empty or missing list leaves
        ''' IsIndexedMesh False, and the points are then read as consecutive corner triples.
        ''' </summary>
        Private _indices As List(Of Integer) = Nothing
        <XmlIgnore> Public Property Mesh As List(Of Integer)
            Get
                Return _indices
            End Get
            Set(value As List(Of Integer))
                _indices = value
                MarkAsNeedingSaving()
            End Set
        End Property
        ''' <summary>
        ''' For MESH nodes the getter returns Nothing so indices are written only through MeshN; for
        ''' other types the string form is still produced.
        ''' </summary>
        <XmlElement("Mesh")> Public Property XMLMesh As String
            Get
                If DataType = GEOMETRY_DATA_TYPE.MESH Then
                    Return Nothing
                Else
                    Return Conversion.Array1DToString(_indices, -1)
                End If
            End Get
            Set(value As String)
                _indices = Conversion.StringToList1D_Integer(value)
                MarkAsNeedingSaving()
            End Set
        End Property
        ''' <summary>
        ''' Present XML form of the indices; Nothing when there is no index list, so no element is
        ''' written.
        ''' </summary>
        <XmlElement("MeshN")> Public Property XMLIndicesN As Indices
            Get
                If _indices IsNot Nothing Then
                    Return New Indices(_indices)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Indices)
                _indices = New List(Of Integer)(value.I)
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Cache counterpart of Mesh; MeshCurrent returns it while CacheValid is True.
        ''' </summary>
        Private _meshCache As List(Of Integer) = Nothing
        <XmlIgnore> Public Property MeshCache As List(Of Integer)
            Get
                Return _meshCache
            End Get
            Set(value As List(Of Integer))
                _meshCache = value
            End Set
        End Property
        <XmlIgnore> Public ReadOnly Property MeshCurrent As List(Of Integer)
            Get
                If CacheValid Then
                    Return _meshCache
                Else
                    Return _indices
                End If
            End Get
        End Property

        ''' <summary>
        ''' Reset to -1 by BuildUniMesh right before it is passed to General.MakeMesh on each
        ''' rebuild; not serialised.
        ''' </summary>
        Private _badMeshIndex As Integer = -1
        <XmlIgnore> Public Property BadMeshIndex As Integer
            Get
                Return _badMeshIndex
            End Get
            Set(value As Integer)
                _badMeshIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Derived totals are filled only by RebuildGeometryCache and zeroed by
        ''' ClearGeometryCaches. Plan area is set for polygons, regions and meshes, surface area for
        ''' polygons and meshes, 2D length for polylines and regions and 3D length for polylines;
        ''' all others stay 0.
        ''' </summary>
        Private _planArea As Double = 0.0
        <XmlIgnore> Public ReadOnly Property PlanArea As Double
            Get
                Return _planArea
            End Get
        End Property
        Private _surfaceArea As Double = 0.0
        <XmlIgnore> Public ReadOnly Property SurfaceArea As Double
            Get
                Return _surfaceArea
            End Get
        End Property
        ''' <summary>
        ''' For regions this includes the closing edge from the last point back to the first.
        ''' </summary>
        Private _2DLength As Double = 0.0
        <XmlIgnore> Public ReadOnly Property Length2D As Double
            Get
                Return _2DLength
            End Get
        End Property
        Private _3DLength As Double = 0.0
        <XmlIgnore> Public ReadOnly Property Length3D As Double
            Get
                Return _3DLength
            End Get
        End Property

        ''' <summary>
        ''' Built asynchronously by BuildUniMesh from UniMesh; replaced or cleared instances are
        ''' disposed on a background task, and Dispose releases the last one.
        ''' </summary>
        Private _gfxIntermediateCache As MeshIntermediateCache = Nothing
        ''' <summary>
        ''' Per-node thickness values set by UpdateContourRanges: one per grid node in GridZ order,
        ''' or one per mesh point. It is Nothing when contours use plain elevations.
        ''' </summary>
        Private _contourValues As PartitionedArray(Of Double) = Nothing
        <XmlIgnore> Public Property ContourValues As PartitionedArray(Of Double)
            Get
                Return _contourValues
            End Get
            Set(value As PartitionedArray(Of Double))
                _contourValues = value
            End Set
        End Property

        <XmlIgnore> Public ReadOnly Property IntermediateGfxCache As MeshIntermediateCache
            Get
                Return _gfxIntermediateCache
            End Get
        End Property

        ''' <summary>
        ''' Plane storage for PLANE3D nodes with ten slots: coefficients A to D in slots 0 to 3, the
        ''' other six created as NaN. Validate sets it to Nothing for every other type, so PlaneA to
        ''' PlaneD work only on plane nodes.
        ''' </summary>
        Private _planeData As Double() = Nothing
        Private Const PLANE_A = 0
        Private Const PLANE_B = 0
        Private Const PLANE_C = 0
        Private Const PLANE_D = 0
        Private Const PLANE_MINX = 0
        Private Const PLANE_MAXX = 0
        Private Const PLANE_MINY = 0
        Private Const PLANE_MAXY = 0
        Private Const PLANE_MINZ = 0
        Private Const PLANE_MAXZ = 0
        ''' <summary>
        ''' Slot 0 of the plane data; like PlaneB to PlaneD it marks the node dirty only when the
        ''' value really changes.
        ''' </summary>
        <XmlIgnore> Public Property PlaneA As Double
            Get
                Return _planeData(0)
            End Get
            Set(value As Double)
                If _planeData(0) <> value Then
                    _planeData(0) = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        <XmlIgnore> Public Property PlaneB As Double
            Get
                Return _planeData(1)
            End Get
            Set(value As Double)
                If _planeData(1) <> value Then
                    _planeData(1) = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        <XmlIgnore> Public Property PlaneC As Double
            Get
                Return _planeData(2)
            End Get
            Set(value As Double)
                If _planeData(2) <> value Then
                    _planeData(2) = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        <XmlIgnore> Public Property PlaneD As Double
            Get
                Return _planeData(3)
            End Get
            Set(value As Double)
                If _planeData(3) <> value Then
                    _planeData(3) = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property


        ''' <summary>
        ''' True only for a MESH whose cache or original index list has entries. Either list counts,
        ''' so an index cache with an empty original still makes the mesh indexed.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property IsIndexedMesh As Boolean
            Get
                Return _dataType = GEOMETRY_DATA_TYPE.MESH AndAlso ((_meshCache IsNot Nothing AndAlso _meshCache.Count > 0) OrElse (_indices IsNot Nothing AndAlso _indices.Count > 0))
            End Get
        End Property
        ''' <summary>
        ''' Returns all current points when selectedOnly is False, otherwise only those whose
        ''' Points-mode flag is set, the selection index being the position in PointsCurrent. Grids
        ''' have no PointsCurrent and return an empty list.
        ''' </summary>
        <XmlIgnore> Public Overrides ReadOnly Property SelectionPoints(selectedOnly As Boolean) As List(Of Vector3d)
            Get
                If PointsCurrent IsNot Nothing Then
                    With PointsCurrent
                        Dim ret As New List(Of Vector3d)(PointsCurrent.Count)
                        For ip = 0 To .Count - 1
                            If Not selectedOnly OrElse Selected(GeneralDEF.SelectionMode.Points, ip) Then
                                ret.Add(.Item(ip))
                            End If
                        Next
                        Return ret
                    End With
                Else
                    Return New List(Of Vector3d)()
                End If
            End Get
        End Property
        ''' <summary>
        ''' No line segments are exposed for selection by this class; an empty list is returned for
        ''' every type.
        ''' </summary>
        Public Overrides ReadOnly Property SelectionLines(selectedOnly As Boolean) As List(Of LineSegment3)
            Get
                Return New List(Of LineSegment3)()
            End Get
        End Property
        ''' <summary>
        ''' Meshes are outlined by their boundary edges from GetMeshPerimeter; every other type uses
        ''' the base outline.
        ''' </summary>
        <XmlIgnore> Public Overrides ReadOnly Property SelectionObjectOutline As List(Of LineSegment3)
            Get
                If DataType = GEOMETRY_DATA_TYPE.MESH Then
                    Return GetMeshPerimeter()
                Else
                    Return MyBase.SelectionObjectOutline
                End If
            End Get
        End Property
        ''' <summary>
        ''' Zone outlines are likewise empty for every type.
        ''' </summary>
        Public Overrides ReadOnly Property SelectionZones(selectedOnly As Boolean) As List(Of LineSegment3)
            Get
                Return New List(Of LineSegment3)()
            End Get
        End Property


        ''' <summary>
        ''' Unified triangle mesh used for drawing and ray tracing. BuildUniMesh fills it from grid,
        ''' mesh or polygon data; CalculateRegionMesh fills it with the walls of a region.
        ''' </summary>
        <XmlIgnore> Public UniMesh As Mesh
        ''' <summary>
        ''' Six points per region vertex from CalculateRegionMesh: the vertical edge's bottom and
        ''' top, then the bottom edge and the top edge to the next vertex. AmendRayTraceCache reads
        ''' it in those groups of six.
        ''' </summary>
        <XmlIgnore> Public CachedRegionPoints As Poly3
        Public CachedRegionOrder As Integer
        ''' <summary>
        ''' Region outline with one point per vertex at a single flat Z; the last point connects
        ''' back to the first.
        ''' </summary>
        <XmlIgnore> Public CachedRegionPoints2D As Poly3
        ''' <summary>
        ''' Flat triangulation of the region outline, at the same Z as CachedRegionPoints2D.
        ''' </summary>
        <XmlIgnore> Public CachedRegionMesh2D As Mesh
        ''' <summary>
        ''' Trees for flat region picking: ResetRtcData re-creates them and AmendRayTraceCache fills
        ''' them. MemberCopy hands these same instances to the copy, and Dispose releases them.
        ''' </summary>
        <NonSerialized> <XmlIgnore> Public points2DTree As CytaDex.PointTree = Nothing
        <NonSerialized> <XmlIgnore> Public segments2DTree As CytaDex.GeometryTree = Nothing
        <NonSerialized> <XmlIgnore> Public object2DTree As CytaDex.GeometryTree = Nothing
        ''' <summary>
        ''' When True on a REGION, QueryRayTraceCache answers from the 2D trees instead of the base
        ''' class.
        ''' </summary>
        <NonSerialized> <XmlIgnore> Public rayTrace2D As Boolean = False

        ''' <summary>
        ''' Placeholder constructor for deserialization
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' File-backed node: only the type is set here, and Validate fills that type's default keys
        ''' and clears unrelated fields before any geometry is loaded.
        ''' </summary>
        Public Sub New(key As Integer, name As String, dataType As GEOMETRY_DATA_TYPE, fileName As String, fileType As GEOMETRY_FILE_TYPE, layerName As String, layerTag As String, iterationNumber As Integer)
            MyBase.New(key, name, fileName, fileType, layerName, layerTag, iterationNumber)
            _dataType = dataType
            Validate()
        End Sub
        ''' <summary>
        ''' Keeps the caller's polygon instance rather than a copy, so later edits to it show in the
        ''' node.
        ''' </summary>
        Public Sub New(key As Integer, name As String, dataType As GEOMETRY_DATA_TYPE, points As Polygon3d)
            MyBase.New(key, name)
            _dataType = dataType
            _points = points
            Validate()
        End Sub
        ''' <summary>
        ''' Indexed mesh from vertices and triangle indices, both kept as given; an empty index list
        ''' is turned into Nothing by Validate.
        ''' </summary>
        Public Sub New(key As Integer, name As String, points As Polygon3d, mesh As List(Of Integer))
            MyBase.New(key, name)
            _dataType = GEOMETRY_DATA_TYPE.MESH
            _points = points
            _indices = mesh
            Validate()
        End Sub
        ''' <summary>
        ''' gridZ must hold gridX.Count * gridY.Count values in row order (see GridZ); empty lists
        ''' become Nothing in Validate.
        ''' </summary>
        Public Sub New(key As Integer, name As String, gridX As List(Of Double), gridY As List(Of Double), gridZ As List(Of Double))
            MyBase.New(key, name)
            _dataType = GEOMETRY_DATA_TYPE.GRID
            _gridX = gridX
            _gridY = gridY
            _gridZ = gridZ
            Validate()
        End Sub
        ''' <summary>
        ''' Plane from four coefficients placed in slots 0 to 3 of the ten-slot plane array.
        ''' </summary>
        Public Sub New(key As Integer, name As String, planeA As Double, planeB As Double, planeC As Double, planeD As Double)
            MyBase.New(key, name)
            _dataType = GEOMETRY_DATA_TYPE.PLANE3D
            _planeData = {planeA, planeB, planeC, planeD, Double.NaN, Double.NaN, Double.NaN, Double.NaN, Double.NaN, Double.NaN}
            Validate()
        End Sub

        ''' <summary>
        ''' Creates an empty node and fills it through MemberCopy, so lists are duplicated while the
        ''' 2D trees are shared with the source.
        ''' </summary>
        Public Overrides Function Clone() As EntityBase
            Dim ret As New GeometryNode()
            ret.MemberCopy(Me)
            Return ret
        End Function

        ''' <summary>
        ''' Validate runs after the change and discards the fields of every other type: switching
        ''' from GRID to MESH, for example, drops GridX, GridY and GridZ. Convert the data first, as
        ''' ToMeshGn does, when it must survive.
        ''' </summary>
        Public Sub ChangeDataType(newDataType As GEOMETRY_DATA_TYPE)
            DataType = newDataType
            Validate()
        End Sub

        ''' <summary>
        ''' Status comes from DataValid when no file name is set and from CacheValid otherwise. A
        ''' node named Top with key 5 holding an indexed mesh in memory prints "Top" 5:MESH
        ''' {Indexed, Has data}.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim status As String = ""
            If String.IsNullOrEmpty(FileName) Then
                status = IIf(DataValid, "Has data", "Empty")
            Else
                status = IIf(CacheValid, "Has cache", "File not loaded")
            End If
            If _dataType = GEOMETRY_DATA_TYPE.MESH AndAlso IsIndexedMesh Then
                status = "Indexed, " & status
            End If
            Return String.Format("""{0}"" {1}:{2} {3}{4}{5}", [Name], Key, _dataType.ToString(),
                                 "{", status, "}")
        End Function

        ''' <summary>
        ''' Short status text: vertex and triangle counts for point-based types, column by row
        ''' counts for grids, and a reason when data is missing, chosen by whether a file name is
        ''' set and the file exists. Plane and line-segment nodes give an empty string.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property Description As String
            Get
                Select Case _dataType
                    Case GeometryNode.GEOMETRY_DATA_TYPE.MESH, GeometryNode.GEOMETRY_DATA_TYPE.POLYGON,
                         GeometryNode.GEOMETRY_DATA_TYPE.REGION, GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE, GeometryNode.GEOMETRY_DATA_TYPE.SCATTER
                        If PointsCurrent Is Nothing OrElse (IsIndexedMesh AndAlso MeshCurrent Is Nothing) Then
                            If String.IsNullOrEmpty(FileName) Then
                                Return "Data not available"
                            ElseIf IO.File.Exists(FileName) Then
                                Return "Data not loaded yet"
                            Else
                                Return GlobalSettings.Language.Translate("FileDoesNotExist", Nothing, Nothing, Nothing, Nothing, Nothing) & " " & IO.Path.GetFileName(FileName)
                            End If
                        Else
                            Dim sPoints As String = PointsCurrent.Count & " Vertices"
                            Dim sIndices As String = ""
                            If IsIndexedMesh Then
                                ' The count shown as Indices is the index count divided by three,
                                ' so 300 indices show as 100.
                                sIndices = ", " & (MeshCurrent.Count \ 3) & " Indices"
                            End If
                            Return sPoints & sIndices
                        End If
                    Case GeometryNode.GEOMETRY_DATA_TYPE.GRID
                        If GridXCurrent Is Nothing OrElse GridYCurrent Is Nothing Then
                            If String.IsNullOrEmpty(FileName) Then
                                Return "Data not available"
                            ElseIf IO.File.Exists(FileName) Then
                                Return "Data not loaded yet"
                            Else
                                Return GlobalSettings.Language.Translate("FileDoesNotExist", Nothing, Nothing, Nothing, Nothing, Nothing) & " " & IO.Path.GetFileName(FileName)
                            End If
                        Else
                            Return GridXCurrent.Count & " x " & GridYCurrent.Count & " Grid"
                        End If
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        ''' <summary>
        ''' A grid's cache is valid only when all three cache lists are set; other types need only
        ''' the points cache. Failing that, the base class decides.
        ''' </summary>
        <XmlIgnore> Public Overrides ReadOnly Property CacheValid As Boolean
            Get
                If _dataType = GEOMETRY_DATA_TYPE.GRID Then
                    If _gridXCache IsNot Nothing AndAlso _gridYCache IsNot Nothing AndAlso _gridZCache IsNot Nothing Then Return True
                Else
                    If _pointsCache IsNot Nothing Then Return True
                End If
                Return MyBase.CacheValid
            End Get
        End Property
        ''' <summary>
        ''' Same test against the original data: all three grid lists, or the original points for
        ''' other types, before the base class decides.
        ''' </summary>
        <XmlIgnore> Public Overrides ReadOnly Property DataValid As Boolean
            Get
                If _dataType = GEOMETRY_DATA_TYPE.GRID Then
                    If _gridX IsNot Nothing AndAlso _gridY IsNot Nothing AndAlso _gridZ IsNot Nothing Then Return True
                Else
                    If _points IsNot Nothing Then Return True
                End If
                Return MyBase.DataValid
            End Get
        End Property


        ''' <summary>
        ''' Rough byte estimate: 48 bytes per grid node or point, and for meshes twice 24 bytes per
        ''' point plus 4 per index. A mesh with 100 points and 300 indices gives 2 * (2400 + 1200) =
        ''' 7200. Planes and missing data give 0.
        ''' </summary>
        Public Overrides ReadOnly Property GetMemoryEstimate As Long
            Get
                Select Case _dataType
                    Case GEOMETRY_DATA_TYPE.GRID
                        If GridXCurrent IsNot Nothing AndAlso GridYCurrent IsNot Nothing Then
                            Return 48L * GridXCurrent.Count * GridYCurrent.Count
                        Else
                            Return 0
                        End If
                    Case GEOMETRY_DATA_TYPE.MESH
                        If PointsCurrent IsNot Nothing AndAlso MeshCurrent IsNot Nothing Then
                            Return 2L * (24L * PointsCurrent.Count + 4L * MeshCurrent.Count)
                        Else
                            Return 0
                        End If
                    Case GEOMETRY_DATA_TYPE.POLYGON, GEOMETRY_DATA_TYPE.REGION, GEOMETRY_DATA_TYPE.POLYLINE, GEOMETRY_DATA_TYPE.LINESEGMENTS, GEOMETRY_DATA_TYPE.SCATTER
                        If PointsCurrent IsNot Nothing Then
                            Return 48L * PointsCurrent.Count
                        Else
                            Return 0
                        End If
                    Case Else
                        Return 0
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Rounds originals and caches alike, grid lists here and points through Polygon3d.Round,
        ''' so values stay consistent whichever source is read. Mesh indices and plane data are
        ''' untouched.
        ''' </summary>
        Public Overrides Sub Round(decimalPlaces As Integer)
            If _gridX IsNot Nothing Then
                For i = 0 To _gridX.Count - 1
                    _gridX.Item(i) = Math.Round(_gridX.Item(i), decimalPlaces)
                Next
            End If
            If _gridXCache IsNot Nothing Then
                For i = 0 To _gridXCache.Count - 1
                    _gridXCache.Item(i) = Math.Round(_gridXCache.Item(i), decimalPlaces)
                Next
            End If
            If _gridY IsNot Nothing Then
                For i = 0 To _gridY.Count - 1
                    _gridY.Item(i) = Math.Round(_gridY.Item(i), decimalPlaces)
                Next
            End If
            If _gridYCache IsNot Nothing Then
                For i = 0 To _gridYCache.Count - 1
                    _gridYCache.Item(i) = Math.Round(_gridYCache.Item(i), decimalPlaces)
                Next
            End If
            If _gridZ IsNot Nothing Then
                For i = 0 To _gridZ.Count - 1
                    _gridZ.Item(i) = Math.Round(_gridZ.Item(i), decimalPlaces)
                Next
            End If
            If _gridZCache IsNot Nothing Then
                For i = 0 To _gridZCache.Count - 1
                    _gridZCache.Item(i) = Math.Round(_gridZCache.Item(i), decimalPlaces)
                Next
            End If
            If _points IsNot Nothing Then
                _points.Round(decimalPlaces)
            End If
            If _pointsCache IsNot Nothing Then
                _pointsCache.Round(decimalPlaces)
            End If
        End Sub
        ''' <summary>
        ''' Clamps every stored coordinate, X and Y as well as Z, to the range minimum to maximum;
        ''' with 0 and 10, a value of -3 becomes 0 and 12 becomes 10.
        ''' </summary>
        Public Overrides Sub Range(minimum As Double, maximum As Double)
            If _gridX IsNot Nothing Then
                For i = 0 To _gridX.Count - 1
                    _gridX.Item(i) = Math.Max(minimum, Math.Min(_gridX.Item(i), maximum))
                Next
            End If
            If _gridXCache IsNot Nothing Then
                For i = 0 To _gridXCache.Count - 1
                    _gridXCache.Item(i) = Math.Max(minimum, Math.Min(_gridXCache.Item(i), maximum))
                Next
            End If
            If _gridY IsNot Nothing Then
                For i = 0 To _gridY.Count - 1
                    _gridY.Item(i) = Math.Max(minimum, Math.Min(_gridY.Item(i), maximum))
                Next
            End If
            If _gridYCache IsNot Nothing Then
                For i = 0 To _gridYCache.Count - 1
                    _gridYCache.Item(i) = Math.Max(minimum, Math.Min(_gridYCache.Item(i), maximum))
                Next
            End If
            If _gridZ IsNot Nothing Then
                For i = 0 To _gridZ.Count - 1
                    _gridZ.Item(i) = Math.Max(minimum, Math.Min(_gridZ.Item(i), maximum))
                Next
            End If
            If _gridZCache IsNot Nothing Then
                For i = 0 To _gridZCache.Count - 1
                    _gridZCache.Item(i) = Math.Max(minimum, Math.Min(_gridZCache.Item(i), maximum))
                Next
            End If
            If _points IsNot Nothing Then
                _points.Range(minimum, maximum)
            End If
            If _pointsCache IsNot Nothing Then
                _pointsCache.Range(minimum, maximum)
            End If
        End Sub
        ''' <summary>
        ''' Prefers the cache and falls back to the original data. For grids the X and Y bounds are
        ''' the first and last column and row values, and the Z bounds skip NaN and infinite values.
        ''' Returns Nothing when neither source holds data.
        ''' </summary>
        Public Function GetBoundingBox() As Geometry.BoundingBox3d
            Dim ret As Geometry.BoundingBox3d = Nothing
            If _dataType = GEOMETRY_DATA_TYPE.GRID Then
                If CacheValid AndAlso _gridXCache IsNot Nothing AndAlso _gridXCache.Count > 0 AndAlso _gridYCache IsNot Nothing AndAlso _gridYCache.Count > 0 AndAlso _gridZCache IsNot Nothing AndAlso _gridZCache.Count > 0 Then
                    Dim minZ As Double = Double.MaxValue
                    Dim maxZ As Double = Double.MinValue
                    For Each z As Double In _gridZCache
                        If Not Double.IsInfinity(z) AndAlso Not Double.IsNaN(z) Then
                            minZ = Math.Min(z, minZ)
                            maxZ = Math.Max(z, maxZ)
                        End If
                    Next
                    Return New Geometry.BoundingBox3d(_gridXCache.Item(0), _gridXCache.Item(_gridXCache.Count - 1), _gridYCache.Item(0), _gridYCache.Item(_gridYCache.Count - 1), minZ, maxZ)
                ElseIf DataValid AndAlso _gridX IsNot Nothing AndAlso _gridX.Count > 0 AndAlso _gridY IsNot Nothing AndAlso _gridY.Count > 0 AndAlso _gridZ IsNot Nothing AndAlso _gridZ.Count > 0 Then
                    Dim minZ As Double = Double.MaxValue
                    Dim maxZ As Double = Double.MinValue
                    For Each z As Double In _gridZ
                        If Not Double.IsInfinity(z) AndAlso Not Double.IsNaN(z) Then
                            minZ = Math.Min(z, minZ)
                            maxZ = Math.Max(z, maxZ)
                        End If
                    Next
                    Return New Geometry.BoundingBox3d(_gridX.Item(0), _gridX.Item(_gridX.Count - 1), _gridY.Item(0), _gridY.Item(_gridY.Count - 1), minZ, maxZ)
                End If
            Else
                If CacheValid AndAlso _pointsCache IsNot Nothing Then
                    ret = New BoundingBox3d(_pointsCache)
                ElseIf DataValid AndAlso _points IsNot Nothing Then
                    ret = New BoundingBox3d(_points)
                End If
                ' Regions drop the Z extent of the box through ResetZ.
                If ret IsNot Nothing AndAlso _dataType = GEOMETRY_DATA_TYPE.REGION Then
                    ret.ResetZ()
                End If
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Regions need trees sized to their cached wall and flat data, so each tree is re-created
        ''' from the bounds of the matching cache; a cache that is Nothing leaves its trees as they
        ''' are. Other types leave this to the base class.
        ''' </summary>
        Protected Overrides Sub ResetRtcData()
            If _dataType = GEOMETRY_DATA_TYPE.REGION Then
                If CachedRegionPoints IsNot Nothing Then
                    Dim bounds As New BoundingBox3d(CachedRegionPoints)
                    ReallocateGeometryTree(meshTree, bounds)
                    ReallocateGeometryTree(cellTree, bounds)
                    ReallocateGeometryTree(objectTree, bounds)
                    ReallocatePointsTree(pointsTree, bounds)
                End If
                If CachedRegionPoints2D IsNot Nothing Then
                    Dim bounds2d As New BoundingBox3d(CachedRegionPoints2D)
                    ' The flat region data has equal minimum and maximum Z, so
                    ' EnsureMinimumSeparation is applied to the bounds before the trees are sized
                    ' from them.
                    Miscellaneous.EnsureMinimumSeparation(bounds2d.MinZ, bounds2d.MaxZ)
                    ReallocatePointsTree(points2DTree, bounds2d)
                    ReallocateGeometryTree(segments2DTree, bounds2d)
                End If
                If CachedRegionMesh2D IsNot Nothing Then
                    Dim bounds As New BoundingBox3d(CachedRegionMesh2D.Points)
                    Miscellaneous.EnsureMinimumSeparation(bounds.MinZ, bounds.MaxZ)
                    ReallocateGeometryTree(object2DTree, bounds)
                End If
            Else
                MyBase.ResetRtcData()
            End If
        End Sub
        ''' <summary>
        ''' Drops every derived result so a rebuild starts from zero: the mesh query, the graphics
        ''' cache, the four totals that later loops add into, and the ray-trace data.
        ''' </summary>
        Public Sub ClearGeometryCaches()
            MeshQuery?.Dispose()
            MeshQuery = Nothing
            ' The cache is copied to a local before the field is cleared, so the background task
            ' disposes the old instance even though the field is set to Nothing straight after.
            Dim gc As MeshIntermediateCache = _gfxIntermediateCache
            Threading.Tasks.Task.Run(Sub()
                                         ' Must run in background - can crash otherwise.
                                         gc?.Dispose()
                                     End Sub)
            _gfxIntermediateCache = Nothing
            _planArea = 0.0
            _surfaceArea = 0.0
            _2DLength = 0.0
            _3DLength = 0.0
            ResetRtcData()
        End Sub
        ''' <summary>
        ''' Derives everything the node shows and queries from the current data. The order matters:
        ''' the bounding box comes first, clearing then zeroes the totals that the per-type branches
        ''' add to, and UniMesh must exist before the polygon and mesh branches build trees from it.
        ''' </summary>
        Public Overrides Sub RebuildGeometryCache()
            internalBoundingBox = GetBoundingBox()
            ClearGeometryCaches()
            ' Only these three types go through BuildUniMesh, because AsMeshData throws
            ' NotImplementedException for the others; regions get UniMesh from
            ' CalculateRegionMesh.
            If _dataType = GEOMETRY_DATA_TYPE.GRID OrElse _dataType = GEOMETRY_DATA_TYPE.MESH OrElse _dataType = GEOMETRY_DATA_TYPE.POLYGON Then
                BuildUniMesh()
            End If

            Dim nPoints As Integer = 0
            If PointsCurrent IsNot Nothing Then nPoints = PointsCurrent.Count
            Select Case _dataType
                Case GEOMETRY_DATA_TYPE.SCATTER
                    ' ResizeSelectionArrays receives three counts; scatter data gets one entry per
                    ' point and none in the other two.
                    ResizeSelectionArrays(nPoints, 0, 0)
                    If EnableRtc Then AddPointsToRTC(PointsCurrent)

                Case GEOMETRY_DATA_TYPE.POLYLINE
                    ' A polyline with n points has n - 1 segments, floored at 0 for empty data.
                    ResizeSelectionArrays(nPoints, Math.Max(0, nPoints - 1), 0)
                    If EnableRtc Then
                        AddSegmentsToRTC(PointsCurrent, False, False, 1)

                        ' Need to add the points to support point selection in object selection mode.
                        AddPointsToRTC(PointsCurrent)
                    End If
                    If PointsCurrent IsNot Nothing Then
                        _2DLength = PointsCurrent.LengthXY
                        _3DLength = PointsCurrent.Length
                    End If

                Case GEOMETRY_DATA_TYPE.POLYGON
                    ResizeSelectionArrays(nPoints, nPoints, 0)
                    ' Polygons add their outline and points to the trees before the EnableRtc
                    ' test, and are sized for as many segments as points, the count of a closed
                    ' outline.
                    AddSegmentsToRTC(PointsCurrent, True, False, 1)
                    AddPointsToRTC(PointsCurrent)
                    If EnableRtc Then Call BuildMeshRtc(UniMesh, Nothing, objectTree, Nothing)
                    If PointsCurrent IsNot Nothing Then
                        _planArea = PointsCurrent.AreaXY
                    End If
                    If UniMesh IsNot Nothing AndAlso UniMesh.Inds IsNot Nothing Then
                        ' Surface area sums the absolute area of each UniMesh triangle, stepping
                        ' three indices at a time.
                        For i = 0 To UniMesh.Inds.Count - 3 Step 3
                            _surfaceArea += Math.Abs(UniMesh.PointAt(UniMesh.Inds(i)).GetAreaOfTriangle(UniMesh.PointAt(UniMesh.Inds(i + 1)), UniMesh.PointAt(UniMesh.Inds(i + 2))))
                        Next
                    End If


                Case GEOMETRY_DATA_TYPE.REGION

                    ResizeSelectionArrays(nPoints, nPoints, 0)

                    ' IsNullOrEmpty guards empty regions, which keep zero area and length.
                    If Not PointsCurrent.IsNullOrEmpty Then
                        _planArea = PointsCurrent.AreaXY
                        _2DLength = PointsCurrent.LengthXY
                        ' If the first and last points differ in XY (EquivalentXYTo with argument
                        ' 9 says False), the closing edge is added to the 2D length; a square of
                        ' side 10 stored as four corners gives 30 + 10 = 40.
                        If Not PointsCurrent(0).EquivalentXYTo(PointsCurrent(PointsCurrent.Count - 1), 9) Then
                            _2DLength += PointsCurrent(0).DistanceXYTo(PointsCurrent(PointsCurrent.Count - 1))
                        End If
                    End If


                Case GEOMETRY_DATA_TYPE.LINESEGMENTS
                    ' Line segments are consecutive point pairs, so n points give n / 2 segments
                    ' rounded down; 7 points give 3 and the last point belongs to none.
                    ResizeSelectionArrays(nPoints, nPoints \ 2, 0)
                    AddSegmentsToRTC(PointsCurrent, False, False, 2)

                Case GEOMETRY_DATA_TYPE.MESH

                    ' MeshQuery is created only when EnableRtc is True; without it
                    ' GetInterpolatedElevation returns NaN for meshes.
                    If EnableRtc Then
                        Call BuildMeshRtc(UniMesh, pointsTree, cellTree, Nothing)
                        MeshQuery = New Algorithms.MeshSpatialQuery(UniMesh)
                    End If
                    With PointsCurrent
                        If IsIndexedMesh Then

                            If UniMesh?.Inds Is Nothing Then
                                ' This mesh has been double-indexed - there is no data.
                                ResizeSelectionArrays(nPoints, 0, 0)
                            Else
                                Dim inds As List(Of Integer) = MeshCurrent
                                ' One selectable cell per index triple.
                                ResizeSelectionArrays(nPoints, 0, inds.Count \ 3)
                                For i = 0 To inds.Count - 3 Step 3
                                    Dim i0 As Integer = inds(i)
                                    Dim i1 As Integer = inds(i + 1)
                                    Dim i2 As Integer = inds(i + 2)
                                    ' Note: with suitable Catch/Throws this could handle bad mesh elements - Offer to report as bug and/or delete bad elements if the option arises
                                    If i0 >= 0 AndAlso i0 < .Count AndAlso i1 >= 0 AndAlso i1 < .Count AndAlso i2 >= 0 AndAlso i2 < .Count Then
                                        ' Triangles with any index outside the point list are
                                        ' skipped, so they add nothing to either area.
                                        _planArea += Math.Abs(.Item(i0).GetAreaXYOfTriangle(.Item(i1), .Item(i2)))
                                        _surfaceArea += Math.Abs(.Item(i0).GetAreaOfTriangle(.Item(i1), .Item(i2)))
                                    End If
                                Next
                            End If

                        Else
                            ' Unindexed meshes read the points as consecutive triangles; 10 points
                            ' give 3 cells, and the leftover point is ignored by the i + 2 test.
                            ResizeSelectionArrays(nPoints, 0, nPoints \ 3)
                            If PointsCurrent IsNot Nothing Then
                                For i = 0 To .Count - 3 Step 3
                                    If i + 2 < .Count Then
                                        _planArea += Math.Abs(.Item(i).GetAreaXYOfTriangle(.Item(i + 1), .Item(i + 2)))
                                        _surfaceArea += Math.Abs(.Item(i).GetAreaOfTriangle(.Item(i + 1), .Item(i + 2)))
                                    End If
                                Next
                            End If
                        End If
                    End With

                ' Grids get one selectable point per Z value, in GridZ order; without Z values all
                ' selection arrays are emptied.
                Case GEOMETRY_DATA_TYPE.GRID
                    Dim xValues As List(Of Double) = GridXCurrent
                    Dim yValues As List(Of Double) = GridYCurrent
                    Dim zValues As List(Of Double) = GridZCurrent
                    If zValues IsNot Nothing Then
                        ResizeSelectionArrays(zValues.Count, 0, 0)
                        If EnableRtc Then
                            ' The outer variable ix steps through rows of yValues and the inner iy
                            ' through columns of xValues; ind and ind2 are the GridZ offsets of
                            ' the current and the next row. Each cell adds two triangles sharing
                            ' the diagonal from (x0, y1) to (x1, y0).
                            For ix = 0 To yValues.Count - 2
                                Dim y0 As Double = yValues(ix)
                                Dim y1 As Double = yValues(ix + 1)
                                Dim ind As Integer = ix * xValues.Count
                                Dim ind2 As Integer = ind + xValues.Count
                                For iy = 0 To xValues.Count - 2
                                    Dim x0 As Double = xValues(iy)
                                    Dim x1 As Double = xValues(iy + 1)
                                    Dim p0 As New Vec3(x0, y0, zValues(ind + iy))
                                    Dim p1 As New Vec3(x1, y0, zValues(ind + iy + 1))
                                    Dim p2 As New Vec3(x0, y1, zValues(ind2 + iy))
                                    Dim p3 As New Vec3(x1, y1, zValues(ind2 + iy + 1))
                                    ' A cell with any NaN corner adds no triangles, so holes in
                                    ' the grid cannot be hit by a ray.
                                    If Not p0.Z.IsNaN AndAlso Not p1.Z.IsNaN AndAlso Not p2.Z.IsNaN AndAlso Not p3.Z.IsNaN Then
                                        objectTree.AddTriangle(0, p0, p1, p2)
                                        objectTree.AddTriangle(0, p2, p1, p3)
                                    End If
                                Next
                            Next
                            ' zind counts nodes row by row, matching GridZ order, and becomes the
                            ' point id; NaN nodes are left out of the tree but still use up an id.
                            Dim zind As Integer = -1
                            For iy = 0 To yValues.Count - 1
                                Dim y As Double = yValues(iy)
                                For ix = 0 To xValues.Count - 1
                                    zind += 1
                                    If Not zValues(zind).IsNaN Then
                                        pointsTree.AddPoint(zind, New Vec3(xValues(ix), y, zValues(zind)))
                                    End If
                                Next
                            Next
                        End If
                    Else
                        ResizeSelectionArrays(0, 0, 0)
                    End If
            End Select

            If DataType = GEOMETRY_DATA_TYPE.MESH AndAlso UniMesh IsNot Nothing AndAlso UniMesh.indexed AndAlso internalBoundingBox IsNot Nothing Then
                TestElevationCache()
            End If
        End Sub
        ''' <summary>
        ''' Regions test the alpha of BorderFillColor against the threshold; other types defer to
        ''' the base class.
        ''' </summary>
        Protected Overrides Function TestFillAlphaThreshold(threshold As Integer) As Boolean
            If DataType = GEOMETRY_DATA_TYPE.REGION Then
                Return BorderFillColor.A >= threshold
            Else
                Return MyBase.TestFillAlphaThreshold(threshold)
            End If
        End Function
        ''' <summary>
        ''' Only REGION nodes with rayTrace2D set use the flat trees; the others go to the base
        ''' class. The tuple holds hit distance, element id and this node, with (-1, -1, Me) when
        ''' the mode is not handled or the needed tree is missing.
        ''' </summary>
        Public Overrides Function QueryRayTraceCache(config As RayTraceQueryConfig, origin As Vec3, direction As Vec3, frustum As Mat4) As (Double, Integer, EntityBase)
            If _dataType <> GEOMETRY_DATA_TYPE.REGION OrElse Not rayTrace2D Then
                Return MyBase.QueryRayTraceCache(config, origin, direction, frustum)
            End If

            Select Case config.selectionMode
                Case GeneralDEF.SelectionMode.EntireObject
                    ' Whole-object and segment picks skip a region whose fill and lines are both
                    ' hidden unless the query also accepts invisible objects.
                    If object2DTree IsNot Nothing AndAlso (ShowFill OrElse ShowLines OrElse Not config.pickOnlyVisible) Then
                        ' Whole-object hits report id 0, as every triangle of the flat mesh was
                        ' added with id 0.
                        Return (object2DTree.TraceRay(origin, direction).t, 0, Me)
                    End If

                Case GeneralDEF.SelectionMode.LineSegments
                    If segments2DTree IsNot Nothing AndAlso (ShowFill OrElse ShowLines OrElse Not config.pickOnlyVisible) Then
                        Dim hit = segments2DTree.TraceFrustumSingle(origin, frustum)
                        Return (hit.t, hit.id, Me)
                    End If

                Case GeneralDEF.SelectionMode.Points
                    ' Point picks apply no visibility test.
                    If points2DTree IsNot Nothing Then
                        Dim hit = points2DTree.TraceFrustumSingle(origin, frustum)
                        Return (hit.t, hit.id, Me)
                    End If

                Case Else ' Objects in this class are not selectable through cells
            End Select

            Return (-1, -1, Me)
        End Function
        ''' <summary>
        ''' Rebuilds the region trees from scratch: ResetRtcData re-creates them and the cached wall
        ''' and flat data are added again. It relies on CalculateRegionMesh having filled those
        ''' caches; without them only the UniMesh triangles are added.
        ''' </summary>
        Public Overrides Sub AmendRayTraceCache(Optional cpc As CalculationProgressCallback = Nothing)
            If EnableRtc AndAlso _dataType = GEOMETRY_DATA_TYPE.REGION AndAlso (DataValid OrElse CacheValid) Then
                ResetRtcData()
                BuildMeshRtc(UniMesh, Nothing, objectTree, Nothing)
                If PointsCurrent IsNot Nothing Then
                    If CachedRegionPoints IsNot Nothing Then
                        ' Each group of six gives vertex i its two wall points and its bottom and
                        ' top edges, all tagged with id i.
                        For i = 0 To CachedRegionPoints.Count \ 6 - 1
                            pointsTree.AddPoint(i, CachedRegionPoints(6 * i))
                            pointsTree.AddPoint(i, CachedRegionPoints(6 * i + 1))
                            meshTree.AddSegment(i, CachedRegionPoints(6 * i + 2), CachedRegionPoints(6 * i + 3))
                            meshTree.AddSegment(i, CachedRegionPoints(6 * i + 4), CachedRegionPoints(6 * i + 5))
                        Next
                    End If
                    If CachedRegionPoints2D IsNot Nothing Then
                        For i = 0 To CachedRegionPoints2D.Count - 1
                            points2DTree.AddPoint(i, CachedRegionPoints2D(i))
                            ' Segment i joins point i to point (i + 1) Mod Count, so with 4 points
                            ' segment 3 closes the outline from point 3 to point 0.
                            segments2DTree.AddSegment(i, CachedRegionPoints2D(i), CachedRegionPoints2D((i + 1) Mod CachedRegionPoints2D.Count))
                        Next
                    End If
                    If CachedRegionMesh2D IsNot Nothing Then
                        With CachedRegionMesh2D
                            ' Every flat triangle gets id 0, so a hit identifies only the region
                            ' itself.
                            For i = 0 To .Inds.Count - 3 Step 3
                                object2DTree.AddTriangle(0, .PointAt(.Inds(i)), .PointAt(.Inds(i + 1)), .PointAt(.Inds(i + 2)))
                            Next
                        End With
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The point set keeps its own dirty flag, so edits made directly to the Polygon3d still
        ''' count even when no property setter ran.
        ''' </summary>
        Public Overrides Function NeedsSaving() As Boolean
            If _points IsNot Nothing AndAlso _points.NeedsSaving() Then Return True
            Return MyBase.NeedsSaving()
        End Function
        ''' <summary>
        ''' Clears the point set's flag together with the base flag so both agree afterwards.
        ''' </summary>
        Public Overrides Sub MarkAsSaved()
            If _points IsNot Nothing Then _points.MarkAsSaved()
            MyBase.MarkAsSaved()
        End Sub

        ''' <summary>
        ''' Dropping the caches makes every Current accessor fall back to the original data unless
        ''' the base class still reports a valid cache.
        ''' </summary>
        Public Overrides Sub InvalidateCache()
            _gridXCache = Nothing : _gridYCache = Nothing : _gridZCache = Nothing
            _pointsCache = Nothing
            _meshCache = Nothing
            MyBase.InvalidateCache()
        End Sub

        ''' <summary>
        ''' Normalises the node for its type: migrates legacy points, fills keys that are negative,
        ''' creates or removes contour settings, empties the fields of every other layout and turns
        ''' empty lists into Nothing. Throws for NONE or unknown types, then runs the base
        ''' validation.
        ''' </summary>
        Public Overrides Sub Validate()
            If _pointsLegacy IsNot Nothing AndAlso _pointsLegacy.Count > 0 Then
                _points = _pointsLegacy
            End If
            _pointsLegacy = Nothing

            Select Case _dataType

                Case GEOMETRY_DATA_TYPE.GRID
                    ' The default LineKey for grids, meshes, polygons and regions depends on
                    ' GlobalSettings.SoftwareID; PointKey gets the same default for grids, meshes,
                    ' polygons, regions, polylines and line segments.
                    If LineKey < 0 Then
                        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER Then
                            LineKey = 147
                        Else
                            LineKey = 143
                        End If
                    End If
                    If PointKey < 0 Then PointKey = 400
                    If ContourSettings Is Nothing Then
                        ContourSettings = New GeometryNodeContourSettings()
                    ElseIf Not ContourSettings.ShowContours Then
                        If ContourSettings.Range = GeometryNodeContourSettings.LEVEL_RANGE.ELEVATION OrElse ContourSettings.Range = GeometryNodeContourSettings.LEVEL_RANGE.THICKNESS Then
                            ' When contours are off and the range is still 0 to 10, the contour
                            ' levels become a two-element array of zeros; any other range keeps
                            ' its levels. Grids apply this to ELEVATION and THICKNESS ranges,
                            ' meshes only to ELEVATION.
                            If ContourSettings.Minimum = 0 AndAlso ContourSettings.Maximum = 10 Then
                                ContourSettings.ContourLevels = New Double(1) {}
                            End If
                        End If
                    End If
                    _points = Nothing
                    _indices = Nothing
                    _planeData = Nothing
                    ' Empty grid lists become Nothing so DataValid and CacheValid treat an empty
                    ' grid like a missing one.
                    If _gridX IsNot Nothing AndAlso _gridX.Count = 0 Then _gridX = Nothing
                    If _gridY IsNot Nothing AndAlso _gridY.Count = 0 Then _gridY = Nothing
                    If _gridZ IsNot Nothing AndAlso _gridZ.Count = 0 Then _gridZ = Nothing

                Case GEOMETRY_DATA_TYPE.MESH
                    If LineKey < 0 Then
                        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER Then
                            LineKey = 146
                        Else
                            LineKey = 143
                        End If
                    End If
                    If PointKey < 0 Then PointKey = 400
                    If ContourSettings Is Nothing Then
                        ContourSettings = New GeometryNodeContourSettings()
                    ElseIf Not ContourSettings.ShowContours Then
                        If ContourSettings.Range = GeometryNodeContourSettings.LEVEL_RANGE.ELEVATION AndAlso ContourSettings.Minimum = 0 AndAlso ContourSettings.Maximum = 10 Then
                            ContourSettings.ContourLevels = New Double(1) {}
                        End If
                    End If
                    ' Empty indices become Nothing, which IsIndexedMesh treats the same way, and
                    ' empty points become Nothing so DataValid reports no data.
                    If _indices IsNot Nothing AndAlso _indices.Count = 0 Then _indices = Nothing
                    If _points IsNot Nothing AndAlso _points.Count = 0 Then _points = Nothing
                    If _points IsNot Nothing Then _points.Validate()
                    _gridX = Nothing
                    _gridY = Nothing
                    _gridZ = Nothing
                    _planeData = Nothing

                Case GEOMETRY_DATA_TYPE.POLYGON, GEOMETRY_DATA_TYPE.REGION
                    If LineKey < 0 Then
                        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER Then
                            LineKey = 145
                        Else
                            LineKey = 143
                        End If
                        ' Only on first setup, while LineKey is still negative, a polygon's fill
                        ' colour gets alpha 204; later validations leave the fill alpha alone.
                        If _dataType = GEOMETRY_DATA_TYPE.POLYGON Then
                            FillColor = Color.FromArgb(204, FillColor)
                        End If
                    End If
                    If PointKey < 0 Then PointKey = 400
                    ' Polygons, regions, polylines, line segments and scatter data never keep
                    ' contour settings.
                    ContourSettings = Nothing
                    If _points IsNot Nothing AndAlso _points.Count = 0 Then _points = Nothing
                    If _points IsNot Nothing Then _points.Validate()
                    _indices = Nothing
                    _gridX = Nothing
                    _gridY = Nothing
                    _gridZ = Nothing
                    _planeData = Nothing

                Case GEOMETRY_DATA_TYPE.POLYLINE
                    If LineKey < 0 Then
                        LineKey = 144
                    End If
                    If PointKey < 0 Then PointKey = 400
                    ContourSettings = Nothing
                    If _points IsNot Nothing AndAlso _points.Count = 0 Then _points = Nothing
                    If _points IsNot Nothing Then _points.Validate()
                    _indices = Nothing
                    _gridX = Nothing
                    _gridY = Nothing
                    _gridZ = Nothing
                    _planeData = Nothing

                Case GEOMETRY_DATA_TYPE.LINESEGMENTS
                    If LineKey < 0 Then
                        LineKey = 144
                    End If
                    If PointKey < 0 Then PointKey = 400
                    ContourSettings = Nothing
                    If _points IsNot Nothing AndAlso _points.Count = 0 Then _points = Nothing
                    If _points IsNot Nothing Then _points.Validate()
                    _indices = Nothing
                    _gridX = Nothing
                    _gridY = Nothing
                    _gridZ = Nothing
                    _planeData = Nothing

                Case GEOMETRY_DATA_TYPE.SCATTER
                    ' Scatter data has its line key forced to -1 on every validation, unlike other
                    ' types that only fill a negative key.
                    LineKey = -1
                    If PointKey < 0 Then PointKey = 398
                    ContourSettings = Nothing
                    If _points IsNot Nothing AndAlso _points.Count = 0 Then _points = Nothing
                    If _points IsNot Nothing Then _points.Validate()
                    _indices = Nothing
                    _gridX = Nothing
                    _gridY = Nothing
                    _gridZ = Nothing
                    _planeData = Nothing

                Case GEOMETRY_DATA_TYPE.PLANE3D
                    If LineKey < 0 Then
                        LineKey = 144
                    End If
                    If ContourSettings Is Nothing Then
                        ContourSettings = New GeometryNodeContourSettings()
                    End If
                    _points = Nothing
                    _indices = Nothing
                    _indices = Nothing
                    _gridX = Nothing
                    _gridY = Nothing
                    _gridZ = Nothing
                    ' A plane node without data gets coefficients 0, 0, 1, 0 followed by six NaN
                    ' slots, the same layout as the plane constructor.
                    If _planeData Is Nothing Then
                        _planeData = {0, 0, 1, 0, Double.NaN, Double.NaN, Double.NaN, Double.NaN, Double.NaN, Double.NaN}
                    End If
                Case Else
                    Throw New Exception("Unknown geometry type.")
            End Select
            ' Base validation runs last, after the type-specific fields are settled.
            MyBase.Validate()
        End Sub

        ''' <summary>
        ''' Copies only display settings, never geometry; copying a node onto itself does nothing.
        ''' The border values are set both as fields and through their setters, so the target is
        ''' marked as needing saving.
        ''' </summary>
        Public Sub CopyAppearanceDataFrom(source As GeometryNode)
            If Not ReferenceEquals(Me, source) Then
                _borderFillColor = source._borderFillColor : _borderLineKey = source._borderLineKey
                ShowFill = source.ShowFill : ShowLines = source.ShowLines
                FillColor = source.FillColor : LineKey = source.LineKey : PointKey = source.PointKey : SitePhotoKey = source.SitePhotoKey
                AlternateFillColor = source.AlternateFillColor : BorderFillColor = source.BorderFillColor : ContourFill = source.ContourFill : BorderLineKey = source.BorderLineKey
                Visible = source.Visible : LineAndPointPaletteColorId = source.LineAndPointPaletteColorId
            End If
        End Sub
        ''' <summary>
        ''' Deep copy of geometry: each list and point set is rebuilt for the target, so later edits
        ''' to one node do not reach the other. Each field is reset to Nothing first, so missing
        ''' source data leaves the target empty too; plane data and UniMesh are only overwritten
        ''' when the source has them.
        ''' </summary>
        Public Overrides Sub MemberCopy(entity As EntityBase)
            If Not ReferenceEquals(Me, entity) Then
                MyBase.MemberCopy(entity)
                ' CType throws InvalidCastException if the entity is not a GeometryNode.
                With CType(entity, GeometryNode)
                    _dataType = .DataType
                    _borderFillColor = ._borderFillColor : _borderLineKey = ._borderLineKey
                    _gridX = Nothing
                    If ._gridX IsNot Nothing Then
                        _gridX = New List(Of Double)() : _gridX.AddRange(._gridX)
                    End If
                    _gridXCache = Nothing
                    If ._gridXCache IsNot Nothing Then
                        _gridXCache = New List(Of Double)() : _gridXCache.AddRange(._gridXCache)
                    End If
                    _gridY = Nothing
                    If ._gridY IsNot Nothing Then
                        _gridY = New List(Of Double)() : _gridY.AddRange(._gridY)
                    End If
                    _gridYCache = Nothing
                    If ._gridYCache IsNot Nothing Then
                        _gridYCache = New List(Of Double)() : _gridYCache.AddRange(._gridYCache)
                    End If
                    _gridZ = Nothing
                    If ._gridZ IsNot Nothing Then
                        _gridZ = New List(Of Double)() : _gridZ.AddRange(._gridZ)
                    End If
                    _gridZCache = Nothing
                    If ._gridZCache IsNot Nothing Then
                        _gridZCache = New List(Of Double)() : _gridZCache.AddRange(._gridZCache)
                    End If
                    _gridRotationOrigin = Nothing
                    If ._gridRotationOrigin IsNot Nothing Then
                        _gridRotationOrigin = New Vector2d(._gridRotationOrigin)
                    End If
                    _gridRotationAngle = ._gridRotationAngle
                    _pointsLegacy = Nothing
                    If ._pointsLegacy IsNot Nothing Then
                        _pointsLegacy = New Polygon3d(._pointsLegacy)
                    End If
                    _points = Nothing
                    If ._points IsNot Nothing Then
                        _points = New Polygon3d(._points)
                    End If
                    _pointsCache = Nothing
                    If ._pointsCache IsNot Nothing Then
                        _pointsCache = New Polygon3d(._pointsCache)
                    End If
                    _indices = Nothing
                    If ._indices IsNot Nothing Then
                        _indices = New List(Of Integer)()
                        _indices.AddRange(._indices)
                    End If
                    _meshCache = Nothing
                    If ._meshCache IsNot Nothing Then
                        _meshCache = New List(Of Integer)()
                        _meshCache.AddRange(._meshCache)
                    End If
                    If ._planeData IsNot Nothing Then
                        ' ReDim sizes the target to the source length before CopyTo copies every
                        ' slot.
                        ReDim _planeData(._planeData.Length - 1)
                        ._planeData.CopyTo(_planeData, 0)
                    End If
                    If .UniMesh IsNot Nothing Then
                        UniMesh = New Mesh(.UniMesh)
                    End If
                    DisableGfx = .DisableGfx
                    EnableRtc = .EnableRtc
                    ' The 2D trees are assigned, not rebuilt, so both nodes hold the same tree
                    ' objects, and Dispose on either releases them.
                    points2DTree = .points2DTree
                    object2DTree = .object2DTree
                    segments2DTree = .segments2DTree
                    rayTrace2D = .rayTrace2D
                End With
            End If
        End Sub

        ''' <summary>
        ''' Places the selected triangles of an indexed mesh on the clipboard: the name on the first
        ''' line, then one row of three point indices per selected cell, as tab-separated text and
        ''' as CSV using the culture's list separator. Other types produce only the name line.
        ''' </summary>
        Public Overrides Sub CopySelectedCellsToClipboard()
            Clipboard.Clear()

            'the meshes we copy here now in this tab do not have to actually come from a triangular mesh. they just have to convert ok.
            Dim dataObj As New DataObject()
            Dim listSeparator As String = Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator   'should allow omission of listSeparator for new and odd cultures
            Dim stableFormat As New StringBuilder()           'tab-separated list, to be loaded back in
            Dim humanFormat As New StringBuilder()           'csv list, with human-readable separators of convenience

            stableFormat.AppendLine(Me.Name)
            humanFormat.AppendLine(Me.Name)
            ' Cell iCell maps to entries 3 * iCell to 3 * iCell + 2 of MeshCurrent; cell 4 uses
            ' entries 12, 13 and 14.
            If DataType = GEOMETRY_DATA_TYPE.MESH AndAlso IsIndexedMesh AndAlso MeshCurrent IsNot Nothing Then
                For iCell = 0 To NumSelectableValues(GeneralDEF.SelectionMode.ObjectCells) - 1
                    If Selected(GeneralDEF.SelectionMode.ObjectCells, iCell) Then
                        stableFormat.AppendFormat("{0}{1}{2}{3}{4}", MeshCurrent.Item(iCell * 3), vbTab, MeshCurrent.Item(iCell * 3 + 1), vbTab, MeshCurrent.Item(iCell * 3 + 2))
                        humanFormat.AppendFormat("{0}{1}{2}{3}{4}", MeshCurrent.Item(iCell * 3), listSeparator, MeshCurrent.Item(iCell * 3 + 1), listSeparator, MeshCurrent.Item(iCell * 3 + 2))
                        stableFormat.AppendLine()
                        humanFormat.AppendLine()
                    End If
                Next
            End If

            dataObj.SetText(stableFormat.ToString())
            Dim byteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(humanFormat.ToString())
            ' Must define a stream to contain the bytes because SetData() doesn't like a byte array
            Dim stream As New MemoryStream(byteArray)
            ' pass the DataFormats.CommaSeparatedValue, see MSDN: Standard Clipboard Formats.
            dataObj.SetData(DataFormats.CommaSeparatedValue, stream)
            Clipboard.SetDataObject(dataObj)
        End Sub
        ''' <summary>
        ''' Same two clipboard formats for selected points: X, Y and Z per row, taken from the grid
        ''' lists for grids and from PointsCurrent for the other types.
        ''' </summary>
        Public Overrides Sub CopySelectedPointsToClipboard()
            Clipboard.Clear()
            Dim dataObj As New DataObject()
            Dim listSeparator As String = Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator   'should allow omission of listSeparator for new and odd cultures
            Dim stableFormat As New StringBuilder()           'tab-separated list, to be loaded back in
            Dim humanFormat As New StringBuilder()           'csv list, with human-readable separators of convenience

            stableFormat.AppendLine(Me.Name)
            humanFormat.AppendLine(Me.Name)
            If DataType = GEOMETRY_DATA_TYPE.GRID AndAlso GridXCurrent IsNot Nothing AndAlso GridYCurrent IsNot Nothing AndAlso GridZCurrent IsNot Nothing Then
                For iPt = 0 To NumSelectableValues(GeneralDEF.SelectionMode.Points) - 1
                    If Selected(GeneralDEF.SelectionMode.Points, iPt) Then
                        ' Selection indices follow GridZ order, so with 4 columns point 9 is row 9
                        ' \ 4 = 2 and column 9 Mod 4 = 1, and its Z is entry 2 * 4 + 1 = 9.
                        Dim iy As Integer = iPt \ GridXCurrent.Count
                        Dim ix As Integer = iPt Mod GridXCurrent.Count
                        stableFormat.AppendFormat("{0}{1}{2}{3}{4}", GridXCurrent.Item(ix), vbTab, GridYCurrent.Item(iy), vbTab, GridZCurrent(iy * GridXCurrent.Count + ix))
                        humanFormat.AppendFormat("{0}{1}{2}{3}{4}", GridXCurrent.Item(ix), listSeparator, GridYCurrent.Item(iy), listSeparator, GridZCurrent(iy * GridXCurrent.Count + ix))
                        stableFormat.AppendLine()
                        humanFormat.AppendLine()
                    End If
                Next
            ElseIf DataType <> GEOMETRY_DATA_TYPE.GRID AndAlso PointsCurrent IsNot Nothing Then
                ' The selection index is the position in PointsCurrent.
                For iPt = 0 To NumSelectableValues(GeneralDEF.SelectionMode.Points) - 1
                    If Selected(GeneralDEF.SelectionMode.Points, iPt) Then
                        With PointsCurrent(iPt)
                            stableFormat.AppendFormat("{0}{1}{2}{3}{4}", .X, vbTab, .Y, vbTab, .Z)
                            humanFormat.AppendFormat("{0}{1}{2}{3}{4}", .X, listSeparator, .Y, listSeparator, .Z)
                        End With
                        stableFormat.AppendLine()
                        humanFormat.AppendLine()
                    End If
                Next
            End If

            dataObj.SetText(stableFormat.ToString())
            Dim byteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(humanFormat.ToString())
            ' Must define a stream to contain the bytes because SetData() doesn't like a byte array
            Dim stream As New MemoryStream(byteArray)
            ' pass the DataFormats.CommaSeparatedValue, see MSDN: Standard Clipboard Formats.
            dataObj.SetData(DataFormats.CommaSeparatedValue, stream)
            Clipboard.SetDataObject(dataObj)
        End Sub

        ''' <summary>
        ''' Uses the triangle method, not bilinear.
        ''' </summary>
        Public Function GetInterpolatedElevation(v As Vector2d) As Double
            Return GetInterpolatedElevation(v.X, v.Y, False)
        End Function
        ''' <summary>
        ''' Elevation at an XY position: grids interpolate within the cell that holds it, meshes ask
        ''' MeshQuery, polygons return the Z of their first point. Grids and meshes return NaN when
        ''' the point is outside or the data is missing; other types throw.
        ''' </summary>
        Public Function GetInterpolatedElevation(x As Double, y As Double, Optional bilinear As Boolean = False) As Double
            If Double.IsNaN(x) OrElse Double.IsNaN(y) Then Return Double.NaN
            Select Case _dataType
                Case GEOMETRY_DATA_TYPE.GRID

                    If GridXCurrent Is Nothing OrElse GridYCurrent Is Nothing OrElse GridZCurrent Is Nothing Then Return Double.NaN

                    Dim ixlo As Integer, ixhi As Integer, iylo As Integer, iyhi As Integer, ix As Integer, iy As Integer

                    With GridXCurrent
                        ' Perform a binsearch in _gridX to quickly relate x to a region.
                        ixlo = 0
                        ' The search runs over cell indices 0 to Count - 2, because cell ix spans
                        ' nodes ix and ix + 1; each axis needs at least two nodes.
                        ixhi = .Count - 2
                        ix = 0
                        Dim found As Boolean = False
                        While ixlo <= ixhi
                            ix = (ixlo + ixhi) \ 2
                            ' Trace with GridX {0, 10, 20, 30} and x = 25: ixhi starts at 2, ix =
                            ' 1 fails because 20 < 25 and sets ixlo = 2, then ix = 2 spans 20 to
                            ' 30 and is found.
                            If .Item(ix) <= x AndAlso .Item(ix + 1) >= x Then
                                found = True
                                Exit While
                            ElseIf .Item(ix) > x Then
                                ixhi = ix - 1
                            ElseIf .Item(ix) < x Then
                                ixlo = ix + 1
                            End If
                        End While
                        ' If x lies in no interval, it snaps to the first or last cell only when
                        ' IsWithinTolerance with 3 accepts it against the first or last node.
                        ' Otherwise there is no elevation and NaN is returned.
                        If Not found Then
                            If x.IsWithinTolerance(.Item(0), 3) Then
                                ix = 0
                            ElseIf x.IsWithinTolerance(.Item(.Count - 1), 3) Then
                                ix = .Count - 2
                            Else
                                Return Double.NaN
                            End If
                        End If
                    End With

                    With GridYCurrent
                        ' Perform a binsearch in _gridY to quickly relate y to a region.
                        iylo = 0
                        iyhi = .Count - 2
                        iy = 0
                        Dim found As Boolean = False
                        While iylo <= iyhi
                            iy = (iylo + iyhi) \ 2
                            If .Item(iy) <= y AndAlso .Item(iy + 1) >= y Then
                                found = True
                                Exit While
                            ElseIf .Item(iy) > y Then
                                iyhi = iy - 1
                            ElseIf .Item(iy) < y Then
                                iylo = iy + 1
                            End If
                        End While
                        If Not found Then
                            If y.IsWithinTolerance(.Item(0), 3) Then
                                iy = 0
                            ElseIf y.IsWithinTolerance(.Item(.Count - 1), 3) Then
                                iy = .Count - 2
                            Else
                                Return Double.NaN
                            End If
                        End If
                    End With

                    ' Cell sizes used to normalise the position inside cell (ix, iy).
                    Dim xdeltaRange = GridXCurrent.Item(ix + 1) - GridXCurrent.Item(ix)
                    Dim ydeltaRange = GridYCurrent.Item(iy + 1) - GridYCurrent.Item(iy)

                    ' Bilinear: interpolates along X on the lower and upper rows, then along Y.
                    ' With a unit cell whose corner Z values are 0 and 10 on the lower row and 20
                    ' and 30 on the upper, x = y = 0.5 gives zlower = 5, zupper = 25 and a result
                    ' of 15. This branch is not clamped.
                    If bilinear Then
                        Dim zlower, zupper As Double
                        zlower = GridCurrent(ix, iy).Z * (GridXCurrent.Item(ix + 1) - x) / xdeltaRange + GridCurrent(ix + 1, iy).Z * (x - GridXCurrent.Item(ix)) / xdeltaRange
                        zupper = GridCurrent(ix, iy + 1).Z * (GridXCurrent.Item(ix + 1) - x) / xdeltaRange + GridCurrent(ix + 1, iy + 1).Z * (x - GridXCurrent.Item(ix)) / xdeltaRange
                        Return zlower * (GridYCurrent.Item(iy + 1) - y) / ydeltaRange + zupper * (y - GridYCurrent.Item(iy)) / ydeltaRange
                    Else
                        ' Perform linear interpolation within the triangles whose hypotenuse harmonises with the sign of the gradient in the bottom left part of the element.
                        Dim ret As Double, bary(0 To 2) As Double
                        Dim x0, y0, z0, x1, y1, z1, x2, y2, z2 As Double
                        ' With u and v the fractional X and Y positions in the cell, u < 1 - v
                        ' picks the lower-left triangle (x0, y0), (x1, y0), (x0, y1); otherwise
                        ' the upper-right one (x1, y1), (x1, y0), (x0, y1). For u = 0.25 and v =
                        ' 0.5, 0.25 < 0.5 picks lower-left. Both share the diagonal used by the
                        ' grid's ray-trace triangles.
                        If (x - GridXCurrent.Item(ix)) / xdeltaRange < 1 - (y - GridYCurrent.Item(iy)) / ydeltaRange Then
                            ' Point lies below (or on) the low x-y triangle chosen by the x-y lattice.
                            x0 = GridXCurrent.Item(ix)
                            y0 = GridYCurrent.Item(iy)
                            z0 = GridZCurrent(iy * GridXCurrent.Count + ix)
                            x1 = GridXCurrent.Item(ix + 1)
                            y1 = GridYCurrent.Item(iy)
                            z1 = GridZCurrent(iy * GridXCurrent.Count + ix + 1)
                            x2 = GridXCurrent.Item(ix)
                            y2 = GridYCurrent.Item(iy + 1)
                            z2 = GridZCurrent((iy + 1) * GridXCurrent.Count + ix)
                        Else
                            ' Point lies above the low x-y triangle chosen by the x-y lattice.
                            x2 = GridXCurrent.Item(ix)
                            y2 = GridYCurrent.Item(iy + 1)
                            z2 = GridZCurrent((iy + 1) * GridXCurrent.Count + ix)
                            x1 = GridXCurrent.Item(ix + 1)
                            y1 = GridYCurrent.Item(iy)
                            z1 = GridZCurrent(iy * GridXCurrent.Count + ix + 1)
                            x0 = GridXCurrent.Item(ix + 1)
                            y0 = GridYCurrent.Item(iy + 1)
                            z0 = GridZCurrent((iy + 1) * GridXCurrent.Count + ix + 1)
                        End If
                        ' Barycentric weights of (x, y) in the chosen triangle blend the three
                        ' corner elevations.
                        Algorithms.Miscellaneous.GetBarycentricCoordinates(x0, y0, x1, y1, x2, y2, x, y, bary(0), bary(1), bary(2))
                        ret = bary(0) * z0 + bary(1) * z1 + bary(2) * z2
                        ' The result is clamped into the Z range of internalBoundingBox, which
                        ' RebuildGeometryCache sets in this class, so a rebuild must have run
                        ' first.
                        Return Math.Min(internalBoundingBox.MaxZ, Math.Max(internalBoundingBox.MinZ, ret))
                    End If

                Case GEOMETRY_DATA_TYPE.MESH
                    ' PERFORMANCE: Slow - not to be used to populate entire grids etc.

                    If MeshQuery Is Nothing Then Return Double.NaN
                    ' In this class MeshQuery is created only by RebuildGeometryCache with
                    ' EnableRtc and cleared by ClearGeometryCaches; lookups pass the arguments
                    ' 0.001 and -1 to TopElevation.
                    Return MeshQuery.TopElevation(x, y, 0.001, -1)

                Case GEOMETRY_DATA_TYPE.POLYGON
                    If PointsCurrent Is Nothing OrElse PointsCurrent.Count = 0 Then
                        Return Double.NaN
                    Else
                        ' A polygon is treated as level at the elevation of its first point.
                        Return PointsCurrent(0).Z
                    End If

                Case Else : Throw New Exception("Interpolated elevation only has meaning for a grid or a mesh.")
            End Select
        End Function

        ''' <summary>
        ''' Boundary edges of a mesh as line segments; other types give an empty list. Point data is
        ''' copied under the read lock, and the boundary is extracted after the lock is released.
        ''' </summary>
        Public Function GetMeshPerimeter() As List(Of LineSegment3)
            ' Do not update the caches in this function - it iterates through all points, and is actually quite fast.
            Dim ret As New List(Of LineSegment3)()
            If _dataType <> GEOMETRY_DATA_TYPE.MESH Then Return ret
            Dim meshPoints As Polygon3d = Nothing
            Dim inds As List(Of Integer) = Nothing
            RWLock.EnterReadLock()
            Try
                If IsIndexedMesh AndAlso PointsCurrent.Count > 0 Then
                    inds = New List(Of Integer)(Me.MeshCurrent)
                    meshPoints = New Polygon3d(PointsCurrent)
                Else
                    ' Unindexed meshes are welded into shared nodes and indices first, with
                    ' tolerance 1.0E-09, so shared edges can be recognised.
                    Algorithms.Miscellaneous.GetMeshNodesAndIndexes(PointsCurrent, meshPoints, inds, 1.0E-09)
                End If
            Finally
                RWLock.ExitReadLock()
            End Try
            ' ExtractBoundaryIndices yields node indices in pairs, one pair per edge; pairs
            ' pointing past the copied nodes are skipped.
            Dim byVert As List(Of Integer) = CytaDex.WireframeIndexCalculator.ExtractBoundaryIndices(inds)
            For i = 0 To byVert.Count - 2 Step 2
                If byVert(i) < meshPoints.Count AndAlso byVert(i + 1) < meshPoints.Count Then
                    With meshPoints
                        Dim v0 As Vector3d = .Item(byVert(i))
                        Dim v1 As Vector3d = .Item(byVert(i + 1))
                        ret.Add(New LineSegment3(New Vec3(v0.X, v0.Y, v0.Z), New Vec3(v1.X, v1.Y, v1.Z)))
                    End With
                End If
            Next
            Return ret
        End Function

        ''' <summary>
        ''' Hidden nodes are skipped. ELEVATION and CUSTOM ranges clear _contourValues so elevations
        ''' are used; THICKNESS with a grid, mesh, plane or polygon thickness node stores, per node
        ''' of a grid or mesh, this node's Z minus that node's elevation at the same XY. The base
        ''' class then applies the levels.
        ''' </summary>
        Public Overrides Sub UpdateContourRanges(reverseColorMap As Boolean, colorScheme As GeneralDEF.COLOR_SCHEME)
            If Not Visible Then Exit Sub

            If ContourSettings IsNot Nothing AndAlso ContourSettings.ShowContours Then
                With ContourSettings
                    Select Case .Range

                        Case GeometryNodeContourSettings.LEVEL_RANGE.ELEVATION
                            _contourValues = Nothing

                            ' Equal minimum and maximum means no range is set yet, so contour data
                            ' is derived from the bounding box Z range with the argument 10; a set
                            ' range is kept.
                            If .Minimum = .Maximum Then
                                .CalculateContourData(.Range, internalBoundingBox.MinZ, internalBoundingBox.MaxZ, 10)
                            End If
                            MyBase.UpdateContourRanges(reverseColorMap, colorScheme)

                        Case GeometryNodeContourSettings.LEVEL_RANGE.THICKNESS
                            Select Case True
                                ' Case expressions are tested left to right and the first True one
                                ' wins, so the type and DataType tests run only once ThicknessNode
                                ' is known to be a non-null GeometryNode.
                                Case .ThicknessNode Is Nothing, Not TypeOf .ThicknessNode Is GeometryNode, .ThicknessNode.DataType <> GEOMETRY_DATA_TYPE.GRID AndAlso .ThicknessNode.DataType <> GEOMETRY_DATA_TYPE.MESH AndAlso .ThicknessNode.DataType <> GEOMETRY_DATA_TYPE.PLANE3D AndAlso .ThicknessNode.DataType <> GEOMETRY_DATA_TYPE.POLYGON
                                    ' No thickness node.
                                    _contourValues = Nothing
                                    If .Minimum = .Maximum Then
                                        .CalculateContourData(.Range, internalBoundingBox.MinZ, internalBoundingBox.MaxZ, 10)
                                    End If
                                    MyBase.UpdateContourRanges(reverseColorMap, colorScheme)

                                Case Else
                                    Dim thickGn As GeometryNode = .ThicknessNode
                                    Select Case _dataType

                                        Case GEOMETRY_DATA_TYPE.GRID
                                            Dim minVal As Double = Double.MaxValue, maxVal As Double = Double.MinValue
                                            Dim contourVals As New PartitionedArray(Of Double)(GridXCurrent.Count * GridYCurrent.Count)
                                            For iy = 0 To GridYCurrent.Count - 1
                                                For ix = 0 To GridXCurrent.Count - 1
                                                    ' With this grid at Z 12 and the thickness node at 9
                                                    ' for the same XY, the stored value is 3; where the
                                                    ' other node has no elevation the value is 0, which
                                                    ' still enters the minimum and maximum.
                                                    Dim gridElevation As Double = thickGn.GetInterpolatedElevation(GridXCurrent.Item(ix), GridYCurrent.Item(iy), False)
                                                    If Double.IsNaN(gridElevation) Then
                                                        contourVals(iy * GridXCurrent.Count + ix) = 0.0
                                                    Else
                                                        contourVals(iy * GridXCurrent.Count + ix) = GridZCurrent(iy * GridXCurrent.Count + ix) - gridElevation
                                                    End If
                                                    minVal = Math.Min(minVal, contourVals(iy * GridXCurrent.Count + ix))
                                                    maxVal = Math.Max(maxVal, contourVals(iy * GridXCurrent.Count + ix))
                                                Next
                                            Next
                                            _contourValues = contourVals
                                            If .Minimum = .Maximum Then
                                                .CalculateContourData(.Range, minVal, maxVal, 10)
                                            End If
                                            MyBase.UpdateContourRanges(reverseColorMap, colorScheme)
                                        Case GEOMETRY_DATA_TYPE.MESH
                                            Dim minVal As Double = Double.MaxValue, maxVal As Double = Double.MinValue
                                            Dim meshPoints As Polygon3d = PointsCurrent
                                            Dim contourVals As New PartitionedArray(Of Double)(meshPoints.Count)
                                            For ielev = 0 To meshPoints.Count - 1
                                                ' Same difference per mesh point, in point order,
                                                ' with one thickness query per point.
                                                Dim locElevation As Double = thickGn.GetInterpolatedElevation(meshPoints.Item(ielev).X, meshPoints.Item(ielev).Y, False)
                                                If Double.IsNaN(locElevation) Then
                                                    contourVals(ielev) = 0.0
                                                Else
                                                    contourVals(ielev) = meshPoints.Item(ielev).Z - locElevation
                                                End If

                                                minVal = Math.Min(minVal, contourVals(ielev))
                                                maxVal = Math.Max(maxVal, contourVals(ielev))
                                            Next
                                            _contourValues = contourVals
                                            If .Minimum = .Maximum Then
                                                .CalculateContourData(.Range, minVal, maxVal, 10)
                                            End If
                                            MyBase.UpdateContourRanges(reverseColorMap, colorScheme)
                                        ' This node is neither grid nor mesh, so it falls back to
                                        ' plain elevation contours.
                                        Case Else
                                            ' No thickness node.
                                            _contourValues = Nothing
                                            If .Minimum = .Maximum Then
                                                .CalculateContourData(.Range, internalBoundingBox.MinZ, internalBoundingBox.MaxZ, 10)
                                            End If
                                            MyBase.UpdateContourRanges(reverseColorMap, colorScheme)
                                    End Select
                            End Select
                        Case GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM
                            _contourValues = Nothing
                            If .Minimum = .Maximum Then
                                .CalculateContourData(.Range, internalBoundingBox.MinZ, internalBoundingBox.MaxZ, 10)
                            End If
                            MyBase.UpdateContourRanges(reverseColorMap, colorScheme)
                    End Select
                End With
            End If
        End Sub

        ''' <summary>
        ''' Collects points for IGeometry3.GetPoints: every grid node in GridCurrentAsPolygon order,
        ''' only the points an indexed mesh references, deduplicated points of an unindexed mesh, or
        ''' the raw points of the other types. Planes give an empty list.
        ''' </summary>
        Public Function GetPointsUnified() As List(Of Vector3d)
            Dim ret As New List(Of Vector3d)()
            Select Case _dataType
                Case GEOMETRY_DATA_TYPE.GRID
                    ret.AddRange(GridCurrentAsPolygon)
                Case GEOMETRY_DATA_TYPE.MESH
                    If IsIndexedMesh Then
                        Dim inds As New HashSet(Of Integer)()
                        ' A point referenced by several triangles is added once.
                        For Each ind As Integer In MeshCurrent : inds.Add(ind) : Next
                        For Each ind As Integer In inds
                            ret.Add(PointsCurrent(ind))
                        Next
                    Else
                        ' Duplicates are removed as far as Vector3d's equality and hash code
                        ' recognise them.
                        Dim pts As New HashSet(Of Vector3d)
                        For Each pt As Vector3d In PointsCurrent
                            pts.Add(pt)
                        Next
                        ret.AddRange(pts)
                    End If
                Case GEOMETRY_DATA_TYPE.POLYGON, GEOMETRY_DATA_TYPE.REGION, GEOMETRY_DATA_TYPE.POLYLINE, GEOMETRY_DATA_TYPE.LINESEGMENTS, GEOMETRY_DATA_TYPE.SCATTER
                    ret.AddRange(PointsCurrent)
            End Select
            Return ret
        End Function
        ''' <summary>
        ''' Converts the node into points plus triangle indices through the ByRef outputs. Polygons
        ''' are triangulated, grids are split into two triangles per cell, meshes are passed through
        ''' or indexed; other types throw NotImplementedException. The outputs keep their values
        ''' when the needed data is missing.
        ''' </summary>
        Public Sub AsMeshData(ByRef pointsOut As Polygon3d, ByRef indsOut As List(Of Integer), Optional ByVal normalizeIfIndexing As Boolean = True)
            Select Case DataType
                Case GeometryNode.GEOMETRY_DATA_TYPE.POLYGON
                    If PointsCurrent IsNot Nothing Then
                        Algorithms.Polygons.PolygonToMesh(PointsCurrent, pointsOut, indsOut)
                    End If

                Case GeometryNode.GEOMETRY_DATA_TYPE.GRID
                    If GridXCurrent IsNot Nothing AndAlso GridYCurrent IsNot Nothing AndAlso GridZCurrent IsNot Nothing Then
                        ' GridCurrentAsPolygon builds new points, so the rotation below does not
                        ' touch the stored grid lists.
                        pointsOut = GridCurrentAsPolygon

                        If GridRotationOrigin IsNot Nothing AndAlso Not Double.IsNaN(GridRotationAngle) AndAlso GridRotationAngle <> 0.0 Then
                            For Each p As Vector3d In pointsOut
                                p.RotateZ(GridRotationOrigin, GridRotationAngle)
                            Next
                        End If

                        Dim gridPointsX As Integer = GridXCurrent.Count
                        Dim gridPointsY As Integer = GridYCurrent.Count
                        ' The initial capacity is only a hint; a grid of nx by ny nodes ends up
                        ' with 6 * (nx - 1) * (ny - 1) indices.
                        indsOut = New List(Of Integer)(gridPointsX * gridPointsY)
                        For ixlo = 0 To GridXCurrent.Count - 2
                            For iylo = 0 To GridYCurrent.Count - 2
                                ' Indices use the X-major order of GridCurrentAsPolygon, point =
                                ' ix * ny + iy. In a 3 x 2 grid, cell (0, 0) gives triangles 0, 2,
                                ' 1 and 3, 1, 2.
                                indsOut.Add(ixlo * gridPointsY + iylo)
                                indsOut.Add((ixlo + 1) * gridPointsY + iylo)
                                indsOut.Add(ixlo * gridPointsY + iylo + 1)

                                indsOut.Add((ixlo + 1) * gridPointsY + iylo + 1)
                                indsOut.Add(ixlo * gridPointsY + iylo + 1)
                                indsOut.Add((ixlo + 1) * gridPointsY + iylo)
                            Next
                        Next
                    End If

                Case GeometryNode.GEOMETRY_DATA_TYPE.MESH
                    If IsIndexedMesh Then
                        ' Indexed meshes hand out the node's own lists, not copies, so a caller
                        ' that edits them edits the node.
                        pointsOut = PointsCurrent
                        indsOut = MeshCurrent
                    Else
                        ' normalizeIfIndexing True welds duplicate points with tolerance 1.0E-09;
                        ' False keeps points as they are and numbers them 0 to n - 1 in order when
                        ' there are any.
                        If normalizeIfIndexing Then
                            Algorithms.Miscellaneous.GetMeshNodesAndIndexes(PointsCurrent, pointsOut, indsOut, 1.0E-09)
                        ElseIf PointsCurrent Is Nothing Then
                            indsOut = Nothing
                            pointsOut = New Polygon3d()
                        Else
                            indsOut = Enumerable.Range(0, PointsCurrent.Count).ToList()
                            pointsOut = PointsCurrent
                        End If
                    End If

                Case Else : Throw New NotImplementedException()
            End Select
        End Sub
        ''' <summary>
        ''' Copies this node and replaces the copy's geometry with the mesh form of this node's
        ''' current data, then switches the copy to MESH and rebuilds its caches. Every other
        ''' setting is kept; DataType is set directly, so Validate is not run.
        ''' </summary>
        Public Function ToMeshGn(key As Integer) As GeometryNode
            Dim ret As New GeometryNode()
            ret.MemberCopy(Me)
            ret.Key = key
            ret.Points = Nothing
            ret.Mesh = Nothing
            ' Points and Mesh are properties passed ByRef, so Visual Basic writes the output
            ' values back into them after the call returns.
            AsMeshData(ret.Points, ret.Mesh, True)
            ret.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH
            ret.RebuildGeometryCache()
            Return ret
        End Function

        ''' <summary>
        ''' Rebuilds UniMesh from the mesh form of the current data and, unless DisableGfx is set,
        ''' starts building a new graphics intermediate cache from it while the old one is disposed
        ''' in the background.
        ''' </summary>
        Protected Sub BuildUniMesh()
            Dim meshPoints As Polygon3d = Nothing
            Dim indices As List(Of Integer) = Nothing
            ' normalizeIfIndexing False keeps an unindexed mesh's points as they are; the identity
            ' indices AsMeshData returns for it are dropped on the next line, so MakeMesh receives
            ' Nothing.
            AsMeshData(meshPoints, indices, False)
            If DataType = GEOMETRY_DATA_TYPE.MESH AndAlso Not IsIndexedMesh Then indices = Nothing
            _badMeshIndex = -1
            UniMesh = General.MakeMesh(meshPoints, indices, _badMeshIndex)

            If Not DisableGfx Then
                Dim gc As MeshIntermediateCache = _gfxIntermediateCache
                Task.Run(Sub()
                             ' Must run in background - can crash otherwise.
                             gc?.Dispose()
                         End Sub)
                If meshPoints IsNot Nothing Then
                    ' Texture scaling values are only derived when a bounding box exists, since
                    ' GetFillTextureScaling divides by its extent.
                    Dim ts As Double() = If(BoundingBox IsNot Nothing, GetFillTextureScaling.Values, Nothing)
                    _gfxIntermediateCache = General.MakeMeshIntermediateCacheAsync(UniMesh, ts)
                Else
                    _gfxIntermediateCache = Nothing
                End If
            End If
        End Sub

        ''' <summary>
        ''' Maps XY into fill texture coordinates: m1 stretches the bounding box so each axis runs
        ''' from 0 to 10, m2 rotates by TextureRotation degrees and m3 mirrors Y, combined through
        ''' MultiplyBy. With MinX 100 and a width of 50, x = 125 maps to 10 / 50 * 125 - 10 / 50 *
        ''' 100 = 5.
        ''' </summary>
        Protected Function GetFillTextureScaling() As Matrix4d
            Dim m1 As Matrix4d
            m1 = New Matrix4d(New Double() {10.0 / BoundingBox.Delta.X, 0.0, 0.0, -10.0 / BoundingBox.Delta.X * BoundingBox.MinX,
                                            0.0, 10.0 / BoundingBox.Delta.Y, 0.0, -10.0 / BoundingBox.Delta.Y * BoundingBox.MinY,
                                            0.0, 0.0, 1.0, 0.0,
                                            0.0, 0.0, 0.0, 1.0}, False)

            ' TextureRotation is converted from degrees to radians before Cos and Sin.
            Dim rotCos As Double = Math.Cos(Math.PI * TextureRotation / 180.0)
            Dim rotSin As Double = Math.Sin(Math.PI * TextureRotation / 180.0)

            Dim m2 As New Matrix4d(New Double() {rotCos, rotSin, 0.0, 0.0,
                                                 -rotSin, rotCos, 0.0, 0.0,
                                                 0.0, 0.0, 1.0, 0.0,
                                                 0.0, 0.0, 0.0, 1.0}, False)
            Dim m3 As New Matrix4d(New Double() {1.0, 0.0, 0.0, 0.0,
                                                 0.0, -1.0, 0.0, 0.0,
                                                 0.0, 0.0, 1.0, 0.0,
                                                 0.0, 0.0, 0.0, 1.0}, False)
            m3.MultiplyBy(m2)
            m3.MultiplyBy(m1)
            Return m3

        End Function

        ''' <summary>
        ''' Loads points and indices from a Geometry.Mesh into the original data and rebuilds the
        ''' caches; it does nothing while a valid cache exists. DataType is assigned without
        ''' Validate, so fields of the previous type are not cleared.
        ''' </summary>
        Public Sub SetGeometryFromMesh(source As Geometry.Mesh, dataType As GEOMETRY_DATA_TYPE)
            If CacheValid Then Return
            Me.DataType = dataType

            Points = New Polygon3d(source.Points)

            If source.Inds IsNot Nothing Then
                ' The new list is then filled through MeshCurrent, which returns the list just
                ' assigned to Mesh while CacheValid is False, as the early return required on
                ' entry.
                Mesh = New List(Of Integer)(source.Inds.Count)
                For Each integ As Integer In source.Inds.I
                    MeshCurrent.Add(integ)
                Next
            Else
                Mesh = Nothing
            End If

            RebuildGeometryCache()

        End Sub

        ''' <summary>
        ''' Shifts the original points in place, and each grid list along its own axis, by delta.
        ''' Caches are left as they are, and grid lists are only shifted when all three exist.
        ''' </summary>
        Public Sub Translate(delta As Geometry.Vector3d)
            If Points IsNot Nothing Then
                For Each p As Vector3d In Points
                    p.IncreaseBy(delta)
                Next
            End If
            If GridX IsNot Nothing AndAlso GridY IsNot Nothing AndAlso GridZ IsNot Nothing Then
                For i = 0 To GridX.Count - 1
                    GridX(i) += delta.X
                Next
                For i = 0 To GridY.Count - 1
                    GridY(i) += delta.Y
                Next
                For i = 0 To GridZ.Count - 1
                    GridZ(i) += delta.Z
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds the 3D and flat forms of a region from its outline: wall triangles from minValue
        ''' up to each vertex's top into UniMesh, six edge points per vertex into
        ''' CachedRegionPoints, and a flat outline plus triangulation for 2D picking. PointsCurrent
        ''' must be set.
        ''' </summary>
        Public Sub CalculateRegionMesh(minValue As Double, maxValue As Double, is3dModel As Boolean)
            Dim regionPoints As New Poly3(6 * PointsCurrent.Count)
            Dim topValues As New List(Of Double)(PointsCurrent.Count)
            For Each p As Vector3d In PointsCurrent
                ' A vertex's top is maxValue when its Z is NaN or when GlobalSettings.SoftwareID
                ' matches the value tested here; otherwise it is the vertex's own Z.
                If Double.IsNaN(p.Z) OrElse GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER Then
                    topValues.Add(maxValue)
                Else
                    topValues.Add(p.Z)
                End If
            Next

            Dim pts As Polygon3d = PointsCurrent
            Dim wallPoints As New List(Of Vec3)()
            Dim wallInds As New List(Of Integer)()
            For i = 0 To pts.Count - 1
                wallPoints.Add(New Vec3(pts(i).X, pts(i).Y, minValue))
                wallPoints.Add(New Vec3(pts(i).X, pts(i).Y, topValues(i)))
                ' The Mod wraps the last vertex to the first, closing the wall ring.
                Dim iNext As Integer = (i + 1) Mod pts.Count
                regionPoints(6 * i + 0) = New Vec3(pts(i).X, pts(i).Y, minValue)
                regionPoints(6 * i + 1) = New Vec3(pts(i).X, pts(i).Y, topValues(i))
                regionPoints(6 * i + 2) = New Vec3(pts(i).X, pts(i).Y, minValue)
                regionPoints(6 * i + 3) = New Vec3(pts(iNext).X, pts(iNext).Y, minValue)
                regionPoints(6 * i + 4) = New Vec3(pts(i).X, pts(i).Y, topValues(i))
                regionPoints(6 * i + 5) = New Vec3(pts(iNext).X, pts(iNext).Y, topValues(iNext))
            Next
            For i = 0 To pts.Count - 1
                ' wallPoints holds bottom then top per vertex, so vertex i is at 2 * i and 2 * i +
                ' 1. Each edge adds two triangles to the next vertex; with 4 vertices, i = 3 wraps
                ' to iLow = 8 Mod 8 = 0 and iHigh = 9 Mod 8 = 1.
                Dim iLow As Integer = (2 * i + 2) Mod (2 * pts.Count)
                Dim iHigh As Integer = (2 * i + 3) Mod (2 * pts.Count)
                wallInds.AddRange({2 * i, 2 * i + 1, iLow, iLow, 2 * i + 1, iHigh})
            Next
            UniMesh = New Mesh(New Points3(wallPoints), New Indices(wallInds), False)
            CachedRegionPoints = regionPoints

            ' The flat Z lies 0.001 above minValue in a 3D model and at 0.1 otherwise.
            Dim flatZ As Double = If(is3dModel, minValue + 0.001, 0.1)
            CachedRegionPoints2D = New Poly3(pts.Count)
            For i = 0 To CachedRegionPoints2D.Count - 1
                CachedRegionPoints2D(i) = New Vec3(pts(i).X, pts(i).Y, flatZ)
            Next

            Dim flatPoints As Polygon3d = Nothing
            Dim flatInds As List(Of Integer) = Nothing
            Algorithms.Polygons.PolygonToMesh(New Polygon3d(CachedRegionPoints2D), flatPoints, flatInds)
            ' If the outline yields no triangles, an empty flat mesh is stored and the method
            ' stops.
            If flatInds.IsNullOrEmpty Then
                CachedRegionMesh2D = New Mesh(0, 0)
                Return
            End If
            CachedRegionMesh2D = New Mesh(flatPoints.ToPoly3(), New Indices(flatInds), False)
            ' The triangulated points are set back to flatZ so every flat triangle lies at the
            ' height of the flat outline.
            For i = 0 To CachedRegionMesh2D.Points.Count - 1
                Dim v As Vec3 = CachedRegionMesh2D.Points(i)
                CachedRegionMesh2D.Points(i) = New Vec3(v.X, v.Y, flatZ)
            Next
        End Sub


        ''' <summary>
        ''' Local view is allowed whenever original or cached data exists.
        ''' </summary>
        Public Overrides Function AllowLocalView() As Boolean
            Return DataValid OrElse CacheValid
        End Function
        ''' <summary>
        ''' Resolves a requested file type to the type used for import and reports through
        ''' fileFormat whether the file is supported. AUTO_DETECT picks a test by lowercase
        ''' extension and falls back to a text array for unknown extensions; explicit types go to
        ''' their own test, and unknown values come back as given with fileFormat INVALID.
        ''' </summary>
        Public Shared Function TestFileType(ByVal fileName As String, fileType As GEOMETRY_FILE_TYPE, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            Select Case fileType
                Case GEOMETRY_FILE_TYPE.AUTO_DETECT
                    ' Extensions map many to one: ASC and GRD share the ESRI grid test, TBD, TBI
                    ' and TBL share the table test, NODE and SMESH share one test, XLS and XLSX
                    ' share one, and XML is probed for both KSJ and LandXML.
                    Dim extStr As String = System.IO.Path.GetExtension(fileName).ToLower
                    If extStr = "." & GlobalSettings.FILEEXT_3DS Then Return TestFileType3DS(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_ASC Then Return TestFileTypeESRIGrid(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_CLW Then Return TestFileTypeCLW(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_CSV Then Return TestFileTypeTextArray(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_DAT Then Return TestFileTypeDAT(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_DEM Then Return TestFileTypeDEM(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_DTM Then Return TestFileTypeDTM(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_DXF Then Return TestFileTypeDXF(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_GRD Then Return TestFileTypeESRIGrid(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_GSZ Then Return TestFileTypeGSZ(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_NODE Then Return TestFileTypeVMESH(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_OBJ Then Return TestFileTypeLightwaveOBJ(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_SHP Then Return TestFileTypeSHP(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_SMESH Then Return TestFileTypeVMESH(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_STL Then Return TestFileTypeSTL(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_SVM Then Return TestFileTypeSVM(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_SVP Then Return TestFileTypeSVP(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_SYMENIA Then Return TestFileTypeSYMENIA(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_SVTP Then Return TestFileTypeSVTP(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_TBD Then Return TestFileTypeTBL(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_TBI Then Return TestFileTypeTBL(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_TBL Then Return TestFileTypeTBL(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_XLS Then Return TestFileTypeXLS(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_XLSX Then Return TestFileTypeXLS(fileName, fileFormat)
                    If extStr = "." & GlobalSettings.FILEEXT_XML Then Return TestFileTypeKSJAndLandXML(fileName, fileFormat)
                    ' BOREHOLE_CSV, FPN, GEOTIFF, IGES, POLY and SVA are reachable only as
                    ' explicit types.
                    Return TestFileTypeTextArray(fileName, fileFormat)


                Case GEOMETRY_FILE_TYPE.THREEDS : Return TestFileType3DS(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.BOREHOLE_CSV : Return TestFileTypeBoreholeCSV(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.CLW : Return TestFileTypeCLW(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.DAT : Return TestFileTypeDAT(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.DEM : Return TestFileTypeDEM(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.DTM : Return TestFileTypeDTM(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.DXF : Return TestFileTypeDXF(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.ESRI_GRID : Return TestFileTypeESRIGrid(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.FPN : Return TestFileTypeFPN(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.GEOTIFF : Return TestFileTypeGeoTIFF(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.GSZ : Return TestFileTypeGSZ(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.IGES : Return TestFileTypeIGES(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.KSJ : Return TestFileTypeKSJ(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.LAND_XML : Return TestFileTypeLandXML(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.LIGHTWAVE_OBJ : Return TestFileTypeLightwaveOBJ(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.POLY : Return TestFileTypePOLY(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.SHAPEFILE : Return TestFileTypeSHP(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.STL : Return TestFileTypeSTL(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.SVA : Return TestFileTypeSVA(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.SVM : Return TestFileTypeSVM(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.SVP : Return TestFileTypeSVP(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.SYMENIA : Return TestFileTypeSYMENIA(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.SVTP : Return TestFileTypeSVTP(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.TBL : Return TestFileTypeTBL(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.TEXT_ARRAY : Return TestFileTypeTextArray(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.VMESH : Return TestFileTypeVMESH(fileName, fileFormat)
                Case GEOMETRY_FILE_TYPE.XLS : Return TestFileTypeXLS(fileName, fileFormat)
                Case Else : fileFormat = SVCommon.Importers.FILE_FORMAT.INVALID : Return fileType
            End Select

        End Function

        ''' <summary>
        ''' This test and several others accept the file as supported without opening it.
        ''' </summary>
        Private Shared Function TestFileType3DS(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = FILE_FORMAT.VALID_SUPPORTED
            Return GEOMETRY_FILE_TYPE.THREEDS
        End Function

        Private Shared Function TestFileTypeCLW(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = FILE_FORMAT.VALID_SUPPORTED
            Return GEOMETRY_FILE_TYPE.CLW
        End Function

        Private Shared Function TestFileTypeTextArray(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = FILE_FORMAT.VALID_SUPPORTED
            Return GEOMETRY_FILE_TYPE.TEXT_ARRAY
        End Function

        Private Shared Function TestFileTypeBoreholeCSV(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = FILE_FORMAT.VALID_SUPPORTED
            Return GEOMETRY_FILE_TYPE.BOREHOLE_CSV
        End Function

        Private Shared Function TestFileTypeDAT(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            ' A DAT file is tried with the DAT importer's check first, then as an ESRI grid, and
            ' otherwise read as a text array reported as supported.
            fileFormat = ImportAcuMeshDATFile.IsSupportedFormat(fileName)
            If fileFormat <> FILE_FORMAT.INVALID Then Return GEOMETRY_FILE_TYPE.DAT
            fileFormat = ImportESRIGridFile.IsSupportedFormat(fileName)
            If fileFormat <> FILE_FORMAT.INVALID Then Return GEOMETRY_FILE_TYPE.ESRI_GRID
            fileFormat = FILE_FORMAT.VALID_SUPPORTED
            Return GEOMETRY_FILE_TYPE.TEXT_ARRAY
        End Function

        ''' <summary>
        ''' The returned type is DEM whatever the check reports; callers must look at fileFormat to
        ''' know whether the file can be read, as with the other single-importer tests.
        ''' </summary>
        Private Shared Function TestFileTypeDEM(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportDEMGridFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.DEM
        End Function

        Private Shared Function TestFileTypeDTM(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportDTMFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.DTM
        End Function

        Private Shared Function TestFileTypeDXF(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportDXFFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.DXF
        End Function

        ''' <summary>
        ''' Runs the same probe order as TestFileTypeDAT, so an ESRI grid extension holding data the
        ''' DAT check accepts is reported as DAT.
        ''' </summary>
        Private Shared Function TestFileTypeESRIGrid(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportAcuMeshDATFile.IsSupportedFormat(fileName)
            If fileFormat <> FILE_FORMAT.INVALID Then Return GEOMETRY_FILE_TYPE.DAT
            fileFormat = ImportESRIGridFile.IsSupportedFormat(fileName)
            If fileFormat <> FILE_FORMAT.INVALID Then Return GEOMETRY_FILE_TYPE.ESRI_GRID
            fileFormat = FILE_FORMAT.VALID_SUPPORTED
            Return GEOMETRY_FILE_TYPE.TEXT_ARRAY
        End Function

        Private Shared Function TestFileTypeFPN(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportMidasFPNFile.IsSupportedFormat(fileName)

            Return GEOMETRY_FILE_TYPE.FPN
        End Function

        Private Shared Function TestFileTypeGeoTIFF(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = FILE_FORMAT.VALID_SUPPORTED
            Return GEOMETRY_FILE_TYPE.GEOTIFF
        End Function

        Private Shared Function TestFileTypeGSZ(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = FILE_FORMAT.VALID_SUPPORTED
            Return GEOMETRY_FILE_TYPE.GSZ
        End Function

        Private Shared Function TestFileTypeIGES(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportIGESFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.IGES
        End Function

        Private Shared Function TestFileTypeKSJ(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportKSJFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.KSJ
        End Function

        ''' <summary>
        ''' Both importers are asked; KSJ wins when its check reports the file valid, supported or
        ''' not, and otherwise the LandXML result is returned even if it is INVALID.
        ''' </summary>
        Private Shared Function TestFileTypeKSJAndLandXML(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            Dim ff1 As FILE_FORMAT = ImportKSJFile.IsSupportedFormat(fileName)
            Dim ff2 As FILE_FORMAT = ImportLandXMLFile.IsSupportedFormat(fileName)
            If ff1 = FILE_FORMAT.VALID_SUPPORTED OrElse ff1 = FILE_FORMAT.VALID_NOT_SUPPORTED Then
                fileFormat = ff1 : Return GEOMETRY_FILE_TYPE.KSJ
            Else
                fileFormat = ff2 : Return GEOMETRY_FILE_TYPE.LAND_XML
            End If
        End Function
        Private Shared Function TestFileTypeLandXML(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportLandXMLFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.LAND_XML
        End Function

        Private Shared Function TestFileTypeLightwaveOBJ(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = FILE_FORMAT.VALID_SUPPORTED
            Return GEOMETRY_FILE_TYPE.LIGHTWAVE_OBJ
        End Function

        Private Shared Function TestFileTypePOLY(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportTriangleFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.POLY
        End Function

        Private Shared Function TestFileTypeSHP(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportSHPFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.SHAPEFILE
        End Function

        Private Shared Function TestFileTypeSTL(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = FILE_FORMAT.VALID_SUPPORTED
            Return GEOMETRY_FILE_TYPE.STL
        End Function

        Private Shared Function TestFileTypeSVA(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportSVAFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.SVA
        End Function

        Private Shared Function TestFileTypeSVM(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportSVMFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.SVM
        End Function

        Private Shared Function TestFileTypeSVP(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportSVPFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.SVP
        End Function

        Private Shared Function TestFileTypeSYMENIA(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = FILE_FORMAT.VALID_SUPPORTED
            Return GEOMETRY_FILE_TYPE.SYMENIA
        End Function

        Private Shared Function TestFileTypeSVTP(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportSVTPFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.SVTP
        End Function

        Private Shared Function TestFileTypeTBL(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportTBLGridFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.TBL
        End Function

        Private Shared Function TestFileTypeVMESH(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = ImportTetgenFile.IsSupportedFormat(fileName)
            Return GEOMETRY_FILE_TYPE.VMESH
        End Function

        Private Shared Function TestFileTypeXLS(ByVal fileName As String, ByRef fileFormat As FILE_FORMAT) As GEOMETRY_FILE_TYPE
            fileFormat = FILE_FORMAT.VALID_SUPPORTED
            Return GEOMETRY_FILE_TYPE.XLS
        End Function


        ''' <summary>
        ''' IGeometry3 view of the points from GetPointsUnified, converted to Vec3 one by one.
        ''' </summary>
        Private Function GetPoints() As Points3 Implements Geometry.IGeometry3.GetPoints
            With GetPointsUnified()
                Dim ret As New Points3(.Count)
                For i = 0 To .Count - 1
                    ret.Item(i) = .Item(i).ToVec3()
                Next
                Return ret
            End With
        End Function

        ''' <summary>
        ''' Wraps this node in a one-entry EntityCollection and lets the collection add it to the
        ''' data object.
        ''' </summary>
        Public Sub AddToDataObject(dataObject As DataObject)
            Dim ec As New EntityCollection()
            ec.Add(Me)
            ec.AddToDataObject(dataObject)
        End Sub

        Public Sub TestElevationCache()
        End Sub

#Region " IDisposable Support "

        ''' <summary>
        ''' To detect redundant calls when IDisposable.Dispose() has been called already (IsDisposed=True)
        ''' </summary>
        Private disposedValue As Boolean

        ''' <summary>
        ''' Releases the graphics cache, the three 2D trees and the mesh query only on the first
        ''' call with disposing True; the base Dispose still runs on every call.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    If _gfxIntermediateCache IsNot Nothing Then
                        _gfxIntermediateCache.Dispose()
                    End If

                    _gfxIntermediateCache = Nothing

                    If points2DTree IsNot Nothing Then
                        points2DTree.Dispose()
                        points2DTree = Nothing
                    End If
                    If segments2DTree IsNot Nothing Then
                        segments2DTree.Dispose()
                        segments2DTree = Nothing
                    End If
                    If object2DTree IsNot Nothing Then
                        object2DTree.Dispose()
                        object2DTree = Nothing
                    End If
                    If MeshQuery IsNot Nothing Then
                        MeshQuery.Dispose()
                        MeshQuery = Nothing
                    End If
                End If
            End If
            disposedValue = True
            MyBase.Dispose(disposing)
        End Sub

#End Region

#Region " IDeepCopy Implementation "

        ''' <summary>
        ''' Deep copy through Clone, so it follows MemberCopy: geometry duplicated, 2D trees shared.
        ''' </summary>
        Public Function DeepCopy() As Object Implements SVCommon.Extensions.CloneExtensions.IDeepCopy.DeepCopy
            Return Clone()
        End Function


#End Region

    End Class

End Namespace
