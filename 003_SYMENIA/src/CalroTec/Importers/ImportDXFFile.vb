' Reads a text DXF drawing line by line and turns its POINT, LINE, POLYLINE, LWPOLYLINE, 3DFACE
' and INSERT entities into per-layer vertex sets, each with a 2D outline region and a color
' number. Read resets all parser state with ImportBegin and passes every line to ImportOneLine.
' ImportOneLine alternates between reading a group code and reading its value, and it uses a
' FileState machine plus section flags to route each value. An entity is stored in a Layer only
' when the next group 0 arrives, and AssignColors then appends its color number. Entities from the
' BLOCKS section go into per-block layers, which an INSERT copies into the current entity layer.
' FindObjects can run afterwards to regroup every layer's entities into the mesh, point, line and
' polygon result lists.
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Importers

    ''' <summary>
    ''' Holds both the parser state and the imported result. ImportBegin runs at the start of every
    ''' Read and clears _layers and _blocks, so reading again into the same instance discards the
    ''' previous layers.
    ''' </summary>
    <Serializable> _
    Public Class ImportDXFFile

#Region "Public Definitions"

        ''' <summary>
        ''' Stored once per entity in Layer.ScatterType. FindObjects routes FACE to the mesh lists,
        ''' LINE to the chained line lists, POLYGON to the polygon lists, and POINT or any other
        ''' value to the pooled point list.
        ''' </summary>
        <Serializable> _
        Public Enum DXF_OBJECT_TYPE
            ''' <summary>
            ''' 1 vertex
            ''' </summary>
            ''' <remarks></remarks>
            POINT
            ''' <summary>
            ''' 2 vertices
            ''' </summary>
            ''' <remarks></remarks>
            LINE
            ''' <summary>
            ''' 3 or more vertices
            ''' </summary>
            ''' <remarks></remarks>
            POLYGON
            ''' <summary>
            ''' Exactly 3 vertices
            ''' </summary>
            ''' <remarks></remarks>
            FACE
        End Enum

        ''' <summary>
        ''' Information for one lyer of the file information.
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable> _
        Public Class Layer

            ''' <summary>
            ''' Scatters, ScatterType, ScatterMerged, ScatterIndexes and ScatterColorIndexes get one
            ''' entry per stored entity and share indexes. ScatterIndexes holds Nothing except for a
            ''' polyface mesh.
            ''' Regions and RegionColorIndexes share indexes, but points add no region, so region
            ''' indexes do not match scatter indexes.
            ''' </summary>
            Public Regions As System.Collections.Generic.List(Of Polygon2d)
            ''' <summary>
            ''' Color numbers written by AssignColors in the same call that stores the region.
            ''' RegionColor looks them up in DXFColorTable.
            ''' </summary>
            Public RegionColorIndexes As System.Collections.Generic.List(Of Integer)
            ''' <summary>
            ''' One vertex set per stored entity, in file order: one vertex for a point, two for a
            ''' line, three or four for a 3D face, and the collected vertices for a polyline or
            ''' polyface mesh. The Polygon3d objects are the parser's own _data instances, handed
            ''' over when the entity is committed.
            ''' </summary>
            Public Scatters As System.Collections.Generic.List(Of Polygon3d)
            ''' <summary>
            ''' Every entity starts as False. FindObjects sets an entry to True once it has appended
            ''' that LINE to an existing chain, and it starts a new chain only for entries that are
            ''' still False.
            ''' </summary>
            Public ScatterMerged As System.Collections.Generic.List(Of Boolean)
            Public ScatterType As System.Collections.Generic.List(Of DXF_OBJECT_TYPE)
            ''' <summary>
            ''' For a polyface mesh, the face vertex indices in groups of three. They are zero-based
            ''' positions in the matching Scatters entry, as converted by the group 71 to 73
            ''' handlers.
            ''' </summary>
            Public ScatterIndexes As System.Collections.Generic.List(Of System.Collections.Generic.List(Of Integer))
            ''' <summary>
            ''' The color number that AssignColors chose for each entity. FindObjects treats only
            ''' values from 1 to 255 as a usable mesh or point color, and ScatterColor indexes
            ''' DXFColorTable with it directly.
            ''' </summary>
            Public ScatterColorIndexes As System.Collections.Generic.List(Of Integer)
            ''' <summary>
            ''' Lookup key made of the layer prefix, an underscore and the DXF layer or block name.
            ''' For example, reading site.dxf with layer ROADS gives site_ROADS. FindLayer and the
            ''' group 8 search both compare against this full value.
            ''' </summary>
            Public Name As System.String
            ''' <summary>
            ''' The raw DXF layer or block name without the prefix. AssignColors uses it as the key
            ''' into the layer table colors.
            ''' </summary>
            Public BaseName As System.String


            ''' <summary>
            ''' Creates every parallel list empty so the parser can append to them without null
            ''' checks; individual ScatterIndexes entries may still be Nothing.
            ''' </summary>
            Public Sub New()
                Regions = New System.Collections.Generic.List(Of Polygon2d)
                RegionColorIndexes = New System.Collections.Generic.List(Of Integer)

                Scatters = New System.Collections.Generic.List(Of Polygon3d)
                ScatterMerged = New System.Collections.Generic.List(Of Boolean)
                ScatterType = New System.Collections.Generic.List(Of DXF_OBJECT_TYPE)
                ScatterIndexes = New System.Collections.Generic.List(Of System.Collections.Generic.List(Of Integer))
                ScatterColorIndexes = New System.Collections.Generic.List(Of Integer)

                Name = ""
                BaseName = ""
            End Sub

            ''' <summary>
            ''' returns a bounding box for the layer's data
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function BoundingBox() As BoundingBox3d

                ' Takes the X and Y extent from the 2D regions first. It then seeds the 3D box
                ' with the pair Double.MaxValue and Double.MinValue for Z, so that only the
                ' scatters' Z values define the Z range once their boxes are combined in.
                Dim bbx As BoundingBox2d = New BoundingBox2d
                For Each reg As Polygon2d In Regions
                    bbx.Combine(New BoundingBox2d(reg))
                Next
                Dim bby As BoundingBox3d = New BoundingBox3d(bbx.MinX, bbx.MaxX, bbx.MinY, bbx.MaxY, Double.MaxValue, Double.MinValue)
                For Each poly As Polygon3d In Scatters
                    bby.Combine(New BoundingBox3d(poly))
                Next
                Return bby
            End Function

            ''' <summary>
            ''' Returns the best number z pixels for the volume to be about 0.3 m
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function DefaultScaleZ() As Integer

                ' Divides the smaller horizontal extent by the vertical extent, multiplies by 0.3,
                ' rounds through Miscellaneous.nicenum and CInt, and never returns less than 1.
                ' For example, extents X 100, Y 50 and Z 10 give 50 / 10 * 0.3 = 1.5 before the
                ' nicenum rounding.
                Dim delta As Vector3d = BoundingBox().Delta
                Return Math.Max(CInt(Miscellaneous.nicenum(Math.Min(delta.X, delta.Y) / delta.Z * 0.3F, False)), 1)
            End Function

            ''' <summary>
            ''' Precondition: the stored color number must be a valid index into DXFColorTable,
            ''' because the number is used as the array index directly. ScatterColor below follows
            ''' the same rule.
            ''' </summary>
            Public Function RegionColor(ByVal index As Integer) As Color
                Return DXFColorTable(RegionColorIndexes.Item(index))
            End Function

            Public Function ScatterColor(ByVal index As Integer) As Color
                Return DXFColorTable(ScatterColorIndexes.Item(index))
            End Function

        End Class

        ''' <summary>
        ''' Private layer table data (to be merged with layer info)
        ''' </summary>
        ''' <remarks></remarks>
        Private Class LayerTableData

            ''' <summary>
            ''' Filled while the parser is in LAYER_ENTITY state: group 2 sets LayerName and group
            ''' 62 sets the absolute ColorNumber. At the next group 0 the record is stored in
            ''' _layerTables under its name.
            ''' </summary>
            Public LayerName As String
            Public ColorNumber As Integer

            Public Sub New()

            End Sub
        End Class

#End Region

#Region "Event Definitions"

        ''' <summary>
        ''' Handler for progress Event
        ''' </summary>
        ''' <param name="percent"></param>
        ''' <remarks></remarks>
        Public Delegate Sub ImportProgressEventHandler(ByVal percent As Integer)

        ''' <summary>
        ''' Event fired when import is in progress
        ''' </summary>
        ''' <param name="percent"></param>
        ''' <remarks></remarks>
        Public Event ImportProgress As ImportProgressEventHandler

        ''' <summary>
        ''' Handler for import complete event
        ''' </summary>
        ''' <param name="success"></param>
        ''' <remarks></remarks>
        Public Delegate Sub ImportCompleteEventHandler(ByVal success As Boolean)

        ''' <summary>
        ''' Event fired when import is completed
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ImportComplete As ImportCompleteEventHandler

#End Region

#Region "Private Constants"

        ''' <summary>
        ''' Number of characters IsSupportedFormat reads from the start of the file. It equals the
        ''' length of FORMAT_BINARY, so that header can be compared as a whole.
        ''' </summary>
        Private Const FORMAT_LENGTH As Integer = 18
        Private Const FORMAT_BINARY As String = "AutoCAD Binary DXF"
        ''' <summary>
        ''' IsSupportedFormat classes a file as not supported when it starts with this prefix
        ''' followed by a version-like run of digits.
        ''' </summary>
        Private Const FORMAT_TAG_DWG As String = "AC"

#End Region

#Region "Private Variables"

        ''' <summary>
        ''' Set by every property setter and returned by NeedsSaving when no polygon reports
        ''' changes. Only MarkAsSaved clears it. Changes made inside a list returned by a getter do
        ''' not set it.
        ''' </summary>
        Private _notSaved As Boolean = True
        ''' <summary>
        ''' Backing field for Abort. It is accessed through the memory barriers in that property,
        ''' and the Read loop checks it before each line.
        ''' </summary>
        Private _abort As Boolean = False

        ''' <summary>
        ''' Defaults to the construction time. Read sets it to the file's last write time, or to the
        ''' current time for a stream, and a $TDUPDATE header value met during the read replaces it.
        ''' </summary>
        Private _fileDate As DateTime = DateTime.Now

        ''' <summary>
        ''' The file name without extension, or empty for a MemoryStream read. It is joined to every
        ''' layer and block name with an underscore, so an in-memory layer ROADS becomes _ROADS.
        ''' </summary>
        Private _layerPrefix As String = ""
        Private _layers As New System.Collections.Generic.List(Of Layer)
        ''' <summary>
        ''' Maps Layer.Name to its position in _layers for FindLayer. Only RebuildLayerLookupCache
        ''' fills it, so it must be rebuilt whenever _layers is replaced or reordered; MemberCopy
        ''' and Validate do this.
        ''' </summary>
        Private _layerLookupCache As New Dictionary(Of String, Integer)
        ''' <summary>
        ''' These result lists get one slot per layer, appended by FindObjects in layer order. Entry
        ''' i of each list describes _layers(i) when FindObjects runs on lists that were empty,
        ''' because it only appends and nothing here clears them.
        ''' </summary>
        Private _meshData As New System.Collections.Generic.List(Of Polygon3d)
        Private _meshIndexes As New System.Collections.Generic.List(Of System.Collections.Generic.List(Of Integer))
        ''' <summary>
        ''' Stays -1 for a layer until FindObjects finds a face whose color number is from 1 to 255.
        ''' </summary>
        Private _meshColors As New System.Collections.Generic.List(Of Integer)
        Private _pointData As New System.Collections.Generic.List(Of Polygon3d)
        Private _pointColors As New System.Collections.Generic.List(Of Integer)
        ''' <summary>
        ''' Per layer, the list of joined line chains. _lineColors holds one color number per chain
        ''' at the same positions.
        ''' </summary>
        Private _lineData As New System.Collections.Generic.List(Of System.Collections.Generic.List(Of Polygon3d))
        Private _lineColors As New System.Collections.Generic.List(Of System.Collections.Generic.List(Of Integer))
        Private _polygonData As New System.Collections.Generic.List(Of System.Collections.Generic.List(Of Polygon3d))
        Private _polygonColors As New System.Collections.Generic.List(Of System.Collections.Generic.List(Of Integer))

        ''' <summary>
        ''' Information for coverting lower and upper case strings to uppercase and lowercase.
        ''' </summary>
        ''' <remarks></remarks>
        Private _dxfTextDecoder As New System.Collections.Generic.Dictionary(Of Char, Char)

        ''' <summary>
        ''' Current parser state. A group 0 value decides the next state, and the state that is
        ''' current when a group 0 arrives decides which collected entity, if any, gets committed.
        ''' </summary>
        Private _fileState As FileState = FileState.SEARCH
        ''' <summary>
        ''' Lines alternate between a group code and its value. While True, the next non-blank line
        ''' must parse as an integer group code, or the read aborts.
        ''' </summary>
        Private _needGroupCode As Boolean = True
        Private _groupCode As Integer = -1
        ''' <summary>
        ''' Name from the most recent group 9. The group 40 and group 62 handlers compare against it
        ''' to pick out the $TDUPDATE and $CECOLOR header values.
        ''' </summary>
        Private _systemVariable As String = ""
        ''' <summary>
        ''' Absolute value of the group 62 read while the current system variable is $CECOLOR. When
        ''' it is 256, AssignColors gives the layer table color priority.
        ''' </summary>
        Private _systemColorNumber As Integer = 0
        ''' <summary>
        ''' Group 62 of the current entity, kept signed. Every group 0 resets it to -1, so -1 means
        ''' the entity gave no color of its own.
        ''' </summary>
        Private _entityColorNumber As Integer = 0

        ''' <summary>
        ''' Layer table records keyed by layer name. Because Add is used, a second LAYER record with
        ''' the same name makes the read throw.
        ''' </summary>
        Private _layerTables As New System.Collections.Generic.SortedDictionary(Of String, LayerTableData)
        Private _layerData As New LayerTableData
        ''' <summary>
        ''' Index into _layers of the layer named by the most recent group 8. It is -1 until the
        ''' first one, and it carries over to later entities that give no group 8.
        ''' </summary>
        Private _layerID As Integer = -1

        ''' <summary>
        ''' True between a TABLE named LAYER and its ENDTAB; only then does a group 0 LAYER open a
        ''' LAYER_ENTITY record.
        ''' </summary>
        Private _inLayersSection As Boolean = False
        Private _inEntitiesSection As Boolean = False
        ''' <summary>
        ''' Decides where a finished entity is stored. When _inBlocksSection is set, the entity goes
        ''' to the current block; when _inEntitiesSection is set, it goes to _layers(_layerID). The
        ''' entities flag wins if both are set, because it is tested second.
        ''' </summary>
        Private _inBlocksSection As Boolean = False
        ''' <summary>
        ''' Set at a polyline's first VERTEX from bits 8 or 16 of its flags. Together with
        ''' _isPolyfaceMesh it decides whether group 30 may set a vertex Z.
        ''' </summary>
        Private _is3DPolyline As Boolean = False
        Private _isPolyfaceMesh As Boolean = False


        ''' <summary>
        ''' Vertex set of the entity being read. Each entity start assigns a new Polygon3d, because
        ''' the committed object itself is stored in a layer and later vertices must not end up in
        ''' it.
        ''' </summary>
        Private _data As New Polygon3d
        ''' <summary>
        ''' Groups 10, 20 and 30 (plus 38) fill _point1; 11 to 31 fill _point2; 12 to 32 fill
        ''' _point3; 13 to 33 fill _point4. They are never reset between entities, only overwritten.
        ''' </summary>
        Private _point1 As New Vector3d
        Private _point2 As New Vector3d
        Private _point3 As New Vector3d
        Private _point4 As New Vector3d
        ''' <summary>
        ''' Polyface face indices collected from vertex records, three per record. A new list is
        ''' created at each POLYLINE, because the finished list is stored by reference in
        ''' ScatterIndexes.
        ''' </summary>
        Private _indexes As New System.Collections.Generic.List(Of Integer)
        ''' <summary>
        ''' Extrusion direction from groups 210, 220 and 230. Only an LWPOLYLINE applies it, through
        ''' TransformToWorldCoordinates when the entity is committed.
        ''' </summary>
        Private _transform As New Vector3d
        Private _isTransformNeeded As Boolean = False

        ''' <summary>
        ''' Group 70 outside a vertex record holds the polyline flags. Inside
        ''' POLYLINE_VERTEX_ENTITY, group 70 goes to _subFlags instead, so the polyline's flags
        ''' survive while its vertices are read.
        ''' </summary>
        Private _flags As Short = 0
        Private _subFlags As Short = 0
        ''' <summary>
        ''' Zero-based indices from groups 71 to 73 of the current vertex record. A record that
        ''' omits a group keeps the value from the previous record.
        ''' </summary>
        Private _polyfaceIndex1 As Integer = 0
        Private _polyfaceIndex2 As Integer = 0
        Private _polyfaceIndex3 As Integer = 0

        ''' <summary>
        ''' Set by group 3 inside BLOCKS for a block definition, or by group 2 of an INSERT. It
        ''' names the _blocks entry that receives or supplies entities.
        ''' </summary>
        Private _blockName As String = ""
        ''' <summary>
        ''' Block definitions keyed by the raw block name, each kept as a Layer of its own so the
        ''' same commit code can fill it.
        ''' </summary>
        Private _blocks As New Dictionary(Of String, Layer)

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Shared by all instances. It is indexed directly by the color numbers stored in
        ''' ScatterColorIndexes and RegionColorIndexes, so any stored number must fall within the
        ''' array.
        ''' </summary>
        Public Shared DXFColorTable As Color() = _
            {Color.FromArgb(0, 0, 0), _
            Color.FromArgb(255, 0, 0), _
            Color.FromArgb(255, 255, 0), _
            Color.FromArgb(0, 255, 0), _
            Color.FromArgb(0, 255, 255), _
            Color.FromArgb(0, 0, 255), _
            Color.FromArgb(255, 0, 255), _
            Color.FromArgb(245, 245, 245), _
            Color.FromArgb(128, 128, 128), _
            Color.FromArgb(192, 192, 192), _
            Color.FromArgb(255, 0, 0), _
            Color.FromArgb(255, 127, 127), _
            Color.FromArgb(165, 0, 0), _
            Color.FromArgb(165, 82, 82), _
            Color.FromArgb(127, 0, 0), _
            Color.FromArgb(127, 63, 63), _
            Color.FromArgb(76, 0, 0), _
            Color.FromArgb(76, 38, 38), _
            Color.FromArgb(38, 0, 0), _
            Color.FromArgb(38, 19, 19), _
            Color.FromArgb(255, 63, 0), _
            Color.FromArgb(255, 159, 127), _
            Color.FromArgb(165, 41, 0), _
            Color.FromArgb(165, 103, 82), _
            Color.FromArgb(127, 31, 0), _
            Color.FromArgb(127, 79, 63), _
            Color.FromArgb(76, 19, 0), _
            Color.FromArgb(76, 47, 38), _
            Color.FromArgb(38, 9, 0), _
            Color.FromArgb(38, 23, 19), _
            Color.FromArgb(255, 127, 0), _
            Color.FromArgb(255, 191, 127), _
            Color.FromArgb(165, 82, 0), _
            Color.FromArgb(165, 124, 82), _
            Color.FromArgb(127, 63, 0), _
            Color.FromArgb(127, 95, 63), _
            Color.FromArgb(76, 38, 0), _
            Color.FromArgb(76, 57, 38), _
            Color.FromArgb(38, 19, 0), _
            Color.FromArgb(38, 28, 19), _
            Color.FromArgb(255, 191, 0), _
            Color.FromArgb(255, 223, 127), _
            Color.FromArgb(165, 124, 0), _
            Color.FromArgb(165, 145, 82), _
            Color.FromArgb(127, 95, 0), _
            Color.FromArgb(127, 111, 63), _
            Color.FromArgb(76, 57, 0), _
            Color.FromArgb(76, 66, 38), _
            Color.FromArgb(38, 28, 0), _
            Color.FromArgb(38, 33, 19), _
            Color.FromArgb(255, 255, 0), _
            Color.FromArgb(255, 255, 127), _
            Color.FromArgb(165, 165, 0), _
            Color.FromArgb(165, 165, 82), _
            Color.FromArgb(127, 127, 0), _
            Color.FromArgb(127, 127, 63), _
            Color.FromArgb(76, 76, 0), _
            Color.FromArgb(76, 76, 38), _
            Color.FromArgb(38, 38, 0), _
            Color.FromArgb(38, 38, 19), _
            Color.FromArgb(191, 255, 0), _
            Color.FromArgb(223, 255, 127), _
            Color.FromArgb(124, 165, 0), _
            Color.FromArgb(145, 165, 82), _
            Color.FromArgb(95, 127, 0), _
            Color.FromArgb(111, 127, 63), _
            Color.FromArgb(57, 76, 0), _
            Color.FromArgb(66, 76, 38), _
            Color.FromArgb(28, 38, 0), _
            Color.FromArgb(33, 38, 19), _
            Color.FromArgb(127, 255, 0), _
            Color.FromArgb(191, 255, 127), _
            Color.FromArgb(82, 165, 0), _
            Color.FromArgb(124, 165, 82), _
            Color.FromArgb(63, 127, 0), _
            Color.FromArgb(95, 127, 63), _
            Color.FromArgb(38, 76, 0), _
            Color.FromArgb(57, 76, 38), _
            Color.FromArgb(19, 38, 0), _
            Color.FromArgb(28, 38, 19), _
            Color.FromArgb(63, 255, 0), _
            Color.FromArgb(159, 255, 127), _
            Color.FromArgb(41, 165, 0), _
            Color.FromArgb(103, 165, 82), _
            Color.FromArgb(31, 127, 0), _
            Color.FromArgb(79, 127, 63), _
            Color.FromArgb(19, 76, 0), _
            Color.FromArgb(47, 76, 38), _
            Color.FromArgb(9, 38, 0), _
            Color.FromArgb(23, 38, 19), _
            Color.FromArgb(0, 255, 0), _
            Color.FromArgb(127, 255, 127), _
            Color.FromArgb(0, 165, 0), _
            Color.FromArgb(82, 165, 82), _
            Color.FromArgb(0, 127, 0), _
            Color.FromArgb(63, 127, 63), _
            Color.FromArgb(0, 76, 0), _
            Color.FromArgb(38, 76, 38), _
            Color.FromArgb(0, 38, 0), _
            Color.FromArgb(19, 38, 19), _
            Color.FromArgb(0, 255, 63), _
            Color.FromArgb(127, 255, 159), _
            Color.FromArgb(0, 165, 41), _
            Color.FromArgb(82, 165, 103), _
            Color.FromArgb(0, 127, 31), _
            Color.FromArgb(63, 127, 79), _
            Color.FromArgb(0, 76, 19), _
            Color.FromArgb(38, 76, 47), _
            Color.FromArgb(0, 38, 9), _
            Color.FromArgb(19, 38, 23), _
            Color.FromArgb(0, 255, 127), _
            Color.FromArgb(127, 255, 191), _
            Color.FromArgb(0, 165, 82), _
            Color.FromArgb(82, 165, 124), _
            Color.FromArgb(0, 127, 63), _
            Color.FromArgb(63, 127, 95), _
            Color.FromArgb(0, 76, 38), _
            Color.FromArgb(38, 76, 57), _
            Color.FromArgb(0, 38, 19), _
            Color.FromArgb(19, 38, 28), _
            Color.FromArgb(0, 255, 191), _
            Color.FromArgb(127, 255, 223), _
            Color.FromArgb(0, 165, 124), _
            Color.FromArgb(82, 165, 145), _
            Color.FromArgb(0, 127, 95), _
            Color.FromArgb(63, 127, 111), _
            Color.FromArgb(0, 76, 57), _
            Color.FromArgb(38, 76, 66), _
            Color.FromArgb(0, 38, 28), _
            Color.FromArgb(19, 38, 33), _
            Color.FromArgb(0, 255, 255), _
            Color.FromArgb(127, 255, 255), _
            Color.FromArgb(0, 165, 165), _
            Color.FromArgb(82, 165, 165), _
            Color.FromArgb(0, 127, 127), _
            Color.FromArgb(63, 127, 127), _
            Color.FromArgb(0, 76, 76), _
            Color.FromArgb(38, 76, 76), _
            Color.FromArgb(0, 38, 38), _
            Color.FromArgb(19, 38, 38), _
            Color.FromArgb(0, 191, 255), _
            Color.FromArgb(127, 223, 255), _
            Color.FromArgb(0, 124, 165), _
            Color.FromArgb(82, 145, 165), _
            Color.FromArgb(0, 95, 127), _
            Color.FromArgb(63, 111, 127), _
            Color.FromArgb(0, 57, 76), _
            Color.FromArgb(38, 66, 76), _
            Color.FromArgb(0, 28, 38), _
            Color.FromArgb(19, 33, 38), _
            Color.FromArgb(0, 127, 255), _
            Color.FromArgb(127, 191, 255), _
            Color.FromArgb(0, 82, 165), _
            Color.FromArgb(82, 124, 165), _
            Color.FromArgb(0, 63, 127), _
            Color.FromArgb(63, 95, 127), _
            Color.FromArgb(0, 38, 76), _
            Color.FromArgb(38, 57, 76), _
            Color.FromArgb(0, 19, 38), _
            Color.FromArgb(19, 28, 38), _
            Color.FromArgb(0, 63, 255), _
            Color.FromArgb(127, 159, 255), _
            Color.FromArgb(0, 41, 165), _
            Color.FromArgb(82, 103, 165), _
            Color.FromArgb(0, 31, 127), _
            Color.FromArgb(63, 79, 127), _
            Color.FromArgb(0, 19, 76), _
            Color.FromArgb(38, 47, 76), _
            Color.FromArgb(0, 9, 38), _
            Color.FromArgb(19, 23, 38), _
            Color.FromArgb(0, 0, 255), _
            Color.FromArgb(127, 127, 255), _
            Color.FromArgb(0, 0, 165), _
            Color.FromArgb(82, 82, 165), _
            Color.FromArgb(0, 0, 127), _
            Color.FromArgb(63, 63, 127), _
            Color.FromArgb(0, 0, 76), _
            Color.FromArgb(38, 38, 76), _
            Color.FromArgb(0, 0, 38), _
            Color.FromArgb(19, 19, 38), _
            Color.FromArgb(63, 0, 255), _
            Color.FromArgb(159, 127, 255), _
            Color.FromArgb(41, 0, 165), _
            Color.FromArgb(103, 82, 165), _
            Color.FromArgb(31, 0, 127), _
            Color.FromArgb(79, 63, 127), _
            Color.FromArgb(19, 0, 76), _
            Color.FromArgb(47, 38, 76), _
            Color.FromArgb(9, 0, 38), _
            Color.FromArgb(23, 19, 38), _
            Color.FromArgb(127, 0, 255), _
            Color.FromArgb(191, 127, 255), _
            Color.FromArgb(82, 0, 165), _
            Color.FromArgb(124, 82, 165), _
            Color.FromArgb(63, 0, 127), _
            Color.FromArgb(95, 63, 127), _
            Color.FromArgb(38, 0, 76), _
            Color.FromArgb(57, 38, 76), _
            Color.FromArgb(19, 0, 38), _
            Color.FromArgb(28, 19, 38), _
            Color.FromArgb(191, 0, 255), _
            Color.FromArgb(223, 127, 255), _
            Color.FromArgb(124, 0, 165), _
            Color.FromArgb(145, 82, 165), _
            Color.FromArgb(95, 0, 127), _
            Color.FromArgb(111, 63, 127), _
            Color.FromArgb(57, 0, 76), _
            Color.FromArgb(66, 38, 76), _
            Color.FromArgb(28, 0, 38), _
            Color.FromArgb(33, 19, 38), _
            Color.FromArgb(255, 0, 255), _
            Color.FromArgb(255, 127, 255), _
            Color.FromArgb(165, 0, 165), _
            Color.FromArgb(165, 82, 165), _
            Color.FromArgb(127, 0, 127), _
            Color.FromArgb(127, 63, 127), _
            Color.FromArgb(76, 0, 76), _
            Color.FromArgb(76, 38, 76), _
            Color.FromArgb(38, 0, 38), _
            Color.FromArgb(38, 19, 38), _
            Color.FromArgb(255, 0, 191), _
            Color.FromArgb(255, 127, 223), _
            Color.FromArgb(165, 0, 124), _
            Color.FromArgb(165, 82, 145), _
            Color.FromArgb(127, 0, 95), _
            Color.FromArgb(127, 63, 111), _
            Color.FromArgb(76, 0, 57), _
            Color.FromArgb(76, 38, 66), _
            Color.FromArgb(38, 0, 28), _
            Color.FromArgb(38, 19, 33), _
            Color.FromArgb(255, 0, 127), _
            Color.FromArgb(255, 127, 191), _
            Color.FromArgb(165, 0, 82), _
            Color.FromArgb(165, 82, 124), _
            Color.FromArgb(127, 0, 63), _
            Color.FromArgb(127, 63, 95), _
            Color.FromArgb(76, 0, 38), _
            Color.FromArgb(76, 38, 57), _
            Color.FromArgb(38, 0, 19), _
            Color.FromArgb(38, 19, 28), _
            Color.FromArgb(255, 0, 63), _
            Color.FromArgb(255, 127, 159), _
            Color.FromArgb(165, 0, 41), _
            Color.FromArgb(165, 82, 103), _
            Color.FromArgb(127, 0, 31), _
            Color.FromArgb(127, 63, 79), _
            Color.FromArgb(76, 0, 19), _
            Color.FromArgb(76, 38, 47), _
            Color.FromArgb(38, 0, 9), _
            Color.FromArgb(38, 19, 23), _
            Color.FromArgb(84, 84, 84), _
            Color.FromArgb(118, 118, 118), _
            Color.FromArgb(160, 160, 160), _
            Color.FromArgb(192, 192, 192), _
            Color.FromArgb(224, 224, 224), _
            Color.FromArgb(0, 0, 0)}


#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Fills _dxfTextDecoder. Space maps to itself and '_' and '@' swap. Then the 30 characters
        ''' from 'A' to '^' are each mapped to their mirror position in that range.
        ''' </summary>
        Public Sub New()
            _dxfTextDecoder.Add(" "c, " "c)                 '<space> (will be ?)
            _dxfTextDecoder.Add("_"c, "@"c)                 '<underline> will be <at>
            _dxfTextDecoder.Add("@"c, "_"c)                 '<at> will be <underline> (DXF encoder converts ? to <at>
            Dim letter As Byte = CByte(Asc("A"))
            Do
                ' For letter 'A' the key is Chr(65 + (94 - 65)) = '^', mapping '^' to 'A'. For
                ' letter 'B' the key is ']'. For the last letter '^' the key is 'A'. No key
                ' repeats, so Add never throws here.
                _dxfTextDecoder.Add(Chr(Asc("A"c) + (Asc("^"c) - letter)), Chr(letter))
                letter = CByte(letter + 1)
            Loop Until letter > Asc("^"c)
        End Sub

        ''' <summary>
        ''' Abort reading the file (you must check value and then reset after top level detects abort). This
        ''' is probably only used for debugging or from socket control. There is no way to interrupt this
        ''' an safely terminate gracefully without calling this.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Abort() As Boolean
            Get
                ' Reading before the barrier and writing after it stop the flag from being held in
                ' a register or reordered across threads. That way an Abort = True set by another
                ' thread is seen by the Read loop.
                Dim result As Boolean = _abort
                System.Threading.Thread.MemoryBarrier()
                Return result
            End Get
            Set(ByVal value As Boolean)
                System.Threading.Thread.MemoryBarrier()
                _abort = value
            End Set
        End Property

        ''' <summary>
        ''' The timestamp on the file date
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property FileDate() As DateTime
            Get
                Return _fileDate
            End Get
            Set(ByVal value As DateTime)
                _fileDate = value
                ' Any replacement through one of these setters marks the object unsaved for
                ' NeedsSaving; the remaining setters below follow the same pattern.
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' The collection of layers
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Layers() As System.Collections.Generic.List(Of Layer)
            Get
                ' Returns the live list. Assigning a new list does not rebuild _layerLookupCache,
                ' so FindLayer uses the old map until RebuildLayerLookupCache or Validate runs.
                Return _layers
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of Layer))
                _layers = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' A list of all of the 3D faces in the file
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property MeshData() As System.Collections.Generic.List(Of Polygon3d)
            Get
                Return _meshData
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of Polygon3d))
                _meshData = value
                _notSaved = True
            End Set
        End Property
        ''' <summary>
        ''' Per layer, a copy of the last polyface index list FindObjects saw, or Nothing when the
        ''' layer has none.
        ''' </summary>
        Public Property MeshIndexes() As System.Collections.Generic.List(Of System.Collections.Generic.List(Of Integer))
            Get
                Return _meshIndexes
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Collections.Generic.List(Of Integer)))
                _meshIndexes = value
                _notSaved = True
            End Set
        End Property
        Public Property MeshColors() As System.Collections.Generic.List(Of Integer)
            Get
                Return _meshColors
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of Integer))
                _meshColors = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Per layer, one Polygon3d holding every vertex of that layer's point entities pooled
        ''' together, so single points can no longer be told apart.
        ''' </summary>
        Public Property PointData() As System.Collections.Generic.List(Of Polygon3d)
            Get
                Return _pointData
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of Polygon3d))
                _pointData = value
                _notSaved = True
            End Set
        End Property
        Public Property PointColors() As System.Collections.Generic.List(Of Integer)
            Get
                Return _pointColors
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of Integer))
                _pointColors = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Lines not included in a POLYLINE entity type
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LineData() As System.Collections.Generic.List(Of System.Collections.Generic.List(Of Polygon3d))
            Get
                Return _lineData
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Collections.Generic.List(Of Polygon3d)))
                _lineData = value
                _notSaved = True
            End Set
        End Property
        Public Property LineColors() As System.Collections.Generic.List(Of System.Collections.Generic.List(Of Integer))
            Get
                Return _lineColors
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Collections.Generic.List(Of Integer)))
                _lineColors = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' MOSTLY COPIED FROM LINE (AND HAS NOT BEEN TESTED)
        ''' Lines included in a and POLYLINE entity type
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property PolygonData() As System.Collections.Generic.List(Of System.Collections.Generic.List(Of Polygon3d))
            Get
                Return _polygonData
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Collections.Generic.List(Of Polygon3d)))
                _polygonData = value
                _notSaved = True
            End Set
        End Property
        Public Property PolygonColors() As System.Collections.Generic.List(Of System.Collections.Generic.List(Of Integer))
            Get
                Return _polygonColors
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Collections.Generic.List(Of Integer)))
                _polygonColors = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Consolidates like points into one Polygon3d and like Polygon3d lines (if possible) into one.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub FindObjects()
            ' For each layer, adds one empty slot to every result list. It then walks the layer's
            ' entities in file order and routes each one by ScatterType into the slot just added,
            ' which is always addressed as Count - 1.
            For Each dxfLayer As Layer In _layers
                'CAD views and CAD import will not display the point cloud data if the AND order in the
                'array is changed!
                _meshData.Add(New Polygon3d)
                _meshIndexes.Add(Nothing)
                _meshColors.Add(-1)
                _pointData.Add(New Polygon3d)
                _pointColors.Add(-1)
                _lineData.Add(New System.Collections.Generic.List(Of Polygon3d))
                _lineColors.Add(New System.Collections.Generic.List(Of Integer))
                _polygonData.Add(New System.Collections.Generic.List(Of Polygon3d))
                _polygonColors.Add(New System.Collections.Generic.List(Of Integer))

                For index As Integer = 0 To dxfLayer.Scatters.Count - 1
                    Select Case dxfLayer.ScatterType.Item(index)
                        Case DXF_OBJECT_TYPE.FACE
                            'face, either three or four vertices
                            If dxfLayer.Scatters.Item(index).Count = 4 Then
                                'break face into two triangles (this version works for AutoCAD example).
                                _meshData.Item(_meshData.Count - 1).AddRange(New Polygon3d From {CType(dxfLayer.Scatters.Item(index), System.Collections.Generic.List(Of Vector3d)).Item(0), CType(dxfLayer.Scatters.Item(index), System.Collections.Generic.List(Of Vector3d)).Item(1), CType(dxfLayer.Scatters.Item(index), System.Collections.Generic.List(Of Vector3d)).Item(2)})
                                _meshData.Item(_meshData.Count - 1).AddRange(New Polygon3d From {CType(dxfLayer.Scatters.Item(index), System.Collections.Generic.List(Of Vector3d)).Item(0), CType(dxfLayer.Scatters.Item(index), System.Collections.Generic.List(Of Vector3d)).Item(2), CType(dxfLayer.Scatters.Item(index), System.Collections.Generic.List(Of Vector3d)).Item(3)})
                            Else
                                ' Three-corner faces and polyface vertex sets are appended
                                ' unchanged.
                                _meshData.Item(_meshData.Count - 1).AddRange(New Polygon3d(dxfLayer.Scatters.Item(index)))
                            End If

                            ' ScatterIndexes shares the scatter indexes and is Nothing but for a
                            ' polyface mesh. The layer keeps the index list of the last polyface
                            ' mesh found.
                            If dxfLayer.ScatterIndexes.Count > index AndAlso dxfLayer.ScatterIndexes.Item(index) IsNot Nothing Then
                                _meshIndexes.Item(_meshIndexes.Count - 1) = New System.Collections.Generic.List(Of Integer)(dxfLayer.ScatterIndexes.Item(index))
                            End If
                            ' Keeps the first face color from 1 to 255. Values 0, 256 and negative
                            ' numbers are passed over, and the slot stays -1 if no face qualifies.
                            If _meshColors.Item(_meshColors.Count - 1) = -1 AndAlso dxfLayer.ScatterColorIndexes.Item(index) > 0 AndAlso dxfLayer.ScatterColorIndexes.Item(index) < 256 Then
                                _meshColors.Item(_meshColors.Count - 1) = dxfLayer.ScatterColorIndexes.Item(index)
                            End If


                        Case DXF_OBJECT_TYPE.LINE
                            Dim linePolygon As System.Collections.Generic.List(Of Polygon3d) = _lineData.Item(_lineData.Count - 1)
                            ' A new line joins the first chain of its own colour that
                            ' shares an end point within EquivalentTo tolerance 3, without
                            ' repeating the shared vertex. With chain A-B-C, a line A-D or D-A
                            ' gives D-A-B-C, and C-D or D-C gives A-B-C-D. Chains are never joined
                            ' to each other afterwards.
                            For sublayer As Integer = 0 To linePolygon.Count - 1
                                Dim linePolygon3d As Polygon3d = linePolygon.Item(sublayer)
                                If linePolygon3d.Count > 0 AndAlso _lineColors.Item(_lineColors.Count - 1).Item(sublayer) = dxfLayer.ScatterColorIndexes.Item(index) Then
                                    ' GetRange(1, Count - 1) drops the shared first vertex. For a
                                    ' two-vertex line only the far end is left, and it is reversed
                                    ' and put in front of the chain.
                                    If linePolygon3d.Item(0).EquivalentTo(CType(dxfLayer.Scatters.Item(index), System.Collections.Generic.List(Of Vector3d)).Item(0), 3) Then
                                        Dim section As System.Collections.Generic.List(Of Vector3d) = dxfLayer.Scatters.Item(index).GetRange(1, dxfLayer.Scatters.Item(index).Count - 1)
                                        section.Reverse()
                                        linePolygon3d.InsertRange(0, section)
                                        dxfLayer.ScatterMerged.Item(index) = True
                                        Exit For
                                    ElseIf linePolygon3d.Item(0).EquivalentTo(CType(dxfLayer.Scatters.Item(index), System.Collections.Generic.List(Of Vector3d)).Item(dxfLayer.Scatters.Item(index).Count - 1), 3) Then
                                        ' The line ends at the chain start, so GetRange(0, Count -
                                        ' 1) drops that shared last vertex and keeps the rest in
                                        ' order in front of the chain.
                                        Dim section As System.Collections.Generic.List(Of Vector3d) = dxfLayer.Scatters.Item(index).GetRange(0, dxfLayer.Scatters.Item(index).Count - 1)
                                        linePolygon3d.InsertRange(0, section)
                                        dxfLayer.ScatterMerged.Item(index) = True
                                        Exit For
                                    ElseIf linePolygon3d.Item(linePolygon3d.Count - 1).EquivalentTo(CType(dxfLayer.Scatters.Item(index), System.Collections.Generic.List(Of Vector3d)).Item(0), 3) Then
                                        ' The line starts at the chain end, so its vertices after
                                        ' the shared one are appended in order.
                                        Dim section As System.Collections.Generic.List(Of Vector3d) = dxfLayer.Scatters.Item(index).GetRange(1, dxfLayer.Scatters.Item(index).Count - 1)
                                        linePolygon3d.AddRange(section)
                                        dxfLayer.ScatterMerged.Item(index) = True
                                        Exit For
                                    ElseIf linePolygon3d.Item(linePolygon3d.Count - 1).EquivalentTo(CType(dxfLayer.Scatters.Item(index), System.Collections.Generic.List(Of Vector3d)).Item(dxfLayer.Scatters.Item(index).Count - 1), 3) Then
                                        ' The line ends at the chain end, so its vertices before
                                        ' the shared one are reversed and appended.
                                        Dim section As System.Collections.Generic.List(Of Vector3d) = dxfLayer.Scatters.Item(index).GetRange(0, dxfLayer.Scatters.Item(index).Count - 1)
                                        section.Reverse()
                                        linePolygon3d.AddRange(section)
                                        dxfLayer.ScatterMerged.Item(index) = True
                                        Exit For
                                    End If
                                End If
                                linePolygon3d = Nothing
                            Next

                            ' An unmerged line starts its own chain, and its color is appended at
                            ' the same position in _lineColors so the two lists stay parallel for
                            ' later color matching.
                            If Not dxfLayer.ScatterMerged.Item(index) Then
                                'create a new polygon and add the points
                                linePolygon.Add(New Polygon3d)
                                linePolygon.Item(linePolygon.Count - 1).AddRange(New Polygon3d(dxfLayer.Scatters.Item(index)))
                                _lineColors.Item(_lineColors.Count - 1).Add(dxfLayer.ScatterColorIndexes.Item(index))
                            End If
                            linePolygon = Nothing

                        Case DXF_OBJECT_TYPE.POLYGON
                            ' Polygons are never joined. Each one becomes its own entry, with its
                            ' color at the same position in _polygonColors.
                            Dim polygonPolygon As System.Collections.Generic.List(Of Polygon3d) = _polygonData.Item(_polygonData.Count - 1)

                            'create a new polygon and add the points
                            polygonPolygon.Add(New Polygon3d)
                            polygonPolygon.Item(polygonPolygon.Count - 1).AddRange(New Polygon3d(dxfLayer.Scatters.Item(index)))
                            _polygonColors.Item(_polygonColors.Count - 1).Add(dxfLayer.ScatterColorIndexes.Item(index))
                        Case Else
                            _pointData.Item(_pointData.Count - 1).AddRange(New Polygon3d(dxfLayer.Scatters.Item(index)))
                            ' As for meshes, the first point color from 1 to 255 becomes the
                            ' layer's point color.
                            If _pointColors.Item(_pointColors.Count - 1) = -1 AndAlso dxfLayer.ScatterColorIndexes.Item(index) > 0 AndAlso dxfLayer.ScatterColorIndexes.Item(index) < 256 Then
                                _pointColors.Item(_pointColors.Count - 1) = dxfLayer.ScatterColorIndexes.Item(index)
                            End If
                    End Select
                Next
            Next
        End Sub

#End Region

#Region "Save/Load/Clone"

        ''' <summary>
        ''' Should this object be saved?
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function NeedsSaving() As Boolean
            'always save the top part
            For Each dxfLayer In _layers
                'save the triangles
                For Each reg As Polygon2d In dxfLayer.Regions
                    ' Returns True as soon as any region or scatter reports unsaved changes, and
                    ' otherwise returns _notSaved. A read that leaves no polygons therefore
                    ' depends only on the setters and MarkAsSaved.
                    If reg.NeedsSaving Then
                        Return True
                    End If
                Next
                For Each pg As Polygon3d In dxfLayer.Scatters
                    If pg.NeedsSaving Then
                        Return True
                    End If
                Next
            Next
            Return _notSaved
        End Function
        ''' <summary>
        ''' Marks every region and scatter as saved, then clears _notSaved, so NeedsSaving returns
        ''' False until a setter runs or a polygon changes.
        ''' </summary>
        Protected Sub MarkAsSaved()
            For Each dxfLayer In _layers
                'save the triangles
                For Each reg As Polygon2d In dxfLayer.Regions
                    reg.MarkAsSaved()
                Next
                For Each pg As Polygon3d In dxfLayer.Scatters
                    pg.MarkAsSaved()
                Next
            Next
            _notSaved = False
        End Sub
        ''' <summary>
        ''' Rebuilds this instance's layers from another instance. Each polygon goes through its
        ''' Polygon2d or Polygon3d constructor, and each index list is duplicated. Only _abort,
        ''' _fileDate and _layers are taken; the FindObjects result lists, blocks and parser state
        ''' keep their current values.
        ''' </summary>
        Protected Sub MemberCopy(ByVal obj As Object)
            ' CType throws if obj is not an ImportDXFFile.
            Dim map As ImportDXFFile = CType(obj, ImportDXFFile)

            _abort = map._abort
            _fileDate = map._fileDate
            ' Starting from Nothing means a source without layers leaves this instance with none;
            ' Validate later replaces Nothing with an empty list.
            _layers = Nothing
            If map._layers IsNot Nothing Then
                _layers = New System.Collections.Generic.List(Of Layer)
                For Each dxfLayer In map._layers
                    Dim data As New Layer
                    For Each region As Polygon2d In dxfLayer.Regions
                        data.Regions.Add(New Polygon2d(region))
                    Next
                    For Each regionColorIndex As Integer In dxfLayer.RegionColorIndexes
                        data.RegionColorIndexes.Add(regionColorIndex)
                    Next
                    For Each scatter As Polygon3d In dxfLayer.Scatters
                        data.Scatters.Add(New Polygon3d(scatter))
                    Next
                    For Each merged As Boolean In dxfLayer.ScatterMerged
                        data.ScatterMerged.Add(merged)
                    Next
                    For Each objectType As DXF_OBJECT_TYPE In dxfLayer.ScatterType
                        data.ScatterType.Add(objectType)
                    Next
                    For Each indexList As System.Collections.Generic.List(Of Integer) In dxfLayer.ScatterIndexes
                        ' Nothing entries stay Nothing so ScatterIndexes keeps the same length as
                        ' the other per-entity lists.
                        data.ScatterIndexes.Add(If(indexList Is Nothing, Nothing, New System.Collections.Generic.List(Of Integer)(indexList)))
                    Next
                    For Each scatterColorIndex As Integer In dxfLayer.ScatterColorIndexes
                        data.ScatterColorIndexes.Add(scatterColorIndex)
                    Next
                    data.Name = dxfLayer.Name
                    data.BaseName = dxfLayer.BaseName
                    _layers.Add(data)
                Next
            End If
            ' The names now belong to new Layer objects, so the lookup map is rebuilt. Duplicate
            ' names in the source make that rebuild throw.
            RebuildLayerLookupCache()
        End Sub
        ''' <summary>
        ''' Makes sure _layers exists, lets each polygon validate itself, and rebuilds the lookup
        ''' map. Read calls this last, so FindLayer works as soon as a read finishes.
        ''' </summary>
        Public Sub Validate()

            'validate layers
            If _layers Is Nothing Then
                _layers = New System.Collections.Generic.List(Of Layer)
            Else
                For Each dxfLayer In _layers
                    'always save the top part
                    For Each reg As Polygon2d In dxfLayer.Regions
                        reg.Validate()
                    Next
                    For Each pg As Polygon3d In dxfLayer.Scatters
                        pg.Validate()
                    Next
                Next
            End If
            RebuildLayerLookupCache()
        End Sub

#End Region

#Region "Read/Write"

        ''' <summary>
        ''' Returns true, if the format of the file is a supporte dformat on this device. Returns false, if the
        ''' file is a valid binary dxf but not is not a supported version. Returns an exeptio if there was
        ''' not file or the file could not be read to determine the file type.
        ''' </summary>
        ''' <param name="filename"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function IsSupportedFormat(ByVal filename As System.String) As FILE_FORMAT
            ' Reads the first FORMAT_LENGTH characters and classifies the file. The binary header,
            ' compared case-insensitively, or "AC" followed by a version pattern gives
            ' VALID_NOT_SUPPORTED. Any other readable start gives VALID_SUPPORTED, a missing file
            ' gives INVALID, an IOException is rethrown, and any other exception gives
            ' CANNOT_DETERMINE.
            Dim Result As FILE_FORMAT
            ' The upper bound makes room for FORMAT_LENGTH + 1 characters; the read fills at most
            ' the first FORMAT_LENGTH of them.
            Dim header(FORMAT_LENGTH) As Char
            Dim header_string As String = ""
            Dim fs As System.IO.FileStream = Nothing
            Dim sr As System.IO.StreamReader = Nothing
            Try
                Result = FILE_FORMAT.CANNOT_DETERMINE
                If System.IO.File.Exists(filename) Then
                    fs = New System.IO.FileStream(filename, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
                    sr = New System.IO.StreamReader(fs)
                    ' Read returns the number of characters obtained, so subtracting 1 gives the
                    ' last index to copy. An empty file gives -1, copies nothing, and ends up
                    ' VALID_SUPPORTED.
                    Dim sizeActivelyRead As Integer = sr.Read(header, 0, FORMAT_LENGTH) - 1
                    For index As Integer = 0 To sizeActivelyRead
                        header_string &= header(index)
                    Next

                    Select Case header_string.ToUpper
                        Case FORMAT_BINARY.ToUpper
                            Result = FILE_FORMAT.VALID_NOT_SUPPORTED
                            Return Result
                    End Select

                    'Text DXF files do not have headers and must be determined algorithmically.
                    If header_string.StartsWith(FORMAT_TAG_DWG) AndAlso Char.IsDigit(header_string.Chars(FORMAT_TAG_DWG.Length)) Then

                        'AC followed by at least two digits. Check for version types.
                        If Char.IsDigit(header_string.Chars(FORMAT_TAG_DWG.Length + 1)) OrElse header_string.Chars(FORMAT_TAG_DWG.Length + 1) = "."c Then
                            ' After "AC" and a digit, a digit or '.' followed by two more digits
                            ' marks an unsupported version. For example, AC1015 checks '1', '0',
                            ' '1', '5' and returns VALID_NOT_SUPPORTED, while ACE never reaches
                            ' this test.
                            If Char.IsDigit(header_string.Chars(FORMAT_TAG_DWG.Length + 2)) AndAlso Char.IsDigit(header_string.Chars(FORMAT_TAG_DWG.Length + 3)) Then
                                Result = FILE_FORMAT.VALID_NOT_SUPPORTED
                                Return Result
                            End If
                        End If
                    End If
                    Result = FILE_FORMAT.VALID_SUPPORTED
                    Return Result
                End If
            Catch ioex As System.IO.IOException
                'Do not allow this to be caught as an unknown exception.
                Throw
            Catch iex As Exception
                ' Covers non-IO failures such as indexing past the end of a short header like
                ' "AC1".
                Result = FILE_FORMAT.CANNOT_DETERMINE
                Return Result
            Finally
                ' Runs on every path, including the early Returns, so both the reader and the
                ' stream are closed.
                If sr IsNot Nothing Then
                    sr.Close()
                End If
                If fs IsNot Nothing Then
                    fs.Close()
                End If
            End Try
            ' Reached only when the file does not exist, because every branch inside the If
            ' returns or throws.
            Return FILE_FORMAT.INVALID
        End Function

        ''' <summary>
        ''' Read a BVOB in from a .DXF file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Read(ByVal data As System.IO.MemoryStream)
            ' Without a file name the prefix is empty, so layer names start with an underscore.
            ' The file date is the current time unless the data holds a $TDUPDATE value.
            _layerPrefix = ""
            'reading from memory means there is no file means nothing can be read to create a possible layer name prefix
            'nor can any file date be created
            Read(New System.IO.StreamReader(data), System.DateTime.Now)
        End Sub
        Public Sub Read(ByVal filename As String)
            ' For example, site.dxf gives the prefix site and layer names such as site_ROADS.
            _layerPrefix = System.IO.Path.GetFileNameWithoutExtension(filename)
            Read(New System.IO.StreamReader(filename), System.IO.File.GetLastWriteTime(filename))
        End Sub
        ''' <summary>
        ''' ImportComplete is raised from Finally on every path. It reports False after an abort or
        ''' any exception, and the exception still propagates. Closing the reader also closes the
        ''' stream given to the MemoryStream overload.
        ''' </summary>
        Private Sub Read(ByVal sr As System.IO.StreamReader, ByVal fileTimestamp As Date)
            ' Stays Nothing until the culture is swapped, so Finally restores the culture only
            ' after the swap has actually happened.
            Dim originalCulture As Globalization.CultureInfo = Nothing
            Dim succeeded As Boolean = False
            Try
                'Clear the abort flag
                Abort = False

                'send initial progress
                RaiseEvent ImportProgress(0)

                'get file size
                Dim fileSize As Long = sr.BaseStream.Length

                'The cultureInfo was added to control the number format since the "." will not always be the DecimalSeparator
                'and causes errors.
                originalCulture = Globalization.CultureInfo.CurrentCulture
                ' Clones the current culture and gives it a fresh NumberFormatInfo, whose
                ' invariant settings use '.' as the decimal separator. Double.TryParse then reads
                ' DXF numbers the same way under any user culture.
                Dim cloneCultureInfo As Globalization.CultureInfo = DirectCast(Threading.Thread.CurrentThread.CurrentCulture.Clone(), Globalization.CultureInfo)
                cloneCultureInfo.NumberFormat = New Globalization.NumberFormatInfo()
                Threading.Thread.CurrentThread.CurrentCulture = cloneCultureInfo

                'Starts the reading process.
                FileDate = fileTimestamp

                ' Clears layers, blocks and parser state before the first line, so group codes and
                ' sections start from SEARCH.
                ImportBegin()

                Dim initialTime As DateTime = DateTime.Now
                Dim lastDisplayed As Integer = 0
                While Not Abort AndAlso Not sr.EndOfStream
                    ' Uses the underlying stream's position, which the reader advances in buffered
                    ' chunks, so the figure can run ahead of the parsed lines. For example,
                    ' position 1 of 3 bytes gives 33. An empty stream never enters the loop, so
                    ' fileSize 0 is never divided by.
                    Dim percent As Integer = CInt(100L * sr.BaseStream.Position / fileSize)
                    ' An event fires when the percentage changes. If it has not changed, one fires
                    ' after more than 500 ms since the last event, so long stretches inside one
                    ' percent still report.
                    Dim isDue As Boolean = lastDisplayed <> percent
                    If Not isDue Then
                        Dim newTime As DateTime = DateTime.Now
                        Dim span As TimeSpan = newTime.Subtract(initialTime)
                        isDue = span.TotalMilliseconds > 500
                    End If
                    If isDue Then
                        initialTime = DateTime.Now
                        lastDisplayed = percent
                        RaiseEvent ImportProgress(lastDisplayed)
                    End If
                    ImportOneLine(sr.ReadLine())
                End While

                ImportEnd()
                ' When Abort was set from outside during the loop, ImportBegin runs again and
                ' clears the partial layers and blocks. Validate then leaves an empty result.
                If Abort Then
                    ImportBegin()
                End If

                'now we can figure out what file the objects belong to and 
                'pull it together
                Validate()
                ' Set only when every line was processed without an exception.
                succeeded = True
            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                End If

                If originalCulture IsNot Nothing Then
                    Threading.Thread.CurrentThread.CurrentCulture = originalCulture
                End If

                RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
            End Try
        End Sub

#End Region

#Region "Search"

        ''' <summary>
        ''' Search for layer (this simplifies scattering across many layers)
        ''' </summary>
        ''' <param name="name"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FindLayer(ByVal name As String, Optional ByRef index As Integer = -1) As Layer
            ' Expects the full Name, with prefix, such as site_ROADS, not the BaseName. On a miss
            ' TryGetValue sets index to 0 and Nothing is returned. The map reflects _layers only
            ' as of the last rebuild.
            If _layerLookupCache.TryGetValue(name, index) Then
                Return _layers(index)
            Else
                Return Nothing
            End If
        End Function
        Public Sub RebuildLayerLookupCache()
            _layerLookupCache.Clear()
            If _layers IsNot Nothing Then
                Dim layerIndex As Integer = -1
                For Each dxfLayer In _layers
                    layerIndex += 1
                    ' Numbers the layers in list order. Because Add is used, two layers with the
                    ' same Name make the rebuild throw.
                    _layerLookupCache.Add(dxfLayer.Name, layerIndex)
                Next
            End If
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' SEARCH, TABLE, SECTION, LAYERS, BLOCKS and ENTITIES track the position in the file
        ''' structure. The entity states mark an entity whose values are being collected and that
        ''' will be committed at the next group 0.
        ''' </summary>
        Private Enum FileState
            SEARCH
            TABLE
            BLOCKS
            LAYERS
            LAYER_ENTITY
            SECTION
            ENTITIES
            POINT_ENTITY
            LINE_ENTITY
            POLYLINE_ENTITY
            POLYLINE_VERTEX_ENTITY
            POLYLINE_SEQEND_ENTITY
            LWPOLYLINE_ENTITY
            THREEDFACE_ENTITY
            INSERTION_ENTITY
        End Enum
        ''' <summary>
        ''' Resets every field that carries state from line to line, so a new Read starts clean.
        ''' _layers and _blocks are emptied here, but the FindObjects result lists are not touched.
        ''' </summary>
        Private Sub ImportBegin()
            _fileState = FileState.SEARCH
            _needGroupCode = True
            _groupCode = -1
            _systemVariable = ""
            _systemColorNumber = 0
            _entityColorNumber = 0

            _layerTables.Clear()
            _layerID = -1

            _inEntitiesSection = False
            _inBlocksSection = False
            _is3DPolyline = False
            _isPolyfaceMesh = False

            ' New objects rather than Clear, because the previous _data and _indexes may already
            ' be stored in a layer.
            _data = New Polygon3d
            _indexes = New System.Collections.Generic.List(Of Integer)
            _flags = 0
            _subFlags = 0
            _polyfaceIndex1 = 0
            _polyfaceIndex2 = 0
            _polyfaceIndex3 = 0
            _blockName = ""
            ' Clearing the blocks per read means an INSERT can only use blocks defined earlier in
            ' the same input.
            _blocks.Clear()

            _layers.Clear()
        End Sub

        ''' <summary>
        ''' Reads the data from the DXF file data section
        ''' </summary>
        ''' <param name="strOneLine"></param>
        ''' <remarks></remarks>
        Private Sub ImportOneLine(ByVal strOneLine As String)
            ' Trims the line and removes every '<' and '>' before deciding whether it is a group
            ' code or a value.
            strOneLine = Trim(strOneLine)
            strOneLine = System.Text.RegularExpressions.Regex.Replace(strOneLine, "[\<\>]", "")

            'If this is a blank line nothing needs to be processed.
            'If this is not a blank line we need to determine if this is a
            'GroupCode or a Value.
            If strOneLine = "" Then
                'Most likely hit the last END of the file. But if in the
                'middle of a text line, this can happen.
                If Not _needGroupCode Then
                    _needGroupCode = True
                End If

            ElseIf _needGroupCode Then
                'If we need a GroupCode, convert the string to a number.
                If Not Integer.TryParse(strOneLine, _groupCode) Then
                    ' Setting Abort before throwing leaves the flag set for callers that check it
                    ' after the exception.
                    Abort = True
                    Throw New System.IO.InvalidDataException("Missing group code in DXF file")
                End If
                _needGroupCode = False

            Else
                'We do not need a GroupCode, we need to process the Value based on
                'the GroupCode will have the correct code to parse by. Regardless
                'of what happens, the data is using to assign a GroupCode, so the 
                'next line should be a GroupCode.
                _needGroupCode = True

                Select Case _groupCode

                    ' A group 0 value ends the previous entity. First the current state commits
                    ' what was collected, then the value is matched against the keywords below to
                    ' choose the next state. Matching the keyword first would replace _data before
                    ' it was stored.
                    Case 0
                        Select Case _fileState
                            Case FileState.LAYER_ENTITY
                                ' Completes the layer table record. A fresh LayerTableData is
                                ' created at the next LAYER, because this object is now held by
                                ' _layerTables.
                                _layerTables.Add(_layerData.LayerName, _layerData)
                                _fileState = FileState.LAYERS
                            Case FileState.INSERTION_ENTITY
                                'copy data to master file
                                Dim source As Layer = _blocks.Item(_blockName)
                                Dim dxfLayer As Layer = _layers.Item(_layerID)
                                dxfLayer.Regions.AddRange(source.Regions)
                                dxfLayer.RegionColorIndexes.AddRange(source.RegionColorIndexes)
                                dxfLayer.Scatters.AddRange(source.Scatters)
                                dxfLayer.ScatterMerged.AddRange(source.ScatterMerged)
                                dxfLayer.ScatterType.AddRange(source.ScatterType)
                                dxfLayer.ScatterIndexes.AddRange(source.ScatterIndexes)
                                dxfLayer.ScatterColorIndexes.AddRange(source.ScatterColorIndexes)
                                _fileState = FileState.ENTITIES
                            Case FileState.POINT_ENTITY
                                ' Stores one vertex built from _point1. A point gets no region, so
                                ' AssignColors is told not to add a region color.
                                _data.Add(New Vector3d(_point1))

                                Dim dxfLayer As Layer = Nothing
                                ' The target is the current block inside BLOCKS and the current
                                ' entity layer inside ENTITIES. The same choice is repeated in
                                ' every commit below.
                                If _inBlocksSection Then dxfLayer = _blocks.Item(_blockName)
                                If _inEntitiesSection Then dxfLayer = _layers.Item(_layerID)
                                dxfLayer.Scatters.Add(_data)
                                dxfLayer.ScatterType.Add(DXF_OBJECT_TYPE.POINT)
                                dxfLayer.ScatterMerged.Add(False)
                                dxfLayer.ScatterIndexes.Add(Nothing)
                                AssignColors(dxfLayer, False)

                                _fileState = FileState.ENTITIES
                                ' Returns to the section state, so the next group 0 keyword starts
                                ' the next entity.
                                If _inBlocksSection Then _fileState = FileState.BLOCKS
                            Case FileState.LINE_ENTITY
                                _data.Add(New Vector3d(_point1))
                                _data.Add(New Vector3d(_point2))

                                Dim dxfLayer As Layer = Nothing
                                If _inBlocksSection Then dxfLayer = _blocks.Item(_blockName)
                                If _inEntitiesSection Then dxfLayer = _layers.Item(_layerID)
                                dxfLayer.Scatters.Add(_data)
                                dxfLayer.ScatterType.Add(DXF_OBJECT_TYPE.LINE)
                                dxfLayer.ScatterMerged.Add(False)
                                dxfLayer.ScatterIndexes.Add(Nothing)

                                ' A line's region is the closed path point1, point2, point1,
                                ' giving it three vertices. For example, (0,0,5) to (4,3,7) gives
                                ' the region (0,0), (4,3), (0,0).
                                Dim reg As New Polygon2d
                                reg.Add(New Vector2d(_point1.X, _point1.Y))
                                reg.Add(New Vector2d(_point2.X, _point2.Y))
                                reg.Add(New Vector2d(_point1.X, _point1.Y))
                                dxfLayer.Regions.Add(reg)
                                AssignColors(dxfLayer, True)

                                _fileState = FileState.ENTITIES
                                If _inBlocksSection Then _fileState = FileState.BLOCKS
                            Case FileState.POLYLINE_VERTEX_ENTITY
                                ' A vertex adds coordinates when polyline bit 4 is clear and the
                                ' vertex has bit 128 clear or bit 64 set, or when polyline bit 4
                                ' and vertex bit 8 are both set. Otherwise its groups 71 to 73 go
                                ' to _indexes. For example, vertex flags 192 add a coordinate,
                                ' while 128 alone adds three indices.
                                If ((_flags And 4) = 0 AndAlso ((_subFlags And 128) = 0 OrElse (_subFlags And 64) = 64)) OrElse ((_flags And 4) = 4 AndAlso (_subFlags And 8) = 8) Then

                                    _data.Add(New Vector3d(_point1))
                                Else
                                    _indexes.Add(_polyfaceIndex1)
                                    _indexes.Add(_polyfaceIndex2)
                                    _indexes.Add(_polyfaceIndex3)
                                End If
                            Case FileState.POLYLINE_SEQEND_ENTITY
                                Dim dxfLayer As Layer = Nothing
                                If _inBlocksSection Then dxfLayer = _blocks.Item(_blockName)
                                If _inEntitiesSection Then dxfLayer = _layers.Item(_layerID)
                                ' The polyline is stored at the group 0 that follows SEQEND; the
                                ' SEQEND group 0 itself committed the last vertex.
                                dxfLayer.Scatters.Add(_data)

                                ' Polyline bit 1 records LINE even when bit 64 is also set.
                                ' Otherwise bit 64 records FACE with the collected index list, and
                                ' anything else records LINE.
                                If (_flags And 1) = 1 Then
                                    dxfLayer.ScatterIndexes.Add(Nothing)
                                    dxfLayer.ScatterType.Add(DXF_OBJECT_TYPE.LINE)
                                    dxfLayer.ScatterMerged.Add(False)
                                Else
                                    If (_flags And 64) = 64 Then
                                        dxfLayer.ScatterIndexes.Add(_indexes)

                                        dxfLayer.ScatterType.Add(DXF_OBJECT_TYPE.FACE)
                                        dxfLayer.ScatterMerged.Add(False)
                                    Else
                                        dxfLayer.ScatterIndexes.Add(Nothing)
                                        dxfLayer.ScatterType.Add(DXF_OBJECT_TYPE.LINE)
                                        dxfLayer.ScatterMerged.Add(False)
                                    End If
                                End If

                                ' Regions get at least three vertices by repeating the first one.
                                ' For example, (1,2), (3,4) becomes (1,2), (3,4), (1,2). A
                                ' polyline with no coordinate vertices has no Item(0) to repeat.
                                Dim reg As New Polygon2d
                                For Each vec3d As Vector3d In _data
                                    reg.Add(New Vector2d(vec3d.X, vec3d.Y))
                                Next
                                While reg.Count < 3
                                    reg.Add(New Vector2d(reg.Item(0).X, reg.Item(0).Y))
                                End While
                                dxfLayer.Regions.Add(reg)
                                AssignColors(dxfLayer, True)

                                _fileState = FileState.ENTITIES
                                If _inBlocksSection Then _fileState = FileState.BLOCKS
                            Case FileState.LWPOLYLINE_ENTITY
                                ' The transform is applied only when a group 210, 220 or 230
                                ' appeared after this LWPOLYLINE started, since entity starts
                                ' clear the flag.
                                If _isTransformNeeded Then
                                    TransformToWorldCoordinates(_data, _transform)
                                End If
                                Dim dxfLayer As Layer = Nothing
                                If _inBlocksSection Then dxfLayer = _blocks.Item(_blockName)
                                If _inEntitiesSection Then dxfLayer = _layers.Item(_layerID)
                                dxfLayer.Scatters.Add(_data)
                                dxfLayer.ScatterIndexes.Add(Nothing)
                                If (_flags And 1) = 1 Then
                                    dxfLayer.ScatterType.Add(DXF_OBJECT_TYPE.LINE)
                                    dxfLayer.ScatterMerged.Add(False)
                                Else
                                    dxfLayer.ScatterType.Add(DXF_OBJECT_TYPE.LINE)
                                    dxfLayer.ScatterMerged.Add(False)
                                End If

                                Dim reg As New Polygon2d
                                For Each vec3d As Vector3d In _data
                                    reg.Add(New Vector2d(vec3d.X, vec3d.Y))
                                Next
                                While reg.Count < 3
                                    reg.Add(New Vector2d(reg.Item(0).X, reg.Item(0).Y))
                                End While
                                dxfLayer.Regions.Add(reg)
                                AssignColors(dxfLayer, True)

                                _fileState = FileState.ENTITIES
                                If _inBlocksSection Then _fileState = FileState.BLOCKS
                            Case FileState.THREEDFACE_ENTITY
                                _data.Add(New Vector3d(_point1))
                                _data.Add(New Vector3d(_point2))
                                _data.Add(New Vector3d(_point3))
                                ' The fourth corner is kept only when it differs from both the
                                ' third and the first. For example, corners (0,0,0), (1,0,0),
                                ' (1,1,0), (1,1,0) store a three-vertex face.
                                If _point3.X <> _point4.X OrElse _point3.Y <> _point4.Y OrElse _point3.Z <> _point4.Z Then
                                    If _point1.X <> _point4.X OrElse _point1.Y <> _point4.Y OrElse _point1.Z <> _point4.Z Then
                                        _data.Add(New Vector3d(_point4))
                                    End If
                                End If

                                Dim dxfLayer As Layer = Nothing
                                If _inBlocksSection Then dxfLayer = _blocks.Item(_blockName)
                                If _inEntitiesSection Then dxfLayer = _layers.Item(_layerID)
                                dxfLayer.Scatters.Add(_data)
                                dxfLayer.ScatterType.Add(DXF_OBJECT_TYPE.FACE)
                                dxfLayer.ScatterMerged.Add(False)
                                dxfLayer.ScatterIndexes.Add(Nothing)
                                Dim reg As New Polygon2d
                                For Each vec3d As Vector3d In _data
                                    reg.Add(New Vector2d(vec3d.X, vec3d.Y))
                                Next
                                ' No padding is needed, because a face always has at least three
                                ' vertices.
                                dxfLayer.Regions.Add(reg)
                                AssignColors(dxfLayer, True)

                                _fileState = FileState.ENTITIES
                                If _inBlocksSection Then _fileState = FileState.BLOCKS
                        End Select
                        ' Marks the entity that starts here as having no color yet. This happens
                        ' after the commit, so the finished entity was colored with its own group
                        ' 62.
                        _entityColorNumber = -1
                        ' Each keyword is tested on its own; a value matches at most one of them,
                        ' and entity keywords only take effect inside ENTITIES or BLOCKS.
                        If strOneLine = "TABLE" Then
                            _fileState = FileState.TABLE
                        End If
                        ' ENDTAB closes any table and turns off layer table mode.
                        If strOneLine = "ENDTAB" Then
                            _fileState = FileState.SEARCH
                            _inLayersSection = False
                        End If
                        If strOneLine = "LAYER" Then
                            If _inLayersSection Then
                                _fileState = FileState.LAYER_ENTITY
                                _layerData = New LayerTableData
                            End If
                        End If
                        If strOneLine = "SECTION" Then
                            _fileState = FileState.SECTION
                        End If
                        ' Clearing both section flags means entity keywords after ENDSEC are
                        ' ignored until the next BLOCKS or ENTITIES section.
                        If strOneLine = "ENDSEC" Then
                            _fileState = FileState.SEARCH
                            _inBlocksSection = False
                            _inEntitiesSection = False
                        End If
                        ' Each entity start gets a new _data and clears the transform flag, so
                        ' extrusion groups from an earlier entity do not apply.
                        If strOneLine = "POINT" Then
                            If _inEntitiesSection OrElse _inBlocksSection Then
                                _fileState = FileState.POINT_ENTITY
                                _data = New Polygon3d
                                _isTransformNeeded = False
                            End If
                        End If
                        If strOneLine = "LINE" Then
                            If _inEntitiesSection OrElse _inBlocksSection Then
                                _fileState = FileState.LINE_ENTITY
                                _data = New Polygon3d
                                _isTransformNeeded = False
                            End If
                        End If
                        If strOneLine = "POLYLINE" Then
                            If _inEntitiesSection OrElse _inBlocksSection Then
                                _fileState = FileState.POLYLINE_ENTITY
                                _data = New Polygon3d
                                _indexes = New System.Collections.Generic.List(Of Integer)
                                _isTransformNeeded = False
                            End If
                        End If
                        ' Only a VERTEX after a POLYLINE or another VERTEX is collected. At the
                        ' first one, the polyline flags fix the mode: bit 8 or 16 sets
                        ' _is3DPolyline and bit 64 sets _isPolyfaceMesh. A VERTEX in any other
                        ' state returns to ENTITIES.
                        If strOneLine = "VERTEX" Then
                            If _inEntitiesSection OrElse _inBlocksSection Then
                                If _fileState = FileState.POLYLINE_ENTITY Then
                                    _fileState = FileState.POLYLINE_VERTEX_ENTITY
                                    If (_flags And 8) = 8 OrElse (_flags And 16) = 16 Then
                                        _is3DPolyline = True
                                    Else
                                        _is3DPolyline = False
                                    End If
                                    If (_flags And 64) = 64 Then
                                        _isPolyfaceMesh = True
                                    Else
                                        _isPolyfaceMesh = False
                                    End If
                                ElseIf _fileState = FileState.POLYLINE_VERTEX_ENTITY Then
                                    _fileState = FileState.POLYLINE_VERTEX_ENTITY
                                Else
                                    _fileState = FileState.ENTITIES
                                End If
                            End If
                        End If
                        ' SEQEND enters the commit state only after vertices; otherwise nothing is
                        ' stored.
                        If strOneLine = "SEQEND" Then
                            If _inEntitiesSection OrElse _inBlocksSection Then
                                If _fileState = FileState.POLYLINE_VERTEX_ENTITY Then
                                    _fileState = FileState.POLYLINE_SEQEND_ENTITY
                                Else
                                    _fileState = FileState.ENTITIES
                                End If
                            End If
                        End If
                        If strOneLine = "LWPOLYLINE" Then
                            If _inEntitiesSection OrElse _inBlocksSection Then
                                _fileState = FileState.LWPOLYLINE_ENTITY
                                _data = New Polygon3d
                                ' Resetting Z stops a value left from an earlier entity from
                                ' leaking into this polyline's vertices.
                                _point1.Z = 0.0
                                _isTransformNeeded = False
                            End If
                        End If
                        If strOneLine = "3DFACE" Then
                            If _inEntitiesSection OrElse _inBlocksSection Then
                                _fileState = FileState.THREEDFACE_ENTITY
                                _data = New Polygon3d
                                _isTransformNeeded = False
                            End If
                        End If
                        ' INSERT is handled only in ENTITIES, so blocks nested inside block
                        ' definitions are not expanded.
                        If strOneLine = "INSERT" Then
                            If _inEntitiesSection Then
                                _fileState = FileState.INSERTION_ENTITY
                                _data = New Polygon3d
                                _isTransformNeeded = False
                            End If
                        End If

                    ' Groups with an empty Case are read and ignored, exactly like Case Else.
                    Case 1

                    ' The meaning of group 2 depends on the state: a layer record's name, the
                    ' block an INSERT uses, or the name of a section or table.
                    Case 2
                        If _fileState = FileState.LAYER_ENTITY Then
                            _layerData.LayerName = strOneLine
                        End If
                        If _fileState = FileState.INSERTION_ENTITY Then
                            _blockName = strOneLine
                            If Not _blocks.ContainsKey(_blockName) Then
                                Abort = True
                                ' Blocks must be defined before they are inserted, because _blocks
                                ' is filled only while the BLOCKS section is read.
                                Throw New System.IO.InvalidDataException("Cannot insert undefined block """ & _blockName & """")
                            End If
                        End If
                        ' BLOCKS and ENTITIES are recognized only directly after a SECTION
                        ' keyword.
                        If strOneLine = "BLOCKS" Then
                            If _fileState = FileState.SECTION Then
                                _fileState = FileState.BLOCKS
                                _inBlocksSection = True
                            End If
                        End If
                        If strOneLine = "ENTITIES" Then
                            If _fileState = FileState.SECTION Then
                                _fileState = FileState.ENTITIES
                                _inEntitiesSection = True
                            End If
                        End If
                        If strOneLine = "LAYER" Then
                            If _fileState = FileState.TABLE Then
                                _fileState = FileState.LAYERS
                                _inLayersSection = True
                            End If
                        End If

                    ' Inside BLOCKS, a name seen for the first time creates a block layer named
                    ' prefix_block. A repeated name reuses the existing layer, so the entities of
                    ' both definitions accumulate in it.
                    Case 3
                        If _inBlocksSection Then
                            _blockName = strOneLine
                            If Not _blocks.ContainsKey(_blockName) Then
                                Dim dxfLayer As New Layer
                                dxfLayer.Name = _layerPrefix & "_" & _blockName
                                dxfLayer.BaseName = _blockName
                                _blocks.Add(_blockName, dxfLayer)
                            End If
                        End If

                    Case 4

                    Case 5

                    Case 6

                    Case 7

                    ' Searches by full Name. For example, prefix site with group 8 value 0 looks
                    ' for site_0. Inside BLOCKS an unknown name leaves _layerID as it was, since
                    ' block entities go to _blocks regardless.
                    Case 8
                        'process the layers. We know the layers because they appear in the 
                        'layer table and the ones that are not visible can be skipped.
                        Dim found As Boolean = False
                        For layerIndex As Integer = 0 To _layers.Count - 1
                            If _layers.Item(layerIndex).Name = _layerPrefix & "_" & strOneLine Then
                                _layerID = layerIndex
                                found = True
                                Exit For
                            End If
                        Next
                        If _inEntitiesSection AndAlso Not found Then
                            'create new layer
                            Dim dxfLayer As New Layer
                            dxfLayer.Name = _layerPrefix & "_" & strOneLine
                            dxfLayer.BaseName = strOneLine
                            _layers.Add(dxfLayer)
                            _layerID = _layers.Count - 1
                        End If

                    Case 9
                        'extract the system variables being read. Only a couple are important.
                        _systemVariable = strOneLine
                    ' For an LWPOLYLINE, each vertex's X arrives here and is consumed when its
                    ' group 20 follows.
                    Case 10
                        If Not Double.TryParse(strOneLine, _point1.X) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing X coordinate in DXF file")
                        End If
                    Case 11
                        If Not Double.TryParse(strOneLine, _point2.X) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing X coordinate in DXF file")
                        End If
                    Case 12
                        If Not Double.TryParse(strOneLine, _point3.X) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing X coordinate in DXF file")
                        End If
                    Case 13
                        If Not Double.TryParse(strOneLine, _point4.X) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing X coordinate in DXF file")
                        End If
                    Case 14

                    Case 15

                    Case 16

                    Case 17

                    Case 18

                    Case 19

                    Case 20
                        If Not Double.TryParse(strOneLine, _point1.Y) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing Y coordinate in DXF file")
                        Else
                            ' A lightweight polyline vertex is added when its Y arrives, using the
                            ' X from the preceding group 10 and the elevation from group 38 (0 when
                            ' absent). Group 10 must therefore come before group 20 for each
                            ' vertex.
                            If _fileState = FileState.LWPOLYLINE_ENTITY Then
                                _data.Add(New Vector3d(_point1))
                            End If
                        End If
                    Case 21
                        If Not Double.TryParse(strOneLine, _point2.Y) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing Y coordinate in DXF file")
                        End If
                    Case 22
                        If Not Double.TryParse(strOneLine, _point3.Y) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing Y coordinate in DXF file")
                        End If
                    Case 23
                        If Not Double.TryParse(strOneLine, _point4.Y) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing Y coordinate in DXF file")
                        End If
                    Case 24

                    Case 25

                    Case 26

                    Case 27

                    Case 28

                    Case 29

                    ' Both codes set _point1.Z. Inside a polyline vertex the Z is taken only for
                    ' 3D polylines and polyface meshes; other polylines keep the last Z read, such
                    ' as the POLYLINE's own group 30, as the elevation of every vertex.
                    Case 30, 38
                        If _fileState <> FileState.POLYLINE_VERTEX_ENTITY OrElse _is3DPolyline OrElse _isPolyfaceMesh Then
                            If Not Double.TryParse(strOneLine, _point1.Z) Then
                                Abort = True
                                Throw New System.IO.InvalidDataException("Missing Z coordinate in DXF file")
                            End If
                        End If
                    Case 31
                        If Not Double.TryParse(strOneLine, _point2.Z) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing Z coordinate in DXF file")
                        End If
                    Case 32
                        If Not Double.TryParse(strOneLine, _point3.Z) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing Z coordinate in DXF file")
                        End If
                    Case 33
                        If Not Double.TryParse(strOneLine, _point4.Z) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing Z coordinate in DXF file")
                        End If
                    Case 34

                    Case 35

                    Case 36

                    Case 37

                    Case 39

                    ' Used only for $TDUPDATE. The value is shifted by a fixed offset and passed
                    ' to DateTime.FromOADate. An unparsable value is skipped, and the field is
                    ' written directly, so _notSaved is not changed.
                    Case 40
                        If _systemVariable = "$TDUPDATE" Then
                            Dim d As Double
                            If Double.TryParse(strOneLine, d) Then
                                _fileDate = DateTime.FromOADate(d - 2415018.5)
                            End If
                        End If

                    ' The signed value goes to _entityColorNumber for AssignColors, while $CECOLOR
                    ' and layer records store the absolute value. For example, a layer color of -5
                    ' is kept as 5.
                    Case 62
                        If Not Integer.TryParse(strOneLine, _entityColorNumber) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing color number in DXF file")
                        End If
                        If _systemVariable = "$CECOLOR" Then
                            _systemColorNumber = Math.Abs(_entityColorNumber)
                        ElseIf _fileState = FileState.LAYER_ENTITY Then
                            _layerData.ColorNumber = Math.Abs(_entityColorNumber)
                        End If
                    ' Parsed as Short, so a value outside the Short range fails TryParse and
                    ' aborts the read.
                    Case 70
                        Dim myflags As Short = 0
                        If Not Short.TryParse(strOneLine, myflags) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing or invalid entity flag in DXF file")
                        Else
                            If _fileState = FileState.POLYLINE_VERTEX_ENTITY Then
                                _subFlags = myflags
                            Else
                                _flags = myflags
                            End If
                        End If
                    Case 71
                        If Not Integer.TryParse(strOneLine, _polyfaceIndex1) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing polyface mesh vertex index #1 in DXF file")
                        Else
                            ' This converts the one-based index to zero-based. 1 becomes 0, and a
                            ' negative index (invisible edge) such as -2 becomes 1.
                            _polyfaceIndex1 = Math.Abs(_polyfaceIndex1) - 1
                        End If
                    ' Same one-based to zero-based conversion as group 71.
                    Case 72
                        If Not Integer.TryParse(strOneLine, _polyfaceIndex2) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing polyface mesh vertex index #2 in DXF file")
                        Else
                            _polyfaceIndex2 = Math.Abs(_polyfaceIndex2) - 1
                        End If
                    Case 73
                        If Not Integer.TryParse(strOneLine, _polyfaceIndex3) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing polyface mesh vertex index #3 in DXF file")
                        Else
                            _polyfaceIndex3 = Math.Abs(_polyfaceIndex3) - 1
                        End If
                    ' A fourth face index cannot fit the three-per-face layout of _indexes, so the
                    ' read stops.
                    Case 74
                        If _fileState = FileState.POLYLINE_VERTEX_ENTITY Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Quad polyface meshes must be converted into 3D faces before importing (MESHOPTIONS and EXPLODE)")
                        End If

                    ' Any one of groups 210, 220 or 230 marks the current entity for
                    ' transformation, and the transformation uses all three components of
                    ' _transform.
                    Case 210
                        If Not Double.TryParse(strOneLine, _transform.X) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing X coordinate in DXF file")
                        Else
                            _isTransformNeeded = True
                        End If

                    Case 220
                        If Not Double.TryParse(strOneLine, _transform.Y) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing Y coordinate in DXF file")
                        Else
                            _isTransformNeeded = True
                        End If

                    Case 230
                        If Not Double.TryParse(strOneLine, _transform.Z) Then
                            Abort = True
                            Throw New System.IO.InvalidDataException("Missing Z coordinate in DXF file")
                        Else
                            _isTransformNeeded = True
                        End If

                    Case Else

                End Select

            End If

        End Sub
        Private Sub ImportEnd()

        End Sub

        ''' <summary>
        ''' Skips the identity case where the extrusion is exactly (0,0,1). Otherwise it overwrites
        ''' each vertex in place through MemberCopy, so the Polygon3d passed in is changed.
        ''' </summary>
        Private Shared Sub TransformToWorldCoordinates(ByVal points As Polygon3d, ByVal zAxis As Vector3d)
            If zAxis.X <> 0 OrElse zAxis.Y <> 0 OrElse zAxis.Z <> 1.0 Then
                Dim transform As Matrix3d = ArbitraryAxis(zAxis)
                For Each vertex As Vector3d In points
                    vertex.MemberCopy(transform.MultiplyBy(vertex))
                Next
            End If
        End Sub
        ''' <summary>
        ''' Builds a basis from the extrusion direction N. When both the X and Y components of the
        ''' normalized N are below 1/64, the X axis is (0,1,0) crossed with N; otherwise it is
        ''' (0,0,1) crossed with N. Y is N crossed with X. For example, N = (0,0,-1) gives X =
        ''' (-1,0,0) and Y = (0,1,0).
        ''' </summary>
        Private Shared Function ArbitraryAxis(ByVal zAxis As Vector3d) As Matrix3d
            Const NUM_64 As Double = 0.015625
            zAxis = zAxis.Normalize()

            Dim Ax As Vector3d = New Vector3d(0.0, 1.0, 0.0)
            Dim Aw As Vector3d = New Vector3d(0.0, 0.0, 1.0)
            Dim xAxis As Vector3d = Nothing
            If Math.Abs(zAxis.X) < NUM_64 AndAlso Math.Abs(zAxis.Y) < NUM_64 Then
                xAxis = Ax.Cross(zAxis)
            Else
                xAxis = Aw.Cross(zAxis)
            End If
            xAxis = xAxis.Normalize

            Dim yAxis As Vector3d = zAxis.Cross(xAxis)
            yAxis = yAxis.Normalize

            Return (New Matrix3d(xAxis.X, yAxis.X, zAxis.X, xAxis.Y, yAxis.Y, zAxis.Y, xAxis.Z, yAxis.Z, zAxis.Z).Transpose())
        End Function

        ''' <summary>
        ''' Appends one color number per entity, in step with the lists the caller just extended.
        ''' When $CECOLOR is 256 and the entity has no color or 256, the layer color wins; otherwise
        ''' the entity color, then the layer color, then 0. For example, entity 3 gives 3, and no
        ''' entity color on a layer listed with 5 gives 5.
        ''' </summary>
        Private Sub AssignColors(ByVal storageLayer As Layer, ByVal includeRegions As Boolean)
            Dim colorNumber As Integer = -1

            'the selection order for the color should be:
            'Entity (not ByLayer or ByBlock)
            'CECOLOR variable (not ByLayer)
            'CLAYER variable derived value
            If _systemColorNumber = 256 AndAlso (_entityColorNumber = -1 OrElse _entityColorNumber = 256) AndAlso _layerTables.ContainsKey(storageLayer.BaseName) Then
                ' For an entity inside a block, BaseName is the block's name, so the lookup uses
                ' the block name rather than the entity's group 8.
                colorNumber = _layerTables.Item(storageLayer.BaseName).ColorNumber
            ElseIf _entityColorNumber <> -1 Then
                colorNumber = _entityColorNumber
            ElseIf _layerTables.ContainsKey(storageLayer.BaseName) Then
                colorNumber = _layerTables.Item(storageLayer.BaseName).ColorNumber
            Else
                colorNumber = 0
            End If

            storageLayer.ScatterColorIndexes.Add(colorNumber)
            If includeRegions Then
                storageLayer.RegionColorIndexes.Add(colorNumber)
            End If
        End Sub

#End Region

    End Class

End Namespace
